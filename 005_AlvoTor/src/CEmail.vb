Imports System.Net.Mail
Imports System.Net

''' <summary>
''' Builds a plain-text notification from a token template and sends it over SMTP. Settings come
''' either from the property setters or from a configuration file given to the constructor.
''' </summary>
Public Class CEmail
    ''' <summary>
    ''' Set only from the configuration file, so it stays False with the parameterless constructor.
    ''' SendEmailSynchronously does not check it; the caller must.
    ''' </summary>
    Private _sendEmail As Boolean = False

    ''' <Summary>
    ''' Indicates if current email is an On Demand email sent out separate from normal processing
    ''' </Summary>
    Private _emailOnDemand As Boolean = False
    Private _fromAddress As String = String.Empty
    Private _toAddress As String = String.Empty
    Private _ccAddress As String = String.Empty
    Private _emailPriority As MailPriority = MailPriority.Normal
    Private _emailSubject As String = String.Empty
    Private _emailBody As String = String.Empty
    Private _smtpHost As String = String.Empty
    ''' <summary>
    ''' Used when neither a setter nor a numeric configuration value supplies a port.
    ''' </summary>
    Private _smtpPort As Integer = 25
    Private _smtpSSL As Boolean = False
    Private _smtpAuthentication As Boolean = False
    Private _smtpCredDomain As String = String.Empty
    Private _smtpCredUserName As String = String.Empty
    Private _smtpCredPassword As String = String.Empty
    Private _rtsID As String = String.Empty
    Private _rtsSubmitTime As String = String.Empty
    Private _rtsUser As String = String.Empty
    Private _rtsShipDate As String = String.Empty
    Private _rtsCarClass As String = String.Empty
    Private _rtsNotes As String = String.Empty
    Private Const HTML_BODY As Boolean = False
    Private Const DELIVERY_METHOD As SmtpDeliveryMethod = SmtpDeliveryMethod.Network
    Private Const DEFAULT_CREDENTIALS As Boolean = False

    Private _emailFilePath As String = String.Empty

    Private log As log4net.ILog

    Public ReadOnly Property SendEmail() As Boolean
        Get
            Return _sendEmail
        End Get
    End Property

    ''' <summary>
    ''' Readonly flag indicating if the current email message is an On Demand email.
    ''' </summary>
    Public ReadOnly Property EmailOnDemand() As Boolean
        Get
            Return _emailOnDemand
        End Get
    End Property

    Public WriteOnly Property FromAddress() As String
        Set(ByVal value As String)
            _fromAddress = value
        End Set
    End Property
    Public WriteOnly Property ToAddress() As String
        Set(ByVal value As String)
            _toAddress = value
        End Set
    End Property
    Public WriteOnly Property CCAddress() As String
        Set(ByVal value As String)
            _ccAddress = value
        End Set
    End Property
    Public WriteOnly Property EmailPriority() As MailPriority
        Set(ByVal value As MailPriority)
            _emailPriority = value
        End Set
    End Property
    Public WriteOnly Property EmailSubject() As String
        Set(ByVal value As String)
            _emailSubject = value
        End Set
    End Property
    Public WriteOnly Property EmailBody() As String
        Set(ByVal value As String)
            _emailBody = value
        End Set
    End Property
    Public WriteOnly Property SMTP_Host() As String
        Set(ByVal value As String)
            _smtpHost = value
        End Set
    End Property
    Public WriteOnly Property SMTP_Port() As Integer
        Set(ByVal value As Integer)
            _smtpPort = value
        End Set
    End Property
    Public WriteOnly Property SMTP_SSL() As Boolean
        Set(ByVal value As Boolean)
            _smtpSSL = value
        End Set
    End Property
    Public WriteOnly Property SMTP_Authentication() As Boolean
        Set(ByVal value As Boolean)
            _smtpAuthentication = value
        End Set
    End Property
    Public WriteOnly Property SMTP_CredentialDomain() As String
        Set(ByVal value As String)
            _smtpCredDomain = value
        End Set
    End Property
    Public WriteOnly Property SMTP_CredentialUserName() As String
        Set(ByVal value As String)
            _smtpCredUserName = value
        End Set
    End Property
    Public WriteOnly Property SMTP_CredentialPassword() As String
        Set(ByVal value As String)
            _smtpCredPassword = value
        End Set
    End Property

    Public WriteOnly Property RTS_ID() As String
        Set(ByVal value As String)
            _rtsID = value
        End Set
    End Property
    Public WriteOnly Property RTS_SubmitTime() As String
        Set(ByVal value As String)
            _rtsSubmitTime = value
        End Set
    End Property
    Public WriteOnly Property RTS_MachineOperator() As String
        Set(ByVal value As String)
            _rtsUser = value
        End Set
    End Property
    Public WriteOnly Property RTS_ShipDate() As String
        Set(ByVal value As String)
            _rtsShipDate = value
        End Set
    End Property
    Public WriteOnly Property RTS_CarrierClass() As String
        Set(ByVal value As String)
            _rtsCarClass = value
        End Set
    End Property
    Public WriteOnly Property RTS_Notes() As String
        Set(ByVal value As String)
            _rtsNotes = value
        End Set
    End Property

    Public WriteOnly Property EmailFilePath() As String
        Set(ByVal value As String)
            _emailFilePath = value
        End Set
    End Property

    ''' <summary>
    ''' CEmail constructor.
    ''' </summary>
    ''' <remarks>If this constructor method is used, all email
    ''' configurations must be set within the owner class.</remarks>
    Public Sub New()
        log = log4net.LogManager.GetLogger(GetType(CEmail))
    End Sub


    ''' <summary>
    ''' CEmail contructor.
    ''' </summary>
    ''' <param name="configFilePath">Configuration filepath.</param>
    ''' <remarks>If this constructor method is used, the user configuration file must be available.</remarks>
    Public Sub New(ByVal configFilePath As String)
        log = log4net.LogManager.GetLogger(GetType(CEmail))
        LoadEmailUserConfigurations(configFilePath)
    End Sub

    Public Sub SendEmailSynchronously()
        Dim email As MailMessage = Nothing
        Dim smtp As SmtpClient = Nothing
        ' Every exception is logged and swallowed here, so a failed send never reaches the caller;
        ' only the log shows it. The message is disposed whether or not the send succeeded.
        Try
            log.Debug("Beginning process to send out email")

            '
            ' load email message object
            '
            email = New MailMessage
            LoadEmailMessageObject(email)

            '
            ' load SMTP client object
            '
            smtp = New SmtpClient
            LoadSMTPClientObject(smtp)

            '
            ' send email
            '
            log.Debug("Before calling send email method")
            smtp.Send(email)
            log.Debug("Email sent without any errors received")
        Catch e As Net.Mail.SmtpException
            '
            ' the SMTP exception contains the server reply if any, 
            ' so not much more information can be offered here
            '
            log.Error("CEmail.SendEmailSynchronously - SMTP exception thrown", e)
        Catch ex As Exception
            log.Error("CEmail.SendEmailSynchronously", ex)
        Finally
            If email IsNot Nothing Then
                email.Dispose()
                email = Nothing
            End If
            If smtp IsNot Nothing Then
                smtp.Dispose()
            End If
            smtp = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Creates and loads the email message object before its will be sent.
    ''' </summary>
    Public Sub LoadEmailMessageObject(ByRef email As MailMessage)
        Dim to_Addresses() As String
        Dim cc_Addresses() As String
        Dim an_Address As String
        Try
            log.Debug("Loading System.Net.Mail object")
            '
            ' add email FROM
            '
            email.From = New MailAddress(_fromAddress)

            '
            ' test if multiple TO email addresses were specified
            '
            to_Addresses = _toAddress.Split(CChar(";"))
            For Each an_Address In to_Addresses
                If an_Address.Trim <> String.Empty Then email.To.Add(an_Address.Trim)
            Next

            '
            ' test if multiple CC email addresses were specified
            '
            cc_Addresses = _ccAddress.Split(CChar(";"))
            For Each an_Address In cc_Addresses
                If an_Address.Trim <> String.Empty Then email.CC.Add(an_Address.Trim)
            Next

            email.Priority = _emailPriority
            email.Subject = _emailSubject
            email.Body = GetEmailBody()
            ' The body is sent as plain text, so any markup in the template file appears
            ' literally.
            email.IsBodyHtml = HTML_BODY

            log.Debug("Successfully loaded System.Net.Mail object")
        Catch e As Exception
            log.Error("CEmail.LoadEmailMessageObject", e)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads the template at _emailFilePath and fills its tokens. A missing or empty path makes
    ''' StreamReader throw, and the error is rethrown to the caller.
    ''' </summary>
    Private Function GetEmailBody() As String
        Dim strRead As IO.StreamReader = Nothing
        Dim strBody As String = String.Empty
        Try
            log.Debug("Loading Email body text")

            ' open notification email body text stream to read and replace body tokens with meaningful data
            strRead = New IO.StreamReader(_emailFilePath)
            strBody = strRead.ReadToEnd

            ' replace body tokens with relevant data
            strBody = strBody.Replace("@RTSID", _rtsID)
            strBody = strBody.Replace("@SubmitTime", _rtsSubmitTime)
            strBody = strBody.Replace("@User", _rtsUser)
            strBody = strBody.Replace("@ShipDate", _rtsShipDate)
            strBody = strBody.Replace("@CarClass", _rtsCarClass)
            strBody = strBody.Replace("@ShippingNotes", _rtsNotes)

            ' return the properly formatted email body
            Return strBody.Trim
        Catch e As Exception
            log.Error("CEmail.GetEmailBody", e)
            Throw
        Finally
            If strRead IsNot Nothing Then
                strRead.Close()
                strRead.Dispose()
                strRead = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Creates and loads the SMTP client object before email will be sent.
    ''' </summary>
    ''' <param name="smtp">Create a SmtpClient object</param>
    Public Sub LoadSMTPClientObject(ByRef smtp As SmtpClient)
        Try
            log.Debug("Loading System.Mail.SmtpClient object")

            smtp.Host = _smtpHost
            smtp.Port = _smtpPort
            smtp.DeliveryMethod = DELIVERY_METHOD
            ' Set UseDefaultCredentials before assigning Credentials. Setting it replaces
            ' Credentials (False clears them), so moving it below the authentication block would
            ' discard the NetworkCredential.
            smtp.UseDefaultCredentials = DEFAULT_CREDENTIALS
            smtp.EnableSsl = _smtpSSL

            ' Without authentication, no credentials are attached and the connection is made
            ' anonymously.
            If _smtpAuthentication Then
                Dim cred As New NetworkCredential
                cred.Domain = _smtpCredDomain
                cred.UserName = _smtpCredUserName
                cred.Password = _smtpCredPassword
                smtp.Credentials = cred
            End If

            log.Debug("Successfully loaded System.Mail.SmtpClient object")
        Catch e As Exception
            log.Error("CEmail.LoadSMTPClientObject", e)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Validates basic configurations to determine if essential information is present.
    ''' This method does not conduct any validation beyond the presence of certain data.
    ''' </summary>
    ''' <returns>False = Invalid configurations, True = Valid configurations</returns>
    Public Function ValidEmailConfigurations() As Boolean
        Try
            ' From email address must be present
            If _fromAddress.Trim = String.Empty Then Return False
            ' To email address must be present
            If _toAddress.Trim = String.Empty Then Return False
            ' SMPT host must be present
            If _smtpHost.Trim = String.Empty Then Return False

            ' if SMTP authentication is required, verify that username and password are present
            If _smtpAuthentication Then
                If _smtpCredUserName.Trim = String.Empty Then Return False
                If _smtpCredPassword.Trim = String.Empty Then Return False
            End If

            Return True
        Catch e As Exception
            log.Error("CEmail.ValidEmailConfigurations", e)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Loads Email user configurations.  This is only used when the CEmail object
    ''' is instantiated as a class and has not be written to handle limited member level user configurations.
    ''' </summary>
    ''' <param name="configFilePath">User configuration file path.</param>
    ''' <remarks>This method is only called by the CEmail constructor.</remarks>
    Private Sub LoadEmailUserConfigurations(ByVal configFilePath As String)
        Dim config As CConfig = Nothing
        Try
            log.Debug("Loading Email user configurations")

            config = New CConfig(configFilePath)
            With config
                _sendEmail = .SendEmail
                _emailOnDemand = .EmailOnDemandOption
                _fromAddress = .FromEmailAddress
                _toAddress = .ToEmailAddress
                _ccAddress = .CCEmailAddress
                ' The comparison ignores case because of ToUpper. Any unrecognised value falls
                ' back to Normal, e.g. "urgent" gives Normal.
                Select Case .MessagePriority.ToUpper
                    Case "HIGH"
                        _emailPriority = MailPriority.High
                    Case "NORMAL"
                        _emailPriority = MailPriority.Normal
                    Case "LOW"
                        _emailPriority = MailPriority.Low
                    Case Else
                        _emailPriority = MailPriority.Normal
                End Select
                _emailSubject = .MessageSubject
                _smtpHost = .SMTPHost
                ' A non-numeric port leaves the default of 25 in place.
                If IsNumeric(.SMTPPort) Then _smtpPort = .SMTPPort
                _smtpSSL = .SMTPSSL
                _smtpAuthentication = .SMTPAuthentication
                _smtpCredDomain = .SMTPAuthenticationDomain
                _smtpCredUserName = .SMTPAuthenticationUserName
                _smtpCredPassword = .SMTPAuthenticationPassword
            End With
        Catch e As Exception
            log.Error("CEmail.LoadEmailUserConfigurations", e)
            ' A failed load leaves SendEmail False without rethrowing, so this constructor does
            ' not throw on a bad config. Fields assigned before the failure keep their loaded
            ' values.
            _sendEmail = False
        Finally
            config = Nothing
        End Try
    End Sub

End Class
