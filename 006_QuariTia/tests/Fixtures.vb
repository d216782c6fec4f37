Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The two databases of the Enhanced DBI jobs: the MCMG2 database on the SQL Server stand-in
''' (stubs/SqlServer, built from database/) and the outside database, a PostgreSQL cluster made in
''' a temporary folder and reached through unixODBC's DSN EDBISample (psqlODBC), written to an
''' odbc.ini that ODBCINI names. As root the cluster runs as the postgres user.
''' </summary>
Public Class DatabasesFixture
    Implements IDisposable

    Public ReadOnly SqlPort As Integer = FreePort()
    Public ReadOnly PgPort As Integer = FreePort()
    Private ReadOnly _sqlServer As Process
    Private ReadOnly _dbFile As String = Path.Combine(Path.GetTempPath(), "mcmg2" & Guid.NewGuid().ToString("N") & ".db")
    Private ReadOnly _pgDir As String = Path.Combine(Path.GetTempPath(), "edbipg" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Folder names compare as numbers through Val, so the one reading as the largest number
    ''' supplies the tools; a name without leading digits counts as 0.
    ''' </summary>
    Private ReadOnly _pgBin As String = Directory.GetDirectories("/usr/lib/postgresql").OrderBy(Function(d) Val(Path.GetFileName(d))).Last() & "/bin/"

    Public Sub New()
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SqlServer.exe")
        _sqlServer = Process.Start(New ProcessStartInfo("mono", """" & exe & """ " & SqlPort & " """ & _dbFile & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Blocks until the child writes its first line, so nothing connects before the process has
        ' reported.
        _sqlServer.StandardOutput.ReadLine()

        Directory.CreateDirectory(_pgDir)
        ' The folder must belong to postgres, since the tools below run as that user when the
        ' tests run as root.
        If IsRoot Then Run("chown", "postgres " & _pgDir)
        ' -A trust lets local connections in without a password, which the psql calls below rely
        ' on.
        Pg("initdb", "-D " & _pgDir & "/data -A trust -U postgres")
        ' -w waits until the server accepts connections; -k puts its socket in the temporary
        ' folder and listen_addresses opens TCP on loopback only, at PgPort.
        Pg("pg_ctl", "-D " & _pgDir & "/data -l " & _pgDir & "/log -w -o ""-p " & PgPort & " -k " & _pgDir & " -c listen_addresses=127.0.0.1"" start")
        Run(_pgBin & "psql", "-h 127.0.0.1 -p " & PgPort & " -U postgres -q -c ""CREATE ROLE edbi LOGIN PASSWORD 'edbi'"" -c ""CREATE DATABASE edbi OWNER edbi""")
        ' Loads outside.sql as edbi into the edbi database, so the objects it creates belong to
        ' that role.
        Run(_pgBin & "psql", "-h 127.0.0.1 -p " & PgPort & " -U edbi -d edbi -q -f """ & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "outside.sql") & """")
        File.WriteAllText(Path.Combine(_pgDir, "odbc.ini"), String.Join(vbLf, "[EDBISample]", "Driver=PostgreSQL Unicode", "Servername=127.0.0.1", "Port=" & PgPort, "Database=edbi", ""))
        ' Set for the whole test process, so every later ODBC connection, the engine's included,
        ' resolves EDBISample from this file.
        Environment.SetEnvironmentVariable("ODBCINI", Path.Combine(_pgDir, "odbc.ini"))
    End Sub

    Private Shared ReadOnly Property IsRoot As Boolean
        Get
            Return Environment.UserName = "root"
        End Get
    End Property

    Private Shared Function FreePort() As Integer
        ' Binding port 0 makes the operating system choose a free port; the listener is stopped at
        ' once so the port can be handed on.
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        FreePort = DirectCast(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
    End Function

    Private Sub Pg(ByVal tool As String, ByVal args As String)
        ' As root each PostgreSQL tool is run through runuser as postgres; otherwise it runs as
        ' the current user.
        If IsRoot Then Run("runuser", "-u postgres -- " & _pgBin & tool & " " & args) Else Run(_pgBin & tool, args)
    End Sub

    Private Shared Sub Run(ByVal exe As String, ByVal args As String)
        Dim p As Process = Process.Start(New ProcessStartInfo(exe, args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        Dim err As String = p.StandardError.ReadToEnd()
        p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        ' A non-zero exit throws with the command line and the error output read above; standard
        ' output is only drained.
        If p.ExitCode <> 0 Then Throw New InvalidOperationException(exe & " " & args & ": " & err)
    End Sub

    ''' <summary>MCMG2.INI's text for the stand-in.</summary>
    Public ReadOnly Property IniText As String
        Get
            ' Data Source takes host and port separated by a comma; Mcmg2 below uses the same
            ' credentials.
            Return "Provider=SQLOLEDB;Persist Security Info=False;User ID=g2user;Password=g2pass;Initial Catalog=MCMG2;Data Source=127.0.0.1," & SqlPort
        End Get
    End Property

    Public Function Mcmg2(ByVal sql As String) As DataTable
        Dim dt As New DataTable
        Using conn As New SqlConnection("Data Source=127.0.0.1," & SqlPort & ";Initial Catalog=MCMG2;User ID=g2user;Password=g2pass")
            ' Fill also runs statements that return no rows, leaving the table empty, which is how
            ' the tests send INSERT and UPDATE through this method.
            Call New SqlDataAdapter(sql, conn).Fill(dt)
        End Using
        Return dt
    End Function

    Public Function Outside(ByVal sql As String) As DataTable
        Dim dt As New DataTable
        Using conn As New Odbc.OdbcConnection("DSN=EDBISample;UID=edbi;PWD=edbi")
            Call New Odbc.OdbcDataAdapter(sql, conn).Fill(dt)
        End Using
        Return dt
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _sqlServer.Kill()
        _sqlServer.WaitForExit()
        ' After the process is killed, the database file and its -wal and -shm companions are
        ' deleted; File.Delete does nothing for a file that does not exist.
        For Each f As String In {_dbFile, _dbFile & "-wal", _dbFile & "-shm"}
            File.Delete(f)
        Next
        Try
            ' -m immediate stops without waiting for clients; the Finally removes the folder even
            ' if the stop fails.
            Pg("pg_ctl", "-D " & _pgDir & "/data -m immediate -w stop")
        Finally
            Run("rm", "-rf " & _pgDir)
        End Try
    End Sub
End Class

''' <summary>
''' Every test class marked with the Databases collection shares one DatabasesFixture, made before
''' the first of them and disposed after the last; with parallel runs off, they take turns on the
''' same databases.
''' </summary>
<CollectionDefinition("Databases")>
Public Class DatabasesCollection
    Implements ICollectionFixture(Of DatabasesFixture)
End Class

''' <summary>
''' Runs each test in a fresh working directory holding the Windows folders the engine uses. Under
''' Mono 6.8 with MONO_IOMAP=all, opening C:\X\y maps to the folders C:/X/ while File.Exists looks
''' for the literal name, so each path is laid down as folders plus a link of the literal name.
''' The connection file is App_Data\MCMG2.INI, not C:\MCMG2\MCMG2.INI, so only the path handed to
''' CMDI and CProfile reaches the stand-in.
''' </summary>
<Collection("Databases")>
Public MustInherit Class EdbiScratch
    Implements IDisposable

    Protected Const IniPath As String = "App_Data\MCMG2.INI"
    Protected Const EdbiDir As String = "C:\PRIVARIA Intl\Dlls\EnhancedDBI\"
    Private ReadOnly _before As String = Environment.CurrentDirectory
    Protected ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "quaritia" & Guid.NewGuid().ToString("N"))
    Protected ReadOnly Db As DatabasesFixture

    Protected Sub New(ByVal db As DatabasesFixture)
        Me.Db = db
        Directory.CreateDirectory(Dir)
        Environment.CurrentDirectory = Dir
        ' Written after the working directory moves, so the relative IniPath lands in the scratch
        ' folder, the same path NewCMDI and CProfile receive.
        Put(IniPath, db.IniText)
        MakeDir(EdbiDir & "Results\")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "log4net.xml"), Path.Combine(Dir, "log4net.xml"))
    End Sub

    ''' <summary>
    ''' Calls the C library's symlink; its result, 0 or -1, is ignored.
    ''' </summary>
    <DllImport("libc")>
    Private Shared Function symlink(ByVal target As String, ByVal linkPath As String) As Integer
    End Function

    Protected Sub Put(ByVal windowsPath As String, ByVal text As String)
        ' The folder part comes first: for App_Data\MCMG2.INI the last backslash is at index 8,
        ' giving App_Data\; a name with no backslash gives an empty string, which MakeDir ignores.
        MakeDir(windowsPath.Substring(0, windowsPath.LastIndexOf("\"c) + 1))
        Dim real As String = Path.Combine(Dir, windowsPath.Replace("\", "/"))
        File.WriteAllText(real, text)
        ' The link's name is the Windows path taken literally, backslashes included, as one file
        ' name inside the scratch folder.
        symlink(real, Path.Combine(Dir, windowsPath))
    End Sub

    Protected Sub MakeDir(ByVal windowsPath As String)
        If windowsPath.Length = 0 Then Return
        Directory.CreateDirectory(Path.Combine(Dir, windowsPath.Replace("\", "/")))
        ' The link name drops the trailing backslash, so a path such as C:\X\ becomes the single
        ' name C:\X beside the real C:/X/ folder.
        symlink(Path.Combine(Dir, windowsPath.Replace("\", "/")), Path.Combine(Dir, windowsPath.TrimEnd("\"c)))
    End Sub

    Protected Function NewCMDI() As CMDI
        Return New CMDI("log4net.xml", IniPath)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.CurrentDirectory = _before
        ' The working directory is restored first so the folder being removed is not the current
        ' one.
        Process.Start("rm", "-rf '" & Dir & "'").WaitForExit()
    End Sub
End Class
