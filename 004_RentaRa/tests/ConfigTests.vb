Imports System.IO
Imports Xunit

''' <summary>Config.aspx: ADMIN edits the site's settings (App_Data/Config/RentaRaConfig.xml); others are turned away.</summary>
Public Class ConfigTests
    Implements IClassFixture(Of SiteFixture)

    ''' <summary>
    ''' Every test in this class shares one fixture instance, so a configuration saved by one test
    ''' is still on disk for the next.
    ''' </summary>
    Private ReadOnly _site As SiteFixture

    Public Sub New(ByVal site As SiteFixture)
        _site = site
    End Sub

    ''' <summary>
    ''' Logs in as ADMIN, showing the page as the failure message if login fails, and leaves the
    ''' browser on Config.aspx so the next Post carries that page's form state.
    ''' </summary>
    Private Function Admin() As Browser
        Dim b As New Browser(_site.Url)
        Assert.True(b.LogInAs("ADMIN", "admin"), b.Page)
        b.Get("Config.aspx")
        Return b
    End Function

    ''' <summary>
    ''' Reads the file from disk, so the assertions check what was written rather than what the page
    ''' shows.
    ''' </summary>
    Private Function SavedConfig() As String
        Return File.ReadAllText(Path.Combine(_site.Site, "App_Data", "Config", "RentaRaConfig.xml"))
    End Function

    <Fact>
    Public Sub AdminSavesSettingsRestoresDefaultsAndCancels()
        Dim b As Browser = Admin()
        Assert.Contains("value=""1"" name=""txtWtLbs""", b.Page)
        ' Fields are posted as name, value pairs: a weight of 3, a new subject, HIGH priority and
        ' display-rates option 0.
        b.Post("Config.aspx", "txtWtLbs", "3", "txtEmailSubject", "Shipped today", "ddlEmailPriority", "HIGH", "rblDisplayRates", "0", "btnSaveConfig", "Save")
        Assert.Contains("EMS WebView config file successfully updated", b.Page)
        ' Invalid fields are rendered with a border style (see the red solid border checked
        ' below), so its absence means none were marked.
        Assert.DoesNotContain("border-style:None", b.Page)
        Assert.Contains("Shipped today", SavedConfig())

        ' the saved settings come back on a fresh load
        b.Get("Config.aspx")
        Assert.Contains("value=""3"" name=""txtWtLbs""", b.Page)
        ' Both attribute orders are accepted, because the option may render selected before or
        ' after value.
        Assert.Matches("<option selected=""selected"" value=""HIGH"">|<option value=""HIGH"" selected=""selected"">", b.Page)
        Assert.Matches("name=""rblDisplayRates"" value=""0"" checked=""checked""", b.Page)

        ' restore shows the defaults without writing them; cancel brings back what was saved
        b.Post("Config.aspx", "btnRestoreConfigHdr", "Restore Defaults")
        Assert.Contains("Default EMS WebView Configurations restored", b.Page)
        Assert.Contains("value=""1"" name=""txtWtLbs""", b.Page)
        Assert.Contains("Shipped today", SavedConfig())
        b.Post("Config.aspx", "btnCancelConfig", "Cancel")
        Assert.Contains("All changes have been cancelled", b.Page)
        Assert.Contains("value=""3"" name=""txtWtLbs""", b.Page)

        ' restored defaults are written by Save
        b.Post("Config.aspx", "btnRestoreConfig", "Restore Defaults")
        ' Save after Restore is what writes the defaults, and the default subject text then
        ' appears in the file.
        b.Post("Config.aspx", "btnSaveConfigHdr", "Save")
        Assert.Contains("EMS WebView RTS Submitted", SavedConfig())
    End Sub

    <Fact>
    Public Sub InvalidSettingsAreMarkedAndNotSaved()
        Dim b As Browser = Admin()
        ' The file is captured first so the check holds whatever earlier tests in the shared
        ' fixture saved.
        Dim before As String = SavedConfig()
        ' Each field is invalid in its own way: a malformed sender, a recipient list with one bad
        ' entry after the semicolon, a pound weight of 0 and empty ounces.
        b.Post("Config.aspx", "rblEnableEmail", "1", "txtFromAddress", "not-an-address", "txtToAddress", "a@example.com;bad", "txtWtLbs", "0", "txtWtOzs", "", "btnSaveConfig", "Save")
        Assert.Contains("Configuration information not valid", b.Page)
        For Each field As String In {"txtFromAddress", "txtToAddress", "txtWtLbs", "txtWtOzs"}
            Assert.Matches("name=""" & field & """[^>]*style=""border-color:Red;border-width:1px;border-style:Solid;""", b.Page)
        Next
        Assert.Equal(before, SavedConfig())
    End Sub

    <Fact>
    Public Sub CertifiedFormsSettingsHideWithoutTheirLicence()
        Dim b As New Browser(_site.Url)
        ' With certForms off, the certified forms section is still rendered but hidden with
        ' display:none.
        Assert.True(b.LogInAs("ADMIN", "admin", certForms:=False), b.Page)
        Assert.Contains("<div id=""divUspsCertForms"" style=""display:none;"">", b.Get("Config.aspx"))
    End Sub

    <Fact>
    Public Sub NonAdminIsSignedOutAndSentToLogin()
        Dim b As New Browser(_site.Url)
        Assert.True(b.LogInAs("JSMITH", "ship"), b.Page)
        b.Get("Config.aspx")
        ' The first request sends a non-admin user to Login.aspx and signs them out, so the second
        ' request below gets the ordinary ReturnUrl redirect.
        Assert.EndsWith("Login.aspx", b.Location)
        Assert.DoesNotContain("txtWtLbs", b.Page)
        b.Get("Config.aspx")
        Assert.Contains("Login.aspx?ReturnUrl=%2fConfig.aspx", b.Location)
    End Sub

    <Fact>
    Public Sub LogoutSignsOutAndShowsLogoutPage()
        Dim b As Browser = Admin()
        b.Post("Config.aspx", "btnLogout", "Logout")
        ' TrimStart accepts a Location header with or without a leading slash.
        Assert.Equal("Logout.aspx", b.Location.TrimStart("/"c))
        Assert.Contains("You have been logged out of EMS WebView.", b.Get("Logout.aspx"))
        b.Get("Config.aspx")
        Assert.Contains("Login.aspx?ReturnUrl=%2fConfig.aspx", b.Location)
    End Sub
End Class
