Imports System.Drawing
Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>RTSForm.aspx: the printable form of a stored request, shown through the Inquiry reprint of Default.aspx.</summary>
Public Class RTSFormTests
    Implements IClassFixture(Of SiteFixture)

    Private ReadOnly _site As SiteFixture

    Public Sub New(ByVal site As SiteFixture)
        _site = site
    End Sub

    ' Stores a pending request through AlvoTor as the Request To Ship page does when it submits
    Private Function StoreRequest(ByVal user As String, ByVal shipTo As String) As Integer
        ' The request is written straight into the site's database, through the same MCMG2.INI
        ' that SiteFixture wrote into the site copy, without going through any page.
        Dim t As New AlvoTor.CTransaction(Path.Combine(_site.Site, "App_Data", "Connection", "MCMG2.INI"))
        t.Main_CarrierID = 1
        t.Main_CompanyID = 0
        t.Main_SystemDateTime = Now
        t.Main_ManifestDateTime = Today
        t.Main_Ounces = 24
        t.Flags_Pending = True
        t.ShipTo_Name = shipTo
        t.ShipTo_Address1 = "12 Harbor Way"
        t.ShipTo_City = "Springfield"
        t.ShipTo_State = "IL"
        t.ShipTo_ZipCode = "62701"
        t.ShipTo_Country = "US"
        t.Strings_MachineOperator = user
        t.Account_Number1 = "1000"
        t.Account_Name1 = "Sales"
        t.TransactionNotes = "Fragile, this side up"
        Dim message As String = ""
        ' If recording fails, the message filled in by RecordRTSTransaction becomes the
        ' assertion's failure text.
        Assert.True(t.RecordRTSTransaction(message), message)
        ' Main_ID is set by the recording call. The tests build the expected barcode text from it
        ' as "RTS" & id; for example, id 42 gives RTS42.
        Return CInt(t.Main_ID)
    End Function

    ' Finds the request on the Inquiry tab (one match is selected at once) and reprints its form
    Private Function Reprint(ByVal b As Browser) As String
        ' The GET loads the page into b.Page first, so the following Post has the page's own
        ' fields to send back.
        b.Get("Default.aspx")
        b.Post("Default.aspx", "txtInquiryFromDate", Today.ToString("MM/dd/yyyy"), "txtInquiryToDate", Today.ToString("MM/dd/yyyy"), "btnInquirySearch", "Search")
        ' These posted values are what a browser's script would fill in. The reprint answers with
        ' a script that opens the form window, not with the form itself.
        b.Post("Default.aspx", "hdnWidth", "1024", "hdnHeight", "768", "btnInquiryReprint", "Reprint")
        Assert.Contains("window.open('RTSForm.aspx?inquiry=true'", b.Page)
        ' The form is then fetched in the same session, as the window opened by the script would
        ' fetch it.
        Return b.Get("RTSForm.aspx?inquiry=true")
    End Function

    <Fact>
    Public Sub ReprintShowsTheRequestWithItsBarcode()
        Dim b As New Browser(_site.Url)
        Assert.True(b.LogInAs("JSMITH", "ship"), b.Page)
        Dim id As Integer = StoreRequest("JSMITH", "Acme Supply")
        Dim form As String = Reprint(b)
        ' Besides the ship-to fields, the form must show the account as "number - name", the
        ' notes, the operator and the ship-from company.
        For Each text As String In {"RTS" & id, "Acme Supply", "12 Harbor Way", "Springfield", "62701", "1000 - Sales", "Fragile, this side up", "JSMITH", "Northwind Traders"}
            Assert.Contains(text, form)
        Next
        ' The barcode image URL is taken from the form's img src and HTML-decoded, so an &amp; in
        ' its query string becomes & before it is requested.
        Dim img As New Bitmap(New MemoryStream(b.Bytes(WebUtility.HtmlDecode(Regex.Match(form, "src=""(ImageGenerator\.aspx[^""]+)""").Groups(1).Value))))
        Dim reader As New ZXing.BarcodeReader()
        Assert.Equal("RTS" & id, reader.Decode(img).Text)
    End Sub

    <Fact>
    Public Sub FormFollowsTheSectionsConfiguredByAdmin()
        Dim b As New Browser(_site.Url)
        Assert.True(b.LogInAs("ADMIN", "admin"), b.Page)
        b.Get("Config.aspx")
        ' Setting rblDisplayAcct2 and rblDisplayAcct3 to 0 hides those account sections. The two
        ' renames change the labels that the form prints for account 1 and for the notes.
        b.Post("Config.aspx", "txtAcct1Rename", "Cost Center", "rblDisplayAcct2", "0", "rblDisplayAcct3", "0", "txtNotesRename", "Instructions", "btnSaveConfig", "Save")
        StoreRequest("ADMIN", "Beacon Hardware")
        Dim form As String = Reprint(b)
        Assert.Contains(">Cost Center:</span> <span id=""lblAccount1"">1000 - Sales<", form)
        Assert.Contains(">Instructions:</span>", form)
        ' The hidden panels are not rendered at all, so even their ids are missing from the HTML.
        Assert.DoesNotContain("pnlAcct2", form)
        Assert.DoesNotContain("pnlAcct3", form)
    End Sub
End Class
