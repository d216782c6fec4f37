''' <summary>
''' Wraps an AMGold.Z4Object address-lookup engine so callers can set address fields and option
''' flags, run a lookup, and read back standardized fields and result codes. Initialize must run
''' first: it creates the engine, opens its data and records expiration days and version. Validate
''' uses _accumailGold with no check, so calling it before Initialize ends in its Catch with
''' ServerError set. Validate pushes the option flags and input fields into the engine, calls
''' Lookup, and on a match overwrites the same input properties with uppercased results, so one
''' instance holds both request and response. Inheriting MarshalByRefObject lets callers in another
''' application domain use it by reference.
''' </summary>
Public Class Accumail
    Inherits System.MarshalByRefObject
    'Variables

    Private _standardizeStreets As Boolean
    Private _useAlias As Boolean
    Private _useMixedcase As Boolean
    Private _enableDPV As Boolean
    Private _enableRDI As Boolean
    Private _showErrors As Boolean

    Private _companyName As String
    Private _streetAddress1 As String
    Private _streetAddress2 As String
    Private _streetAddress3 As String
    Private _cityName As String
    Private _stateName As String
    Private _zipCode As String
    Private _zipPlus4 As String

    'end variables

    'Return values
    Private _residentialIndicator As String
    Private _dpvCodes As String
    Private _footNotes As String
    Private _correctionCodes As String
    Private _errorCode As String
    'end
    Private _accumailGold As AMGold.Z4Object = Nothing

    ''' <summary>
    ''' Stays -1 until Initialize runs; Initialize replaces a zero reading with -2112.
    ''' </summary>
    Private _expirationDays As Short = -1
    Private _accumailVersion As String
    Private _serverError As String

    ''' <summary>
    ''' The option flags below are write-only and are copied into the engine at the start of every
    ''' Validate call.
    ''' </summary>
    Public WriteOnly Property StandardizeStreets() As Boolean
        Set(ByVal value As Boolean)
            Me._standardizeStreets = value
        End Set
    End Property

    Public WriteOnly Property UseAlias() As Boolean
        Set(ByVal value As Boolean)
            Me._useAlias = value
        End Set
    End Property

    Public WriteOnly Property UseMixedCase() As Boolean
        Set(ByVal value As Boolean)
            Me._useMixedcase = value
        End Set
    End Property

    Public WriteOnly Property EnableDPV() As Boolean
        Set(ByVal value As Boolean)
            Me._enableDPV = value
        End Set
    End Property

    Public WriteOnly Property EnableRDI() As Boolean
        Set(ByVal value As Boolean)
            Me._enableRDI = value
        End Set
    End Property

    Public WriteOnly Property ShowErrors() As Boolean
        Set(ByVal value As Boolean)
            Me._showErrors = value
        End Set
    End Property

    Public ReadOnly Property RDI() As String
        Get
            Return _residentialIndicator
        End Get
    End Property

    Public ReadOnly Property DPVCodes() As String
        Get
            Return _dpvCodes
        End Get
    End Property

    Public ReadOnly Property FootNotes() As String
        Get
            Return _footNotes
        End Get
    End Property

    Public ReadOnly Property Corrections() As String
        Get
            Return _correctionCodes
        End Get
    End Property

    Public ReadOnly Property ErrorCode() As String
        Get
            Return _errorCode
        End Get
    End Property

    Public ReadOnly Property ExpirationDays() As Short
        Get
            Return _expirationDays
        End Get
    End Property

    Public ReadOnly Property AccumailVersion() As String
        Get
            Return _accumailVersion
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
            Me._companyName = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds the caller's input before Validate and the engine's uppercased standardized street
    ''' after a successful match.
    ''' </summary>
    Public Property Address1() As String
        Get
            Return Me._streetAddress1
        End Get
        Set(ByVal Value As String)
            Me._streetAddress1 = Value
        End Set
    End Property

    Public Property Address2() As String
        Get
            Return Me._streetAddress2
        End Get
        Set(ByVal Value As String)
            Me._streetAddress2 = Value
        End Set
    End Property

    Public Property Address3() As String
        Get
            Return Me._streetAddress3
        End Get
        Set(ByVal Value As String)
            Me._streetAddress3 = Value
        End Set
    End Property

    Public Property City() As String
        Get
            Return Me._cityName
        End Get
        Set(ByVal Value As String)
            Me._cityName = Value
        End Set
    End Property

    Public Property State() As String
        Get
            Return Me._stateName
        End Get
        Set(ByVal Value As String)
            Me._stateName = Value
        End Set
    End Property

    ''' <summary>
    ''' After a match this holds the ZIP joined to its plus-four, such as "12345-6789", while Plus4
    ''' keeps the value the caller set.
    ''' </summary>
    Public Property ZipCode() As String
        Get
            Return Me._zipCode
        End Get
        Set(ByVal Value As String)
            Me._zipCode = Value
        End Set
    End Property

    Public Property Plus4() As String
        Get
            Return Me._zipPlus4
        End Get
        Set(ByVal Value As String)
            Me._zipPlus4 = Value
        End Set
    End Property

    Public Function Initialize() As Boolean
        _accumailGold = New AMGold.Z4ObjectClass

        ' A failed load throws rather than returning False, so whenever Initialize returns, it
        ' returns True.
        If Not _accumailGold.Initialize("C:\Program Files\Datatech SmartSoft\SmartMS\Acmdata\", "national") Then
            Throw New Exception("Accumail Gold could not initialize the database.")
        End If

        'Get the expiration day
        Me._expirationDays = _accumailGold.GetExpirationDays("national")
        ' For a Short, comparing to Nothing means comparing to 0, so zero days is recorded as
        ' -2112.
        If _expirationDays = Nothing Then
            _expirationDays = -2112  'Code for database problem
        End If

        _accumailVersion = _accumailGold.GetAccuMailVersion

        Return True
    End Function

    ''' <summary>
    ''' Returns True only on a match. False means either no match, with ErrorCode read from the
    ''' engine, or an exception, with ServerError holding its message. ErrorCode is not cleared on
    ''' success, so it may still hold a value from an earlier failed call; check the return value
    ''' first.
    ''' </summary>
    Public Function Validate() As Boolean
        Try
            'Log the validation for debugging
            LogIt()

            'Clear server error
            Me._serverError = ""

            'Pass options for this address to gold
            With _accumailGold
                ' The flags are assigned on every call, so each lookup uses this instance's
                ' current settings.
                .Standardize_Streets = _standardizeStreets
                .Use_Alias = _useAlias
                .Use_Mixed_Case = _useMixedcase
                .Enable_DPV = _enableDPV
                .Enable_RDI = _enableRDI
                .Show_Errors = _showErrors

                'Clear the send buffers
                .ClearBuffers()

                'Set the buffers with our values
                .SetField("COMPANY", CompanyName)
                ' Address3 is never sent to the engine.
                .SetField("STREET", Address1)
                .SetField("STREET2", Address2)
                .SetField("CITY", City)
                .SetField("STATE", State)
                .SetField("ZIP", ZipCode)
                .SetField("PLUS4", Plus4)

                'Lookup the address
                If .Lookup() Then

                    'Get response
                    CompanyName = UCase(.GetField("COMPANY"))
                    ' Results replace the inputs, so calling Validate again sends the standardized
                    ' values, including a ZipCode that already carries "-" and the plus-four,
                    ' along with the old Plus4.
                    Address1 = UCase(.GetField("STREET"))
                    Address2 = UCase(.GetField("STREET2"))
                    ' Address3 was not part of the lookup, so this assignment leaves it as the
                    ' caller set it.
                    Address3 = Me.Address3
                    City = UCase(.GetField("CITY"))
                    State = UCase(.GetField("STATE"))
                    ' ZIP "12345" and PLUS4 "6789" give "12345-6789"; an empty PLUS4 gives
                    ' "12345". Plus4 itself is not updated.
                    ZipCode = UCase(.GetField("ZIP"))
                    If .GetField("PLUS4") <> "" Then ZipCode = ZipCode & "-" & UCase(.GetField("PLUS4"))

                    'Only when using RDI
                    If Me._enableRDI Then
                        ' The Boolean is stored as the text "True" or "False". With RDI off, RDI
                        ' keeps the value from an earlier call.
                        _residentialIndicator = (.GetField("RDI") = "Y")
                    End If

                    ' These codes are only written on a match; after a failed lookup they keep
                    ' values from an earlier call. Only Corrections is trimmed.
                    _dpvCodes = .GetField("Dpv")
                    _footNotes = .GetField("Footnotes")
                    _correctionCodes = Trim(.GetField("Corrections"))
                Else

                    ' Read only on the no-match path.
                    Me._errorCode = .GetField("ERRORCODE")

                    'No match was found
                    Return False
                End If
            End With

            Return True

        Catch ex As Exception
            ' Any exception lands here, including one raised because Initialize was never called.
            Me._serverError = ex.Message
            Return False
        End Try

    End Function

    'Create a hit file, For Debugging
    Private Function LogIt() As Boolean
        ' Deletes and recreates an empty file, so only its timestamp marks the most recent
        ' Validate call. Any failure is swallowed so logging never stops a validation.
        Try
            ' The file sits in the application's own directory and is shared by every instance.
            Dim logFile As String = My.Application.Info.DirectoryPath & "\LastValidation.dat"

            'Log they hit before trying - nicer
            System.IO.File.Delete(logFile)
            ' Close releases the handle from File.Create. Without it the file stays open and the
            ' next call's Delete fails, so that call's log update is silently skipped.
            System.IO.File.Create(logFile).Close()
        Catch ex As Exception
            'Don't stop program over this
        End Try
    End Function

End Class
