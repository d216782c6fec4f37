' Stand-in for xsp4, which crashes at start on Debian's Mono 6.8. Serves an ASP.NET site folder
' on 127.0.0.1 through System.Web.Hosting.ApplicationHost, with an HttpListener in the site's
' AppDomain handing each request to HttpRuntime.
'   mono WebHost.exe <site folder> <port>
Imports System.IO
Imports System.Net
Imports System.Web
Imports System.Web.Hosting

Module Program
    Sub Main(ByVal args As String())
        Dim site As String = Path.GetFullPath(args(0))
        Dim port As Integer = CInt(args(1))
        ' ApplicationHost loads the host class from the site's bin folder
        Dim self As String = GetType(Host).Assembly.Location
        Dim inBin As String = Path.Combine(site, "bin", Path.GetFileName(self))
        Directory.CreateDirectory(Path.Combine(site, "bin"))
        File.Copy(self, inBin, True)
        Dim h As Host = CType(ApplicationHost.CreateApplicationHost(GetType(Host), "/", site), Host)
        h.Listen(port)
        Console.WriteLine("Serving " & site & " on http://127.0.0.1:" & port & "/")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module

Public Class Host
    Inherits MarshalByRefObject

    Private _listener As HttpListener

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function

    Public Sub Listen(ByVal port As Integer)
        _listener = New HttpListener()
        _listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        _listener.Start()
        _listener.BeginGetContext(AddressOf OnContext, Nothing)
    End Sub

    Private Sub OnContext(ByVal ar As IAsyncResult)
        Dim ctx As HttpListenerContext = _listener.EndGetContext(ar)
        _listener.BeginGetContext(AddressOf OnContext, Nothing)
        Try
            HttpRuntime.ProcessRequest(New ListenerWorkerRequest(ctx))
        Catch ex As Exception
            Console.Error.WriteLine(ex)
            ctx.Response.Close()
        End Try
    End Sub
End Class

