Imports System.IO
Imports Xunit

Public Class ConfigTests
    Inherits Scratch

    ''' <summary>
    ''' Each test builds CConfig from this path inside the Scratch folder Dir.
    ''' </summary>
    Private ReadOnly ConfigFile As String = Path.Combine(Dir, "RentaRaConfig.xml")

    <Fact>
    Public Sub MissingConfigFileIsCreatedWithDefaults()
        ' Constructing CConfig on a missing file writes a default file, stamped with version
        ' 10.10.01.
        Dim config As New CConfig(ConfigFile)
        Assert.True(File.Exists(ConfigFile))
        Assert.Contains("ver=""10.10.01""", File.ReadAllText(ConfigFile))
        Assert.Equal(2000, config.DefaultDomesticClassID)
        ' A second instance reads back what the first one wrote, including the default subject.
        Assert.Equal("EMS WebView RTS Submitted", New CConfig(ConfigFile).MessageSubject)
    End Sub

    <Fact>
    Public Sub OlderConfigFileIsUpgradedKeepingItsSettings()
        ' This file is at an older version and holds only SMTP settings. Loading it must keep
        ' those values and add newer sections such as shipmentType.
        File.WriteAllText(ConfigFile, "<RentaRaConfiguration ver=""10.9""><appSettings><email send=""true"">" &
                          "<smtp host=""mail.example"" port=""2525"" /></email></appSettings></RentaRaConfiguration>")
        Dim config As New CConfig(ConfigFile)
        Assert.Equal("mail.example", config.SMTPHost)
        Assert.Equal(2525, config.SMTPPort)
        Dim text As String = File.ReadAllText(ConfigFile)
        Assert.Contains("ver=""10.10.01""", text)
        Assert.Contains("<shipmentType type=""package""", text)
        ' Re-reading from disk shows that the upgraded file was saved with the SMTP host kept.
        Assert.Equal("mail.example", New CConfig(ConfigFile).SMTPHost)
    End Sub

    <Fact>
    Public Sub ChangedSettingIsSavedAndReadBack()
        Dim config As New CConfig(ConfigFile)
        config.SMTPHost = "127.0.0.1"
        config.DefaultWeightLbs = 3
        config.DisplayRates = False
        ' UpdateConfigFile writes the changed properties and returns True. A fresh instance then
        ' confirms that each of the three changes round-trips.
        Assert.True(config.UpdateConfigFile())
        Dim again As New CConfig(ConfigFile)
        Assert.Equal("127.0.0.1", again.SMTPHost)
        Assert.Equal(3, again.DefaultWeightLbs)
        Assert.False(again.DisplayRates)
    End Sub
End Class
