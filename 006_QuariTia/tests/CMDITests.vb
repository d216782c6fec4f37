Imports System.IO
Imports Xunit

''' <summary>CMDI runs the seeded profiles (database/data/DI_Enhanced_DBI.sql) against the outside database.</summary>
Public Class CMDITests
    Inherits EdbiScratch

    Public Sub New(ByVal db As DatabasesFixture)
        MyBase.New(db)
    End Sub

    <Fact>
    Public Sub SelectActionReturnsAccountsWithColumnScriptAndTranslation()
        Dim cmdi As CMDI = NewCMDI()
        cmdi.FromWebView = True
        Dim xml As String = ""
        Assert.True(cmdi.ExecuteEnhancedDBI(4, "A100", xml, "Number", CMDI.MatchBy.WholeField))
        Dim ds As New DataSet
        ds.ReadXml(New StringReader(xml))
        Assert.Equal({"A100", "ACME SUPPLY", "Active"}, ds.Tables(0).Rows(0).ItemArray)
        Assert.Equal(1, ds.Tables(0).Rows.Count)
        Assert.Contains("ACME SUPPLY", cmdi.AdoRecordset)
        Assert.EndsWith("WHERE ""accounts"".""acct_no""  =  'A100' ORDER BY ""accounts"".""acct_no"" ASC", cmdi.DBSelect_SQLSelect)

        ' another key, searched by name from its start, and a key with no match
        Assert.True(cmdi.ExecuteEnhancedDBI(4, "Bolt", xml, "Name", CMDI.MatchBy.StartOfField))
        ds = New DataSet
        ds.ReadXml(New StringReader(xml))
        Assert.Equal({"B200", "BOLT WORKS", "On Hold"}, ds.Tables(0).Rows(0).ItemArray)
        Assert.True(cmdi.ExecuteEnhancedDBI(4, "Z999", xml, "Number", CMDI.MatchBy.WholeField))
        Assert.Equal("<EnhancedDBI />", xml)
    End Sub

    <Fact>
    Public Sub SelectActionWritesResultsFileOutsideWebView()
        Dim cmdi As CMDI = NewCMDI()
        Dim xml As String = ""
        Assert.True(cmdi.ExecuteEnhancedDBI(4, "Acme", xml, "Name", CMDI.MatchBy.AnyPartOfField))
        Dim ds As New DataSet
        ds.ReadXml(cmdi.XMLResultsPath)
        Assert.Equal({"A100", "A101"}, ds.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) r(0)).OrderBy(Function(v) v).ToArray())
    End Sub

    <Fact>
    Public Sub InsertUpdateAndScriptActionsWriteToOutsideDatabase()
        Db.Mcmg2("INSERT INTO Address_Book_T (Ship_To_Number_VC, Ship_To_Name_VC, Ship_To_City_VC, Company_ID) VALUES ('Q-9001', 'Quarry Road Ltd', 'Dover', 1)")
        Dim cmdi As CMDI = NewCMDI()
        Dim xml As String = ""
        Assert.True(cmdi.ExecuteEnhancedDBI(5, "Q-9001", xml))
        Assert.False(cmdi.DBInsertError)
        Assert.Equal({"Q-9001", "Quarry Road Ltd", "Dover"}, Db.Outside("SELECT cust_no, cust_name, city FROM customers WHERE cust_no = 'Q-9001'").Rows(0).ItemArray)
        Assert.Equal("UPDATE ""customers"" SET ""cust_name"" = 'Quarry Road Ltd' WHERE ""cust_no"" = 'Q-9001'", cmdi.DBUpdate_SQLUpdate)
        ' the script action runs on its own thread
        Dim waited As Integer = 0
        While Not File.Exists("edbi_export.txt") AndAlso waited < 100
            Threading.Thread.Sleep(100) : waited += 1
        End While
        Assert.Equal("exported", File.ReadAllText("edbi_export.txt"))

        ' a second run: the insert meets the existing row and is reported, the update writes the new name
        Db.Mcmg2("UPDATE Address_Book_T SET Ship_To_Name_VC = 'Quarry Road Group' WHERE Ship_To_Number_VC = 'Q-9001'")
        Assert.True(cmdi.ExecuteEnhancedDBI(5, "Q-9001", xml))
        Assert.True(cmdi.DBInsertError)
        Assert.Contains("Quarry Road Group", cmdi.DBInsert_ExceptionXML)
        Assert.Equal("Quarry Road Group", Db.Outside("SELECT cust_name FROM customers WHERE cust_no = 'Q-9001'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub EventChecksOnActiveAndInactiveEvents()
        Dim cmdi As CMDI = NewCMDI()
        Assert.True(cmdi.IsEventActive(4))
        Assert.True(cmdi.IsSearchByColumnMapped(4, "Number"))
        Assert.False(cmdi.IsSearchByColumnMapped(4, "Level"))
        ' event 3's profile maps its Number but is not active
        Assert.False(cmdi.IsEventActive(3))
        Assert.False(cmdi.IsSearchByColumnMapped(3, "Number"))
        Dim xml As String = "unchanged"
        Assert.False(cmdi.ExecuteEnhancedDBI(3, "C1001", xml, "Number"))
        Assert.Equal("unchanged", xml)
    End Sub
End Class
