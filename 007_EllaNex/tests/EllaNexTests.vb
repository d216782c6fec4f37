Imports System.IO
Imports System.Net
Imports System.Text
Imports Xunit

Public Class CEncryptionTests
    <Fact>
    Public Sub RoundTripsBothFormats()
        Dim enc As New CEncryption
        ' The texts include non-ASCII characters and markup to show that both formats return the
        ' exact string. Only EncryptData64 output carries the "<E>" prefix.
        For Each plain In {"Data Source=SHIPSRV;Initial Catalog=MCMG2", "Ünïcode & <tags>; 12345"}
            Dim secret = enc.EncryptData(plain)
            Assert.NotEqual(plain, secret)
            Assert.Equal(plain, enc.DecryptData(secret))
            Dim secret64 = enc.EncryptData64(plain)
            Assert.StartsWith("<E>", secret64)
            Assert.Equal(plain, enc.DecryptData64(secret64))
        Next
    End Sub

    <Fact>
    Public Sub DecryptOfPlainTextFails()
        ' Plain text handed to DecryptData must fail with some exception rather than return
        ' garbage.
        Assert.ThrowsAny(Of Exception)(Function() New CEncryption().DecryptData("Data Source=SHIPSRV;not encrypted"))
    End Sub
End Class

Public Class CSQLTests
    Inherits Scratch

    ''' <summary>
    ''' Exposes CSQL's protected fields joined by "|", so one comparison checks every parsed value.
    ''' </summary>
    Private Class IniReader
        Inherits CSQL
        Public Function Fields() As String
            Return String.Join("|", _integratedSecurity, _user, _password, _catalog, _dataSource)
        End Function
    End Class

    <Fact>
    Public Sub ReadsPlainIni()
        Put("C:\MCMG2\MCMG2.INI", "Provider=SQLOLEDB;Persist Security Info=False;User ID=g2user;Password=g2pass;Initial Catalog=MCMG2;Data Source=SHIPSRV")
        Dim sql As New IniReader
        sql.ReadG2INI()
        ' "Persist Security Info=False" must leave integrated security False and read the user and
        ' password as given.
        Assert.Equal("False|g2user|g2pass|MCMG2|SHIPSRV", sql.Fields())
    End Sub

    <Fact>
    Public Sub ReadsEncryptedSspiIni()
        ' The INI content is encrypted here, so ReadG2INI must recognise and decrypt it.
        ' Integrated Security=SSPI sets the flag to True and leaves user and password empty.
        Put("C:\MCMG2\MCMG2.INI", New CEncryption().EncryptData("Provider=SQLOLEDB;Integrated Security=SSPI;Persist Security Info=False;Initial Catalog=MCMG2;Data Source=SHIPSRV"))
        Dim sql As New IniReader
        sql.ReadG2INI()
        Assert.Equal("True|||MCMG2|SHIPSRV", sql.Fields())
    End Sub
End Class

Public Class CG2LibraryTests
    Inherits Scratch

    <Fact>
    Public Sub GetZoneReadsZoneFiles()
        Put("C:\MCMG2\SQLUpdates\ZipToZone\UPS\UPS100.xml", Data("UPS/UPS100.xml"))
        Put("C:\MCMG2\SQLUpdates\ZipToZone\FedEx\FedEx100.xml", Data("FedEx/FedEx100.xml"))
        Dim lib2 As New CG2Library
        ' Only the results shown are pinned. A ZIP+4 destination still resolves, an unknown
        ' destination gives "NO ZONE", and so do the third-argument values 5555 and 9000.
        Assert.Equal("5", lib2.GetZone("10001", "60601", 0))
        Assert.Equal("108", lib2.GetZone("10001", "90001", 20))
        Assert.Equal("17", lib2.GetZone("10001", "99501-1234", 3000))
        Assert.Equal("NO ZONE", lib2.GetZone("10001", "33101", 0))
        Assert.Equal("NO ZONE", lib2.GetZone("10001", "60601", 5555))
        Assert.Equal("NO ZONE", lib2.GetZone("10001", "60601", 9000))
    End Sub

    ''' <summary>
    ''' Picks a random port from 20000 to 39999 and returns the prefix through url. BeginGetContext
    ''' is called once, so only the first request is answered.
    ''' </summary>
    Private Shared Function Serve(ByVal body As String, ByRef url As String) As HttpListener
        Dim port = New Random().Next(20000, 40000)
        Dim listener As New HttpListener
        url = "http://127.0.0.1:" & port & "/"
        listener.Prefixes.Add(url)
        listener.Start()
        listener.BeginGetContext(Sub(ar)
                                     Dim ctx = listener.EndGetContext(ar)
                                     Dim bytes = Encoding.UTF8.GetBytes(body)
                                     ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
                                     ctx.Response.Close()
                                 End Sub, Nothing)
        Return listener
    End Function

    ''' <summary>
    ''' Writes the redirect file holding the main download URL and the fallback site URL that
    ''' CheckForG2WebUpdates reads.
    ''' </summary>
    Private Sub Redirects(ByVal live As String, ByVal generic As String)
        Put("C:\MCMG2\Local DBs\Http_ReDirects.xml", "<Redirects><PRIVARIADownloads>" & live & "</PRIVARIADownloads><GenericSite>" & generic & "</GenericSite></Redirects>")
    End Sub

    <Fact>
    Public Sub CheckForG2WebUpdatesReadsLatestVersion()
        Dim url As String = Nothing
        Using listener = Serve(New String("-"c, 220) & "Product: Generation 2 Family" & vbLf & "Version 2.5.1.0" & vbLf, url)
            Redirects(url & "downloads", "http://127.0.0.1:1/")
            Dim version As String = ""
            Assert.Equal(4, New CG2Library().CheckForG2WebUpdates(version))
            Assert.Equal("2510", version)
        End Using
    End Sub

    <Fact>
    Public Sub CheckForG2WebUpdatesFallsBackAndLogs()
        Dim url As String = Nothing
        MakeDir("C:\PRIVARIA Intl\ErrorLog\G2\")
        Using listener = Serve("generic site", url)
            Redirects("http://127.0.0.1:1/", url)
            ' With the main site down and the fallback reachable, the result is 2 and an error
            ' entry is logged. With both down it is 1. With a page that has no product text it is
            ' 3.
            Assert.Equal(2, New CG2Library().CheckForG2WebUpdates(""))
        End Using
        Assert.Contains("Function: CheckForG2WebUpdates", File.ReadAllText("C:\PRIVARIA Intl\ErrorLog\G2\Error.txt"))
        Redirects("http://127.0.0.1:1/", "http://127.0.0.1:1/")
        Assert.Equal(1, New CG2Library().CheckForG2WebUpdates(""))
        Using listener = Serve("no products here", url)
            Redirects(url, url)
            Assert.Equal(3, New CG2Library().CheckForG2WebUpdates(""))
        End Using
    End Sub
End Class

Public Class CRegistryTests
    <Fact>
    Public Sub CreatesSetsAndGetsKey()
        Dim reg As New CRegistry
        ' A fresh GUID key keeps runs from colliding. Writing under LocalMachine needs a process
        ' allowed to do so.
        Dim key = "SOFTWARE\EllaNexTests\" & Guid.NewGuid().ToString("N")
        Assert.True(reg.CreateLocalMachineSubKey(key))
        Assert.True(reg.SetLocalMachineNodeValue(key, "Version", 25))
        ' The integer 25 is read back as the string "25". A missing value name is expected to
        ' raise NullReferenceException, and the key tree is deleted afterwards.
        Assert.Equal("25", reg.GetLocalMachineNodeValue(key, "Version"))
        Assert.Throws(Of NullReferenceException)(Function() reg.GetLocalMachineNodeValue(key, "Missing"))
        Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(key)
    End Sub
End Class

Public Class CHASPSecurityTests
    Private Const Authorized As String = "<AUTHORIZATION_KEY>"

    <Fact>
    Public Sub EveryCheckRefusesWithoutKey()
        Dim hasp As New CHASPSecurity
        Assert.Throws(Of ApplicationException)(Function() hasp.CheckForHASP("someone else"))
        Assert.False(hasp.CheckForHASP(Authorized))
        Dim notFound = "a HASP with specified passwords was not found"
        Assert.Contains(notFound, Assert.ThrowsAny(Of Exception)(Function() hasp.GetHASPIdenity(True, Authorized, 1, 2)).Message)
        Assert.Contains(notFound, Assert.ThrowsAny(Of Exception)(Function() hasp.ReadHASPAddr(5, True, Authorized, 1, 2)).Message)
        Assert.Contains(notFound, Assert.ThrowsAny(Of Exception)(Function() hasp.WriteHASPAddr(5, "1", False, Authorized, 1, 2)).Message)
        Assert.Contains(notFound, Assert.ThrowsAny(Of Exception)(Function() hasp.EncodeHASPData("abc", Authorized, 1, 2)).Message)
        Assert.Contains(notFound, Assert.ThrowsAny(Of Exception)(Function() hasp.DecodeHASPData("6162636465666768", Authorized, 1, 2)).Message)
    End Sub
End Class
