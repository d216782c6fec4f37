Imports System.Configuration.Install
Imports System.IO
Imports System.Reflection
Imports Xunit

''' <summary>
''' Each test gets a fresh site folder, desktop and working directory from Site, and Run drives the
''' installer against them.
''' </summary>
Public Class InstallerTests
    Inherits Site

    ''' <summary>
    ''' This is the connection string expected when no local INI exists; its Data Source is this
    ''' machine's name followed by \MCMG2.
    ''' </summary>
    Private ReadOnly DefaultIni As String = "Provider=SQLOLEDB.1;Persist Security Info=False;User ID=sa;Password=<password>;Initial Catalog=MCMG2;Data Source=" & Environment.MachineName & "\MCMG2"

    <Fact>
    Public Sub Commit_MovesUpdateIntoBin_AndWritesIniWithThisMachine()
        PutSite("Update/EllaNex.dll", "new")
        PutSite("bin/EllaNex.dll", "old")
        ' Commit replaces the copy in bin with the one from Update and leaves Update with no
        ' files.
        Run()
        Assert.Equal("new", ReadSite("bin/EllaNex.dll"))
        Assert.Empty(Directory.GetFiles(Path.Combine(SiteDir, "Update")))
        Assert.Equal(DefaultIni, ReadSite("App_Data/Connection/MCMG2.INI"))
    End Sub

    <Fact>
    Public Sub SecondRun_LeavesExistingConnectionAsItWas()
        PutSite("Update/a.dll", "a")
        Run()
        File.WriteAllText(Path.Combine(SiteDir, "App_Data/Connection/MCMG2.INI"), "kept")
        ' The second run must leave a connection file that already exists untouched.
        Run()
        Assert.Equal("kept", ReadSite("App_Data/Connection/MCMG2.INI"))
    End Sub

    <Fact>
    Public Sub LocalG2Ini_ReplacesTheDefault()
        PutSite("Update/a.dll", "a")
        ' With the local C:\MCMG2\MCMG2.INI present, its text is copied into the site verbatim in
        ' place of the default.
        PutWindows("C:\MCMG2\MCMG2.INI", "Provider=SQLOLEDB.1;Data Source=127.0.0.1")
        Run()
        Assert.Equal("Provider=SQLOLEDB.1;Data Source=127.0.0.1", ReadSite("App_Data/Connection/MCMG2.INI"))
    End Sub

    <Fact>
    Public Sub Commit_WithoutUpdateFolder_FailsBeforeWritingIni()
        ' Run's reflected calls wrap whatever they throw in TargetInvocationException; the inner
        ' InstallException is what the installer raised, and the missing App_Data shows no INI was
        ' written.
        Dim ex As TargetInvocationException = Assert.Throws(Of TargetInvocationException)(Sub() Run())
        Assert.IsType(Of InstallException)(ex.InnerException)
        Assert.False(Directory.Exists(Path.Combine(SiteDir, "App_Data")))
    End Sub

    <Fact>
    Public Sub Uninstall_RemovesBinAndBothShortcuts()
        PutSite("bin/EllaNex.dll", "x")
        File.WriteAllText(Path.Combine(Desktop, "RentaRa.URL"), "x")
        File.WriteAllText(Path.Combine(Desktop, "EMSWebView.URL"), "x")
        ' Uninstall deletes the whole bin folder and both .URL shortcuts, leaving the desktop with
        ' no files.
        Run(uninstall:=True)
        Assert.False(Directory.Exists(Path.Combine(SiteDir, "bin")))
        Assert.Empty(Directory.GetFiles(Desktop))
    End Sub

    ' MsgBox cannot be answered in a test; the code asks only when no EMSWebView.URL is on the
    ' desktop, so with one there the install goes by without a prompt and keeps it.
    ' (The answered prompt is shown under Xvfb with installutil, see the README.)
    <Fact>
    Public Sub Install_WithShortcutOnDesktop_AsksNothingAndKeepsIt()
        PutSite("Update/a.dll", "a")
        File.WriteAllText(Path.Combine(Desktop, "EMSWebView.URL"), "mine")
        Run()
        ' Unchanged content shows the existing shortcut was not rewritten.
        Assert.Equal("mine", File.ReadAllText(Path.Combine(Desktop, "EMSWebView.URL")))
    End Sub
End Class
