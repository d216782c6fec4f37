' Records and looks up RTS and regular transactions by handing this object to a CData instance,
' and can also write a small XML file for a pending RTS transaction. RecordRTSTransaction inserts
' the record first; when DoRtsTransXml is true it then writes the XML, and if that write fails it
' deletes the record by Main_ID and returns False. The find methods store the id in Main_ID before
' passing the object to CData. The parameterless constructor leaves _localData as Nothing, so with
' it RecordRTSTransaction throws and the find methods return False.
Imports EllaNex
Imports QuariTia
Imports log4net


''' <summary>
''' Object to transfer data between different elements of the DLL.
''' </summary>
Public Class CTransaction
    Inherits EllaNex.CG2Transaction

    ''' <summary>
    ''' Stays Nothing unless the constructor that takes a connection file path runs.
    ''' </summary>
    Private _localData As CData = Nothing
    Private log As ILog = LogManager.GetLogger(GetType(CTransaction))
    ''' <summary>
    ''' Prepended directly to the file name with no separator added, so it should end in one; for
    ''' example "out\" with operator "op" and id 5 gives "out\op_RTS5.xml". Empty disables XML
    ''' output.
    ''' </summary>
    Private _xmlTransDir As String = String.Empty

    ''' <summary>
    ''' Set the directory where XML Transaction files will be stored.
    ''' </summary>
    Public WriteOnly Property XMLTransactionDirectory() As String
        Set(ByVal value As String)
            _xmlTransDir = value
        End Set
    End Property
    Private _className As String = String.Empty

    ''' <summary>
    ''' CData class sets this object variable to be supplied this info
    ''' as it populates the object if requested.
    ''' </summary>
    Public Property ClassName() As String
        Get
            Return _className
        End Get
        Set(ByVal value As String)
            _className = value
        End Set
    End Property

    Private _carName As String = String.Empty
    Public Property CarrierName() As String
        Get
            Return _carName
        End Get
        Set(ByVal value As String)
            _carName = value
        End Set
    End Property
    Private _shipFromName As String = String.Empty
    Public Property ShipFromCompanyName() As String
        Get
            Return _shipFromName
        End Get
        Set(ByVal value As String)
            _shipFromName = value
        End Set
    End Property
    Private _shipFromState As String = String.Empty
    Public Property ShipFromState() As String
        Get
            Return _shipFromState
        End Get
        Set(ByVal value As String)
            _shipFromState = value
        End Set
    End Property
    Private _shipFromZip As String = String.Empty
    Public Property ShipFromZIPCode() As String
        Get
            Return _shipFromZip
        End Get
        Set(ByVal value As String)
            _shipFromZip = value
        End Set
    End Property

    Sub New()
        MyBase.new()

    End Sub

    Sub New(ByVal connectionFilePath As String)
        MyBase.new()
        _localData = New CData(connectionFilePath)
    End Sub

    Public Function RecordRTSTransaction(ByRef message As String) As Boolean
        Try
            If _localData.InsertRTSTransaction(Me, False) Then
                If DoRtsTransXml() Then
                    ' A failed XML write removes the row just inserted, identified by Main_ID, and
                    ' returns False without setting message.
                    If Not WriteRTSTransXML() Then
                        _localData.DeleteRTSTransaction(CInt(Main_ID))
                        Return False
                    End If
                End If
                ' True is also returned when no XML file is needed.
                Return True
            Else
                ' On insert failure the caller receives CData's message text.
                message = _localData.Message
                Return False
            End If
        Catch ex As Exception
            log.Error("CTransaction.RecordRTSTransaction", ex)
            ' The exception is logged and rethrown, unlike the find methods, which return False.
            Throw
        End Try
    End Function

#Region "XML Transactions"
    Public Function DoRtsTransXml() As Boolean

        ' Both Flags_Pending and a non-empty directory are required. A directory of only spaces
        ' passes here, but WriteRTSTransXML then writes nothing and returns True.
        Return Flags_Pending And _xmlTransDir <> String.Empty

    End Function

    Public Function WriteRTSTransXML() As Boolean

        Dim xtw As System.Xml.XmlTextWriter = Nothing

        Try
            ' A blank or whitespace-only directory skips writing and still counts as success.
            If _xmlTransDir.Trim() <> String.Empty Then
                log.Debug("Writing XML Transaction file")
                xtw = New System.Xml.XmlTextWriter(_xmlTransDir & Strings_MachineOperator & "_RTS" & Main_ID & ".xml", System.Text.Encoding.UTF8)
                With xtw
                    .Formatting = Xml.Formatting.Indented
                    .Indentation = 2
                    .WriteStartDocument(True)
                    .WriteStartElement("RTS")
                    ' Produces a single root element such as <RTS
                    ' ID="5"><EstChrg>12.5</EstChrg></RTS>.
                    .WriteAttributeString("ID", Main_ID.ToString())
                    .WriteElementString("EstChrg", CStr(Main_TotalCharge))
                    .WriteEndElement()
                    .WriteEndDocument()
                    .Close()
                End With
            End If
            Return True
        Catch ex As Exception
            log.Error("CTransaction.WriteRTSTransXML", ex)
            ' Errors become False so that RecordRTSTransaction can delete the inserted record.
            Return False
        Finally
            ' Closing again here releases the file when an exception interrupts writing; an error
            ' while closing is only logged.
            If xtw IsNot Nothing Then
                Try
                    xtw.Close()
                Catch closeEx As Exception
                    log.Error("CTransaction.WriteRTSTransXML", closeEx)
                End Try
            End If
            xtw = Nothing
        End Try

    End Function
#End Region

    Public Function FindRTSTransaction(ByVal transId As Integer) As Boolean
        Try
            ' The id travels on this object, since CData receives no separate id argument.
            Main_ID = transId
            Return _localData.FindRTSTransaction(Me)
        Catch ex As Exception
            log.Error("CTransaction.FindRTSTransaction", ex)
            Return False
        End Try
    End Function
    Public Function FindTransaction(ByVal transId As Integer) As Boolean
        Try
            Main_ID = transId
            Return _localData.FindTransaction(Me)
        Catch ex As Exception
            log.Error("CTransaction.FindTransaction", ex)
            Return False
        End Try
    End Function
    Public Function FindTransaction(ByVal transId As Integer, ByVal rtsTrans As Boolean) As Boolean

        Try
            If rtsTrans Then
                ' Both target methods already catch and log their own errors, so this Catch is a
                ' further guard only.
                Return FindRTSTransaction(transId)
            Else
                Return FindTransaction(transId)
            End If
        Catch ex As Exception
            log.Error("CTransaction.FindTransaction(transId,rtsTrans)", ex)
            Return False
        End Try

    End Function
End Class
