' Hooks the installer's lifecycle events to arrange files beside the installed assembly. After
' commit, it first moves every top-level file from the Update folder into bin. Then, only if the
' App_Data\Connection folder is missing, it creates that folder with a generated connection INI,
' which a local INI may overwrite. After install it offers a desktop internet shortcut, and after
' uninstall it deletes bin and removes the shortcuts. Every path starts from the directory of the
' executing assembly, so all locations follow wherever this installer DLL sits.
Imports System
Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.Reflection
Imports System.IO
Imports Microsoft.VisualBasic

''' <summary>
''' RunInstaller(True) lets installer tools find this class and run its event handlers.
''' </summary>
<RunInstaller(True)> Public Class Installer
    Inherits System.Configuration.Install.Installer

#Region "WinForms Designer"
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' When disposing is False the call comes from finalization, so managed components are
            ' not touched.
            If disposing AndAlso Not components Is Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub
#End Region

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub Installer_AfterInstall(ByVal sender As Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles Me.AfterInstall
        PromptForDesktopShortcut()
    End Sub

    Private Sub Installer_AfterUninstall(ByVal sender As Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles Me.AfterUninstall
        DeleteBinDir()
        RemoveDesktopShortcut()
    End Sub

    Private Sub Installer_Committed(ByVal sender As Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles Me.Committed
        ' MoveDLLs throws on failure, so the INI step runs only after every file has moved.
        MoveDLLs()
        CreateMCMG2INIFile()
    End Sub

    Private Sub CreateMCMG2INIFile()
        Try
            Dim coreAssembly As Assembly = Assembly.GetExecutingAssembly()
            Dim dd As String = Path.GetDirectoryName(coreAssembly.Location)

            Dim connDir As String = dd + "\App_Data\Connection"
            Dim webViewINIFile As String = dd + "\App_Data\Connection\MCMG2.INI"

            ' The INI is generated only when the folder is new; an existing Connection folder is
            ' left as it is, including any INI already in it.
            If (Not System.IO.Directory.Exists(connDir)) Then
                'create directory
                System.IO.Directory.CreateDirectory(connDir)

                ' create ini file
                Dim iniContent As String = "Provider=SQLOLEDB.1;Persist Security Info=False;User ID=sa;Password=<password>;Initial Catalog=MCMG2;Data Source=@CompName\MCMG2"
                ' For a machine named SRV01, the Data Source becomes SRV01\MCMG2.
                iniContent = iniContent.Replace("@CompName", My.Computer.Name)
                ' write ini file
                Dim oWrite As System.IO.StreamWriter
                oWrite = New System.IO.StreamWriter(webViewINIFile)
                oWrite.Write(iniContent)
                oWrite.Close()
                oWrite = Nothing

                ' Runs after the generated file is written, so a local INI, when present, replaces
                ' the generated content.
                CheckForLocalG2INIFile(webViewINIFile)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub CheckForLocalG2INIFile(ByVal webViewINIFile As String)
        Try
            Dim g2iniFile As String = "C:\MCMG2\MCMG2.INI"

            If (System.IO.File.Exists(g2iniFile)) Then
                ' Overwrite is True because the target was just created and would otherwise make
                ' Copy throw.
                System.IO.File.Copy(g2iniFile, webViewINIFile, True)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub PromptForDesktopShortcut()

        Try
            Dim desktopPath As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory) + "\EMSWebView.URL"

            ' The prompt appears only when no shortcut exists yet, so an existing one causes no
            ' question.
            If (Not System.IO.File.Exists(desktopPath)) Then
                If (MsgBox("Would you like to place a shortcut to EMS WebView on the desktop?", MsgBoxStyle.YesNo, "Create Shortcut") = MsgBoxResult.Yes) Then
                    Dim oWrite As System.IO.StreamWriter
                    oWrite = New System.IO.StreamWriter(desktopPath)
                    oWrite.WriteLine("[InternetShortcut]")
                    oWrite.WriteLine("URL=http://localhost/EMSWebView/Login.aspx")
                    oWrite.Close()
                    oWrite = Nothing
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub RemoveDesktopShortcut()
        Try
            ' Both the RentaRa and the EMSWebView shortcut names are removed.
            If (System.IO.File.Exists(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory) + "\RentaRa.URL")) Then
                System.IO.File.Delete(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory) + "\RentaRa.URL")
            End If

            If (System.IO.File.Exists(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory) + "\EMSWebView.URL")) Then
                System.IO.File.Delete(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory) + "\EMSWebView.URL")
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub MoveDLLs()
        Dim coreAssembly As Assembly = Assembly.GetExecutingAssembly()
        Dim dd As String = Path.GetDirectoryName(coreAssembly.Location)

        Dim binDir As String = dd + "\bin\"

        Dim updateDir As String = dd + "\Update\"

        Try
            Dim updateDI As New DirectoryInfo(updateDir)
            Dim filePaths() As FileInfo = updateDI.GetFiles()

            For Each fi As FileInfo In filePaths
                ' Copy with overwrite, then delete, replaces same-named files in bin. If the
                ' Update folder is absent, GetFiles throws and the error ends up in the
                ' InstallException below.
                File.Copy(fi.FullName, binDir + fi.Name, True)
                File.Delete(fi.FullName)
            Next

        Catch IOEx As Exception
            ' Unlike the other helpers, which discard exceptions, this rethrows with the original
            ' error kept as the inner exception.
            Throw New InstallException(IOEx.Message, IOEx)
        End Try

    End Sub

    Private Sub DeleteBinDir()
        Try
            Dim coreAssembly As Assembly = Assembly.GetExecutingAssembly()
            Dim dd As String = Path.GetDirectoryName(coreAssembly.Location)

            Dim binDir As String = dd + "\bin\"

            If (Directory.Exists(binDir)) Then
                ' Recursive delete is needed because Directory.Delete throws on a non-empty
                ' folder.
                Directory.Delete(binDir, True)
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
