Imports System.IO
Imports System.Runtime.InteropServices
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs each test in a fresh working directory. Under Mono 6.8 with MONO_IOMAP=all, opening a
''' file maps a backslash path such as C:\MCMG2\MCMG2.INI to the folders C:/MCMG2/, while
''' File.Exists and Directory.Exists still look for the literal name; Put and MakeDir lay down
''' the folders and a link of the literal name.
''' </summary>
Public MustInherit Class Scratch
    Implements IDisposable

    Private ReadOnly _before As String = Environment.CurrentDirectory
    Protected ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "ellanex" & Guid.NewGuid().ToString("N"))

    Protected Sub New()
        Directory.CreateDirectory(Dir)
        Environment.CurrentDirectory = Dir
    End Sub

    <DllImport("libc")>
    Private Shared Function symlink(ByVal target As String, ByVal linkPath As String) As Integer
    End Function

    Protected Sub Put(ByVal windowsPath As String, ByVal text As String)
        MakeDir(windowsPath.Substring(0, windowsPath.LastIndexOf("\"c) + 1))
        File.WriteAllText(Path.Combine(Dir, windowsPath.Replace("\", "/")), text)
        symlink(Path.Combine(Dir, windowsPath.Replace("\", "/")), Path.Combine(Dir, windowsPath))
    End Sub

    Protected Sub MakeDir(ByVal windowsPath As String)
        Directory.CreateDirectory(Path.Combine(Dir, windowsPath.Replace("\", "/")))
        symlink(Path.Combine(Dir, windowsPath.Replace("\", "/")), Path.Combine(Dir, windowsPath))
    End Sub

    Protected Shared Function Data(ByVal name As String) As String
        Return File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", name))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.CurrentDirectory = _before
        ' Directory.Delete stumbles over the literal-name links under MONO_IOMAP
        Process.Start("rm", "-rf '" & Dir & "'").WaitForExit()
    End Sub
End Class
