#Region "Imports"
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports AjaxControlToolkit
Imports System.Web.UI.WebControls.WebControl
Imports System.Web
Imports System.Xml.Serialization
Imports System.Web.Security.AntiXss
#End Region

Partial Public Class _Default
    Inherits System.Web.UI.Page

End Class
