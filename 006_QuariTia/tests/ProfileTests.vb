Imports System.IO
Imports Microsoft.Win32
Imports Xunit

''' <summary>The profile designer's back end (CProfile) on the MCMG2 database.</summary>
Public Class CProfileTests
    Inherits EdbiScratch

    Public Sub New(ByVal db As DatabasesFixture)
        MyBase.New(db)
    End Sub

    ''' <summary>
    ''' Adds one text mapping from an Accounts field to an outside accounts column; the copy query
    ''' below finds both such mappings under the profile's one action.
    ''' </summary>
    Private Shared Sub Map(ByVal p As CProfile, ByVal g2Field As String, ByVal column As String)
        p.Fields_FromTable = "Accounts" : p.Fields_FromField = g2Field : p.Fields_FromType = "String"
        p.Fields_ToTable = "accounts" : p.Fields_ToField = column : p.Fields_ToType = "VARCHAR"
        p.InsertMappedField()
    End Sub

    <Fact>
    Public Sub CreateGenerateCopyExportAndDeleteProfile()
        Dim p As New CProfile(IniPath)
        ' Every insert up to CommitTransaction runs in this one transaction.
        p.BeginTransaction()
        p.Profile_Name = "Accounts by status" : p.Profile_Description = "designer test" : p.Event_ID = 4
        p.InsertProfile()
        ' InsertProfile puts the new ID in Profile_ID; it is kept here because the copy below
        ' replaces it.
        Dim sourceID As Long = p.Profile_ID
        p.Action_ID = CInherits.ActionType.DBSelect : p.Connection_ID = 1
        p.InsertAction()
        p.Primary_Table_Name = "accounts" : p.Primary_Column_Name = "acct_no" : p.Primary_Column_Type = "VARCHAR"
        p.UpdateKey_TableName = "" : p.UpdateKey_ColumnName = "" : p.UpdateKey_ColumnType = ""
        p.InsertPrimaryKey()
        p.Batch_Import_Option = 1
        p.InsertBatchImportOption()
        Map(p, "Account Number", "acct_no")
        Map(p, "Account Status", "acct_status")
        p.CT_G2Value = "Active" : p.CT_G2DisplayValue = "Active" : p.CT_ServerValue = "A"
        p.InsertColumnTranslation()
        p.CommitTransaction()

        Assert.True(p.LoadEventProfileObject(CInt(sourceID)))
        Assert.True(p.GenerateSQLStatement())
        ' The generated column list has no space after its comma and its other spacing varies, so
        ' runs of spaces are collapsed before comparing; the placeholders stay for the engine to
        ' fill.
        Assert.Equal("SELECT ""accounts"".""acct_no"",""accounts"".""acct_status"" FROM ""accounts"" WHERE @FindWhat @Matches @Key", String.Join(" ", p.Select_Query.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)))

        ' a copy under a new name carries the action, key, batch option, mappings and translation
        p.Profile_Name = "Accounts by status (copy)"
        ' The copy gets its own profile row first; its ID replaces Profile_ID, and
        ' CopyExistingProfile then fills that profile from the source's ID.
        p.InsertProfile(True)
        Dim copyID As Long = p.Profile_ID
        p.BeginTransaction()
        Assert.True(p.CopyExistingProfile(CInt(sourceID)))
        p.CommitTransaction()
        ' One row per copied mapping, with its action's key column, batch option and the number of
        ' translations on that mapping.
        Dim copied As DataTable = Db.Mcmg2("SELECT fm.FM_To_Field_VC, k.PK_Column_Name_VC, b.BI_Option_IN, (SELECT COUNT(*) FROM DI_Column_Translations_T ct WHERE ct.FM_ID = fm.FM_ID) AS CT FROM DI_Assigned_Actions_T aa JOIN DI_Fields_Mapped_T fm ON fm.AA_ID = aa.AA_ID JOIN DI_Primary_Key_T k ON k.AA_ID = aa.AA_ID JOIN DI_Batch_Import_Option_T b ON b.AA_ID = aa.AA_ID WHERE aa.Profile_ID = " & copyID & " ORDER BY fm.FM_ID")
        ' Only the acct_status mapping carries the translation, so it counts 1 and acct_no counts
        ' 0; both share the key acct_no and batch option 1.
        Assert.Equal({"acct_no|acct_no|1|0", "acct_status|acct_no|1|1"}, copied.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray())

        Directory.CreateDirectory("Exports")
        ' The file is named Profile_ plus the current Profile_Name and written into the folder
        ' given.
        Assert.True(p.ExportProfileAsXML("Exports"))
        Dim exported As New DataSet
        exported.ReadXml("Exports/Profile_Accounts by status (copy).xml")
        Assert.Equal("Accounts by status", exported.Tables("DI_Profiles_T").Rows(0)("Profile_Name_VC"))
        Assert.Equal(2, exported.Tables("DI_Fields_Mapped_T").Rows.Count)

        p.BeginTransaction()
        ' DeleteProfile removes the profile held in Profile_ID, the copy, and leaves the source.
        Assert.True(p.DeleteProfile())
        p.CommitTransaction()
        Assert.Equal(0, Db.Mcmg2("SELECT * FROM DI_Profiles_T WHERE Profile_ID = " & copyID).Rows.Count)
        Assert.Equal(1, Db.Mcmg2("SELECT * FROM DI_Profiles_T WHERE Profile_ID = " & sourceID).Rows.Count)
    End Sub

    ''' <summary>The designer's test run of one action in a profile whose other action has a fixed value.</summary>
    <Fact>
    Public Sub ActionTestRunsOnItsOwnMappingsAndNeedsAQuery()
        Dim action As String = "INSERT INTO DI_Assigned_Actions_T (AA_ID, Action_ID, Connection_ID, Profile_ID) VALUES "
        Dim mapped As String = "INSERT INTO DI_Fields_Mapped_T (FM_ID, AA_ID, FM_From_Table_VC, FM_From_Field_VC, FM_From_Type_VC, FM_To_Table_VC, FM_To_Field_VC, FM_To_Type_VC) VALUES "
        ' Profile 930 has an insert action keyed on Transaction_Main_T.Trans_ID with one mapping
        ' from Zone_VC, and an update action whose one mapping has no source table and a fixed
        ' value; profile 940 has an insert action with no mappings, and the last row gives
        ' Trans_ID 930 the zone 5.
        For Each sql As String In {
            "INSERT INTO DI_Profiles_T (Profile_ID, Profile_Name_VC, Profile_Desc_VC, Event_ID, Active_BT) VALUES (930, 'Customer Sync', 'designer test', 5, 0)",
            action & "(930, 2, 1, 930)",
            "INSERT INTO DI_Primary_Key_T (AA_ID, PK_Table_Name_VC, PK_Column_Name_VC, PK_Column_Type_VC) VALUES (930, 'Transaction_Main_T', 'Trans_ID', 'INT')",
            mapped & "(930, 930, 'Transaction_Main_T', 'Zone_VC', 'String', 'customers', 'city', 'VARCHAR')",
            action & "(931, 3, 1, 930)",
            mapped & "(931, 931, '', 'Company', 'String', 'customers', 'cust_name', 'VARCHAR')",
            "INSERT INTO DI_Fixed_Value_T (FM_ID, FV_Value_VC) VALUES (931, 'EAST')",
            "INSERT INTO DI_Profiles_T (Profile_ID, Profile_Name_VC, Profile_Desc_VC, Event_ID, Active_BT) VALUES (940, 'Unmapped Export', 'designer test', 5, 0)",
            action & "(940, 2, 1, 940)",
            "INSERT INTO Transaction_Main_T (Trans_ID, Zone_VC) VALUES (930, '5')"}
            Db.Mcmg2(sql)
        Next
        Dim p As New CProfile(IniPath)
        Assert.True(p.LoadEventProfileObject(930))
        ' Action_ID picks which of the profile's actions is tried, here the insert.
        p.Action_ID = CInherits.ActionType.DBInsert
        Dim output As DataTable = Nothing
        ' The key 930 is the Trans_ID looked up; the result holds only the insert action's mapped
        ' column, so the other action's fixed value does not appear.
        Assert.True(p.GetResultSetforActionScriptTest("930", output))
        Assert.Equal({"5"}, output.Rows(0).ItemArray)

        ' an insert that maps nothing has no query to run
        Dim unmapped As New CProfile(IniPath)
        Assert.True(unmapped.LoadEventProfileObject(940))
        unmapped.Action_ID = CInherits.ActionType.DBInsert
        ' With nothing mapped there is no query, so the call returns False.
        Assert.False(unmapped.GetResultSetforActionScriptTest("930", output))
    End Sub

    <Fact>
    Public Sub ServerDataWorkJoinsItsTransaction()
        Dim data As New CServerData(True, IniPath)
        ' The filter is expected to match no row, giving the table's columns with no data, so
        ' Rows(0) below is the row just added.
        Dim book As DataTable = data.GetDataTable("SELECT * FROM Address_Book_T WHERE Ship_To_ID = 0")
        book.TableName = "Address_Book_T"
        book.Rows.Add(book.NewRow())
        book.Rows(0)("Ship_To_Number_VC") = "TX-2"
        data.BeginTransaction()
        ' ExecuteSQL returns the number of rows the statement affected.
        Assert.Equal(1, data.ExecuteSQL("INSERT INTO Address_Book_T (Ship_To_Number_VC) VALUES ('TX-1')"))
        data.UpdateDBDataTable(book)
        data.RollBackTransaction()
        ' After the rollback neither TX-1 nor TX-2 is in the table, so the ExecuteSQL insert and
        ' the UpdateDBDataTable write both joined the transaction.
        Assert.Equal(0, Db.Mcmg2("SELECT * FROM Address_Book_T WHERE Ship_To_Number_VC LIKE 'TX-%'").Rows.Count)
    End Sub

    ''' <summary>The designer's save of a seeded profile; the profile is put back afterwards for the other tests.</summary>
    <Fact>
    Public Sub DesignerSavesChangedQueryAndTranslationsThatTheEngineThenRuns()
        ' Kept to put back in the Finally, because every test in the collection shares the
        ' databases.
        Dim original As String = Db.Mcmg2("SELECT SELECT_SQL_TX FROM DI_Query_T WHERE AA_ID = 1").Rows(0)(0)
        Dim p As New CProfile(IniPath)
        Try
            Assert.True(p.LoadEventProfileObject(1))
            ' Assigned_Action_ID 1 names the action whose cached queries UpdateCachedQueryTable
            ' writes.
            p.Assigned_Action_ID = 1
            ' The condition goes right after WHERE and ends in AND so the placeholders still
            ' follow: WHERE @FindWhat becomes WHERE "accounts"."acct_status" <> 'H' AND @FindWhat.
            p.Select_Query = original.Replace("WHERE", "WHERE ""accounts"".""acct_status"" <> 'H' AND")
            p.Insert_Query = "" : p.Update_Query = ""
            Assert.True(p.UpdateCachedQueryTable())
            Dim t As New CTranslation
            ' Builds one translation row with server value C, handed to the profile on the next
            ' line.
            t.UpdateTranslationsTable("Closed", "Closed", "C")
            p.ColumnTranslationsTable = t.ColumnTranslationsTable
            ' Fields_Mapped_ID 3 is the mapping the new translation is stored under, as the check
            ' below shows.
            p.Fields_Mapped_ID = 3
            p.BeginTransaction()
            Assert.True(p.UpdateEventProfile())
            p.InsertColumnTranslations()
            p.CommitTransaction()

            Assert.Equal(p.Select_Query, Db.Mcmg2("SELECT SELECT_SQL_TX FROM DI_Query_T WHERE AA_ID = 1").Rows(0)(0))
            ' The seeded A and H stay and the new C follows them in CT_ID order.
            Assert.Equal({"A", "H", "C"}, Db.Mcmg2("SELECT CT_Server_Value_VC FROM DI_Column_Translations_T WHERE FM_ID = 3 ORDER BY CT_ID").Rows.Cast(Of DataRow).Select(Function(r) r(0)).ToArray())
            Dim xml As String = ""
            Assert.True(NewCMDI().ExecuteEnhancedDBI(4, "A", xml, "Number", CMDI.MatchBy.StartOfField))
            Assert.Contains("A100", xml)
            ' The Bolt account, found before, now gives the empty result, so the engine ran the
            ' saved query with the added condition.
            Assert.True(NewCMDI().ExecuteEnhancedDBI(4, "Bolt", xml, "Name", CMDI.MatchBy.StartOfField))
            Assert.Equal("<EnhancedDBI />", xml)
        Finally
            ' Single quotes in the saved query are doubled so it fits inside the SQL string
            ' literal.
            Db.Mcmg2("UPDATE DI_Query_T SET SELECT_SQL_TX = '" & original.Replace("'", "''") & "' WHERE AA_ID = 1")
            ' Removes only the translation added here, found by its server value C.
            Db.Mcmg2("DELETE FROM DI_Column_Translations_T WHERE CT_Server_Value_VC = 'C'")
        End Try
    End Sub
End Class

''' <summary>Scripts compiled by CScripting against the Interfaces.dll the engine has loaded.</summary>
Public Class CScriptingTests
    Inherits EdbiScratch

    Public Sub New(ByVal db As DatabasesFixture)
        MyBase.New(db)
        Dim profile As New CProfile(IniPath) ' hands the connection file on to CScripting
    End Sub

    ''' <summary>
    ''' LoadScriptData fills the template parts for the script type; they go to BuildScript in its
    ''' order, with the test's body after the method header, the supporting methods after the
    ''' method's end, and End Class closing the class.
    ''' </summary>
    Private Shared Function Build(ByVal type As CScripting.ScriptType, ByVal main As String, Optional ByVal supporting As String = "") As String
        Dim s As New CScripting
        s.LoadScriptData(type)
        Return s.BuildScript("", s.ScriptClassName & vbCrLf & s.ScriptClassImplements, s.ScriptClassPublicMethod, main, s.ScriptClassEndMethod, supporting, "End Class", s.ScriptClassStaticImports)
    End Function

    <Fact>
    Public Sub ColumnAndActionScriptsRunThroughTheirInterfaces()
        Dim results As CodeDom.Compiler.CompilerResults = Nothing
        Dim column As Object = Nothing
        ' The body calls a supporting method; on success CompileScript returns True and hands the
        ' script's instance back through column.
        Assert.True(New CScripting().CompileScript(CScripting.ScriptType.ColumnScript, Build(CScripting.ScriptType.ColumnScript, "Return Pad(value)", "Private Function Pad(ByVal v As Object) As String" & vbCrLf & "Return CStr(v).PadLeft(6, ""0""c)" & vbCrLf & "End Function"), results, column))
        ' 42 becomes "42", padded on the left with zeros to six characters: 000042.
        Assert.Equal("000042", DirectCast(column, Interfaces.CInterfaces.IColumn).ReturnColumnValue(42))

        Dim action As Object = Nothing
        ' The body removes the first row, then adds a Count column whose expression is the row
        ' count at that point, 2 minus 1, so it holds the constant 1.
        Assert.True(New CScripting().CompileScript(CScripting.ScriptType.ActionScript, Build(CScripting.ScriptType.ActionScript, "data.Rows.RemoveAt(0)" & vbCrLf & "data.Columns.Add(""Count"", GetType(Integer), data.Rows.Count.ToString())"), results, action))
        Dim table As New DataTable
        table.Columns.Add("Name")
        table.Rows.Add("first") : table.Rows.Add("second")
        DirectCast(action, Interfaces.CInterfaces.IData).ModifyData(table)
        ' ModifyData changed the table passed in: second is now the first row and its Count is 1.
        Assert.Equal({"second", "1"}, table.Rows(0).ItemArray.Select(Function(v) v.ToString()).ToArray())
    End Sub

    ''' <summary>The running program here is the test host, so this run's Interfaces.dll is put beside it.</summary>
    <Fact>
    Public Sub ColumnAndActionScriptsCompileAgainstTheInterfacesBesideTheProgram()
        Dim beside As String = Path.Combine(Path.GetDirectoryName(Windows.Forms.Application.ExecutablePath), "Interfaces.dll")
        ' Overwrites any file already there with the Interfaces assembly this run loaded; the
        ' Finally deletes it again.
        File.Copy(GetType(Interfaces.CInterfaces).Assembly.Location, beside, True)
        Try
            Dim results As CodeDom.Compiler.CompilerResults = Nothing
            Dim column As Interfaces.CInterfaces.IColumn = Nothing
            Assert.True(New CScripting().CompileColumnScript(Build(CScripting.ScriptType.ColumnScript, "Return CStr(value).ToUpper()"), results, column))
            Assert.Equal("ACTIVE", column.ReturnColumnValue("active"))
            ' A body naming an unknown function makes CompileColumnScript return False, with the
            ' compiler errors in results.
            Assert.False(New CScripting().CompileColumnScript(Build(CScripting.ScriptType.ColumnScript, "Return NoSuchThing(value)"), results, column))
            Assert.Contains(results.Errors.Cast(Of CodeDom.Compiler.CompilerError)(), Function(e) e.ErrorText.Contains("NoSuchThing"))

            Dim action As Interfaces.CInterfaces.IData = Nothing
            ' The expression True gives the new Checked column a constant value.
            Assert.True(New CScripting().CompileActionScript(Build(CScripting.ScriptType.ActionScript, "data.Columns.Add(""Checked"", GetType(Boolean), ""True"")"), results, action))
            Dim table As New DataTable
            table.Columns.Add("Name")
            action.ModifyData(table)
            Assert.True(table.Columns.Contains("Checked"))
        Finally
            File.Delete(beside)
        End Try
    End Sub

    <Fact>
    Public Sub ScriptWithErrorsIsRefused()
        Dim results As CodeDom.Compiler.CompilerResults = Nothing
        Dim column As Object = Nothing
        Assert.False(New CScripting().CompileScript(CScripting.ScriptType.ColumnScript, Build(CScripting.ScriptType.ColumnScript, "Return NoSuchThing(value)"), results, column))
        Assert.Contains(results.Errors.Cast(Of CodeDom.Compiler.CompilerError)(), Function(e) e.ErrorText.Contains("NoSuchThing"))
        ' A failed compile leaves column as Nothing.
        Assert.Null(column)
    End Sub
