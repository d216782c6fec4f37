Imports System.Data.SqlClient
Imports System.IO
Imports Xunit

''' <summary>CG2Transaction records shipments through the stored procedures.</summary>
Public Class CG2TransactionDatabaseTests
    Implements IClassFixture(Of SqlServerFixture)

    ''' <summary>
    ''' xUnit creates one SqlServerFixture for this class and passes it to every test, so the tests
    ''' share one database and its rows.
    ''' </summary>
    Private ReadOnly _db As SqlServerFixture

    Public Sub New(ByVal db As SqlServerFixture)
        _db = db
    End Sub

    Private Function Shipment(ByVal name As String, ByVal ounces As Decimal, ByVal tracking As String) As CG2Transaction
        Dim t As New CG2Transaction
        t.DataSource = "127.0.0.1," & _db.Port
        t.InitialCatalog = "MCMG2"
        t.UserID = "g2user"
        t.Password = "g2pass"
        t.Main_CarrierID = 2051
        t.Main_CompanyID = 1
        t.Main_MeterDateTime = Now
        t.Main_Ounces = ounces
        t.Main_TotalCharge = ounces / 4D
        t.ShipTo_Name = name
        t.ShipTo_City = "Springfield"
        t.Strings_TrackingNumber = tracking
        t.TransactionNotes = "note for " & name
        Return t
    End Function

    Private Function Count(ByVal view As String) As Integer
        Return _db.Table("SELECT COUNT(*) FROM " & view).Rows(0)(0)
    End Function

    <Fact>
    Public Sub RecordsShipmentsAndRequests()
        Dim first = Shipment("Acme Supply", 32D, "1Z001")
        Dim second = Shipment("Bolt Works", 10.5D, "1Z002")
        Assert.True(first.RecordG2Transaction())
        Assert.True(second.RecordG2Transaction())
        ' Different Main_IDs show that RecordG2Transaction fills Main_ID from the row it inserted.
        Assert.NotEqual(first.Main_ID, second.Main_ID)
        For Each t In {first, second}
            Dim row = _db.Table("SELECT Ship_To_Name_VC, Ounces_FL, Total_Charges_MN, Tracking_Number_VC, Carrier_Name_VC FROM vwTransactions WHERE Trans_ID = " & t.Main_ID).Rows(0)
            ' Ounces are compared as Double because the test converts Main_Ounces with CDbl for
            ' the float column. Carrier 2051 must come back by name from the view.
            Assert.Equal({CObj(t.ShipTo_Name), CDbl(t.Main_Ounces), t.Main_TotalCharge, t.Strings_TrackingNumber, "USPS"}, row.ItemArray)
        Next

        ' An empty tracking number is given. The request is then read back from the request view
        ' by the Main_ID the call filled.
        Dim request = Shipment("Crate Co", 48D, "")
        Assert.True(request.RecordG2RequestTransaction())
        Dim rts = _db.Table("SELECT Ship_To_Name_VC, Ounces_FL, Notes_VC, Class_VC FROM vwRTSTransactions WHERE Trans_ID = " & request.Main_ID).Rows(0)
        Assert.Equal({CObj("Crate Co"), 48.0, "note for Crate Co", "Priority Mail"}, rts.ItemArray)

        ' The PLD200 record is keyed by the Trans_ID that RecordG2RequestTransaction just
        ' assigned.
        request.Pld200_TransactionId = CInt(request.Main_ID)
        request.Pld200_ShipToNumber = "C1001"
        request.Pld200_PackageLength = 12
        Assert.True(request.RecordG2Pld200RequestTransaction())
        Dim pld = _db.Table("SELECT Ship_To_Number_VC, PackageLength_IN FROM RTS_PLD200_T WHERE Trans_ID = " & request.Main_ID).Rows(0)
        Assert.Equal({CObj("C1001"), 12}, pld.ItemArray)
    End Sub

    <Fact>
    Public Sub TransactionsCommitAndRollBack()
        ' The test takes a baseline and checks only the change, because the other test in this
        ' class also adds transactions to the shared database.
        Dim before = Count("vwTransactions")
        ' the object's own transaction, begun on a fresh object
        Dim own = Shipment("Kept Ltd", 5D, "1Z100")
        ' The commit makes the row visible to the fixture's separate connection, so the count
        ' rises by exactly one.
        own.BeginTransaction()
        own.RecordG2Transaction()
        own.CommitTransaction()
        Assert.Equal(before + 1, Count("vwTransactions"))

        ' a caller's transaction that is rolled back
        Using conn As New SqlConnection(_db.ConnectionString)
            conn.Open()
            Dim tx = conn.BeginTransaction()
            Dim shared1 = Shipment("Dropped Ltd", 6D, "1Z101")
            ' When the caller supplies both a connection and a transaction, both record calls join
            ' that transaction. Rolling it back therefore removes the transaction row and the
            ' request row alike.
            shared1.SqlConnection = conn
            shared1.SqlTransaction = tx
            shared1.RecordG2Transaction()
            shared1.RecordG2RequestTransaction()
            tx.Rollback()
        End Using
        Assert.Equal(before + 1, Count("vwTransactions"))
        Assert.Equal(0, Count("vwRTSTransactions WHERE Ship_To_Name_VC = 'Dropped Ltd'"))
    End Sub
End Class

''' <summary>CG2AddressBook.UpdateAddressBook through sp_Update_Address.</summary>
Public Class CG2AddressBookDatabaseTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly _db As SqlServerFixture

    Public Sub New(ByVal db As SqlServerFixture)
        _db = db
    End Sub

    <Fact>
    Public Sub AddsThenUpdatesShipTo()
        ' The first UpdateAddressBook inserts the ship-to and fills ShipTo_ID from the stored row.
        Dim book As New CG2AddressBook
        book.DataSource = "127.0.0.1," & _db.Port
        book.InitialCatalog = "MCMG2"
        book.UserID = "g2user"
        book.Password = "g2pass"
        book.ShipTo_Number = "C2002"
        book.ShipTo_Name = "Delta Parts"
        book.ShipTo_City = "Dayton"
        book.ShipTo_State = "OH"
        book.ShipTo_Country = "US"
        Assert.True(book.UpdateAddressBook())
        Dim id = book.ShipTo_ID
        Assert.True(id > 1)

        book.ShipTo_Name = "Delta Parts Inc"
        ' A second call with the same ShipTo_Number updates the row: the ID stays the same, only
        ' one row exists, and the name and city are stored in upper case.
        Assert.True(book.UpdateAddressBook())
        Assert.Equal(id, book.ShipTo_ID)
        Dim rows = _db.Table("SELECT Ship_To_Number_VC, Ship_To_Name_VC, Ship_To_City_VC FROM Address_Book_T WHERE Ship_To_Number_VC = 'C2002'").Rows
        Assert.Equal(1, rows.Count)
        Assert.Equal({CObj("C2002"), "DELTA PARTS INC", "DAYTON"}, rows(0).ItemArray)

        book.ShipTo_Name = ""
        ' An empty name is rejected with False, and the reason is put in Message.
        Assert.False(book.UpdateAddressBook())
        Assert.Equal("Ship To Name is required", book.Message)
    End Sub
