Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Xunit

''' <summary>
''' xUnit gives each derived class one SqlServerFixture, shared by that class's tests through Db.
''' The shared helpers serve the session-reading code and the search results.
''' </summary>
Public MustInherit Class DatabaseTest
    Implements IClassFixture(Of SqlServerFixture)

    Protected ReadOnly Db As SqlServerFixture

    Protected Sub New(ByVal db As SqlServerFixture)
        Me.Db = db
    End Sub

    ''' <summary>A request with the session Login sets, for the code that reads the shipper from it.</summary>
    Friend Shared Sub UseShipperSession()
        ' A request for Default.aspx with an empty query and a response that discards its output
        ' is enough for code that reads only the current context's Session.
        Dim context As New Web.HttpContext(New Web.HttpRequest("", "http://127.0.0.1/Default.aspx", ""), New Web.HttpResponse(TextWriter.Null))
        ' The session container gets id s1, a timeout of 20 and a new session. It uses cookies,
        ' runs in process and is not read-only.
        Web.SessionState.SessionStateUtility.AddHttpSessionStateToContext(context, New Web.SessionState.HttpSessionStateContainer("s1",
            New Web.SessionState.SessionStateItemCollection(), New Web.HttpStaticObjectsCollection(), 20, True, Web.HttpCookieMode.UseCookies, Web.SessionState.SessionStateMode.InProc, False))
        ' The shipper id is stored as the string "0".
        context.Session("ShipperId") = "0"
        ' The context stays current until it is replaced. CarrierDatabaseTests sets it back to
        ' Nothing before its XML read.
        Web.HttpContext.Current = context
    End Sub

    ''' <summary>A column of a search's first table, as text.</summary>
    Friend Shared Function Column(ByVal ds As DataSet, ByVal name As String) As String()
        ' Values come in the order the search returned them. CStr on a DBNull cell throws.
        Return ds.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CStr(r(name))).ToArray()
    End Function
End Class

Public Class SecurityDatabaseTests
    Inherits DatabaseTest

    Public Sub New(ByVal db As SqlServerFixture)
        MyBase.New(db)
    End Sub

    <Fact>
    Public Sub LogsInKnownUsersAndCreatesNewOnes()
        Dim sec As New CSecurity(Db.IniFile)
        Dim acct As Boolean, car As Boolean
        ' JSMITH gets both ByRef flags set and ADMIN gets both cleared. The flags are combined
        ' with And/Or so that one assertion covers both.
        Assert.True(sec.LogIn("JSMITH", "SHIP", acct, car, False))
        Assert.True(acct And car)
        Assert.True(sec.LogIn("ADMIN", "ADMIN", acct, car, False))
        Assert.False(acct Or car)
        Assert.False(sec.LogIn("JSMITH", "wrong", acct, car, False))
        ' auto mode creates a user it does not know, but not one whose password is wrong
        Assert.False(sec.LogIn("JSMITH", "wrong", acct, car, True))
        Assert.True(sec.LogIn("NEWBIE", "pw1", acct, car, True))
        Assert.True(sec.LogIn("NEWBIE", "pw1", acct, car, False))
        ' The new user's password is checked exactly as Security_T stores it.
        Assert.Equal("11512252", Db.Scalar("SELECT User_Password_BN FROM Security_T WHERE User_Name_VC = 'NEWBIE'"))
    End Sub

    <Fact>
    Public Sub WebViewLicenceRefusesWithoutItsRow()
        Dim sec As New CSecurity(Db.IniFile)
        Dim message As String = ""
        ' The fixture's database has no WebView licence row, so the check fails with that exact
        ' message.
        Assert.False(sec.CheckForWebView(message))
        Assert.Equal("EMS WebView has NOT been enabled on this EMS System", message)
        ' The shipper list minus one is 0, so exactly one item comes back.
        Assert.Equal(0, sec.GetExtraShippers().Cast(Of Object).Count() - 1)
        message = ""
        ' message is reset first because the calls fill it ByRef. IsThereUFDData loads UFD, whose
        ' company ZIP is then checked.
        Assert.True(sec.IsThereUFDData(message))
        Assert.Equal("43215", sec.UFD.CompanyZIPCode)
        Assert.True(sec.G2UspsElectronicReturnReceipt)
    End Sub

    <Fact>
    Public Sub CountsTodaysTransactionsAgainstTheDailyLimit()
        Dim sec As New CSecurity(Db.IniFile)
        ' The table is emptied first, so the count holds only this test's rows.
        Db.Table("DELETE FROM RTS_Transaction_Main_T")
        For i = 1 To 46
            Db.Table("INSERT INTO RTS_Transaction_Main_T (System_Date_Time_DT) VALUES (GETDATE())")
        Next
        ' One row dated yesterday at noon must not count toward today's 46.
        Db.Table("INSERT INTO RTS_Transaction_Main_T (System_Date_Time_DT) VALUES ('" & Date.Today.AddDays(-1).ToString("yyyy-MM-dd") & " 12:00:00.000')")
        Dim message As String = ""
        Assert.True(sec.CheckNumberOfTransPerDay(message, 50))
        ' With a limit of 50 and 46 rows today, 46 is over 90% of 50 (45). The call still returns
        ' True but warns that 50 - 46 = 4 items remain.
        Assert.Equal("The EMS WebView has exceeded 90% of its licensed daily capacity. You may record [4] more items today.", message)
        message = ""
        ' With a limit of 100, 46 is under 90, so the call passes with an empty message.
        Assert.True(sec.CheckNumberOfTransPerDay(message, 100))
        Assert.Equal("", message)
        ' A limit of 0 refuses outright.
        Assert.False(sec.CheckNumberOfTransPerDay(message, 0))
    End Sub
