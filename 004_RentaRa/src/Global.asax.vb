Option Strict On
Option Explicit On

Imports System.Web.SessionState

Public Class Global_asax
    Inherits System.Web.HttpApplication

    Dim log As log4net.ILog = log4net.LogManager.GetLogger(GetType(Global_asax))

    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the application is started
        Dim fileUri As New Uri(RentaRa._log4NetConfigFilePath, UriKind.Absolute)
        log4net.Config.XmlConfigurator.Configure(fileUri)
    End Sub

    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the session is started
    End Sub

    Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires at the beginning of each request

    End Sub

    Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires upon attempting to authenticate the use

    End Sub

    Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when an error occurs
        Dim baseException As Exception = Server.GetLastError.GetBaseException
        log.Error("Global.Application_Error", baseException)

    End Sub

    Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the session ends

    End Sub

    Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the application ends
        log = Nothing
    End Sub
End Class