End Class

''' <summary>CSQL reads MCMG2.INI and runs SQL text with a table hint and TOP.</summary>
Public Class CSQLDatabaseTests
    Inherits Scratch
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly _db As SqlServerFixture

    Public Sub New(ByVal db As SqlServerFixture)
        _db = db
    End Sub

    <Fact>
    Public Sub GetsDataSetAndTable()
        ' This writes the connection string that ReadG2INI parses, pointed at the fixture's port.
        Put("C:\MCMG2\MCMG2.INI", "Provider=SQLOLEDB;Persist Security Info=False;User ID=g2user;Password=g2pass;Initial Catalog=MCMG2;Data Source=127.0.0.1," & _db.Port)
        Dim sql As New CSQL
        sql.ReadG2INI()
        ' Single() also checks that TOP 1 returned exactly one row, namely the carrier with the
        ' highest Carrier_ID.
        Dim dt = sql.GetDataTable("SELECT TOP 1 Carrier_VC FROM Carrier_Data_T WITH(READPAST) ORDER BY Carrier_ID DESC")
        Assert.Equal("FedEx", dt.Rows.Cast(Of DataRow).Single()(0))
        ' The lower-case 'c1001' finds the stored row only because the database compares strings
        ' without regard to case.
        Dim ds = sql.GetDataSet("SELECT Ship_To_Name_VC FROM Address_Book_T WITH(NOLOCK) WHERE Ship_To_Number_VC = 'c1001'")
        Assert.Equal("Acme Supply", ds.Tables(0).Rows(0)(0))
    End Sub
End Class
