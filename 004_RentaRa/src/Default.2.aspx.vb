Imports AlvoTor
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Drawing
Imports log4net
Imports log4net.Config

Partial Public Class _Default
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' LogManager returns the same named logger for this type every time, so a new page instance
    ''' per request does not create another logger.
    ''' </summary>
    Private log As ILog = LogManager.GetLogger(GetType(_Default))


    'Declaration for RTS tab

    'Declaration for ship to panel

    'Add new address controls

End Class
