Imports System.IO

''' <summary>
''' Wraps the MailRoom Toolkit COM objects through late binding. The address properties are both
''' input and output: a successful Validate overwrites them with the engine's upper-cased results.
''' It inherits MarshalByRefObject so it can be used by reference across application domains.
''' </summary>
Public Class SatoriAV
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Stays Nothing until Initialize succeeds. IsSatoriExpired and Validate throw
    ''' ApplicationException while it is Nothing.
    ''' </summary>
    Private _satori As Object = Nothing

    Private _capitalize As Boolean = True
    Private _assignCounty As Boolean = False
    Private _assignLot As Boolean = False
    Private _cityFormat As Integer = 0
    ''' <summary>
    ''' Exposed as Long through ExpirationDays. It stays 0 until IsSatoriExpired runs, and is set to
    ''' -2112 whenever that check reports expiry.
    ''' </summary>
    Private _expirationDays As Integer = 0
    Private _serverError As String
    Private _enableDPV As Boolean
    Private _enableRDI As Boolean
    '------RETURN VALUES---------
    Private _dpvCodes As String
    Private _dpvFootnotes As String
    Private _errorCode As String
    Private _errorMsg As String

    '------------------ADDRESS--------------------
    Private _companyName As String
    Private _address1 As String
    Private _address2 As String
    Private _streetAddress3 As String
    Private _city As String
    Private _state As String
    Private _zipCode As String
    Private _zipPlus4 As String
    Private _resFlag As Boolean


    Public ReadOnly Property ExpirationDays() As Long
        Get
            Return _expirationDays
        End Get
    End Property

    Public WriteOnly Property EnableDPV() As Boolean
        Set(ByVal value As Boolean)
            _enableDPV = value
        End Set
    End Property
    Public WriteOnly Property EnableRDI() As Boolean
        Set(ByVal value As Boolean)
            _enableRDI = value
        End Set
    End Property
    Public WriteOnly Property Capitalize() As Boolean
        Set(ByVal value As Boolean)
            _capitalize = value
        End Set
    End Property

    Public WriteOnly Property AssignCounty() As Boolean
        Set(ByVal value As Boolean)
            _assignCounty = value
        End Set
    End Property

    Public WriteOnly Property AssignLot() As Boolean
        Set(ByVal value As Boolean)
            _assignLot = value
        End Set
    End Property

    Public WriteOnly Property CityFormat() As Integer
        Set(ByVal value As Integer)
            _cityFormat = value
        End Set
    End Property

    Public ReadOnly Property DPVCodes() As String
        Get
            Return _dpvCodes
        End Get
    End Property

    Public ReadOnly Property DPVFootnotes() As String
        Get
            Return _dpvFootnotes
        End Get
    End Property

    Public ReadOnly Property ErrorCodes() As String
        Get
            Return _errorCode
        End Get
    End Property

    Public ReadOnly Property ErrorCodeMessage() As String
        Get
            Return _errorMsg
        End Get
    End Property


    Public ReadOnly Property ServerError() As String
        Get
            Return _serverError
        End Get
    End Property

    Public Property CompanyName() As String
        Get
            Return _companyName
        End Get
        Set(ByVal Value As String)
            _companyName = Value
        End Set
    End Property
    Public Property Address1() As String
        Get
            Return _address1
        End Get
        Set(ByVal Value As String)
            _address1 = Value
        End Set
    End Property
    Public Property Address2() As String
        Get
            Return _address2
        End Get
        Set(ByVal Value As String)
            _address2 = Value
        End Set
    End Property
    Public Property Address3() As String
        Get
            Return _streetAddress3
        End Get
        Set(ByVal Value As String)
            _streetAddress3 = Value
        End Set
    End Property
    Public Property City() As String
        Get
            Return _city
        End Get
        Set(ByVal Value As String)
            _city = Value
        End Set
    End Property
    Public Property State() As String
        Get
            Return _state
        End Get
        Set(ByVal Value As String)
            _state = Value
        End Set
    End Property
    Public Property ZipCode() As String
        Get
            Return _zipCode
        End Get
        Set(ByVal Value As String)
            _zipCode = Value
        End Set
    End Property
    Public Property Plus4() As String
        Get
            Return _zipPlus4
        End Get
        Set(ByVal Value As String)
            _zipPlus4 = Value
        End Set
    End Property
    Public Property ResidentialFlag() As Boolean
        Get
            Return _resFlag
        End Get
        Set(ByVal Value As Boolean)
            _resFlag = Value
        End Set
    End Property

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Creates an object to interact with the MailRoom Server via COM and prepare the object to keep the communication alive.  This object is to be used only during the batch process itself until the operation is completed.
    ''' </summary>
    Public Sub Initialize()
        Try
            ' On failure the field is put back to Nothing and the exception is rethrown. Later
            ' calls then fail with the "not initialized" error instead of using a half-built
            ' object.
            _satori = CreateObject("MRTKFACTORY.MRTKObjFactory.1")
        Catch ex As Exception
            _satori = Nothing
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Determines if the Satori object has expired.
    ''' </summary>
    ''' <returns>True if the Object has expired, False if it has not.</returns>
    Public Function IsSatoriExpired() As Boolean
        Try
            If _satori Is Nothing Then
                Throw New ApplicationException("Satori Ojbect has not been Initialized")
            Else
                ' A zero result leads on to the days-remaining check. Any other result counts as
                ' expired.
                If _satori.IsObjectExpired(6) = 0 Then
                    'Returns Days of Expriation
                    _satori.GetDaysRemaining(_expirationDays)
                    ' Zero days remaining counts as expired, as does a negative count.
                    If _expirationDays <= 0 Then
                        _expirationDays = -2112
                        Return True
                    Else
                        Return False
                    End If
                Else
                    _expirationDays = -2112
                    Return True
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Passes the address to MR-K SatoriX for Validation and Correction
    ''' </summary>
    ''' <returns>TRUE if everything went well</returns>
    ''' <remarks>Populate the Class with the fields of the Address that you want to 
    ''' validate.  After calling this function if the return value is true then the 
    ''' values in the class hold the values from MR-K.  If they do not match the 
    ''' original values then the address should be corrected</remarks>
    Public Function Validate() As Boolean
        ' A new task object is created for each call and ended in Finally. Each validation
        ' therefore starts on fresh task state.
        Dim mrkObj = Nothing
        Try
            If _satori Is Nothing Then
                Throw New ApplicationException("Satori Ojbect has not been Initialized")
            Else
                Dim retVal As Boolean
                ' The marker file is rewritten before any server work. It is touched even when the
                ' validation then throws.
                LogIt()
                ' Cleared here and set again only in Catch. After a call that returns normally,
                ' ServerError is empty.
                _serverError = String.Empty
                mrkObj = CreateObject("MRTKTask.ZIPTask.1")
                With mrkObj
                    .MailRoomServer = ""
                    'Initialization of the Task Object and a pre-determined number 
                    'of records to lock into server memory.
                    .PrepareTask()

                    'This allows the Satori Server to be called from a Server somewhere else other than the loca machine
                    'Prepare DataBase Access by giving it the appropriate stuff.
                    'Assign flag from the database to determine Capitalize, County and Lot
                    .Capitalize = _capitalize
                    .AssignCounty = _assignCounty
                    .AssignLOT = _assignLot
                    .CityFormat = _cityFormat
                    .ClearAddress()

                    ' Trim is called on each input, so CompanyName, Address1, Address2, City,
                    ' State and ZipCode must not be Nothing. A Nothing value throws here, lands in
                    ' ServerError and is rethrown. Address3 and Plus4 are never sent.
                    .BusinessName = _companyName.Trim
                    .AddressLine1 = _address1.Trim
                    .AddressLine2 = _address2.Trim
                    .City = _city.Trim
                    .State = _state.Trim
                    .ZipCode = _zipCode.Trim
                    .UseDPV = _enableDPV
                    .AssignRDI = _enableRDI

                    ' After the check, codes below 100 or at 500 and above are accepted. Codes
                    ' from 100 to 499 return False and leave every address field as the caller
                    ' entered it.
                    .CheckAddress()
                    'Get the information from MR-K
                    If ((.ErrorCodes < 100) Or (.ErrorCodes >= 500)) Then

                        'Fill these values with the data from the Server Object in case they are needed later for the database
                        _companyName = .BusinessName.Trim.ToUpper
                        ' When the engine returns a second line, the two lines are swapped.
                        ' Address1 gets AddressLine2 and Address2 gets AddressLine1. Otherwise
                        ' they keep their order.
                        If (.AddressLine2.ToString.Trim <> String.Empty) Then
                            _address1 = .AddressLine2.Trim.ToUpper
                            _address2 = .AddressLine1.Trim.ToUpper
                        Else
                            _address1 = .AddressLine1.Trim.ToUpper
                            _address2 = .AddressLine2.Trim.ToUpper
                        End If


                        ' Results are upper-cased here whatever the Capitalize setting. Plus4 is
                        ' never updated by this method.
                        _city = .City.Trim.ToUpper
                        _state = .State.Trim.ToUpper
                        _zipCode = .ZipCode.Trim.ToUpper
                        ' DPV values are only refreshed when DPV is enabled. Otherwise DPVCodes
                        ' and DPVFootnotes keep the values from an earlier call.
                        If (_enableDPV) Then
                            _dpvCodes = .DPVIndicator
                            _dpvFootnotes = .DPVFootnotes
                        End If
                        ' With RDI off, ResidentialFlag keeps whatever the caller or an earlier
                        ' call set.
                        If (_enableRDI) Then
                            _resFlag = .IsResidence
                        End If
                        retVal = True
                    Else
                        retVal = False
                    End If
                    ' The error code and message are copied for accepted and rejected addresses
                    ' alike. Callers can read them after either result.
                    _errorCode = .ErrorCodes
                    _errorMsg = .ErrorCodeString(False)
                End With
                Return retVal
            End If
        Catch ex As Exception
            ' The message is stored for the ServerError property and the exception still
            ' propagates to the caller.
            _serverError = ex.Message
            Throw
        Finally
            If (mrkObj IsNot Nothing) Then
                mrkObj.EndTask()
                mrkObj = Nothing
            End If
        End Try
    End Function


    ''' <summary>
    ''' Deletes and recreates an empty LastValidation.dat in the application directory. Only the
    ''' file's existence and timestamp carry meaning. Every I/O error is swallowed, so the marker
    ''' can never stop a validation.
    ''' </summary>
    Private Sub LogIt()
        Try
            Dim sFile As String = My.Application.Info.DirectoryPath & "\LastValidation.dat"
            If File.Exists(sFile) Then
                File.Delete(sFile)
            End If
            ' Create or overwrite the file.
            File.Create(sFile).Close()

        Catch ex As Exception
            Return
        End Try
    End Sub
End Class