End Class

Public Class AddressBookDatabaseTests
    Inherits DatabaseTest

    Public Sub New(ByVal db As SqlServerFixture)
        MyBase.New(db)
    End Sub

    <Fact>
    Public Sub FindsRecordWithAttentionsAndEmails()
        Dim book As New CAddressBook(Db.IniFile)
        ' A lower-case c1002 finds record C1002, so the number match ignores case.
        Assert.True(book.FindAddressBookRecord("c1002"))
        Assert.Equal({"Beacon Hardware", "Beverly Hills", "90210", "Front Desk"}, {book.ShipTo_Name, book.ShipTo_City, book.ShipTo_ZipCode, book.ShipTo_AttentionName})
        Assert.True(book.ShipTo_ResidentialFlag And book.Misc_AttentionEmailFlag)
        ' Each AttnDetail entry is a String() whose first field is the attention name, read back
        ' upper-cased.
        Assert.Equal("FRONT DESK", DirectCast(book.AttnDetail(0), String())(0))
        Assert.False(book.FindAddressBookRecord("NOPE"))
        Dim city As String = "", state As String = ""
        ' A ZIP+4 resolves through its first five digits, and 00000 finds no city.
        Assert.True(book.ProcessCityStateLookup("62701-1234", city, state))
        Assert.Equal({"SPRINGFIELD", "IL"}, {city, state})
        Assert.False(book.ProcessCityStateLookup("00000", city, state))
        ' C1001 is already in the fixture data, so it is not unique.
        Assert.False(book.IsShipToNumberUnique("C1001"))
        Assert.True(book.IsShipToNumberUnique("C9999"))
    End Sub

    <Fact>
    Public Sub SavesNewAndExistingRecordsThenDeletes()
        Dim book As New CAddressBook(Db.IniFile)
        book.ShipTo_Number = "C3003"
        book.ShipTo_Name = "Cobalt Tools"
        book.ShipTo_Address1 = "1 Forge Ln"
        book.ShipTo_City = "Columbus"
        book.ShipTo_State = "OH"
        book.ShipTo_ZipCode = "43215"
        book.ShipTo_Country = "US"
        ' AttnDetail rows are four strings. AttnEmail maps an attention's index (0, the first row)
        ' to an ArrayList of email pairs. GlobalEmail rows are three strings.
        book.AttnDetail.Add(New String() {"Ann Lee", "6145550111", "7", ""})
        book.AttnDetail.Add(New String() {"Bo Park", "", "", ""})
        book.AttnEmail.Add(0, New ArrayList From {New String() {"ann@cobalt.example", "1"}})
        book.GlobalEmail.Add(New String() {"Billing", "bill@cobalt.example", "2"})
        Dim msg As String = ""
        Assert.True(book.SaveAddressBookRecord(msg), msg)
        ' Saving a new record fills ShipTo_ID.
        Dim id = book.ShipTo_ID

        Dim found As New CAddressBook(Db.IniFile)
        Assert.True(found.FindAddressBookRecord(CInt(id)))
        Assert.Equal(2, found.AttnDetail.Count)
        Assert.Equal({"Ann Lee", "6145550111", "7", ""}, found.AttnDetail(0))
        Assert.Equal({"ann@cobalt.example", "1"}, DirectCast(found.AttnEmail(0), ArrayList)(0))
        Assert.Equal({"Billing", "bill@cobalt.example", "2"}, found.GlobalEmail(0))

        ' saving the found record again updates it in place and replaces its relations
        found.ShipTo_Name = "Cobalt Tools Inc"
        found.AttnDetail.RemoveAt(1)
        Assert.True(found.SaveAddressBookRecord(msg), msg)
        ' The id is unchanged, so the second save updated the record in place instead of inserting
        ' a new one.
        Assert.Equal(id, found.ShipTo_ID)
        ' COUNT(*) comes back from Scalar as a Long, hence 1L. Only one attention row remains
        ' after RemoveAt(1).
        Assert.Equal(1L, Db.Scalar("SELECT COUNT(*) FROM Address_Book_Attention_T WHERE Ship_To_ID = " & id))
        ' The saved name is stored upper-cased.
        Assert.Equal("COBALT TOOLS INC", Db.Scalar("SELECT Ship_To_Name_VC FROM Address_Book_T WHERE Ship_To_ID = " & id))

        found.ShipTo_Name = ""
        ' An empty name fails validation with that message.
        Assert.False(found.SaveAddressBookRecord(msg))
        Assert.Equal("Ship To Name is required", msg)

        Assert.True(found.DeleteAddressBook(CInt(id), msg))
        ' Deleting the record also removes its attention email rows.
        Assert.Equal(0L, Db.Scalar("SELECT COUNT(*) FROM Address_Book_Attn_Email_T WHERE Ship_To_ID = " & id))
        ' A second delete of the same id fails because the record is gone.
        Assert.False(found.DeleteAddressBook(CInt(id), msg))
        Assert.Equal("Address Book record not found", msg)
    End Sub
