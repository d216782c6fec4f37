' Validates a postal address held in the In properties and fills the Out properties with the
' corrected result, together with correction, result and DPV codes and readable messages for each.
' ValidateAddress is the entry point. It reads the configured tool and backend from AVOptions_T,
' uses CheckForSatori to choose between two families of engine calls, loads the remote server row
' from AVRemote_T when needed, and then sends the address to an AddressValidationWrapper, a
' late-bound COM task or CData's SQL Server routines. Each engine path writes the shared fields,
' and the Load*Message helpers turn the stored codes into text. Callers must construct the object
' with a connection file path, set the In properties, call ValidateAddress and then read the Out,
' code and message properties.
Imports System.Text

Public Class CAddressValidation
    'Class level variables
    Private _satori As Boolean = False
    ''' <summary>
    ''' Database access object, created only by the connection-path constructor. Every
    ''' ValidateAddress call starts with a query through it, so an instance built with the
    ''' parameterless constructor fails at that first query. ValidateAddress then returns False with
    ''' Message set.
    ''' </summary>
    Private _localData As CData = Nothing
    ''' <summary>
    ''' Port of the remote validation server, read from Port_Number_IN by LoadAVRemoteSettings. It
    ''' is given to the wrapper's PortNumber, or joined after a colon to the server name on the
    ''' mail-room path.
    ''' </summary>
    Private _remotePortNumber As Integer = 0
    ''' <summary>
    ''' Holds Address_Validation_Software_IN from the AVRemote_T row that was read; the shown code
    ''' writes it to the debug log.
    ''' </summary>
    Private _remoteAVSoftware As Integer = 0
    ''' <summary>
    ''' Remote server machine name from Server_Name_VC. SatoriMailRoomServer joins it with the port,
    ''' so SRV1 and 5000 give SRV1:5000.
    ''' </summary>
    Private _remotePC As String = String.Empty
    ''' <summary>
    ''' Channel name given to every AddressValidationWrapper this class creates, alongside the
    ''' server name and port.
    ''' </summary>
    Private Const REMOTE_CHANNEL_NAME As String = "tcpg2"

    'Class instances
    Private log As log4net.ILog = log4net.LogManager.GetLogger(GetType(CAddressValidation))

    'Class level enums
    Public Enum AVType
        ''' <summary>
        ''' LoadAddressValidationG2ConfigOptions never produces this value, but it is the default of
        ''' a fresh _avType. If it survives the load, ValidateAddress only logs a warning and
        ''' returns False.
        ''' </summary>
        Local
        ''' <summary>
        ''' Loaded from AV_Database_Options_IN = 3. A matching AVRemote_T row must be found before
        ''' any validation runs.
        ''' </summary>
        Remote
        ''' <summary>
        ''' Loaded from AV_Database_Options_IN values 0, 1 and 2. Validation runs through CData.
        ''' </summary>
        SQLServer
        ''' <summary>
        ''' Loaded from AV_Database_Options_IN = 4. It is handled only when CheckForSatori sets
        ''' _satori, which loads the remote row and then validates through SQL Server with
        ''' useRegServer True. When _satori is False, ValidateAddress has no case for it and returns
        ''' False.
        ''' </summary>
        SQLWithRemote
    End Enum
    ''' <summary>
    ''' Tool chosen by AV_Options_IN: 0 and 1 give None, 2 gives StreetRite, 3 gives AccumailGold,
    ''' and 4 and 5 give DPVwithRDI, with 5 also raising PromptForRDI.
    ''' </summary>
    Public Enum AVTool
        ''' <summary>
        ''' The default value of _avTool. It makes ValidateAddress return False before any engine is
        ''' contacted.
        ''' </summary>
        None
        AccumailGold
        StreetRite
        ''' <summary>
        ''' Switches on DPV and RDI on every path: Enable_DPV and Enable_RDI on the wrapper, UseDPV
        ''' and AssignRDI on the COM task, the True DPV arguments on the CData calls, and the DPV
        ''' code and footnote message loaders.
        ''' </summary>
        DPVwithRDI
    End Enum

    'Class level properties
    Private _avType As AVType
    Private _avTool As AVTool
    ''' <summary>
    ''' Raw correction codes from the engine. For the letter-coded results,
    ''' LoadCorrectionCodeMessage strips A to K from this field in place, so AVCorrectionCodes reads
    ''' back without those letters. On the _satori paths it holds a number that is compared against
    ''' 100 and 500.
    ''' </summary>
    Private _correctionCodes As String = String.Empty
    ''' <summary>
    ''' One readable line per correction. The _satori paths always resize it to a single element.
    ''' </summary>
    Private _correctionCodeMsgs() As String
    ''' <summary>
    ''' Failure code from the engine. LoadResultCodeMessage treats an empty string as success.
    ''' </summary>
    Private _resultCode As String = String.Empty
    Private _resultCodeMsg As String = String.Empty
    ''' <summary>
    ''' Expiry day count reported by the engine at initialisation. The wrapper paths replace 0, and
    ''' the mail-room path replaces 0 or less, with -2112; RemoteStreetRite stores 0.
    ''' </summary>
    Private _avExpDays As Integer
    ''' <summary>
    ''' LoadDPVCodeMessage looks only at the first character, while LoadSatoriDPVCodeMessage
    ''' compares the whole trimmed value.
    ''' </summary>
    Private _dpvCode As String = String.Empty
    Private _dpvCodeMsg As String = String.Empty
    ''' <summary>
    ''' Concatenated two-character footnote pairs, decoded by LoadSatoriDPVFootNoteMessage.
    ''' </summary>
    Private _dpvFootNote As String = String.Empty
    Private _dpvFootNoteMsg As String = String.Empty
    ''' <summary>
    ''' Set True when AV_Options_IN is 5; other option values leave it as it was.
    ''' </summary>
    Private _promptForRDI As Boolean
    ''' <summary>
    ''' Recomputed by every ValidateAddress call that reaches the end of its Try block, so a failed
    ''' retry clears an earlier success. A call that raises an exception leaves it unchanged.
    ''' </summary>
    Private _validated As Boolean
    ''' <summary>
    ''' Current local time as text. It is stamped whether validation succeeded or failed, but not
    ''' when an exception was raised.
    ''' </summary>
    Private _validationDate As String = String.Empty
    ''' <summary>
    ''' Error text for the caller: an exception message, a server error or CData's message,
    ''' depending on which path failed. Success paths do not clear it.
    ''' </summary>
    Private _message As String = String.Empty

    'Business Name before validation
    Private _inCompanyName As String
    'Address1 before validation
    Private _inAddress1 As String
    'Address2 before validation
    Private _inAddress2 As String
    'Address3 before validation
    Private _inAddress3 As String
    'City before validation
    Private _inCity As String
    'State before validation
    Private _inState As String
    'ZIP before validation
    Private _inZIPCode As String
    'ZIP+4 before validation
    Private _inPlus4 As String = String.Empty
    'Residential type before validation
    Private _inResFlag As Boolean
    'Business Name after validation
    Private _outCompanyName As String
    'Address1 after validation
    Private _outAddress1 As String
    'Address2 after validation
    Private _outAddress2 As String
    'Address3 after validation
    Private _outAddress3 As String
    'City after validation
    Private _outCity As String
    'State after validation
    Private _outState As String
    'ZIP after validation
    Private _outZIPCode As String
    'ZIP+4 after validation
    Private _outPlus4 As String
    'Residential type after validation
    Private _outResFlag As Boolean

    ''' <summary>
    ''' True only after the most recent ValidateAddress call ended normally with a successful engine
    ''' result.
    ''' </summary>
    Public ReadOnly Property AddressValidated() As Boolean
        Get
            Return _validated
        End Get
    End Property

    Public ReadOnly Property AddressValidationDate() As String
        Get
            Return _validationDate
        End Get
    End Property

    ''' <summary>
    ''' ValidateAddress reloads this from AVOptions_T, so a value set here survives only when the
    ''' stored option value is one the loader does not recognise.
    ''' </summary>
    Public Property SystemConfiguredAVType() As AVType
        Get
            Return _avType
        End Get
        Set(ByVal value As AVType)
            _avType = value
        End Set
    End Property

    ''' <summary>
    ''' Overwritten in the same way by the loader for AV_Options_IN values 0 to 5.
    ''' </summary>
    Public Property SystemConfiguredAVTool() As AVTool
        Get
            Return _avTool
        End Get
        Set(ByVal value As AVTool)
            _avTool = value
        End Set
    End Property

    Public Property AVCorrectionCodes() As String
        Get
            Return _correctionCodes
        End Get
        Set(ByVal value As String)
            _correctionCodes = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the array itself, not a copy, so changes the caller makes to its elements show up in
    ''' this instance.
    ''' </summary>
    Public Property AVCorrectionCodeMessages() As String()
        Get
            Return _correctionCodeMsgs
        End Get
        Set(ByVal value As String())
            _correctionCodeMsgs = value
        End Set
    End Property

    Public Property AVResultCode() As String
        Get
            Return _resultCode
        End Get
        Set(ByVal value As String)
            _resultCode = value
        End Set
    End Property

    Public Property AVResultCodeMessage() As String
        Get
            Return _resultCodeMsg
        End Get
        Set(ByVal value As String)
            _resultCodeMsg = value
        End Set
    End Property

    Public Property AVDPVCode() As String
        Get
            Return _dpvCode
        End Get
        Set(ByVal value As String)
            _dpvCode = value
        End Set
    End Property

    Public Property AVDPVCodeMessage() As String
        Get
            Return _dpvCodeMsg
        End Get
        Set(ByVal value As String)
            _dpvCodeMsg = value
        End Set
    End Property

    Public Property AVDPVFootNote() As String
        Get
            Return _dpvFootNote
        End Get
        Set(ByVal value As String)
            _dpvFootNote = value
        End Set
    End Property

    Public Property AVDPVFootNoteMessage() As String
        Get
            Return _dpvFootNoteMsg
        End Get
        Set(ByVal value As String)
            _dpvFootNoteMsg = value
        End Set
    End Property

    Public Property AVExpirationDays() As Integer
        Get
            Return _avExpDays
        End Get
        Set(ByVal value As Integer)
            _avExpDays = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing in this class acts on this flag; it is exposed only for the caller to read.
    ''' </summary>
    Public Property PromptForRDI() As Boolean
        Get
            Return _promptForRDI
        End Get
        Set(ByVal value As Boolean)
            _promptForRDI = value
        End Set
    End Property

    ''' <summary>
    ''' Read it after ValidateAddress returns False. A success leaves any earlier text in place.
    ''' </summary>
    Public Property Message() As String
        Get
            Return _message
        End Get
        Set(ByVal value As String)
            _message = value
        End Set
    End Property

    ''' <summary>
    ''' CheckForSatori overwrites this on every ValidateAddress call that gets past the None check.
    ''' </summary>
    Public Property Satori() As Boolean
        Get
            Return _satori
        End Get
        Set(ByVal value As Boolean)
            _satori = value
        End Set
    End Property

    ''' <summary>
    ''' Overwritten by LoadAVRemoteSettings whenever a remote path runs. The same holds for
    ''' RemotePortNumber.
    ''' </summary>
    Public Property RemoteServerName() As String
        Get
            Return _remotePC
        End Get
        Set(ByVal value As String)
            _remotePC = value
        End Set
    End Property

    Public Property RemotePortNumber() As Integer
        Get
            Return _remotePortNumber
        End Get
        Set(ByVal value As Integer)
            _remotePortNumber = value
        End Set
    End Property

    ''' <summary>
    ''' The In string properties other than InPlus4 start as Nothing. The remote paths call Trim on
    ''' the ones they send, so each must be set, even to an empty string, or the call throws and
    ''' ValidateAddress returns False.
    ''' </summary>
    Public Property InCompanyName() As String
        Get
            Return _inCompanyName
        End Get
        Set(ByVal value As String)
            _inCompanyName = value
        End Set
    End Property

    Public Property InAddress1() As String
        Get
            Return _inAddress1
        End Get
        Set(ByVal value As String)
            _inAddress1 = value
        End Set
    End Property

    Public Property InAddress2() As String
        Get
            Return _inAddress2
        End Get
        Set(ByVal value As String)
            _inAddress2 = value
        End Set
    End Property

    Public Property InAddress3() As String
        Get
            Return _inAddress3
        End Get
        Set(ByVal value As String)
            _inAddress3 = value
        End Set
    End Property

    Public Property InCity() As String
        Get
            Return _inCity
        End Get
        Set(ByVal value As String)
            _inCity = value
        End Set
    End Property

    Public Property InState() As String
        Get
            Return _inState
        End Get
        Set(ByVal value As String)
            _inState = value
        End Set
    End Property

    Public Property InZIPCode() As String
        Get
            Return _inZIPCode
        End Get
        Set(ByVal value As String)
            _inZIPCode = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty string. The wrapper paths for AccumailGold, DPVwithRDI and Satori send
    ''' it; the StreetRite path and the mail-room task do not.
    ''' </summary>
    Public Property InPlus4() As String
        Get
            Return _inPlus4
        End Get
        Set(ByVal value As String)
            _inPlus4 = value
        End Set
    End Property

    Public Property InResidentialFlag() As Boolean
        Get
            Return _inResFlag
        End Get
        Set(ByVal value As Boolean)
            _inResFlag = value
        End Set
    End Property

    Public Property OutCompanyName() As String
        Get
            Return _outCompanyName
        End Get
        Set(ByVal value As String)
            _outCompanyName = value
        End Set
    End Property

    ''' <summary>
    ''' On the mail-room path this receives the task's AddressLine2 whenever that line is not blank,
    ''' and AddressLine1 moves to OutAddress2.
    ''' </summary>
    Public Property OutAddress1() As String
        Get
            Return _outAddress1
        End Get
        Set(ByVal value As String)
            _outAddress1 = value
        End Set
    End Property

    Public Property OutAddress2() As String
        Get
            Return _outAddress2
        End Get
        Set(ByVal value As String)
            _outAddress2 = value
        End Set
    End Property

    ''' <summary>
    ''' RemoteSatori and SatoriMailRoomServer do not write this, so it keeps whatever value it had
    ''' before.
    ''' </summary>
    Public Property OutAddress3() As String
        Get
            Return _outAddress3
        End Get
        Set(ByVal value As String)
            _outAddress3 = value
        End Set
    End Property

    Public Property OutCity() As String
        Get
            Return _outCity
        End Get
        Set(ByVal value As String)
            _outCity = value
        End Set
    End Property

    Public Property OutState() As String
        Get
            Return _outState
        End Get
        Set(ByVal value As String)
            _outState = value
        End Set
    End Property

    ''' <summary>
    ''' After a successful ValidateAddress it may also carry the ZIP+4, for example 12345-6789,
    ''' added by AppendPlus4ToZIP.
    ''' </summary>
    Public Property OutZIPCode() As String
        Get
            Return _outZIPCode
        End Get
        Set(ByVal value As String)
            _outZIPCode = value
        End Set
    End Property

    ''' <summary>
    ''' Stays separate even after it has been appended to OutZIPCode.
    ''' </summary>
    Public Property OutPlus4() As String
        Get
            Return _outPlus4
        End Get
        Set(ByVal value As String)
            _outPlus4 = value
        End Set
    End Property

    ''' <summary>
    ''' Filled only when DPV with RDI runs; otherwise it keeps its earlier value.
    ''' </summary>
    Public Property OutResidentialFlag() As Boolean
        Get
            Return _outResFlag
        End Get
        Set(ByVal value As Boolean)
            _outResFlag = value
        End Set
    End Property

#Region "Public Methods"

    ''' <summary>
    ''' 1.30 Default constructor for CAddressValidation
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' 1.30 Overloaded constructor for CAddressValidation - uses database connection
    ''' </summary>
    ''' <param name="connectionFilePath">path of the UDL file</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal connectionFilePath As String)

        ' Required for validation, because ValidateAddress first queries AVOptions_T through this
        ' object.
        _localData = New CData(connectionFilePath)

    End Sub

    ''' <summary>
    ''' 1.30 Verify address validation configuration and perform address validation
    ''' </summary>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Function ValidateAddress() As Boolean

        ' Stays False on any path that does not assign it, for example AVType.Local, a missing
        ' remote row, or SQLWithRemote when _satori is False.
        Dim rtnVar As Boolean = False

        Try

            log.Debug("Attempting to process Address Validation")

            ' Must run first. It sets _avTool and _avType, which decide every branch below and
            ' which CheckForSatori reads.
            LoadAddressValidationG2ConfigOptions()

            ' AV_Options_IN values 0 and 1 end here with False, and no engine is contacted.
            If _avTool = AVTool.None Then

                log.Debug("WebView not configured in EMS to use Address Validation")

                rtnVar = False

            Else

                'Check if Satori or Accumail
                CheckForSatori()

                ' When _satori is True, the tool matters only inside the called methods. Remote
                ' goes to the COM mail-room task instead of the wrapper.
                If _satori Then
                    Select Case _avType
                        Case AVType.Local
                            log.Warn("Local Address Validation NOT available for RentaRa")

                        Case AVType.SQLServer
                            log.Debug("SQL Server Address Validation")
                            rtnVar = SQLServerAddressValidation()

                        Case AVType.Remote
                            ' Loads the server name and port that SatoriMailRoomServer joins into
                            ' MailRoomServer. Without a matching AVRemote_T row, that call is
                            ' skipped.
                            If LoadAVRemoteSettings() Then
                                log.Debug(" Start SatoriMailRoomServer() ")
                                rtnVar = SatoriMailRoomServer()
                            Else
                                log.Warn("Unable to load Remote Address Validation configurations for RentaRa")
                            End If

                        Case AVType.SQLWithRemote
                            ' The remote row is loaded here, but the validation itself goes
                            ' through SQL Server. SQLServerAddressValidation sees this type and
                            ' passes useRegServer True to CData.
                            If LoadAVRemoteSettings() Then
                                rtnVar = SQLServerAddressValidation()
                            Else
                                log.Warn("Unable to load Remote Address Validation configurations for RentaRa")
                            End If
                    End Select
                Else
                    ' When _satori is False, Remote chooses the wrapper method by tool, and
                    ' SQLWithRemote has no case, so it returns False.
                    Select Case _avType
                        Case AVType.Local
                            'Not supported - show warning
                            log.Warn("Local Address Validation NOT available for RentaRa")

                        Case AVType.Remote
                            log.Debug("Remote Address Validation")

                            If LoadAVRemoteSettings() Then
                                ' AccumailGold falls to Case Else and runs without DPV. DPVwithRDI
                                ' runs the same method with DPV and RDI switched on.
                                Select Case _avTool
                                    Case AVTool.StreetRite
                                        rtnVar = RemoteStreetRite()
                                    Case AVTool.DPVwithRDI
                                        rtnVar = RemoteAccumail(True)
                                    Case Else
                                        rtnVar = RemoteAccumail(False)
                                End Select
                            Else
                                log.Warn("Unable to load Remote Address Validation configurations for RentaRa")
                            End If

                        Case AVType.SQLServer
                            log.Debug("SQL Server Address Validation")
                            rtnVar = SQLServerAddressValidation()
                    End Select
                End If
            End If

            ' Stamped on every path that gets this far, including failures, so a date alone does
            ' not mean success.
            _validationDate = Date.Now.ToString

            ' Only a success gets the ZIP+4 appended, after the engine has filled OutZIPCode and
            ' OutPlus4.
            If rtnVar Then
                _validated = True

                'Append ZIP+4
                AppendPlus4ToZIP()
            Else
                _validated = False    'Reset this value
            End If

            Return rtnVar

        Catch ex As Exception
            ' The loaders and most engine methods rethrow, so their exceptions land here.
            ' _validated and the validation date keep their previous values.
            log.Error("CAddressValidation.ValidateAddress", ex)

            _message = ex.Message

            Return False
        End Try

    End Function

    ''' <summary>
    ''' 1.33 Load EMS configurations for WebView Address Validation
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub LoadAddressValidationG2ConfigOptions()

        Dim dtr As System.Data.DataTableReader = Nothing

        Try

            log.Debug("Attempting to retrieve EMS configurations for WebView Address Validation")

            ' Reads every row. If there are several, the recognised values of the last row read
            ' win.
            dtr = _localData.GetDataTableReader("SELECT * FROM AVOptions_T")

            If dtr.HasRows Then
                While dtr.Read
                    Dim tmpValue As Object

                    'AccumailGold/StreetRite/DPV with RDI
                    tmpValue = dtr("AV_Options_IN")

                    ' tmpValue is an Object, so these comparisons convert the column value at run
                    ' time. A number outside 0 to 5 matches nothing and leaves _avTool unchanged.
                    If tmpValue = 0 OrElse tmpValue = 1 Then
                        'Dont use Address Validation
                        _avTool = AVTool.None
                    ElseIf tmpValue = 2 Then
                        'Use StreetRite
                        _avTool = AVTool.StreetRite
                    ElseIf tmpValue = 3 Then
                        'Use AccumailGold
                        _avTool = AVTool.AccumailGold
                    ElseIf tmpValue = 4 Then
                        'Use DPV with RDI
                        _avTool = AVTool.DPVwithRDI
                    ElseIf tmpValue = 5 Then
                        'Use DPV with RDI and Prompt
                        _avTool = AVTool.DPVwithRDI
                        _promptForRDI = True
                    End If

                    'Software (SQLServer/Remote/SQLServer with Remote)
                    tmpValue = dtr("AV_Database_Options_IN")

                    ' Values 0, 1 and 2 all select SQLServer. Anything outside 0 to 4 leaves
                    ' _avType unchanged, which on a fresh instance is AVType.Local.
                    If tmpValue = 0 Then
                        _avType = AVType.SQLServer
                    ElseIf tmpValue = 1 Then
                        _avType = AVType.SQLServer
                    ElseIf tmpValue = 2 Then
                        _avType = AVType.SQLServer
                    ElseIf tmpValue = 3 Then
                        _avType = AVType.Remote
                    ElseIf tmpValue = 4 Then
                        _avType = AVType.SQLWithRemote
                    End If

                End While

                log.Debug("Successfully retrieved EMS configurations for WebView Address Validation")

            Else
                ' With no rows both settings stay as they were. On a fresh instance _avTool is
                ' None, so ValidateAddress returns False.
                log.Warn("WebView Address Validation not configured in EMS")
            End If

        Catch ex As Exception
            log.Error("RTS.LoadAddressValidationG2ConfigOptions", ex)
            ' Rethrown so that ValidateAddress records the message and returns False. The Finally
            ' block still closes the reader.
            Throw
        Finally
            If Not dtr Is Nothing Then
                dtr.Close()
                dtr = Nothing
            End If
        End Try

    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' 1.30 Address validate using Accumail/AccumailGold
    ''' </summary>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Private Function RemoteAccumail(ByVal useDPV As Boolean) As Boolean

        ' Declared outside the Try block so that Finally can drop the reference whatever happens.
        Dim avw As AddressValidationClient.AddressValidationWrapper = Nothing

        Try

            log.Debug("Attempting to process AV Remote Accumail")

            avw = New AddressValidationClient.AddressValidationWrapper()

            With avw
                ' The connection settings come from LoadAVRemoteSettings, which ValidateAddress
                ' runs just before calling this method.
                .PortNumber = _remotePortNumber
                .ChannelName = CAddressValidation.REMOTE_CHANNEL_NAME
                .RemoteMachineName = _remotePC
                ' AccumailGold, street standardisation, aliases and mixed-case output are switched
                ' on whatever useDPV is.
                .AccumailGold = True
                .Standardize_Streets = True
                .Use_Alias = True
                .Use_Mixed_Case = True

                'DPV with RDI
                If useDPV Then
                    .Enable_DPV = True
                    .Enable_RDI = True
                Else
                    .Enable_DPV = False
                    .Enable_RDI = False
                End If

                .Show_Errors = True

                ' Initialize runs after all options are set and before ExpirationDays is read, so
                ' the expiry comes from the engine as configured.
                .Initialize()

                ' Convert.ToInt32 throws if ExpirationDays cannot be converted. The exception is
                ' rethrown below.
                _avExpDays = Convert.ToInt32(.ExpirationDays)

                ' A zero count is replaced by -2112, so this path never leaves 0 in
                ' AVExpirationDays.
                If _avExpDays = 0 Then
                    _avExpDays = -2112
                End If

                ' Inputs are trimmed before they are sent. A Nothing input throws at its Trim
                ' call.
                .CompanyName = _inCompanyName.Trim
                .Address1 = _inAddress1.Trim
                .Address2 = _inAddress2.Trim
                .Address3 = _inAddress3.Trim
                .City = _inCity.Trim
                .State = _inState.Trim
                .ZipCode = _inZIPCode.Trim
                .Plus4 = _inPlus4.Trim

                ' Validate decides the branch. On success the wrapper's fields hold the corrected
                ' address, which is copied back field by field.
                If .Validate Then
                    log.Debug("Address validated via AV Remote Accumail")

                    _outCompanyName = .CompanyName
                    _outAddress1 = .Address1
                    _outAddress2 = .Address2
                    _outAddress3 = .Address3
                    _outCity = .City
                    _outState = .State
                    _outZIPCode = .ZipCode
                    _outPlus4 = .Plus4
                    _correctionCodes = .Corrections

                    ' DPV output is read only when requested. Its message is built straight after
                    ' _dpvCode is set, because LoadDPVCodeMessage reads that field.
                    If useDPV Then
                        _outResFlag = .RDI
                        _dpvCode = .DPVCodes

                        LoadDPVCodeMessage()
                    End If

                    ' LoadCorrectionCodeMessage also strips A to K from _correctionCodes.
                    ' _resultCode is cleared next so that LoadResultCodeMessage writes the success
                    ' text.
                    LoadCorrectionCodeMessage()
                    _resultCode = String.Empty
                    LoadResultCodeMessage()

                    Return True
                Else
                    log.Debug("Unable to validate address via AV Remote Accumail")

                    ' The wrapper's error code is mapped to text; for example, 6 gives the
                    ' no-street-address message. A code outside the table keeps the earlier text.
                    _resultCode = .ErrorCode

                    LoadResultCodeMessage()

                    _message = .ServerError

                    Return False
                End If
            End With


        Catch ex As Exception
            log.Error("CAddressValidation.RemoteAccumail", ex)
            ' Rethrown to ValidateAddress, which sets Message and returns False.
            Throw
        Finally
            avw = Nothing
        End Try

    End Function

    ''' <summary>
    ''' 1.30 Address validate using StreetRite
    ''' </summary>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Private Function RemoteStreetRite() As Boolean

        Dim avw As AddressValidationClient.AddressValidationWrapper = Nothing

        Try

            log.Debug("Attempting to process AV Remote StreetRite")

            avw = New AddressValidationClient.AddressValidationWrapper()

            With avw
                .PortNumber = _remotePortNumber
                .ChannelName = CAddressValidation.REMOTE_CHANNEL_NAME
                .RemoteMachineName = _remotePC
                ' AccumailGold is False here. Unlike RemoteAccumail, Initialize is called before
                ' Use_Mixed_Case is set, and no DPV, alias, standardisation or error options are
                ' given.
                .AccumailGold = False
                .Initialize()
                .Use_Mixed_Case = True

                ' No expiry is read on this path, so 0 is stored.
                _avExpDays = 0

                ' Plus4 is not sent, yet the returned Plus4 is still copied on success.
                .CompanyName = _inCompanyName.Trim
                .Address1 = _inAddress1.Trim
                .Address2 = _inAddress2.Trim
                .Address3 = _inAddress3.Trim
                .City = _inCity.Trim
                .State = _inState.Trim
                .ZipCode = _inZIPCode.Trim

                If .Validate Then
                    log.Debug("Address validated via AV Remote StreetRite")

                    _outCompanyName = .CompanyName
                    _outAddress1 = .Address1
                    _outAddress2 = .Address2
                    _outAddress3 = .Address3
                    _outCity = .City
                    _outState = .State
                    _outZIPCode = .ZipCode
                    _outPlus4 = .Plus4
                    _correctionCodes = .Corrections

                    ' No DPV messages are built here, only the correction text and the success
                    ' text.
                    LoadCorrectionCodeMessage()
                    _resultCode = String.Empty
                    LoadResultCodeMessage()

                    Return True
                Else
                    log.Debug("Unable to validate address via AV Remote StreetRite")

                    ' Failure is handled as in RemoteAccumail: the code, its mapped text and the
                    ' server's error string.
                    _resultCode = .ErrorCode

                    LoadResultCodeMessage()

                    _message = .ServerError

                    Return False
                End If


            End With

        Catch ex As Exception
            log.Error("CAddressValidation.RemoteStreetRite", ex)
            Throw
        Finally
            avw = Nothing
        End Try

    End Function

    ''' <summary>
    ''' 1.30 Address validate using Satori Software
    ''' </summary>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Private Function RemoteSatori(ByVal useDPV As Boolean) As Boolean

        Dim avw As AddressValidationClient.AddressValidationWrapper = Nothing

        Try
            log.Debug("Attempting to process AV Remote Satori")

            avw = New AddressValidationClient.AddressValidationWrapper

            With avw
                .PortNumber = _remotePortNumber
                .ChannelName = CAddressValidation.REMOTE_CHANNEL_NAME
                .RemoteMachineName = _remotePC
                ' Uses the same wrapper with its Satori flag set, capitalisation on, and county
                ' and lot assignment off. CityFormat 0 matches the value SatoriMailRoomServer sets
                ' on its task.
                .Satori = True
                .AccumailGold = False
                .Capitalize = True
                .AssignCounty = False
                .AssignLot = False
                .CityFormat = 0

                'DPV with RDI
                If useDPV Then
                    .Enable_DPV = True
                    .Enable_RDI = True
                Else
                    .Enable_DPV = False
                    .Enable_RDI = False
                End If

                .Show_Errors = True
                .Initialize()

                ' Expiry is handled as in RemoteAccumail: a zero count becomes -2112.
                _avExpDays = Convert.ToInt32(.ExpirationDays)

                If _avExpDays = 0 Then
                    _avExpDays = -2112
                End If

                ' Address3 is neither sent nor read back on this path.
                .CompanyName = _inCompanyName.Trim
                .Address1 = _inAddress1.Trim
                .Address2 = _inAddress2.Trim
                .City = _inCity.Trim
                .State = _inState.Trim
                .ZipCode = _inZIPCode.Trim
                .Plus4 = _inPlus4.Trim

                If .Validate Then
                    log.Debug("Address validated via AV Remote Satori")

                    _outCompanyName = .CompanyName
                    _outAddress1 = .Address1
                    _outAddress2 = .Address2
                    _outCity = .City
                    _outState = .State
                    _outZIPCode = .ZipCode

                    ' Each DPV code and footnote is stored before its loader runs, because the
                    ' loaders read those fields.
                    If useDPV Then
                        _dpvCode = .DPVCodes

                        LoadSatoriDPVCodeMessage()

                        _dpvFootNote = .FootNotes

                        LoadSatoriDPVFootNoteMessage()

                        _outResFlag = .ResidentialFlag
                    End If

                    ' The wrapper's error code becomes the correction code, and its own message
                    ' replaces any built text, so no lookup table is used. _resultCode and its
                    ' message are not cleared on this success path.
                    _correctionCodes = .ErrorCode

                    ' ReDim creates a one-element array, which then holds the wrapper's message.
                    ReDim _correctionCodeMsgs(0)
                    _correctionCodeMsgs(0) = .ErrorCodeMessage

                    Return True
                Else
                    log.Debug("Unable to validate address via AV Remote Satori")

                    ' On failure the text comes from the wrapper rather than from
                    ' LoadResultCodeMessage.
                    _resultCode = .ErrorCode
                    _resultCodeMsg = .ErrorCodeMessage
                    _message = .ServerError

                    Return False
                End If

            End With

        Catch ex As Exception
            log.Error("CAddressValidation.RemoteSatori", ex)

            ' The server error text is captured before the exception is rethrown.
            _message = avw.ServerError

            Throw
        Finally
            avw = Nothing
        End Try

    End Function

    ''' <summary>
    ''' 1.18.5  SatoriMailRoomServer late bound to MRTK
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SatoriMailRoomServer() As Boolean
        ' Late-bound COM objects: every member call below is resolved at run time, so a wrong
        ' member name fails only when that line is reached.
        Dim Satori As Object = Nothing
        Dim Task As Object = Nothing
        Try
            log.Debug("Create - MRTKFACTORY.MRTKObjFactory.1")

            ' CreateObject throws if the ProgID is not registered. The Catch block turns that into
            ' False with a fixed message.
            Satori = CreateObject("MRTKFACTORY.MRTKObjFactory.1")

            log.Debug("Expires - " + Satori.ExpirationDays)

            'Important Note!!: If customer has second set of Satori licenses - means 2 set of DLL's running, 1 set for mailroom, 1 per process
            'then we do NOT want to pass the 6 for the 2nd call in for coding Satori
            If Satori.IsObjectExpired(6) = 0 Then
                ' Reached only when IsObjectExpired returns 0, the same test CheckForSatori uses.
                ' Any other result returns False without setting Message.
                log.Debug("GetDaysRemaining " + _avExpDays.ToString)

                ' _avExpDays is passed to GetDaysRemaining and then tested; any value of zero or
                ' less becomes -2112.
                Satori.GetDaysRemaining(_avExpDays)

                If _avExpDays <= 0 Then
                    _avExpDays = -2112
                End If
            Else
                Return False
            End If

            log.Debug("Create - MRTKTask.ZIPTask.1")

            Task = CreateObject("MRTKTask.ZIPTask.1")

            ' Server and port are joined; for example, SRV1 and 5000 give SRV1:5000.
            Task.MailRoomServer = _remotePC + ":" + _remotePortNumber.ToString

            log.Debug(Task.MailRoomServer)

            Task.PrepareTask()              'Redim's array so not to get errors when calling set functions

            Task.Capitalize = True

            log.Debug(Task.MailRoomServer)

            Task.AssignCounty = False
            Task.AssignLOT = False
            Task.CityFormat = 0             'Standard formatting

            ' Called after the options are set and before the address fields are filled.
            Task.ClearAddress()

            ' Address3 and Plus4 are not sent to the task.
            Task.BusinessName = _inCompanyName.Trim
            Task.AddressLine1 = _inAddress1.Trim
            Task.AddressLine2 = _inAddress2.Trim
            Task.City = _inCity.Trim
            Task.State = _inState.Trim
            Task.ZipCode = _inZIPCode.Trim


            log.Debug("Address - " + Task.BusinessName + " " + Task.AddressLine1 + " " + Task.City + " " + Task.ZipCode + " ")

            ' DPV and RDI follow the tool. DPVFailureAsError is set only when DPV is on.
            If _avTool = AVTool.DPVwithRDI Then
                Task.UseDPV = True
                Task.DPVFailureAsError = True
                Task.AssignRDI = True
            Else
                Task.UseDPV = False
                Task.AssignRDI = False
            End If

            log.Debug("CheckAddress")

            Task.CheckAddress()

            ' Error codes below 100 or from 500 upward count as success, so 25 succeeds and 216
            ' fails. SQLServerAddressValidation applies the same 100 to 499 failure range.
            If Task.ErrorCodes < 100 Or Task.ErrorCodes >= 500 Then

                ' All output on this path is trimmed and upper-cased, unlike the wrapper paths.
                _outCompanyName = Task.BusinessName.Trim.ToUpper

                ' A non-blank AddressLine2 is taken as the primary line. With AddressLine1 STE 100
                ' and AddressLine2 123 MAIN ST, OutAddress1 becomes 123 MAIN ST and OutAddress2
                ' becomes STE 100.
                If Not Task.AddressLine2.ToString.Trim = String.Empty Then
                    _outAddress1 = Task.AddressLine2.Trim.ToUpper
                    _outAddress2 = Task.AddressLine1.Trim.ToUpper
                Else
                    _outAddress1 = Task.AddressLine1.Trim.ToUpper
                    _outAddress2 = Task.AddressLine2.Trim.ToUpper
                End If

                'Task.AddressLine3 is never used in coding = remains the Address3 - input value
                _outCity = Task.City.Trim.ToUpper
                _outState = Task.State.Trim.ToUpper
                _outZIPCode = Task.ZipCode.Trim.ToUpper

                If _avTool = AVTool.DPVwithRDI Then
                    ' Stored before LoadSatoriDPVCodeMessage because that method reads _dpvCode;
                    ' the footnotes follow the same order.
                    _dpvCode = Task.DPVIndicator

                    LoadSatoriDPVCodeMessage()

                    _dpvFootNote = Task.DPVFootnotes

                    LoadSatoriDPVFootNoteMessage()

                    _outResFlag = Task.IsResidence
                End If

                ' The numeric code is stored as text. The task's own string supplies the message,
                ' so LoadSatoriCorrectionCodeMessage is not used here.
                _correctionCodes = Task.ErrorCodes

                'This sets the string array
                ReDim _correctionCodeMsgs(0)

                'This sets the array slot - make sure not to refer to the array during
                'the actual populate process otherwise you will get errors since now
                'you would be trying to set the 1st string pointer element with
                'a reference to a string pointing to the 2nd string pointer element - which
                'doesn't exist - one existing index to the array of strings
                _correctionCodeMsgs(0) = Task.ErrorCodeString(False)

                Return True
            Else
                ' On failure the numeric error and the task's text become the result code and its
                ' message. Message is not set on this path.
                _resultCode = Task.ErrorCodes
                _resultCodeMsg = Task.ErrorCodeString(False)

                Return False
            End If
        Catch ex As Exception
            ' Unlike the other engine methods, this one does not rethrow. It sets a fixed message
            ' and returns False.
            log.Error("CAddressValidation.SatoriMailRoomServer", ex)
            _message = "Unable to process address validation using Satori Software"
            Return False
        End Try

    End Function

    ''' <summary>
    ''' 1.30 Address validate using SQL Server
    ''' </summary>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Private Function SQLServerAddressValidation() As Boolean

        Dim rtnVar As Boolean = False
        Dim useRegServer As Boolean = False

        Try

            ' useRegServer is True only for SQLWithRemote with _satori set, the one combination
            ' where ValidateAddress loads the remote row before coming here.
            If _satori And _avType = AVType.SQLWithRemote Then
                useRegServer = True
            End If

            ' _avTool is never None here, because ValidateAddress stops earlier for None.
            Select Case _avTool
                Case AVTool.AccumailGold
                    If _satori Then
                        log.Debug("Attempting to process SQL Server Address Validation - Satori")

                        ' AccumailGold and StreetRite make the same call when _satori is True. The
                        ' tool only changes the second argument of the non-Satori call.
                        rtnVar = _localData.ProcessSatoriSQLServerAddressValidation(Me, False, useRegServer)

                        ' Runs whether or not the call succeeded, so failure codes also get text.
                        LoadSatoriCorrectionCodeMessage()
                    Else
                        log.Debug("Attempting to process SQL Server Address Validation - Accumail")

                        rtnVar = _localData.ProcessSQLServerAddressValidation(Me, True, False)
                    End If
                Case AVTool.StreetRite
                    If _satori Then
                        log.Debug("Attempting to process SQL Server Address Validation - Satori")

                        rtnVar = _localData.ProcessSatoriSQLServerAddressValidation(Me, False, useRegServer)

                        LoadSatoriCorrectionCodeMessage()
                    Else
                        log.Debug("Attempting to process SQL Server Address Validation - StreetRite")

                        rtnVar = _localData.ProcessSQLServerAddressValidation(Me, False, False)
                    End If
                Case AVTool.DPVwithRDI
                    If _satori Then
                        log.Debug("Attempting to process SQL Server Address Validation - Satori DPV with RDI")

                        rtnVar = _localData.ProcessSatoriSQLServerAddressValidation(Me, True, useRegServer)

                        ' DPV texts are built only on success, but the correction text is built in
                        ' either case.
                        If rtnVar Then
                            LoadSatoriDPVCodeMessage()
                            LoadSatoriDPVFootNoteMessage()
                        End If

                        LoadSatoriCorrectionCodeMessage()
                    Else
                        log.Debug("Attempting to process SQL Server Address Validation - DPV with RDI")

                        ' Both flags are True for DPV with RDI, and the three message loaders then
                        ' run only on success.
                        rtnVar = _localData.ProcessSQLServerAddressValidation(Me, True, True)

                        If rtnVar Then
                            LoadDPVCodeMessage()
                            LoadCorrectionCodeMessage()
                            LoadResultCodeMessage()
                        End If
                    End If
            End Select

            If Not rtnVar Then
                log.Debug("Unable to validate address via SQL Server Address Validation")

                ' CData's message is copied on every failure.
                _message = _localData.Message

                ' For non-Satori results, a non-blank result code is turned into text. A code that
                ' is Nothing or blank is skipped, so the success text is never written on a
                ' failure.
                If Not _satori Then
                    If Not _resultCode Is Nothing Then
                        If Not _resultCode.Trim = String.Empty Then
                            LoadResultCodeMessage()
                        End If
                    End If
                End If
            Else
                If _satori Then
                    ' A successful call still fails when the code lies in 100 to 499, so 413 fails
                    ' and 31 passes. _correctionCodes is a string, so this comparison converts it
                    ' to a number at run time. A non-numeric value throws, and ValidateAddress
                    ' returns False.
                    If _correctionCodes >= 100 And _correctionCodes < 500 Then
                        rtnVar = False
                    End If
                End If
            End If

            Return rtnVar

        Catch ex As Exception
            log.Error("CAddressValidation.SQLServerAddressValidation", ex)
            Throw
        End Try

    End Function

    ''' <summary>
    ''' 1.39.9 Append ZIP+4 on the the ZIP code
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AppendPlus4ToZIP()
        Try

            log.Debug("Appending ZIP+4 to ZIP Code")

            ' Appends only when both parts are present and the ZIP has no dash yet. 12345 and 6789
            ' give 12345-6789, while 12345-6789 stays as it is, so the suffix is never doubled.
            If _outZIPCode.Length > 0 Then
                If _outPlus4 <> String.Empty Then
                    If _outPlus4.Length > 0 And _outZIPCode.IndexOf("-") = -1 Then
                        _outZIPCode = _outZIPCode & "-" & _outPlus4
                    End If
                End If
            End If

        Catch ex As Exception
            ' An OutZIPCode of Nothing throws on Length. The error is logged at debug level and
            ' the ZIP is left unchanged.
            log.Debug("CAddressValidation.AppendPlus4ToZIP", ex)
        End Try

    End Sub

    ''' <summary>
    ''' 1.33 Retrieve the Address Validation configurations
    ''' </summary>
    ''' <remarks></remarks>
    Private Function LoadAVRemoteSettings() As Boolean

        Dim dtr As System.Data.DataTableReader = Nothing

        Try

            log.Debug("Retrieving Remote Address Validation configurations from database")

            If _satori Then
                ' When _satori is True the rows wanted have software 4 and NetView_BT 1. Otherwise
                ' every other software value is taken, with a NULL NetView_BT counted as not set.
                dtr = _localData.GetDataTableReader("SELECT * FROM AVRemote_T WHERE Address_Validation_Software_IN = 4 AND NetView_BT = 1")
            Else
                dtr = _localData.GetDataTableReader("SELECT * FROM AVRemote_T WHERE Address_Validation_Software_IN <> 4 AND (NetView_BT <> 1 OR NetView_BT IS NULL)")
            End If


            ' Returns False when no row matches. ValidateAddress then logs a warning and skips
            ' validation.
            If dtr.HasRows Then
                While dtr.Read
                    ' These assignments convert the column values at run time. A NULL port throws,
                    ' and the exception is rethrown to ValidateAddress.
                    _remotePortNumber = dtr("Port_Number_IN")
                    _remoteAVSoftware = dtr("Address_Validation_Software_IN")
                    _remotePC = dtr("Server_Name_VC")

                    log.Debug("Remote Address Validation configuration retrieved")
                    log.Debug("AV Remote Port: " & _remotePortNumber.ToString)
                    log.Debug("AV Remote Software: " & _remoteAVSoftware)
                    log.Debug("AV Remote Server: " & _remotePC)

                    ' Returns on the first row read, so when several rows match, the first one
                    ' wins. Finally still closes the reader.
                    Return True
                End While
            Else
                log.Warn("Remote Address validation configuration record NOT found in database")
            End If

        Catch ex As Exception
            log.Error("CAddressValidation.LoadAVRemoteSettings", ex)
            Throw
        Finally
            If Not dtr Is Nothing Then
                dtr.Close()
                dtr = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' 1.30 Load AV correction code message
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadCorrectionCodeMessage()

        Dim sErrorMsg As StringBuilder = Nothing

        Try

            log.Debug("Loading AV Correction Code messages")

            sErrorMsg = New StringBuilder()

            'Removes any codes between A-K
            RemoveMatchCodesFromCorrectionCodes()

            ' Each remaining character is looked up on its own. ALR3 becomes LR3 and yields the
            ' street name, zip code and standardised street lines; characters not listed add
            ' nothing.
            Dim sCodes() As Char = _correctionCodes.ToCharArray

            For iPos As Integer = 0 To sCodes.Length - 1
                Select Case sCodes(iPos)
                    Case "L"
                        sErrorMsg.AppendLine("Street name was corrected.")
                    Case "M"
                        sErrorMsg.AppendLine("The street suffix was corrected.")
                    Case "N"
                        sErrorMsg.AppendLine("The pre-directional was corrected.")
                    Case "O"
                        sErrorMsg.AppendLine("The post-directional was corrected.")
                    Case "P"
                        sErrorMsg.AppendLine("The city name was corrected.")
                    Case "Q"
                        sErrorMsg.AppendLine("The state was corrected.")
                    Case "R"
                        sErrorMsg.AppendLine("The zip code was corrected.")
                    Case "S"
                        sErrorMsg.AppendLine("The urbanization was corrected.")
                    Case "T"
                        sErrorMsg.AppendLine("The zip+4 code was corrected.")
                    Case "U"
                        sErrorMsg.AppendLine("The house number was corrected.")
                    Case "V"
                        sErrorMsg.AppendLine("The unit number was corrected.")
                    Case "W"
                        sErrorMsg.AppendLine("The suite number was corrected.")
                    Case "X"
                        sErrorMsg.AppendLine("The firm name was corrected.")
                    Case "Y"
                        sErrorMsg.AppendLine("The street name was swapped with the firm name.")
                    Case "Z"
                        sErrorMsg.AppendLine("The primary street was swapped with the alternate street information.")
                    Case "1"
                        sErrorMsg.AppendLine("There was a dual street address match.")
                    Case "2"
                        sErrorMsg.AppendLine("The input city is not the preferred name, but it is acceptable.")
                    Case "3"
                        sErrorMsg.AppendLine("The street was standardized.")
                    Case "4"
                        sErrorMsg.AppendLine("The unit was not verified.")
                    Case "5"
                End Select
            Next

            'Technical Note - CASS in streetrite - the address2 nor d remaining addres3
            'line coding any information - i.e. if they add a code application refers to 
            'the addresst line2 and add3 so we dont giver anything for the customer
            If _avTool = AVTool.DPVwithRDI Then
                ' _avTool is DPVwithRDI here after RemoteAccumail with DPV or the non-Satori SQL
                ' DPV path, and then this line is always added.
                sErrorMsg.AppendLine("Address2 and Address3 are not validated.")
            End If

            ' When nothing was appended, the earlier array is kept. Otherwise each line becomes
            ' one element, and the trailing newline produces no empty entry.
            If sErrorMsg.Length > 0 Then
                _correctionCodeMsgs = sErrorMsg.ToString.Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
            End If

        Catch ex As Exception
            ' Errors are only logged; the caller's success result stands.
            log.Error("CAddressValidation.LoadCorrectionCodeMessage", ex)
        End Try

    End Sub

    ''' <summary>
    ''' 1.30 Load AV result code message
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadResultCodeMessage()

        Try
            log.Debug("Loading AV result code message")

            ' An empty code maps to the success text. The success paths rely on an empty
            ' _resultCode to get that text. Codes that are not
            ' listed leave _resultCodeMsg as it was.
            Select Case _resultCode
                Case ""
                    _resultCodeMsg = "The address has been successfully coded."
                Case "1"
                    _resultCodeMsg = "The address is coded but undeliverable (i.e. on side of street known to contain no houses)."
                Case "2"
                    _resultCodeMsg = "The ZIP code was not found and the city and state cannot be used to determine a geographical area to search."
                Case "3"
                    _resultCodeMsg = "Coding would result in changing both ZIP and city. This is illegal for PO BOX and route type addresses."
                Case "4"
                    _resultCodeMsg = "The best match would result in too many suspicious changes."
                Case "5"
                    _resultCodeMsg = "The street was identified as an alias but was out of the range restricted for that alias."
                Case "6"
                    _resultCodeMsg = "No street address was given."
                Case "7"
                    _resultCodeMsg = "There are no street name matches in the given ZIP code or in any geographically-related ZIP code."
                Case "8"
                    _resultCodeMsg = "The street may contain superfluous components which cannot be discarded with confidence."
                Case "9"
                    _resultCodeMsg = "The house number could not be matched."
                ' Codes 10, 11 and 12 all map to the text Unknown.
                Case "10"
                    _resultCodeMsg = "Unknown"
                Case "11"
                    _resultCodeMsg = "Unknown"
                Case "12"
                    _resultCodeMsg = "Unknown"
                Case "13"
                    _resultCodeMsg = "There are multiple matches with the same degree of confidence. This may indicate an inconsistency in the USPS data."
                Case "14"
                    _resultCodeMsg = "Incorrect suffix, directional, street name, or unit resulted in multiple matches with the same degree of confidence."
                Case "15"
                    _resultCodeMsg = "Incorrect ZIP, city, or urbanization resulted in multiple matches with the same degree of confidence."
                Case "16"
                    _resultCodeMsg = "A corrected field was too long to fit into the supplied field."
                Case "17"
                    _resultCodeMsg = "Media Error.  The database could not be read because of a hardware or system problem."
            End Select


        Catch ex As Exception
            ' Errors are only logged, and _resultCodeMsg keeps whatever it held.
            log.Error("CAddressValidation.LoadResultCodeMessage", ex)
        End Try

    End Sub

    ''' <summary>
    ''' 1.30 Remove match codes from correction codes
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RemoveMatchCodesFromCorrectionCodes()

        Try

            log.Debug("Removing match codes from correction codes")

            ' Removes every uppercase letter A to K, so BLJ4 becomes L4; lowercase letters and
            ' other characters stay. A Nothing value makes Regex.Replace throw, which is logged
            ' and leaves the field as it was.
            _correctionCodes = System.Text.RegularExpressions.Regex.Replace(_correctionCodes, "[A-K]", String.Empty)

        Catch ex As Exception
            log.Error("CAddressValidation.RemoveMatchCodesFromCorrectionCodes", ex)
        End Try

    End Sub

    ''' <summary>
    ''' 1.30 Load the DPV code message
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadDPVCodeMessage()

        Try

            log.Debug("Loading DPV Code message")

            ' A code of Nothing throws on Length. The exception is only logged, and _dpvCodeMsg
            ' keeps its earlier value.
            If _dpvCode.Length > 0 Then
                ' Only the first character is used. An empty code gets the no zip+4 message.
                Select Case _dpvCode.Substring(0, 1).ToUpper
                    ' The first character is upper-cased, so y and YN both give the Y text. A
                    ' first character outside Y, D, S and N keeps the earlier message.
                    Case "Y"
                        _dpvCodeMsg = "DPV has confirmed Address1 and Suite numbers."
                    Case "D"
                        _dpvCodeMsg = "DPV has confirmed Address1 but Suite info was missing."
                    Case "S"
                        _dpvCodeMsg = "DPV has confirmed Address1 but Suite was not confirmed."
                    Case "N"
                        _dpvCodeMsg = "DPV failed to confirm Address1 and Suite."
                    Case ""
                        _dpvCodeMsg = "No zip+4 was assigned so no DPV confirmation performed."
                End Select
            Else
                _dpvCodeMsg = "No zip+4 was assigned so no DPV confirmation performed."
            End If


        Catch ex As Exception
            log.Error("CAddressValidation.LoadDPVCodeMessage", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Maps the whole trimmed code to one message; for example, " 25 " gives Zip Changed.
    ''' SQLServerAddressValidation runs it after each CData call made when _satori is True, whether
    ''' the call succeeded or failed.
    ''' </summary>
    Private Sub LoadSatoriCorrectionCodeMessage()
        Try
            'This sets the string array
            ReDim _correctionCodeMsgs(0)

            ' The array has just been reset to a single Nothing element, so an unlisted code such
            ' as 1 leaves that element Nothing and discards any earlier messages.
            Select Case _correctionCodes.Trim
                Case "0"
                    _correctionCodeMsgs(0) = "No significant changes"
                Case "7"
                    _correctionCodeMsgs(0) = "Matched to unique ZIP code; delivery address line not verified."
                Case "8"
                    _correctionCodeMsgs(0) = "Matched to general delivery ZIP code; delivery address line not verified"
                Case "9"
                    _correctionCodeMsgs(0) = "Address revised by LACS"
                Case "10"
                    _correctionCodeMsgs(0) = "Secondary information added by SuiteLink"
                Case "11"
                    _correctionCodeMsgs(0) = "Alias match"
                Case "12"
                    _correctionCodeMsgs(0) = "ZIP move match"
                Case "13"
                    _correctionCodeMsgs(0) = "Alternate match"
                Case "21"
                    _correctionCodeMsgs(0) = "city Changed"
                Case "22"
                    _correctionCodeMsgs(0) = "City and state changed"
                Case "23"
                    _correctionCodeMsgs(0) = "City and ZIP changed"
                Case "24"
                    _correctionCodeMsgs(0) = "City, state, and ZIP changed"
                Case "25"
                    _correctionCodeMsgs(0) = "Zip Changed"
                Case "26"
                    _correctionCodeMsgs(0) = "ZIP and State changed"
                Case "27"
                    _correctionCodeMsgs(0) = "State Changed"
                Case "31"
                    _correctionCodeMsgs(0) = "Street name changed"
                Case "32"
                    _correctionCodeMsgs(0) = "Street name and suffix changed"
                Case "33"
                    _correctionCodeMsgs(0) = "Street name and Directional changed"
                Case "34"
                    _correctionCodeMsgs(0) = "Street name, suffix, and directional changed"
                Case "35"
                    _correctionCodeMsgs(0) = "Street name and city changed"
                Case "36"
                    _correctionCodeMsgs(0) = "Street name, city, and state changed"
                Case "37"
                    _correctionCodeMsgs(0) = "Street name, city, and ZIP changed"
                Case "38"
                    _correctionCodeMsgs(0) = "Street name, city, state, and ZIP changed"
                Case "39"
                    _correctionCodeMsgs(0) = "Street name and ZIP changed"
                Case "40"
                    _correctionCodeMsgs(0) = "Street name, ZIP, and state changed"
                Case "41"
                    _correctionCodeMsgs(0) = "Street name and state changed"
                Case "42"
                    _correctionCodeMsgs(0) = "Street name, suffix, and city changed"
                Case "43"
                    _correctionCodeMsgs(0) = "Street name, suffix, city, and state changed"
                Case "44"
                    _correctionCodeMsgs(0) = "Street name, suffix, city, and ZIP changed"
                Case "45"
                    _correctionCodeMsgs(0) = "Street name, suffix, city, state, and ZIP changed"
                Case "46"
                    _correctionCodeMsgs(0) = "Street name, suffix, and ZIP changed"
                Case "47"
                    _correctionCodeMsgs(0) = "Street name, suffix, ZIP, and state changed"
                Case "48"
                    _correctionCodeMsgs(0) = "Street name, suffix, and state changed"
                Case "49"
                    _correctionCodeMsgs(0) = "Street name, directional, and city changed"
                Case "50"
                    _correctionCodeMsgs(0) = "Street name, directional, city, and state changed"
                Case "51"
                    _correctionCodeMsgs(0) = "Street name, directional, city, and ZIP changed"
                Case "52"
                    _correctionCodeMsgs(0) = "Street name, directional, city, state, and ZIP changed"
                Case "53"
                    _correctionCodeMsgs(0) = "Street name, directional, and ZIP changed"
                Case "54"
                    _correctionCodeMsgs(0) = "Street name, directional, ZIP, and state changed"
                Case "55"
                    _correctionCodeMsgs(0) = "Street name, directional, and state changed"
                Case "56"
                    _correctionCodeMsgs(0) = "Street name, suffix, directional, and city changed"
                Case "57"
                    _correctionCodeMsgs(0) = "Street name, suffix, directional, city, and state changed"
                Case "58"
                    _correctionCodeMsgs(0) = "Street name, suffix, directional, city, and ZIP changed"
                Case "59"
                    _correctionCodeMsgs(0) = "Street name, suffix, directional, city, state and ZIP changed"
                Case "60"
                    _correctionCodeMsgs(0) = "Street name, suffix, directional, and ZIP changed"
                Case "61"
                    _correctionCodeMsgs(0) = "Street name, suffix, directional, ZIP, and state changed"
                Case "62"
                    _correctionCodeMsgs(0) = "Street name, suffix, directional, and state changed"
                Case "63"
                    _correctionCodeMsgs(0) = "Suffix Changed"
                Case "64"
                    _correctionCodeMsgs(0) = "Suffix and directional changed"
                Case "65"
                    _correctionCodeMsgs(0) = "Suffix and city changed"
                Case "66"
                    _correctionCodeMsgs(0) = "Suffix, city, and state changed"
                Case "67"
                    _correctionCodeMsgs(0) = "Suffix, city, and ZIP changed"
                Case "68"
                    _correctionCodeMsgs(0) = "Suffix, city, state, and ZIP changed"
                Case "69"
                    _correctionCodeMsgs(0) = "Suffix and ZIP changed"
                Case "70"
                    _correctionCodeMsgs(0) = "Suffix, ZIP, and state changed"
                Case "71"
                    _correctionCodeMsgs(0) = "Suffix and state changed"
                Case "72"
                    _correctionCodeMsgs(0) = "Suffix, directional, and city changed"
                Case "73"
                    _correctionCodeMsgs(0) = "Suffix, directional, city, and state changed"
                Case "74"
                    _correctionCodeMsgs(0) = "Suffix, directional, city, and ZIP changed"
                Case "75"
                    _correctionCodeMsgs(0) = "Suffix, directional, city, state, and ZIP changed"
                Case "76"
                    _correctionCodeMsgs(0) = "Suffix, directional, and ZIP changed"
                Case "77"
                    _correctionCodeMsgs(0) = "Suffix, directional, ZIP, and state changed"
                Case "78"
                    _correctionCodeMsgs(0) = "Suffix, directional, and state changed"
                Case "79"
                    _correctionCodeMsgs(0) = "Directional Changed"
                Case "80"
                    _correctionCodeMsgs(0) = "Directional and city changed"
                Case "81"
                    _correctionCodeMsgs(0) = "Directional, city, and state changed"
                Case "82"
                    _correctionCodeMsgs(0) = "Directional, city, and ZIP changed"
                Case "83"
                    _correctionCodeMsgs(0) = "Directional, city, state, and ZIP changed"
                Case "84"
                    _correctionCodeMsgs(0) = "Directional and ZIP changed"
                Case "85"
                    _correctionCodeMsgs(0) = "Directional, ZIP, and state changed"
                Case "86"
                    _correctionCodeMsgs(0) = "Directional and state changed"
                Case "92"
                    _correctionCodeMsgs(0) = "Failed DPV because of invalid secondary"
                Case "93"
                    _correctionCodeMsgs(0) = "Failed DPV because of missing secondary"
                ' Codes from 111 upward fall in the 100 to 499 range that
                ' SQLServerAddressValidation and SatoriMailRoomServer treat as failure.
                Case "111"
                    _correctionCodeMsgs(0) = "No input ZIP, no input state, and no input city"
                Case "112"
                    _correctionCodeMsgs(0) = "No input ZIP and no input city"
                Case "113"
                    _correctionCodeMsgs(0) = "Foreign address"
                Case "114"
                    _correctionCodeMsgs(0) = "Could not parse last line from address block"
                Case "211"
                    _correctionCodeMsgs(0) = "No input ZIP, no input state, and input city invalid"
                Case "212"
                    _correctionCodeMsgs(0) = "No input ZIP, input state invalid, and input city invalid"
                Case "213"
                    _correctionCodeMsgs(0) = "Input ZIP invalid, no input state, and input city invalid"
                Case "214"
                    _correctionCodeMsgs(0) = "Input ZIP invalid, input state invalid, and input city invalid"
                Case "215"
                    _correctionCodeMsgs(0) = "Input ZIP invalid, no input city"
                Case "216"
                    _correctionCodeMsgs(0) = "Unique input ZIP Code does not match input city/state"
                Case "311"
                    _correctionCodeMsgs(0) = "Could not parse a primary number from input data"
                Case "312"
                    _correctionCodeMsgs(0) = "Could not parse a street name from input data"
                Case "313"
                    _correctionCodeMsgs(0) = "Address lines blank"
                Case "411"
                    _correctionCodeMsgs(0) = "Primary number invalid"
                Case "412"
                    _correctionCodeMsgs(0) = "Street name invalid"
                Case "413"
                    _correctionCodeMsgs(0) = "Similar street names were found but with no exact matches"
                Case "414"
                    _correctionCodeMsgs(0) = "Multiple possible matches with different ZIP+4 codes were found"
                Case "415"
                    _correctionCodeMsgs(0) = "Predirectional required to choose from multiple possible matches"
                Case "416"
                    _correctionCodeMsgs(0) = "Postdirectional required to choose from multiple possible matches"
                Case "417"
                    _correctionCodeMsgs(0) = "Suffix required to choose from multiple possible matches"
                Case "418"
                    _correctionCodeMsgs(0) = "Directional and suffix required to choose from multiple possible matches"
                Case "419"
                    _correctionCodeMsgs(0) = "Valid ZIP Code required to choose from multiple possible matches"
                Case "420"
                    _correctionCodeMsgs(0) = "Valid city name required to choose from multiple possible matches"
                Case "421"
                    _correctionCodeMsgs(0) = "Valid urbanization required to choose from multiple possible matches"
                Case "422"
                    _correctionCodeMsgs(0) = "Matched to undeliverable address; 5-digit coded"
                Case "423"
                    _correctionCodeMsgs(0) = "Matched to a record in the Early Warning System (EWS) file; an exact match will be possible with the next database update"
                Case "491"
                    _correctionCodeMsgs(0) = "Failed DPV because of invalid primary"
                Case "492"
                    _correctionCodeMsgs(0) = "Valid primary but failed DPV because of invalid secondary"
                Case "493"
                    _correctionCodeMsgs(0) = "Valid primary but failed DPV because of missing secondary"
                Case "494"
                    _correctionCodeMsgs(0) = "Failed DPV because of invalid PO, RR, or HC box number"
                Case "495"
                    _correctionCodeMsgs(0) = "Unable to assign a ZIP+4 code because of a DPV usage violation"
            End Select

        Catch ex As Exception
            ' A code of Nothing throws on Trim. The error is logged, and the array has already
            ' been reset to one Nothing element.
            log.Error("CAddressValidation.LoadSatoriResultCodeMessage", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the footnote text from _dpvFootNote. SQLServerAddressValidation, RemoteSatori and
    ''' SatoriMailRoomServer call it after they store the footnotes.
    ''' </summary>
    Private Sub LoadSatoriDPVFootNoteMessage()

        Try

            Dim sFoot As String

            ' Footnotes are read as two-character pairs and joined with ";". For example "AABB"
            ' gives "Matched to the ZIP+4 file;Matched to DPV file (all components confirmed)".
            ' The text replaces any earlier _dpvFootNoteMsg. An
            ' unrecognised pair still adds its separator.
            _dpvFootNoteMsg = String.Empty
            ' A footnote of Nothing throws on Length after the text has been cleared, so the
            ' message is left empty.
            For iPos As Integer = 0 To _dpvFootNote.Length - 1 Step 2
                If Not _dpvFootNoteMsg = String.Empty Then
                    _dpvFootNoteMsg &= ";"
                End If

                ' An odd-length value fails here on its last single character. AAB gives the ZIP+4
                ' text and a separator, then the exception is logged, leaving the text ending in a
                ' semicolon.
                sFoot = _dpvFootNote.Substring(iPos, 2)

                Select Case sFoot
                    Case "LK"
                        _dpvFootNoteMsg &= "Processing locked out due to a seed record being processed"
                    Case "AA"
                        _dpvFootNoteMsg &= "Matched to the ZIP+4 file"
                    Case "A1"
                        _dpvFootNoteMsg &= "No match against the ZIP+4 file"
                    Case "BB"
                        _dpvFootNoteMsg &= "Matched to DPV file (all components confirmed)"
                    Case "CC"
                        _dpvFootNoteMsg &= "Matched only after removing secondary information, they were presented but invalid"
                    Case "N1"
                        _dpvFootNoteMsg &= "Input Primary matched, but high-rise missing secondary number"
                    Case "M1"
                        _dpvFootNoteMsg &= "Primary number missing"
                    Case "M3"
                        _dpvFootNoteMsg &= "Primary number invalid"
                    Case "P1"
                        _dpvFootNoteMsg &= "Input missing PO, RR, HC box number"
                    Case "P3"
                        _dpvFootNoteMsg &= "Failed DPV because of invalid PO, RR, or HC box number"
                    Case "RR"
                        _dpvFootNoteMsg &= "Matched CMRA (found in CMRA file)"
                    Case "R1"
                        _dpvFootNoteMsg &= "Matched CMRA, but secondary number (i.e., PMB) missing"
                    Case "U1"
                        _dpvFootNoteMsg &= "Matched unique zip code"
                    Case "G1"
                        _dpvFootNoteMsg &= "Matched General delivery"
                    Case "F1"
                        _dpvFootNoteMsg &= "Matched military address"
                End Select

            Next

        Catch ex As Exception
            log.Error("CAddressValidation.LoadSatoriDPVFootNoteMessage", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Maps the whole trimmed DPV code, unlike LoadDPVCodeMessage, which uses only the first
    ''' character. Lowercase or multi-character codes match nothing and keep the earlier message,
    ''' while an empty code gets its own text.
    ''' </summary>
    Private Sub LoadSatoriDPVCodeMessage()
        Try
            Select Case _dpvCode.Trim
                Case ""
                    _dpvCodeMsg = "The address was not presented to the DPV table, because it was missing components needed for the lookup - This usually means the record is not Zip+4 coded."
                Case "Y"
                    _dpvCodeMsg = "Both the primary and secondary (if present) validated against the DPV database"
                Case "S"
                    _dpvCodeMsg = "The primary address is valid according to DPV, but the secondary is invalid"
                Case "D"
                    _dpvCodeMsg = "The primary address is valid according to DPV, but the address is missing a secondary"
                Case "N"
                    _dpvCodeMsg = "The primary address is not valid according to DPV"
                Case "X"
                    _dpvCodeMsg = "The DPV database has been locked-out because of a protocol violation; you must unlock DPV before any more addresses will be presented to the DPV table"
                Case "E"
                    _dpvCodeMsg = "The DPV data file is more than 105 days old - By USPS restrictions, no more addresses can be presented to the DPV table"
            End Select

        Catch ex As Exception
            log.Error("CAddressValidation.LoadSatoriDPVCodeMessage", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Decides which family of engine calls ValidateAddress and SQLServerAddressValidation use, and
    ''' stores the answer in _satori. It reads _avType, so the options must be loaded first.
    ''' </summary>
    Private Sub CheckForSatori()
        Dim ObjFactory As Object = Nothing

        Try
            Select Case _avType
                ' For remote types the answer comes from the COM factory: IsObjectExpired(6)
                ' returning 0 sets _satori, and SatoriMailRoomServer repeats the same test.
                Case AVType.Remote, AVType.SQLWithRemote
                    ObjFactory = CreateObject("MRTKFACTORY.MRTKObjFactory.1")

                    If ObjFactory.IsObjectExpired(6) <> 0 Then
                        _satori = False
                    Else
                        _satori = True
                    End If
                Case AVType.SQLServer
                    ' For SQL Server the check is handed to CData.
                    _satori = _localData.CheckForSatoriSQLServer()
                ' AVType.Local lands here, so _satori is False for it.
                Case Else
                    _satori = False
            End Select

        Catch ex As Exception
            log.Error("CAddressValidation.CheckForSatori", ex)

            ' Any failure, such as an unregistered ProgID, sends ValidateAddress down the
            ' non-Satori branches.
            _satori = False
        Finally
            ObjFactory = Nothing
        End Try

    End Sub

#End Region

End Class
