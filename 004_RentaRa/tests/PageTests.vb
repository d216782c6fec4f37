Imports System.Drawing
Imports System.IO
Imports Xunit

''' <summary>
''' xUnit builds one SiteFixture for this class and shares it across its tests. Each test still
''' opens its own Browser, so no cookies pass from one test to the next.
''' </summary>
Public Class PageTests
    Implements IClassFixture(Of SiteFixture)

    Private ReadOnly _site As SiteFixture

    Public Sub New(ByVal site As SiteFixture)
        _site = site
    End Sub

    <Fact>
    Public Sub LoginRefusesWithoutWebViewLicence()
        Dim b As New Browser(_site.Url)
        Dim page As String = b.Get("Login.aspx")
        Assert.Contains("EMS WebView has NOT been enabled on this EMS System", page)
        ' The user-name input must be rendered disabled. The second pattern allows other
        ' attributes between the login button's name and its disabled attribute, as long as both
        ' are in the same tag.
        Assert.Matches("<input type=""text"" name=""txtUserName"" disabled=""disabled""", page)
        Assert.Matches("name=""btnLogin""[^>]*disabled=""disabled""", page)
        ' the page's form posted with the disabled fields and button filled in is refused as well
        page = b.Post("Login.aspx", "txtUserName", "ADMIN", "txtPassword", "admin", "btnLogin", "Login")
        Assert.Contains("EMS WebView has NOT been enabled on this EMS System", page)
        ' With no auth cookie in the browser's container, the refused post left the session
        ' unauthenticated.
        Assert.Null(b.Cookies.GetCookies(New Uri(_site.Url))(".RENTARAAUTH"))
    End Sub

    <Fact>
    Public Sub PagesBehindTheLoginRedirectToIt()
        Dim b As New Browser(_site.Url)
        b.Get("Default.aspx")
        ' Browser never follows redirects, so the test reads the Location header of the first
        ' answer. The return URL in it is encoded with a lower-case %2f.
        Assert.Contains("Login.aspx?ReturnUrl=%2fDefault.aspx", b.Location)
    End Sub

    <Fact>
    Public Sub LogoutAndTimeoutPagesShow()
        Dim b As New Browser(_site.Url)
        Assert.Contains("You have been logged out of EMS WebView.", b.Get("Logout.aspx"))
        Assert.Contains("Your EMS WebView session has timed out.", b.Get("Timeout.aspx"))
        ' b.Page still holds the Timeout.aspx response, because it was the last one sent.
        Assert.Matches("EMS WebView Version \d+\.\d+\.\d+\.\d+", b.Page)
    End Sub

    <Fact>
    Public Sub ImageGeneratorDrawsTheBarcode()
        ' Bytes downloads through its own WebClient without the browser's cookies, so the image is
        ' fetched as an anonymous request.
        Dim img As New Bitmap(New MemoryStream(New Browser(_site.Url).Bytes("ImageGenerator.aspx?imgtext=RTS000123")))
        Dim reader As New ZXing.BarcodeReader()
        reader.Options.PossibleFormats = New List(Of ZXing.BarcodeFormat) From {ZXing.BarcodeFormat.CODE_128}
        Assert.Equal("RTS000123", reader.Decode(img).Text)
    End Sub
End Class
