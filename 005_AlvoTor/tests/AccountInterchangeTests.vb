Imports System.IO
Imports Xunit

''' <summary>
''' The account search through QuariTia's Enhanced DBI once G2_Global_Options_T turns it on: event
''' 4's profile (database/data/DI_Enhanced_DBI.sql) reads the outside database of QuariTia's fixture.
''' </summary>
Public Class AccountInterchangeTests
    Inherits EdbiScratch

    Public Sub New(ByVal db As DatabasesFixture)
        MyBase.New(db)
        ' the search reads its paging state from the session and keeps its count in the web cache; with
        ' an HttpContext, Mono reads configuration (as DataSet.ReadXml does) through the application path
        ' of a site at the test folder
        AppDomain.CurrentDomain.SetData(".appPath", AppDomain.CurrentDomain.BaseDirectory)
        AppDomain.CurrentDomain.SetData(".appVPath", "/")
        DatabaseTest.UseShipperSession()
    End Sub

    <Fact>
    Public Sub SearchesAccountsThroughTheInterchange()
        Db.Mcmg2("UPDATE G2_Global_Options_T SET Account_Db_Interchange_BT = 1")
        Dim data As New CData(IniPath)
        Dim ds = data.SearchAccounts("Acme", 1, 0, 1, False, "JSMITH", "", 0, 10)
        Assert.Equal({"A100", "A101"}, DatabaseTest.Column(ds, "Number"))
        Assert.Equal({"ACME SUPPLY", "ACME WEST"}, DatabaseTest.Column(ds, "Name"))
        Assert.Equal(2, data.GetAccountSearchResultsCount("Acme", 1, 0, 1, False, "JSMITH"))
        Assert.Equal({"A100"}, DatabaseTest.Column(data.SearchAccounts("A1", 0, 1, 1, False, "JSMITH", "Number DESC", 1, 1), "Number"))
        ' each search keeps its own count
        Assert.Equal({"A101"}, DatabaseTest.Column(data.SearchAccounts("A101", 0, 1, 1, False, "JSMITH", "", 0, 10), "Number"))
        Assert.Equal(2, data.GetAccountSearchResultsCount("Acme", 1, 0, 1, False, "JSMITH"))
        Assert.Null(data.SearchAccounts("Z9", 0, 1, 1, False, "JSMITH", "", 0, 10))

        ' with the user's account profile, only its accounts; % and _ typed by the user match themselves
        Db.Outside("INSERT INTO accounts VALUES ('C_7', 'Cargo Seven', 'A'), ('CX7', 'Cargo X', 'A')")
        Db.Mcmg2("INSERT INTO Profile_Account_T (Profile_ID, Acct_Number_VC, Acct_Name_VC) VALUES (1, 'A101', 'Acme West'), (1, 'C_7', 'Cargo Seven'), (1, 'CX7', 'Cargo X')")
        Assert.Equal({"A101"}, DatabaseTest.Column(data.SearchAccounts("A1", 0, 1, 1, True, "JSMITH", "", 0, 10), "Number"))
        Assert.Equal({"C_7"}, DatabaseTest.Column(data.SearchAccounts("C_", 0, 0, 1, True, "JSMITH", "", 0, 10), "Number"))
        Assert.Null(data.SearchAccounts("B2", 0, 1, 1, True, "JSMITH", "", 0, 10))
    End Sub
End Class