End Class

''' <summary>CSyntax's quoting by ODBC driver, CTranslation, and CSecurity's dongle checks.</summary>
Public Class SyntaxTranslationSecurityTests
    Inherits EdbiScratch

    Public Sub New(ByVal db As DatabasesFixture)
        MyBase.New(db)
        Dim profile As New CProfile(IniPath)
    End Sub

    <Fact>
    Public Sub QuotingFollowsTheDsnDriver()
        Dim dsn As String = "EDBIMySQL" & Guid.NewGuid().ToString("N")
        ' A DSN name made unique by a GUID is registered under the current user's ODBC.INI key
        ' with only a Driver value; the Finally deletes the key again.
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\ODBC\ODBC.INI\" & dsn)
            key.SetValue("Driver", "/usr/lib/odbc/libmyodbc8w.so")
        End Using
        Try
            Dim mySql As New CSyntax(dsn, CInherits.ConnectionType.Odbc)
            Dim b As String = "", e As String = ""
            mySql.GetEnclosingCharacters(b, e)
            ' The driver file's name alone makes CSyntax take the DSN as MySQL.
            Assert.True(mySql.MySQLODBC)
            ' MySQL quoting uses backticks and doubles a backtick inside the name: acc`ts becomes
            ' `acc``ts`.
            Assert.Equal("`acc``ts`", mySql.FormatTableName("acc`ts", b, e))
            ' the PostgreSQL DSN is none of the known drivers: standard double quotes, schema kept apart
            Dim pg As New CSyntax("EDBISample", CInherits.ConnectionType.Odbc)
            pg.GetEnclosingCharacters(b, e)
            Assert.False(pg.MySQLODBC)
            Assert.Equal("public.""accounts""", pg.FormatTableName("public.accounts", b, e))
        Finally
            Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\ODBC\ODBC.INI\" & dsn)
        End Try
    End Sub

    <Fact>
    Public Sub TranslationValuesFromBothDatabases()
        Dim t As New CTranslation
        ' With True, the bit column gives its two preset values, No and Yes, in
        ' G2_Friendly_Value_VC.
        Dim defaults As DataSet = t.LoadMCMColumnValues("Address_Book_T", "Ship_To_Residential_Flag_BT", True)
        Assert.Equal({"No", "Yes"}, defaults.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) r("G2_Friendly_Value_VC")).ToArray())
        ' A name column with False gives Nothing rather than an empty set.
        Assert.Null(t.LoadMCMColumnValues("Address_Book_T", "Ship_To_Name_VC", False))
        t.Connection_Provider_Type = CInherits.ConnectionType.Odbc
        t.Connection_DSN_Name = "EDBISample" : t.Connection_DSN_User = "edbi" : t.Connection_DSN_Password = "edbi"
        ' With the outside connection set, the values found in accounts.acct_status come back, A
        ' and H.
        Dim server As DataSet = t.LoadServerColumnValues("accounts", "acct_status")
        Assert.Equal({"A", "H"}, server.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) r(0)).ToArray())
        t.UpdateTranslationsTable(" Active ", "A1", " A ")
        ' The first and third arguments come back trimmed and the second as given; the row's first
        ' column stays DBNull.
        Assert.Equal({DBNull.Value, "A1", "Active", "A"}, t.ColumnTranslationsTable.Rows(0).ItemArray)
    End Sub

    <Fact>
    Public Sub DongleAndLicenceChecksRefuse()
        Dim s As New CSecurity
        ' Here no key answers: InitializeKey returns False, the two key checks throw rather than
        ' return, and the global check returns False.
        Assert.False(s.InitializeKey("PRIVARIA", 1, 2))
        Assert.ThrowsAny(Of Exception)(Function() s.IsG2Key("PRIVARIA", 1, 2))
        Assert.ThrowsAny(Of Exception)(Function() s.IsDBIAvailable("PRIVARIA", 1, 2))
        Assert.False(s.IsGlobalDBIAvailable())
    End Sub
End Class
