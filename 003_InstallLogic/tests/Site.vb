Imports System.Collections
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A scratch site folder holding a copy of InstallLogic.dll (the installer takes every path from
''' the folder of its own assembly), a scratch desktop (XDG_DESKTOP_DIR, which Mono's
''' Environment.GetFolderPath reads) and a working directory for C:\ paths. Run drives the
''' Installer the way Mono's installutil.exe does: Mono's Install, Commit and Uninstall raise no
''' events, so it calls OnBeforeInstall, Install, OnAfterInstall, OnCommitting, Commit, OnCommitted
''' itself with one state Hashtable (with /u: OnBeforeUninstall, Uninstall, OnAfterUninstall; Mono's
''' installutil calls the no-op Install there). The assembly is loaded with LoadFile, as LoadFrom
''' hands back the copy of the first test in the test host. Nothing sets Context: the code reads none.
''' DISPLAY is cleared so that MsgBox fails (and is caught by the code) instead of waiting.
''' </summary>
Public MustInherit Class Site
    Implements IDisposable

    Private ReadOnly _before As String = Environment.CurrentDirectory
    Protected ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "installlogic" & Guid.NewGuid().ToString("N"))
    Protected ReadOnly SiteDir As String = Path.Combine(Dir, "site")
    Protected ReadOnly Desktop As String = Path.Combine(Dir, "Desktop")

    Protected Sub New()
        Directory.CreateDirectory(Path.Combine(SiteDir, "bin"))
        Directory.CreateDirectory(Desktop)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "InstallLogic.dll"), Path.Combine(SiteDir, "InstallLogic.dll"))
        Environment.CurrentDirectory = Dir
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", Desktop)
        Environment.SetEnvironmentVariable("DISPLAY", Nothing)
    End Sub

    <DllImport("libc")>
    Private Shared Function symlink(ByVal target As String, ByVal linkPath As String) As Integer
    End Function

    ''' <summary>Writes a file under the site folder, e.g. Update/a.dll.</summary>
    Protected Sub PutSite(ByVal relPath As String, ByVal text As String)
        Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(SiteDir, relPath)))
        File.WriteAllText(Path.Combine(SiteDir, relPath), text)
    End Sub

    ''' <summary>Lays down a C:\ file as folders in the working dir plus a link of the literal name.</summary>
    Protected Sub PutWindows(ByVal windowsPath As String, ByVal text As String)
        Dim real As String = Path.Combine(Dir, windowsPath.Replace("\", "/"))
        Directory.CreateDirectory(Path.GetDirectoryName(real))
        File.WriteAllText(real, text)
        symlink(real, Path.Combine(Dir, windowsPath))
    End Sub

    Protected Function ReadSite(ByVal relPath As String) As String
        Return File.ReadAllText(Path.Combine(SiteDir, relPath))
    End Function

    Protected Sub Run(Optional ByVal uninstall As Boolean = False)
        Dim asm As Assembly = Assembly.LoadFile(Path.Combine(SiteDir, "InstallLogic.dll"))
        Dim inst As System.Configuration.Install.Installer = Activator.CreateInstance(asm.GetType("InstallLogic.Installer"))
        Dim state As New Hashtable
        If uninstall Then
            Invoke(inst, "OnBeforeUninstall", state)
            inst.Uninstall(state)
            Invoke(inst, "OnAfterUninstall", state)
        Else
            Invoke(inst, "OnBeforeInstall", state)
            inst.Install(state)
            Invoke(inst, "OnAfterInstall", state)
            Invoke(inst, "OnCommitting", state)
            inst.Commit(state)
            Invoke(inst, "OnCommitted", state)
        End If
    End Sub

    Private Shared Sub Invoke(ByVal inst As Object, ByVal method As String, ByVal state As Hashtable)
        GetType(System.Configuration.Install.Installer).GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(inst, New Object() {state})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.CurrentDirectory = _before
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", Nothing)
        ' Directory.Delete stumbles over the literal-name links under MONO_IOMAP
        Process.Start("rm", "-rf '" & Dir & "'").WaitForExit()
    End Sub
End Class