End Class

Public Class TransactionDatabaseTests
    Inherits DatabaseTest

    Public Sub New(ByVal db As SqlServerFixture)
        MyBase.New(db)
    End Sub

    ''' <summary>
    ''' Builds an unsaved request. Callers add what they need, such as the pending flag or the XML
    ''' directory, before recording it.
    ''' </summary>
    Private Function Request(ByVal name As String) As CTransaction
        Dim t As New CTransaction(Db.IniFile)
        t.Main_CarrierID = 2051
        t.Main_CompanyID = 0
        t.Main_SystemDateTime = Now
        t.Main_Ounces = 24
        t.Main_TotalCharge = 8.5D
        t.ShipTo_Name = name
        t.ShipTo_City = "Springfield"
        t.Strings_MachineOperator = "JSMITH"
        t.Account_Number1 = "1000"
        t.TransactionNotes = "fragile"
        Return t
    End Function

    <Fact>
    Public Sub RecordsRequestWritesXmlAndFindsItBack()
        ' The directory string ends with "/" because the expected XML file path below is formed by
        ' plain concatenation.
        Dim xmlDir = Path.Combine(Path.GetTempPath(), "rts" & Guid.NewGuid().ToString("N")) & "/"
        Directory.CreateDirectory(xmlDir)
        Try
            Dim t = Request("Acme Supply")
            t.Flags_Pending = True
            t.XMLTransactionDirectory = xmlDir
            Dim message As String = ""
            Assert.True(t.RecordRTSTransaction(message), message)
            ' The XML file is named operator_RTS plus the id, for example JSMITH_RTS42.xml for id
            ' 42.
            Dim xml = File.ReadAllText(xmlDir & "JSMITH_RTS" & t.Main_ID & ".xml")
            Assert.Contains("<RTS ID=""" & t.Main_ID & """>", xml)
            ' The 8.5D charge is written as 8.5.
            Assert.Contains("<EstChrg>8.5</EstChrg>", xml)

            Dim found As New CTransaction(Db.IniFile)
            Assert.True(found.FindRTSTransaction(CInt(t.Main_ID)))
            ' Carrier, class, ship-from company and ZIP come back with the request although
            ' Request set only carrier id 2051.
            Assert.Equal({"Acme Supply", "USPS", "Priority Mail", "1000", "fragile", "Northwind Traders", "43215"},
                         {found.ShipTo_Name, found.CarrierName, found.ClassName, found.Account_Number1, found.TransactionNotes, found.ShipFromCompanyName, found.ShipFromZIPCode})
            Assert.False(found.FindRTSTransaction(999999))
        Finally
            Directory.Delete(xmlDir, True)
        End Try

        ' A shipped row is inserted directly into Transaction_Main_T, not the RTS table, with
        ' Trans_ID 500 and carrier 0.
        Db.Table("INSERT INTO Transaction_Main_T (Trans_ID, System_Date_Time_DT, Carrier_ID, Ship_To_Name_VC, Ship_To_Attention_Name_VC, Ship_To_Address_1_VC, Ship_To_Address_2_VC, Ship_To_Address_3_VC, Ship_To_City_VC, Ship_To_State_VC, Ship_To_Zip_Code_VC, Ship_To_Country_VC, Ounces_FL, Total_Charges_MN, Tracking_Number_VC, Package_Number_VC, RTS_ID_VC, RTS_Create_Date_VC) " &
                 "VALUES (500, GETDATE(), 0, 'Beacon Hardware', '', '9 Elm Rd', '', '', 'Beverly Hills', 'CA', '90210', 'US', 16, 12.25, '1Z999', 'P1', 'RTS7', '01/02/2024')")
        Dim shipped As New CTransaction(Db.IniFile)
        Assert.True(shipped.FindTransaction(500))
        ' FindTransaction reads the shipped row's tracking number and RTS id, and carrier 0 comes
        ' back as class Ground.
        Assert.Equal({"1Z999", "RTS7", "Ground"}, {shipped.Strings_TrackingNumber, shipped.Strings_RTSId, shipped.ClassName})
    End Sub

    <Fact>
    Public Sub StoresRequestAndAddressInOneTransactionOrNeither()
        ' The count is taken before the loop, so only the net change is checked.
        Dim before = Db.Scalar("SELECT COUNT(*) FROM RTS_Transaction_Main_T")
        ' The first pass rolls back and the second commits, each through its own CData.
        For Each commit In {False, True}
            Dim data As New CData(Db.IniFile)
            Dim book As New CAddressBook(Db.IniFile)
            book.ShipTo_Number = If(commit, "T-KEPT", "T-DROPPED")
            book.ShipTo_Name = "Dock " & commit
            book.UPSMisc_AddrssValidationDate = "01/02/2024"
            ' Both writes go through the same CData after BeginTransaction, with True as their
            ' last argument. The commit or rollback then keeps both or neither.
            data.BeginTransaction()
            Assert.True(data.InsertRTSTransaction(Request(book.ShipTo_Name), True))
            Assert.True(data.UpdateAddressBook(book, book.AttnDetail, book.AttnEmail, book.GlobalEmail, True))
            If commit Then data.CommitTransaction() Else data.RollBackTransaction()
        Next
        ' Only the committed pass adds a request: one more than before.
        Assert.Equal(CLng(before) + 1, Db.Scalar("SELECT COUNT(*) FROM RTS_Transaction_Main_T"))
        ' Only T-KEPT survives among the T- numbers.
        Assert.Equal(1L, Db.Scalar("SELECT COUNT(*) FROM Address_Book_T WHERE Ship_To_Number_VC LIKE 'T-%'"))
        Assert.Equal(1L, Db.Scalar("SELECT COUNT(*) FROM vwRTSTransactions WHERE Ship_To_Name_VC = 'Dock True'"))
        ' The address validation date was written in the same transaction, to Address_Book_Misc_T.
        Assert.Equal("01/02/2024", Db.Scalar("SELECT m.UPSAddrValidDate_VC FROM Address_Book_Misc_T m JOIN Address_Book_T a ON a.Ship_To_ID = m.Ship_To_ID WHERE a.Ship_To_Number_VC = 'T-KEPT'"))
    End Sub
End Class

Public Class SearchDatabaseTests
    Inherits DatabaseTest

    Public Sub New(ByVal db As SqlServerFixture)
        MyBase.New(db)
        ' the searches read their paging state from the session
        UseShipperSession()
    End Sub

    <Fact>
    Public Sub SearchesAccountsWithPagingAndCounts()
        Dim data As New CData(Db.IniFile)
        ' The lower-case search text matches account names regardless of case.
        Assert.Equal({"Sales", "Sales East"}, Column(data.SearchAccounts("sal", 1, 1, 1, False, "JSMITH", "", 0, 10), "Acct_Name_VC"))
        Assert.Equal(4, data.GetAccountSearchResultsCount("0", 0, 0, 1, False, "JSMITH"))
        ' The last two arguments act as rows skipped and rows taken. Of the four matches in
        ' descending number order, skipping 1 and taking 2 returns the second and third.
        Assert.Equal({"2000", "1010"}, Column(data.SearchAccounts("0", 0, 0, 1, False, "JSMITH", "Acct_Number_VC DESC", 1, 2), "Acct_Number_VC"))
        ' only the accounts of the user's profile
        Assert.Equal(2, data.GetAccountSearchResultsCount("0", 0, 0, 1, True, "JSMITH"))
        Assert.Equal({"1010"}, Column(data.SearchAccounts("1010", 0, 2, 1, True, "JSMITH", "", 0, 10), "Acct_Number_VC"))
    End Sub

    <Fact>
    Public Sub SearchesAddressBookWithPagingAndCounts()
        Dim data As New CData(Db.IniFile)
        Assert.Equal({"C1001", "C1002"}, Column(data.SearchAddressBook("C", 0, 1, "JSMITH", "", 0, 10), "Ship_To_Number_VC"))
        ' Skipping 1 row drops C1001 and leaves C1002.
        Assert.Equal({"C1002"}, Column(data.SearchAddressBook("C", 0, 1, "JSMITH", "", 1, 10), "Ship_To_Number_VC"))
        ' The lower-case text matches the name regardless of case.
        Assert.Equal({"Beacon Hardware"}, Column(data.SearchAddressBook("beacon", 1, 0, "JSMITH", "Ship_To_Name_VC", 0, 10), "Ship_To_Name_VC"))
        Assert.Equal(2, data.GetAddressSearchResultsCount("C100", 0, 1, "JSMITH"))
    End Sub

    <Fact>
    Public Sub SearchesPendingAndShippedTransactions()
        ' The three RTS rows dated today are JSMITH's pending and non-pending rows and ADMIN's
        ' pending row.
        Db.Table("INSERT INTO RTS_Transaction_Main_T (System_Date_Time_DT, Carrier_ID, Ship_To_Name_VC, Machine_Operator_VC, Pending_BT) VALUES (GETDATE(), 1, 'Mine', 'JSMITH', 1)")
        Db.Table("INSERT INTO RTS_Transaction_Main_T (System_Date_Time_DT, Carrier_ID, Ship_To_Name_VC, Machine_Operator_VC, Pending_BT) VALUES (GETDATE(), 1, 'Theirs', 'ADMIN', 1)")
        Db.Table("INSERT INTO RTS_Transaction_Main_T (System_Date_Time_DT, Carrier_ID, Ship_To_Name_VC, Machine_Operator_VC, Pending_BT) VALUES (GETDATE(), 1, 'Page', 'JSMITH', 0)")
        ' The single shipped row, by JSMITH, is dated in 2020.
        Db.Table("INSERT INTO Transaction_Main_T (System_Date_Time_DT, Carrier_ID, Ship_To_Name_VC, Machine_Operator_VC) VALUES ('2020-03-04 10:00:00.000', 2, 'Old', 'JSMITH')")
        Dim data As New CData(Db.IniFile)
        Dim today = Date.Today
        ' With the third argument False, only JSMITH's rows come back, with or without the pending
        ' flag.
        Assert.Equal({"Page", "Mine"}, Column(data.SearchTransactions(0, "JSMITH", False, today, today, "", 0, 10), "Ship_To_Name_VC"))
        ' With True, every operator's rows come back, sorted by name.
        Assert.Equal({"Mine", "Page", "Theirs"}, Column(data.SearchTransactions(0, "JSMITH", True, today, today, "Ship_To_Name_VC", 0, 10), "Ship_To_Name_VC"))
        ' ADMIN with True counts all three of today's rows.
        Assert.Equal(3, data.GetPendingTransactionsSearchResultsCounts("ADMIN", True, today, today))
        ' A range after today finds nothing.
        Assert.Equal(0, data.GetPendingTransactionsSearchResultsCounts("JSMITH", False, today.AddDays(1), today.AddDays(2)))
        ' A first argument of 1 searches shipped transactions. The 10:00 row falls inside a range
        ' ending on 3/4/2020, so the end date covers that whole day.
        Assert.Equal({"Old"}, Column(data.SearchTransactions(1, "JSMITH", False, #3/1/2020#, #3/4/2020#, "", 0, 10), "Ship_To_Name_VC"))
        ' With from and to on the same day, the 10:00 row is still counted.
        Assert.Equal(1, data.GetShippedTransactionsSearchResultsCounts("JSMITH", False, #3/4/2020#, #3/4/2020#))
    End Sub
End Class

Public Class CarrierDatabaseTests
    Inherits DatabaseTest

    Public Sub New(ByVal db As SqlServerFixture)
        MyBase.New(db)
        ' the class filters read the shipper from the session that Login sets
        UseShipperSession()
    End Sub

    ''' <summary>
    ''' Reads the reader to its end and collects one column as text, in the order returned.
    ''' </summary>
    Private Shared Function Rows(ByVal reader As IDataReader, ByVal column As String) As String()
        Dim list As New List(Of String)
        While reader.Read()
            list.Add(CStr(reader(column)))
        End While
        Return list.ToArray()
    End Function

    <Fact>
    Public Sub ListsCarriersAndClassesForAllOrTheUsersProfile()
        Dim car As New CCarrier(Db.IniFile)
        ' Without a profile, all three carriers are offered for the US. JSMITH's profile leaves
        ' out USPS.
        Assert.Equal({"USPS", "UPS", "FedEx"}, Rows(car.GetAvailableCarriers(False, "", "US"), "Carrier_Name_VC"))
        Assert.Equal({"UPS", "FedEx"}, Rows(car.GetAvailableCarriers(True, "JSMITH", "US"), "Carrier_Name_VC"))
        ' to Canada only international classes count, and the user's profile holds domestic ones
        Assert.Equal({"USPS", "UPS", "FedEx"}, Rows(car.GetAvailableCarriers(False, "", "CA"), "Carrier_Name_VC"))
        ' For Canada, JSMITH's profile offers no carrier at all, so the result is an empty array.
        Assert.Equal(New String() {}, Rows(car.GetAvailableCarriers(True, "JSMITH", "CA"), "Carrier_Name_VC"))

        ' The XML lists two UPS classes out of display order and one USPS class.
        Dim xml = Path.GetTempFileName()
        File.WriteAllText(xml, "<Classes><Class><Carrier_ID>11</Carrier_ID><Carrier_Name_VC>UPS</Carrier_Name_VC><DisplayOrder>2</DisplayOrder></Class>" &
                               "<Class><Carrier_ID>0</Carrier_ID><Carrier_Name_VC>UPS</Carrier_Name_VC><DisplayOrder>1</DisplayOrder></Class>" &
                               "<Class><Carrier_ID>2003</Carrier_ID><Carrier_Name_VC>USPS</Carrier_Name_VC><DisplayOrder>1</DisplayOrder></Class></Classes>")
        ' outside a web host Mono's ReadXml trips over a bare HttpContext; the UPS filter needs no session
        Web.HttpContext.Current = Nothing
        Try
            Dim classes = car.GetClassesOfService(xml, "UPS", "US", False, "")
            ' Tables(1) holds only the UPS classes, ordered by DisplayOrder: class 0 (order 1)
            ' comes before class 11 (order 2), and USPS 2003 is left out.
            Assert.Equal({"0", "11"}, classes.Tables(1).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Carrier_ID"))).ToArray())
            ' Rows of Tables(2) are sorted by Carrier_ID, so db(0) is class 0.
            Dim db = classes.Tables(2).Rows.Cast(Of DataRow).OrderBy(Function(r) CInt(r("Carrier_ID"))).ToArray()
            ' Class 0's row holds its id as text, its class name Ground, UPS, and the numeric
            ' values shown.
            Assert.Equal({CObj("0"), "Ground", 2, "UPS", 5.5, 2400.0}, db(0).ItemArray)
            ' A relation named Carrier links that row to exactly one child row.
            Assert.Equal(1, db(0).GetChildRows("Carrier").Length)
            ' With JSMITH's profile, only class 0 remains among the UPS classes.
            Assert.Equal({"0"}, car.GetClassesOfService(xml, "UPS", "US", True, "JSMITH").Tables(2).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Carrier_ID"))).ToArray())
        Finally
            ' The temp file is deleted in Finally, even when an assertion fails.
            File.Delete(xml)
        End Try
    End Sub
End Class
