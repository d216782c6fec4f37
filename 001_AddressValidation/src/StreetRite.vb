Imports System.IO

''' <summary>
''' Wraps the Street-Rite SRObject. Unlike SatoriAV.Validate, Validate here never throws. Exceptions
''' become a False result with the message in ServerError.
''' </summary>
Public Class StreetRite
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Nothing until Initialize runs. Calling Validate first fails inside the Try and returns False
    ''' with the message in ServerError.
    ''' </summary>
    Private _streetRite As SRGold.SRObject = Nothing

    ''' <summary>
    ''' Defaults to False, so Use_Mixed_Case is off unless the caller sets UseMixedCase.
    ''' </summary>
    Private _useMixedcase As Boolean
    Private _companyName As String
    Private _streetAddress1 As String
    Private _streetAddress2 As String
    Private _streetAddress3 As String
    Private _cityName As String
    Private _stateName As String
    Private _zipCode As String
    Private _zipPlus4 As String
    Private _correctionCodes As String
    Private _errorCode As String
    Private _serverError As String

    ''' <summary>
    ''' Some databases do not accept mixes case so if the databnase is binary or CoSt SensitiVe then you should set this property to TRUE.
    ''' </summary>
    ''' <value>True if Mixed case is accepted in database, False if not like Oracle or SQL Server 2000
    ''' </value>
    ''' <remarks>Street-Rite 8 automatically formats most addresses with proper mixed case and punctuation.  Currently, only company names and street addresses that DistributeOnly a Post Office Box, a Highway Contract Route, or a Suite/Floor/Building/Complex/Room are not formated.  Where the database in use does not support mixed case, set this property to FALSE.  When this property is set to false, address field values are returned in all UPPER CASE.</remarks>
    Public WriteOnly Property UseMixedCase() As Boolean
        Set(ByVal val As Boolean)
            _useMixedcase = val
        End Set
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

    Public ReadOnly Property ServerError() As String
        Get
            Return _serverError
        End Get
    End Property

    Public Property CompanyName() As String
        Get
            Return _companyName
        End Get
        Set(ByVal value As String)
            _companyName = value
        End Set
    End Property
    Public Property Address1() As String
        Get
            Return _streetAddress1
        End Get
        Set(ByVal value As String)
            _streetAddress1 = value
        End Set
    End Property
    Public Property Address2() As String
        Get
            Return _streetAddress2
        End Get
        Set(ByVal value As String)
            _streetAddress2 = value
        End Set
    End Property
    Public Property Address3() As String
        Get
            Return _streetAddress3
        End Get
        Set(ByVal value As String)
            _streetAddress3 = value
        End Set
    End Property
    Public Property City() As String
        Get
            Return _cityName
        End Get
        Set(ByVal value As String)
            _cityName = value
        End Set
    End Property
    Public Property State() As String
        Get
            Return _stateName
        End Get
        Set(ByVal value As String)
            _stateName = value
        End Set
    End Property
    Public Property ZipCode() As String
        Get
            Return _zipCode
        End Get
        Set(ByVal value As String)
            _zipCode = value
        End Set
    End Property
    Public Property Plus4() As String
        Get
            Return _zipPlus4
        End Get
        Set(ByVal value As String)
            _zipPlus4 = value
        End Set
    End Property

    ''' <summary>
    ''' Creates an object to interact with the Street-Rite Processing via COM and prepare the object to keep the communication alive.  This object is to be used only during the batch process itself until the operation is completed.
    ''' </summary>
    Public Function Initialize() As Boolean
        ' Each call builds a new object, replacing any earlier one.
        _streetRite = New SRGold.SRObjectClass

        ' This method either returns True or throws; it never returns False.
        If (_streetRite.Initialize("national") = True) Then
            Return True
        Else
            Throw New Exception("Street Rite Object could not be initialized.")
        End If
    End Function

    ''' <summary>
    ''' Validates./Corrects an address.
    ''' </summary>
    ''' <returns>TRUE if everything went well</returns>
    ''' <remarks>Populate the Class with the fields of the 
    ''' Address that you want to validate.  After calling this 
    ''' function if the return value is true then the values in 
    ''' the class hold the values from StreetRite.  If there
    ''' was an error the error code will be returned via the ErrorCode property.</remarks>
    Public Function Validate() As Boolean
        Try
            _serverError = Nothing
            LogIt()
            With _streetRite
                ' The same object is reused across calls, so its buffers are cleared before this
                ' address is set.
                .ClearBuffers()
                .Use_Mixed_Case = _useMixedcase

                .SetField("COMPANY", CompanyName)
                .SetField("STREET", Address1)
                .SetField("STREET2", Address2)
                .SetField("CITY", City)
                .SetField("STATE", State)
                .SetField("ZIP", ZipCode)
                .SetField("PLUS4", Plus4)

                ' On success every field is replaced by the result, upper-cased unless mixed
                ' case is on. Address3 is not sent and keeps its input value.
                If (.Lookup()) Then
                    _companyName = If(_useMixedcase, .GetField("COMPANY"), UCase(.GetField("COMPANY")))
                    _streetAddress1 = If(_useMixedcase, .GetField("STREET"), UCase(.GetField("STREET")))
                    _streetAddress2 = If(_useMixedcase, .GetField("STREET2"), UCase(.GetField("STREET2")))
                    _streetAddress3 = Address3
                    _cityName = If(_useMixedcase, .GetField("CITY"), UCase(.GetField("CITY")))
                    _stateName = If(_useMixedcase, .GetField("STATE"), UCase(.GetField("STATE")))
                    ' ZipCode becomes ZIP, joined by a hyphen to PLUS4 when there is one, and
                    ' Plus4 becomes PLUS4.
                    _zipPlus4 = UCase(.GetField("PLUS4"))
                    _zipCode = UCase(.GetField("ZIP"))
                    If _zipPlus4 <> "" Then _zipCode = _zipCode & "-" & _zipPlus4
                    _correctionCodes = Trim(.GetField("Corrections"))
                    _errorCode = .GetField("ERRORCODE")
                Else
                    ' On a failed lookup only the error code changes. The address fields keep
                    ' their input, and Corrections keeps its earlier value.
                    _errorCode = .GetField("ERRORCODE")
                    Return False
                End If
            End With
            Return True
        Catch ex As Exception
            ' ServerError holds this message until the next call to Validate clears it.
            _serverError = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes the same LastValidation.dat marker as SatoriAV, and swallows I/O errors in the same
    ''' way.
    ''' </summary>
    Private Function LogIt() As Boolean
        Try
            Dim sFile As String = My.Application.Info.DirectoryPath & "\LastValidation.dat"
            If File.Exists(sFile) Then
                File.Delete(sFile)
            End If
            ' Create or overwrite the file.
            File.Create(sFile).Close()

        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
