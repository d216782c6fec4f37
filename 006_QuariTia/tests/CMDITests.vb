Imports System.IO
Imports Xunit

''' <summary>CMDI runs the seeded profiles (database/data/DI_Enhanced_DBI.sql) against the outside database.</summary>
Public Class CMDITests
    Inherits EdbiScratch

    ''' <summary>
    ''' xUnit hands in the one DatabasesFixture shared by the Databases collection; EdbiScratch
    ''' keeps it as Db and prepares the scratch folder.
    ''' </summary>
    Public Sub New(ByVal db As DatabasesFixture)
        MyBase.New(db)
    End Sub

    <Fact>
    Public Sub SelectActionReturnsAccountsWithColumnScriptAndTranslation()
        Dim cmdi As CMDI = NewCMDI()
        ' With FromWebView set, results come back in the xml argument; the next test leaves it
        ' unset and reads them from the file at XMLResultsPath.
        cmdi.FromWebView = True
        Dim xml As String = ""
        ' Event 4 is searched through its Number search-by column for the whole value A100; the
        ' call returns True and fills xml by reference.
        Assert.True(cmdi.ExecuteEnhancedDBI(4, "A100", xml, "Number", CMDI.MatchBy.WholeField))
        Dim ds As New DataSet
        ' ReadXml without a schema infers every column as text, so rows are compared as arrays of
        ' strings.
        ds.ReadXml(New StringReader(xml))
        ' The expected values are the outside row after event 4's column script and translation
        ' have run, in the query's column order.
        Assert.Equal({"A100", "ACME SUPPLY", "Active"}, ds.Tables(0).Rows(0).ItemArray)
        Assert.Equal(1, ds.Tables(0).Rows.Count)
        Assert.Contains("ACME SUPPLY", cmdi.AdoRecordset)
        ' The engine fills the query's @FindWhat @Matches @Key placeholders with the quoted key
        ' column, an equals sign with two spaces on each side, and the quoted key, then appends an
        ' ascending ORDER BY on that column.
        Assert.EndsWith("WHERE ""accounts"".""acct_no""  =  'A100' ORDER BY ""accounts"".""acct_no"" ASC", cmdi.DBSelect_SQLSelect)

        ' another key, searched by name from its start, and a key with no match
        Assert.True(cmdi.ExecuteEnhancedDBI(4, "Bolt", xml, "Name", CMDI.MatchBy.StartOfField))
        ds = New DataSet
        ds.ReadXml(New StringReader(xml))
        Assert.Equal({"B200", "BOLT WORKS", "On Hold"}, ds.Tables(0).Rows(0).ItemArray)
        Assert.True(cmdi.ExecuteEnhancedDBI(4, "Z999", xml, "Number", CMDI.MatchBy.WholeField))
        ' A key with no match still returns True; the result is only the empty root element.
        Assert.Equal("<EnhancedDBI />", xml)
    End Sub

    <Fact>
    Public Sub SelectActionWritesResultsFileOutsideWebView()
        Dim cmdi As CMDI = NewCMDI()
        Dim xml As String = ""
        ' AnyPartOfField finds both accounts whose name contains the search text; row order is not
        ' fixed, so the keys are sorted before comparing.
        Assert.True(cmdi.ExecuteEnhancedDBI(4, "Acme", xml, "Name", CMDI.MatchBy.AnyPartOfField))
        Dim ds As New DataSet
        ds.ReadXml(cmdi.XMLResultsPath)
        Assert.Equal({"A100", "A101"}, ds.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) r(0)).OrderBy(Function(v) v).ToArray())
    End Sub

    <Fact>
    Public Sub InsertUpdateAndScriptActionsWriteToOutsideDatabase()
        ' Seeds the MCMG2 address-book row that event 5's actions read by its ship-to number.
        Db.Mcmg2("INSERT INTO Address_Book_T (Ship_To_Number_VC, Ship_To_Name_VC, Ship_To_City_VC, Company_ID) VALUES ('Q-9001', 'Quarry Road Ltd', 'Dover', 1)")
        Dim cmdi As CMDI = NewCMDI()
        Dim xml As String = ""
        Assert.True(cmdi.ExecuteEnhancedDBI(5, "Q-9001", xml))
        ' On the first run the customer does not exist yet, so the insert succeeds and the row
        ' reaches the outside customers table.
        Assert.False(cmdi.DBInsertError)
        Assert.Equal({"Q-9001", "Quarry Road Ltd", "Dover"}, Db.Outside("SELECT cust_no, cust_name, city FROM customers WHERE cust_no = 'Q-9001'").Rows(0).ItemArray)
        ' The same call also runs the update action; its statement sets the name and keeps the key
        ' for the WHERE clause.
        Assert.Equal("UPDATE ""customers"" SET ""cust_name"" = 'Quarry Road Ltd' WHERE ""cust_no"" = 'Q-9001'", cmdi.DBUpdate_SQLUpdate)
        ' the script action runs on its own thread
        Dim waited As Integer = 0
        ' The file is written relative to the scratch folder; the loop tries up to 100 times, 100
        ' ms apart, about 10 seconds in all, before the read below fails.
        While Not File.Exists("edbi_export.txt") AndAlso waited < 100
            Threading.Thread.Sleep(100) : waited += 1
        End While
        Assert.Equal("exported", File.ReadAllText("edbi_export.txt"))

        ' a second run: the insert meets the existing row and is reported, the update writes the new name
        Db.Mcmg2("UPDATE Address_Book_T SET Ship_To_Name_VC = 'Quarry Road Group' WHERE Ship_To_Number_VC = 'Q-9001'")
        Assert.True(cmdi.ExecuteEnhancedDBI(5, "Q-9001", xml))
        ' Inserting the same key again fails and is reported through DBInsertError, with the row's
        ' new name in DBInsert_ExceptionXML, yet the call still returns True and the update still
        ' runs.
        Assert.True(cmdi.DBInsertError)
        Assert.Contains("Quarry Road Group", cmdi.DBInsert_ExceptionXML)
        Assert.Equal("Quarry Road Group", Db.Outside("SELECT cust_name FROM customers WHERE cust_no = 'Q-9001'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub SelectActionOnNumericColumns()
        Dim mapped As String = "INSERT INTO DI_Fields_Mapped_T (FM_ID, AA_ID, FM_From_Table_VC, FM_From_Field_VC, FM_From_Type_VC, FM_To_Table_VC, FM_To_Field_VC, FM_To_Type_VC, FM_Map_Type_IN) VALUES "
        ' Builds a profile from nothing: event 20, a Qty search-by entry pointing at the MCMG2
        ' column Part Qty, an active profile with one action of type 1, its query, an INTEGER key
        ' on parts.part_no and two mappings giving Part Number and Part Qty their outside columns.
        For Each sql As String In {
            "INSERT INTO DI_Events_T (Event_ID, Event_Prompt_Name_VC, Event_Prompt_Desc_VC) VALUES (20, 'Part Lookup', 'Looks up parts')",
            "INSERT INTO ODBC_MCM_Column_Names_T (Column_ID, Event_ID, MCM_Table_Name_VC, MCM_Column_Name_VC, MCM_Column_Type_VC, MCM_SearchBy_Name_VC) VALUES (900, 20, 'Parts', 'Part Qty', 'Integer', 'Qty')",
            "INSERT INTO DI_Profiles_T (Profile_ID, Profile_Name_VC, Profile_Desc_VC, Event_ID, Active_BT) VALUES (900, 'Part Lookup', 'Parts by number or quantity', 20, 1)",
            "INSERT INTO DI_Assigned_Actions_T (AA_ID, Action_ID, Connection_ID, Profile_ID) VALUES (900, 1, 1, 900)",
            "INSERT INTO DI_Query_T (AA_ID, SELECT_SQL_TX) VALUES (900, 'SELECT ""parts"".""part_no"", ""parts"".""qty"" FROM ""parts"" WHERE @FindWhat @Matches @Key')",
            "INSERT INTO DI_Primary_Key_T (AA_ID, PK_Table_Name_VC, PK_Column_Name_VC, PK_Column_Type_VC) VALUES (900, 'parts', 'part_no', 'INTEGER')",
            mapped & "(900, 900, 'Parts', 'Part Number', 'Integer', 'parts', 'part_no', 'INTEGER', 0)",
            mapped & "(901, 900, 'Parts', 'Part Qty', 'Integer', 'parts', 'qty', 'INTEGER', 0)"}
            Db.Mcmg2(sql)
        Next
        Dim cmdi As CMDI = NewCMDI()
        cmdi.FromWebView = True
        Dim xml As String = ""
        ' by the numeric key, with no search-by name; the query lists its columns with a space after each comma
        Assert.True(cmdi.ExecuteEnhancedDBI(20, "7", xml))
        Dim ds As New DataSet
        ds.ReadXml(New StringReader(xml))
        Assert.Equal({"7", "40"}, ds.Tables(0).Rows(0).ItemArray)
        ' by the numeric quantity, whole field
        Assert.True(cmdi.ExecuteEnhancedDBI(20, "12", xml, "Qty", CMDI.MatchBy.WholeField))
        ds = New DataSet
        ds.ReadXml(New StringReader(xml))
        Assert.Equal({"8", "12"}, ds.Tables(0).Rows(0).ItemArray)
    End Sub

    <Fact>
    Public Sub InsertAndUpdateActionsWithScriptTranslationEmptyNumberAndDate()
        Dim mapped As String = "INSERT INTO DI_Fields_Mapped_T (FM_ID, AA_ID, FM_From_Table_VC, FM_From_Field_VC, FM_From_Type_VC, FM_To_Table_VC, FM_To_Field_VC, FM_To_Type_VC) VALUES "
        Dim query As String = "INSERT INTO DI_Query_T (AA_ID, SELECT_SQL_TX) VALUES ({0}, 'SELECT ""Address_Book_T"".""Ship_To_Number_VC"", ""Address_Book_T"".""Ship_To_State_VC"", ""Address_Book_T"".""Company_ID"", ""Address_Book_T"".""Available_To_Name_VC"" FROM ""Address_Book_T"" WHERE @FindWhat @Matches @Key')"
        ' Profile 910 holds two actions over the same query: AA 910 (action 2) with four mappings
        ' into orders, and AA 911 (action 3) whose key also names orders.order_no as update key,
        ' with three mappings; FM 910 gets a lowercasing column script and FM 911 a translation of
        ' IL to MIDWEST.
        For Each sql As String In {
            "INSERT INTO DI_Events_T (Event_ID, Event_Prompt_Name_VC, Event_Prompt_Desc_VC) VALUES (21, 'Order Export', 'Writes orders out')",
            "INSERT INTO DI_Profiles_T (Profile_ID, Profile_Name_VC, Profile_Desc_VC, Event_ID, Active_BT) VALUES (910, 'Order Export', 'Orders out to the outside database', 21, 1)",
            "INSERT INTO DI_Assigned_Actions_T (AA_ID, Action_ID, Connection_ID, Profile_ID) VALUES (910, 2, 1, 910)",
            String.Format(query, 910),
            "INSERT INTO DI_Primary_Key_T (AA_ID, PK_Table_Name_VC, PK_Column_Name_VC, PK_Column_Type_VC) VALUES (910, 'Address_Book_T', 'Ship_To_Number_VC', 'VARCHAR')",
            mapped & "(910, 910, 'Address_Book_T', 'Ship_To_Number_VC', 'String', 'orders', 'order_no', 'VARCHAR')",
            mapped & "(911, 910, 'Address_Book_T', 'Ship_To_State_VC', 'String', 'orders', 'region', 'VARCHAR')",
            mapped & "(912, 910, 'Address_Book_T', 'Company_ID', 'Integer', 'orders', 'company_id', 'INTEGER')",
            mapped & "(913, 910, 'Address_Book_T', 'Available_To_Name_VC', 'String', 'orders', 'due', 'DATETIME')",
            "INSERT INTO DI_Column_Scripts_T (FM_ID, Script_ID, CS_Imports_TX, CS_Main_Method_TX, CS_Supporting_Methods_TX) VALUES (910, 1, '', 'Return value.ToString().ToLower()', '')",
            "INSERT INTO DI_Column_Translations_T (FM_ID, CT_MCM_Value_VC, CT_MCM_Display_Value_VC, CT_Server_Value_VC) VALUES (911, 'IL', 'Illinois', 'MIDWEST')",
            "INSERT INTO DI_Assigned_Actions_T (AA_ID, Action_ID, Connection_ID, Profile_ID) VALUES (911, 3, 1, 910)",
            String.Format(query, 911),
            "INSERT INTO DI_Primary_Key_T (AA_ID, PK_Table_Name_VC, PK_Column_Name_VC, PK_Column_Type_VC, UK_Table_Name_VC, UK_Column_Name_VC, UK_Column_Type_VC) VALUES (911, 'Address_Book_T', 'Ship_To_Number_VC', 'VARCHAR', 'orders', 'order_no', 'VARCHAR')",
            mapped & "(914, 911, 'Address_Book_T', 'Ship_To_Number_VC', 'String', 'orders', 'order_no', 'VARCHAR')",
            mapped & "(915, 911, 'Address_Book_T', 'Company_ID', 'Integer', 'orders', 'company_id', 'INTEGER')",
            mapped & "(916, 911, 'Address_Book_T', 'Available_To_Name_VC', 'String', 'orders', 'due', 'DATETIME')",
            "INSERT INTO Address_Book_T (Ship_To_Number_VC, Ship_To_State_VC, Available_To_Name_VC) VALUES ('ORD-1', 'IL', '2026-12-24')"}
            Db.Mcmg2(sql)
        Next
        Dim cmdi As CMDI = NewCMDI()
        Dim xml As String = ""
        ' the insert runs the number's column script and the state's translation; no company is NULL, the date is quoted
        Assert.True(cmdi.ExecuteEnhancedDBI(21, "ORD-1", xml))
        Assert.False(cmdi.DBInsertError)
        ' ord-1 comes from the column script and MIDWEST from the translation; the due column is
        ' cast to text so it compares as a string.
        Assert.Equal({"ord-1", "MIDWEST", DBNull.Value, "2026-12-24"}, Db.Outside("SELECT order_no, region, company_id, CAST(due AS VARCHAR(10)) FROM orders").Rows(0).ItemArray)
        ' Only the update's SQL text is checked: its mappings carry no column script, so the key
        ' stays ORD-1, and the key column is left out of SET and used in WHERE.
        Assert.Equal("UPDATE ""orders"" SET ""company_id"" = NULL, ""due"" = '2026-12-24' WHERE ""order_no"" = 'ORD-1'", cmdi.DBUpdate_SQLUpdate)
    End Sub

    <Fact>
    Public Sub EventChecksOnActiveAndInactiveEvents()
        Dim cmdi As CMDI = NewCMDI()
        Assert.True(cmdi.IsEventActive(4))
        ' A search-by name counts as mapped only when the event's profile maps it; Level is not
        ' mapped.
        Assert.True(cmdi.IsSearchByColumnMapped(4, "Number"))
        Assert.False(cmdi.IsSearchByColumnMapped(4, "Level"))
        ' event 3's profile maps its Number but is not active
        Assert.False(cmdi.IsEventActive(3))
        Assert.False(cmdi.IsSearchByColumnMapped(3, "Number"))
        Dim xml As String = "unchanged"
        ' An inactive event makes the call return False without touching xml, which keeps its
        ' sentinel value.
        Assert.False(cmdi.ExecuteEnhancedDBI(3, "C1001", xml, "Number"))
        Assert.Equal("unchanged", xml)
    End Sub
End Class
