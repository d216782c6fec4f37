' Stand-in for the G2UserSetups.clsG2EmailNote COM settings object (another program's e-mail
' setup), which is not present here. CEmailNote creates it by ProgId and reads these members late
' bound. Their values come from the plain settings file C:\MCMG2\Email\G2EmailNote.ini (one
' name=value line each; names as below, Booleans True/False; lines starting with ; are notes).
' A name the file does not give stays blank or False; a missing file leaves them all so.
Imports System.IO
Imports System.Runtime.InteropServices

<ProgId("G2UserSetups.clsG2EmailNote")> _
Public Class clsG2EmailNote

    Public Const SettingsFile As String = "C:\MCMG2\Email\G2EmailNote.ini"

    Public sAddFooterDelivered As String = "", sAddFooterLate As String = ""
    Public sAddFooterShipped As String = "", sAddHeaderDelivered As String = ""
    Public sAddHeaderLate As String = "", sAddHeaderShipped As String = "", sEmailAddr As String = ""
    Public sFooterDelivered As String = "", sFooterLate As String = "", sFooterShipped As String = ""
    Public sHeaderDelivered As String = "", sHeaderLate As String = "", sHeaderShipped As String = ""
    Public sInAcctName As String = "", sInAcctPassword As String = "", sLogoDelivered As String = ""
    Public sLogoLate As String = "", sLogoShipped As String = "", sName As String = ""
    Public sOrganization As String = "", sOutAcctName As String = "", sOutAcctPassword As String = ""
    Public sPOP3 As String = "", sPOP3Port As String = "", sReplyEmailAddr As String = ""
    Public sSMTP As String = "", sSMTPPort As String = "", sServerName As String = ""
    Public sSubjectLineDelivered As String = "", sSubjectLineLate As String = ""
    Public sSubjectLineShipped As String = ""
    Public bDisplayChrgsDelivered As Boolean, bDisplayChrgsLate As Boolean
    Public bDisplayChrgsShipped As Boolean, bDisplayComments1Delivered As Boolean
    Public bDisplayComments1Late As Boolean, bDisplayComments1Shipped As Boolean
    Public bDisplayComments2Delivered As Boolean, bDisplayComments2Late As Boolean
    Public bDisplayComments2Shipped As Boolean, bDisplayComments3Delivered As Boolean
    Public bDisplayComments3Late As Boolean, bDisplayComments3Shipped As Boolean
    Public bDisplayComments4Delivered As Boolean, bDisplayComments4Late As Boolean
    Public bDisplayComments4Shipped As Boolean, bDisplayComments5Delivered As Boolean
    Public bDisplayComments5Late As Boolean, bDisplayComments5Shipped As Boolean
    Public bDisplayShipToDelivered As Boolean, bDisplayShipToLate As Boolean
    Public bDisplayShipToShipped As Boolean, bInRememberPassword As Boolean
    Public bInSecurePassword As Boolean, bOutRememberPassword As Boolean
    Public bOutSecurePassword As Boolean, bSSLPOP3 As Boolean, bSSLSMTP As Boolean
    Public bUseInSettings As Boolean, bUseLogoDelivered As Boolean, bUseLogoLate As Boolean
    Public bUseLogoShipped As Boolean

    Public Sub New()
        If Not File.Exists(SettingsFile) Then Exit Sub
        For Each sLine As String In File.ReadAllLines(SettingsFile)
            Dim i As Integer = sLine.IndexOf("="c)
            If i > 0 AndAlso Not sLine.StartsWith(";") Then
                Dim f As Reflection.FieldInfo = Me.GetType().GetField(sLine.Substring(0, i).Trim())
                If f IsNot Nothing Then f.SetValue(Me, Convert.ChangeType(sLine.Substring(i + 1).Trim(), f.FieldType))
            End If
        Next
    End Sub
End Class
