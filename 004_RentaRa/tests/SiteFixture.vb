Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Serves a copy of the site (004_RentaRa/src with its bin/) through the web host stand-in, with
''' the SQL Server stand-in behind it on a fresh database; App_Data/Connection/MCMG2.INI points at it.
''' </summary>
Public Class SiteFixture
    Implements IDisposable

    ''' <summary>
    ''' The folder name holds a fresh GUID for each fixture, so two runs never share a copy. Dispose
    ''' deletes the folder together with the database file inside it.
    ''' </summary>
    Public ReadOnly Site As String = Path.Combine(Path.GetTempPath(), "rentara" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Url is set only after the web process has reported that it is listening, so it can be used
    ''' as soon as the constructor returns.
    ''' </summary>
    Public ReadOnly Url As String
    Private ReadOnly _sql As Process
    Private ReadOnly _web As Process

    Public Sub New()
        Dim here As String = AppDomain.CurrentDomain.BaseDirectory
        ' The site sources are found by going four folders up from the test output directory and
        ' then into src.
        Dim source As String = Path.GetFullPath(Path.Combine(here, "..", "..", "..", "..", "src"))
        ' The copy leaves out .vb files, project files and obj folders (see Copy).
        Copy(source, Site)
        ' The test-owned TestSession.aspx (see its header) goes into this copy only, open to anonymous users
        File.Copy(Path.Combine(source, "..", "tests", "TestSession.aspx"), Path.Combine(Site, "TestSession.aspx"))
        ' TestAuto.aspx is copied too, but the web.config edit below grants anonymous access only
        ' to TestSession.aspx.
        File.Copy(Path.Combine(source, "..", "tests", "TestAuto.aspx"), Path.Combine(Site, "TestAuto.aspx"))
        Dim config As String = Path.Combine(Site, "web.config")
        ' A location element is inserted just before the closing configuration tag. This opens
        ' that one page to anonymous users and leaves the site's other authorization rules
        ' unchanged.
        File.WriteAllText(config, File.ReadAllText(config).Replace("</configuration>",
            "<location path=""TestSession.aspx""><system.web><authorization><allow users=""*"" /></authorization></system.web></location></configuration>"))
        ' Both ports are chosen before either process starts, so the connection file and both
        ' command lines can name them.
        Dim sqlPort As Integer = FreePort(), webPort As Integer = FreePort()
        ' The copied connection file is overwritten to point at the local SQL process. In a SQL
        ' Server data source, a comma separates the host from the port.
        File.WriteAllText(Path.Combine(Site, "App_Data", "Connection", "MCMG2.INI"),
                          "Provider=SQLOLEDB;Persist Security Info=False;User ID=sa;Password=webview;Initial Catalog=MCMG2;Data Source=127.0.0.1," & sqlPort)
        ' The SQL process starts first and gets a database file inside the site copy. It is
        ' already listening before the site can open its first connection.
        _sql = Start(Path.Combine(here, "SqlServer.exe"), sqlPort & " """ & Path.Combine(Site, "mcmg2.db") & """")
        ' The site folder is quoted because the temp path may contain spaces. The port follows as
        ' the second argument.
        _web = Start(Path.Combine(here, "WebHost.exe"), """" & Site & """ " & webPort)
        Url = "http://127.0.0.1:" & webPort & "/"
    End Sub

    ''' <summary>
    ''' Copies recursively: files at each level first, then each subfolder into a folder of the same
    ''' name.
    ''' </summary>
    Private Shared Sub Copy(ByVal from As String, ByVal into As String)
        Directory.CreateDirectory(into)
        For Each f As String In Directory.GetFiles(from)
            ' EndsWith("proj") matches any file name ending in proj, such as .vbproj.
            If Not f.EndsWith(".vb") AndAlso Not f.EndsWith("proj") Then File.Copy(f, Path.Combine(into, Path.GetFileName(f)))
        Next
        For Each d As String In Directory.GetDirectories(from)
            ' obj is skipped at every depth, not only at the top of src.
            If Path.GetFileName(d) <> "obj" Then Copy(d, Path.Combine(into, Path.GetFileName(d)))
        Next
    End Sub

    ''' <summary>
    ''' Binding to port 0 lets the OS pick an unused loopback port. The port is read back and the
    ''' listener stopped, which frees the port for a server.
    ''' </summary>
    Private Shared Function FreePort() As Integer
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        FreePort = DirectCast(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
    End Function

    ' Starts a stand-in under Mono and waits for the first line it writes once it listens
    Private Shared Function Start(ByVal exe As String, ByVal args As String) As Process
        ' The exe runs through mono with its path quoted. Standard output is redirected so the
        ' ready line can be read, which requires UseShellExecute to be False.
        Dim info As New ProcessStartInfo("mono", """" & exe & """ " & args) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        ' MONO_IOMAP=all has Mono map file paths without regard to case and accept backslashes,
        ' since the site's paths may not match the files' case.
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Start = Process.Start(info)
        ' Only the line's arrival matters, not its text. Start returns once the process has
        ' written its first line.
        Start.StandardOutput.ReadLine()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The processes are stopped in the reverse of their start order. WaitForExit lets each one
        ' exit before the copied folder is deleted.
        For Each p As Process In {_web, _sql}
            p.Kill()
            p.WaitForExit()
        Next
        Directory.Delete(Site, True)
    End Sub
End Class

''' <summary>A browser's session with the site: cookies, GETs and form postbacks.</summary>
Public Class Browser
    ''' <summary>
    ''' Every request from this Browser shares this one container, so cookies set by a login are
    ''' sent on later GETs and posts.
    ''' </summary>
    Public ReadOnly Cookies As New CookieContainer()
    ''' <summary>
    ''' Page holds the body of the last response. Post builds its form from Page, so a Post must
    ''' follow a request for the same page.
    ''' </summary>
    Public Page As String = ""
    ''' <summary>
    ''' Location holds the Location header of the last response, or "" when it had none.
    ''' </summary>
    Public Location As String = ""
    Private ReadOnly _url As String

    Public Sub New(ByVal url As String)
        _url = url
    End Sub

    ''' <summary>
    ''' Send treats a Nothing body as a GET.
    ''' </summary>
    Public Function [Get](ByVal path As String) As String
        Return Send(path, Nothing)
    End Function

    ' Posts the page's fields as a browser does (enabled inputs but buttons, checked radios and check
    ' boxes, selected options, text areas) with the given fields (the clicked button, edits) back to the page
    Public Function Post(ByVal path As String, ByVal ParamArray fields As String()) As String
        Dim form As New Specialized.NameValueCollection()
        ' Collects named, enabled inputs but skips button types. Radios and check boxes count only
        ' when they carry checked.
        For Each m As Match In Regex.Matches(Page, "<input\b[^>]*>")
            Dim a As Dictionary(Of String, String) = Attributes(m.Value), type As String = a("type").ToLower()
            If a("name") Is Nothing OrElse a("disabled") IsNot Nothing OrElse {"submit", "button", "image", "reset"}.Contains(type) Then Continue For
            If (type = "radio" OrElse type = "checkbox") AndAlso a("checked") Is Nothing Then Continue For
            ' A checked box with no value sends "on", and any other input without a value sends
            ' "". For example, a checked box with no value attribute named chk gives chk=on.
            form(a("name")) = If(a("value"), If(type = "checkbox", "on", ""))
        Next
        For Each m As Match In Regex.Matches(Page, "<select\b([^>]*)>(.*?)</select>", RegexOptions.Singleline)
            Dim a As Dictionary(Of String, String) = Attributes(m.Groups(1).Value), chosen As String = Nothing
            For Each o As Match In Regex.Matches(m.Groups(2).Value, "<option\b[^>]*>")
                Dim oa As Dictionary(Of String, String) = Attributes(o.Value)
                ' The first option is kept until a selected one turns up, so a select with no
                ' selection posts its first option, as a browser does.
                If chosen Is Nothing OrElse oa("selected") IsNot Nothing Then chosen = oa("value")
                If oa("selected") IsNot Nothing Then Exit For
            Next
            If a("disabled") Is Nothing AndAlso chosen IsNot Nothing Then form(a("name")) = chosen
        Next
        For Each m As Match In Regex.Matches(Page, "<textarea\b([^>]*)>(.*?)</textarea>", RegexOptions.Singleline)
            ' The text area's content is decoded from HTML, so &lt; is posted as <.
            form(Attributes(m.Groups(1).Value)("name")) = WebUtility.HtmlDecode(m.Groups(2).Value)
        Next
        ' fields holds name, value pairs, so an odd count would index past the end. A pair
        ' overwrites a field taken from the page, and a later pair overwrites an earlier one with
        ' the same name.
        For i As Integer = 0 To fields.Length - 1 Step 2
            form(fields(i)) = fields(i + 1)
        Next
        Dim body As New Text.StringBuilder()
        ' Keys keep the order in which they were added. The body ends with a trailing &.
        For Each key As String In form.AllKeys
            body.Append(Uri.EscapeDataString(key)).Append("="c).Append(Uri.EscapeDataString(form(key))).Append("&"c)
        Next
        Return Send(path, body.ToString())
    End Function

    ' A tag's attributes, decoded; absent ones read as Nothing (type as "text")
    Private Shared Function Attributes(ByVal tag As String) As Dictionary(Of String, String)
        ' The lookup ignores case, so DISABLED and disabled match. Presetting the keys means
        ' absent attributes read as Nothing instead of throwing.
        Dim a As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {{"name", Nothing}, {"value", Nothing}, {"type", "text"}, {"disabled", Nothing}, {"checked", Nothing}, {"selected", Nothing}}
        ' Only double-quoted values are read. A bare attribute such as disabled matches with an
        ' empty group and is stored as "", which is not Nothing, so it reads as present.
        For Each m As Match In Regex.Matches(tag, "\s([\w:-]+)(?:=""([^""]*)"")?")
            a(m.Groups(1).Value) = WebUtility.HtmlDecode(m.Groups(2).Value)
        Next
        Return a
    End Function

    Private Function Send(ByVal path As String, ByVal body As String) As String
        Dim request As HttpWebRequest = CType(WebRequest.Create(_url & path), HttpWebRequest)
        request.CookieContainer = Cookies
        ' Redirects are not followed, so tests can read the Location header and cookies set on the
        ' redirect reach the container.
        request.AllowAutoRedirect = False
        If body IsNot Nothing Then
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            Using w As New StreamWriter(request.GetRequestStream())
                w.Write(body)
            End Using
        End If
        Dim response As HttpWebResponse
        Try
            response = CType(request.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            response = CType(ex.Response, HttpWebResponse)
        End Try
        Using response
            Location = If(response.Headers("Location"), "")
            Page = New StreamReader(response.GetResponseStream()).ReadToEnd()
        End Using
        Return Page
    End Function

    ' Logs in through the test-owned TestSession.aspx: the session Login.aspx makes after its licence
    ' check, with the licence's values (transactions per day, AV level, international, certified forms)
    Public Function LogInAs(ByVal user As String, ByVal password As String, Optional ByVal transPerDay As Integer = -1,
                            Optional ByVal avLevel As Integer = 0, Optional ByVal intl As Boolean = True, Optional ByVal certForms As Boolean = True) As Boolean
        [Get](String.Format("TestSession.aspx?user={0}&pass={1}&tpd={2}&av={3}&intl={4}&cert={5}",
                            Uri.EscapeDataString(user), Uri.EscapeDataString(password), transPerDay, avLevel, If(intl, 1, 0), If(certForms, 1, 0)))
        ' A login counts as successful only when TestSession.aspx answers with a Location header.
        ' Any answer without one returns False.
        Return Location <> ""
    End Function

    ''' <summary>
    ''' Status errors throw here, unlike Send, and no cookie from the container is sent.
    ''' </summary>
    Public Function Bytes(ByVal path As String) As Byte()
        Using client As New WebClient()
            Return client.DownloadData(_url & path)
        End Using
    End Function
End Class
