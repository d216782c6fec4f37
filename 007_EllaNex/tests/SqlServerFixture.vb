Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Starts the SQL Server stand-in (stubs/SqlServer) on a free port of 127.0.0.1 with a fresh
''' database built from database/, and writes an MCMG2.INI pointing at it. Shared by EllaNex's and
''' AlvoTor's tests.
''' </summary>
Public Class SqlServerFixture
    Implements IDisposable

    Public ReadOnly Port As Integer
    Public ReadOnly IniFile As String = Path.Combine(Path.GetTempPath(), "mcmg2" & Guid.NewGuid().ToString("N") & ".ini")
    Private ReadOnly _server As Process
    Private ReadOnly _dbFile As String = Path.ChangeExtension(IniFile, ".db")

    Public Sub New()
        ' with an HttpContext, Mono reads configuration (as DataSet.ReadXml does) through the web
        ' host's application path: the one of a site at the test folder
        AppDomain.CurrentDomain.SetData(".appPath", AppDomain.CurrentDomain.BaseDirectory)
        AppDomain.CurrentDomain.SetData(".appVPath", "/")
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Port = DirectCast(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SqlServer.exe")
        _server = Process.Start(New ProcessStartInfo("mono", """" & exe & """ " & Port & " """ & _dbFile & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        _server.StandardOutput.ReadLine()
        File.WriteAllText(IniFile, "Provider=SQLOLEDB;Persist Security Info=False;User ID=g2user;Password=g2pass;Initial Catalog=MCMG2;Data Source=127.0.0.1," & Port)
    End Sub

    Public ReadOnly Property ConnectionString As String
        Get
            Return "Data Source=127.0.0.1," & Port & ";Initial Catalog=MCMG2;User ID=g2user;Password=g2pass"
        End Get
    End Property

    Public Function Table(ByVal sql As String) As DataTable
        Dim dt As New DataTable
        Using conn As New SqlConnection(ConnectionString)
            Call New SqlDataAdapter(sql, conn).Fill(dt)
        End Using
        Return dt
    End Function

    Public Function Scalar(ByVal sql As String) As Object
        Return Table(sql).Rows(0)(0)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _server.Kill()
        _server.WaitForExit()
        For Each f As String In {_dbFile, _dbFile & "-wal", _dbFile & "-shm", IniFile}
            File.Delete(f)
        Next
    End Sub
End Class