' One request: reads it from the HttpListenerContext and writes the response back to it
Public Class ListenerWorkerRequest
    Inherits HttpWorkerRequest

    Private ReadOnly _ctx As HttpListenerContext
    Private ReadOnly _body As New MemoryStream()

    Public Sub New(ByVal ctx As HttpListenerContext)
        _ctx = ctx
    End Sub

    Public Overrides Function GetUriPath() As String
        Return _ctx.Request.Url.AbsolutePath
    End Function
    Public Overrides Function GetQueryString() As String
        Dim q As String = _ctx.Request.Url.Query
        Return If(q.StartsWith("?"), q.Substring(1), q)
    End Function
    Public Overrides Function GetRawUrl() As String
        Return _ctx.Request.RawUrl
    End Function
    Public Overrides Function GetHttpVerbName() As String
        Return _ctx.Request.HttpMethod
    End Function
    Public Overrides Function GetHttpVersion() As String
        Return "HTTP/" & _ctx.Request.ProtocolVersion.ToString()
    End Function
    Public Overrides Function GetRemoteAddress() As String
        Return _ctx.Request.RemoteEndPoint.Address.ToString()
    End Function
    Public Overrides Function GetRemotePort() As Integer
        Return _ctx.Request.RemoteEndPoint.Port
    End Function
    Public Overrides Function GetLocalAddress() As String
        Return _ctx.Request.LocalEndPoint.Address.ToString()
    End Function
    Public Overrides Function GetLocalPort() As Integer
        Return _ctx.Request.LocalEndPoint.Port
    End Function
    Public Overrides Function GetServerName() As String
        Return _ctx.Request.Url.Host
    End Function
    Public Overrides Function GetAppPath() As String
        Return HttpRuntime.AppDomainAppVirtualPath
    End Function
    Public Overrides Function GetAppPathTranslated() As String
        Return HttpRuntime.AppDomainAppPath
    End Function
    Public Overrides Function GetFilePath() As String
        Return GetUriPath()
    End Function
    Public Overrides Function GetFilePathTranslated() As String
        Return MapPath(GetFilePath())
    End Function
    Public Overrides Function GetPathInfo() As String
        ' Path info is always empty and GetFilePath returns the whole URL path, so a request such
        ' as /a.aspx/extra is mapped to a file at that full path; xsp splits off the part after
        ' the file name as path info.
        Return ""
    End Function
    Public Overrides Function MapPath(ByVal virtualPath As String) As String
        Dim rel As String = virtualPath.Substring(HttpRuntime.AppDomainAppVirtualPath.TrimEnd("/"c).Length).TrimStart("/"c)
        Return Path.Combine(HttpRuntime.AppDomainAppPath, rel.Replace("/"c, Path.DirectorySeparatorChar))
    End Function
    Public Overrides Function GetKnownRequestHeader(ByVal index As Integer) As String
        Return _ctx.Request.Headers(GetKnownRequestHeaderName(index))
    End Function
    Public Overrides Function GetUnknownRequestHeader(ByVal name As String) As String
        Return _ctx.Request.Headers(name)
    End Function
    Public Overrides Function GetUnknownRequestHeaders() As String()()
        Dim list As New List(Of String())
        For Each name As String In _ctx.Request.Headers.AllKeys
            If GetKnownRequestHeaderIndex(name) < 0 Then list.Add(New String() {name, _ctx.Request.Headers(name)})
        Next
        Return list.ToArray()
    End Function
    Public Overrides Function GetServerVariable(ByVal name As String) As String
        If name = "HTTPS" Then Return "off"
        Return ""
    End Function
    Public Overrides Function GetPreloadedEntityBody() As Byte()
        Return Nothing
    End Function
    Public Overrides Function IsEntireEntityBodyIsPreloaded() As Boolean
        Return False
    End Function
    Public Overrides Function ReadEntityBody(ByVal buffer As Byte(), ByVal size As Integer) As Integer
        Return _ctx.Request.InputStream.Read(buffer, 0, size)
    End Function

    Public Overrides Sub SendStatus(ByVal statusCode As Integer, ByVal statusDescription As String)
        _ctx.Response.StatusCode = statusCode
        _ctx.Response.StatusDescription = statusDescription
    End Sub
    Public Overrides Sub SendKnownResponseHeader(ByVal index As Integer, ByVal value As String)
        SendUnknownResponseHeader(GetKnownResponseHeaderName(index), value)
    End Sub
    Public Overrides Sub SendUnknownResponseHeader(ByVal name As String, ByVal value As String)
        Select Case name.ToLowerInvariant()
            Case "content-length", "transfer-encoding", "connection", "keep-alive"
            Case "content-type" : _ctx.Response.ContentType = value
            Case "location" : _ctx.Response.RedirectLocation = value
            Case Else : _ctx.Response.Headers.Add(name, value)
        End Select
    End Sub
    Public Overrides Sub SendResponseFromMemory(ByVal data As Byte(), ByVal length As Integer)
        _body.Write(data, 0, length)
    End Sub
    Public Overrides Sub SendResponseFromFile(ByVal filename As String, ByVal offset As Long, ByVal length As Long)
        Using f As FileStream = File.OpenRead(filename)
            SendResponseFromFile(f.SafeFileHandle.DangerousGetHandle(), offset, length)
        End Using
    End Sub
    Public Overrides Sub SendResponseFromFile(ByVal handle As IntPtr, ByVal offset As Long, ByVal length As Long)
        Using f As New FileStream(New Microsoft.Win32.SafeHandles.SafeFileHandle(handle, False), FileAccess.Read)
            Dim buffer(CInt(length) - 1) As Byte
            f.Seek(offset, SeekOrigin.Begin)
            SendResponseFromMemory(buffer, f.Read(buffer, 0, buffer.Length))
        End Using
    End Sub
    Public Overrides Sub FlushResponse(ByVal finalFlush As Boolean)
        ' A flush that is not final sends nothing. The whole body is kept in _body and written,
        ' with its Content-Length, only at the final flush, so Response.Flush does not stream
        ' output to the client as it does under xsp.
        If finalFlush Then
            _ctx.Response.ContentLength64 = _body.Length
            _body.WriteTo(_ctx.Response.OutputStream)
        End If
    End Sub
    Public Overrides Sub EndOfRequest()
        _ctx.Response.Close()
    End Sub
End Class
