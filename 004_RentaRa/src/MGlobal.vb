Imports System.Web

''' <summary>
''' Holds shared constants, file paths and session key names. Module fields are initialised once, on
''' the first access, through HttpContext.Current, so that first access must happen inside a request
''' or initialisation fails.
''' </summary>
Module MGlobal

#Region "Configuration File Paths"

    Public Const WEBVIEW_COPYRIGHT = "Copyright © 2009-2012 Selveto USA. All Rights Reserved."
    Public Const WEBVIEW_BROWSER_SUPPORT = "Best viewed at a minimum 1024 x 768 resolution using Microsoft Internet Explorer 6.0+."
    ''' <summary>
    ''' MapPath turns each "~/" path into a physical path under the application folder; the result
    ''' is computed once and shared by all sessions.
    ''' </summary>
    Public ReadOnly _connectionFilePath As String = HttpContext.Current.Server.MapPath("~/App_Data/Connection/MCMG2.INI")
    Public ReadOnly _configFilePath As String = HttpContext.Current.Server.MapPath("~/App_Data/Config/RentaRaConfig.xml")
    Public ReadOnly _webBestWayFilePath As String = HttpContext.Current.Server.MapPath("~/App_Data/XMLData/Web_BestWay_Misc_T.xml")
    Public ReadOnly _uspsXMLRateFilesDirectory As String = HttpContext.Current.Server.MapPath("~/App_Data/USPSXMLRates/")
    Public ReadOnly _emailFilePath As String = HttpContext.Current.Server.MapPath("~/Email/email.txt")
    Public ReadOnly _xmlTransDirPath As String = HttpContext.Current.Server.MapPath("~/XML/")
    Public ReadOnly _log4NetConfigFilePath As String = HttpContext.Current.Server.MapPath("~/App_Data/Config/LogConfig.xml")

    Public ReadOnly _appVersion As String = String.Format("Version {0} ", My.Application.Info.Version.ToString)

    ''' <summary>
    ''' Session key names, used as indexes into Session; Login also writes several of these same
    ''' keys as string literals, so these values must not change on their own.
    ''' </summary>
    Public ReadOnly _sessionUser As String = "User"
    Public ReadOnly _sessonLoginTime As String = "LoginTime"
    Public ReadOnly _sessionAcctProfile As String = "UserAcctProfile"
    Public ReadOnly _sessionCarProfile As String = "UserCarProfile"
    Public ReadOnly _sessionIntl As String = "Intl"
    Public ReadOnly _sessionTransPerDay As String = "TransPerDay"
    Public ReadOnly _sessionShipDate As String = "ShipDate"
    Public ReadOnly _sessionBarcodeURL As String = "BarcodeURL"
    Public ReadOnly _sessionUFD As String = "UFD"
    Public ReadOnly _sessionRTS As String = "RTSID"
    Public ReadOnly _sessionAV As String = "AddressValidation"
    Public ReadOnly _sessionAcct1Num As String = "Acct1Number"
    Public ReadOnly _sessionAcct2Num As String = "Acct2Number"
    Public ReadOnly _sessionAcct3Num As String = "Acct3Number"
    Public ReadOnly _sessionAcct1Name As String = "Acct1Name"
    Public ReadOnly _sessionAcct2Name As String = "Acct2Name"
    Public ReadOnly _sessionAcct3Name As String = "Acct3Name"
    Public ReadOnly _sessionAVTool As String = "AVToolConfig"
    Public ReadOnly _sessionAVType As String = "AVTypeConfig"
    Public ReadOnly _sessionNotes As String = "Notes"
    Public ReadOnly _sessionCar As String = "Carrier"
    Public ReadOnly _sessionAddBookAttnDetail As String = "AddBookAttnDetail"
    Public ReadOnly _sessionAddBookAttnEmail As String = "AddBookAttnEmail"
    Public ReadOnly _sessionValidateOnly As String = "ValidateOnly"
    Public ReadOnly _sessionAVObj As String = "av"

#End Region


End Module
