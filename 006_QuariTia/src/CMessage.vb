' Records the outcome of a profile/event run as an indented UTF-8 XML file with an EnhancedDBI
' root that holds Action elements, each holding Message elements. Calls must go in this order:
' InitializeXMLMsgDocument, then for each action BeginActionMessage, any AddMessage calls and
' EndActionMessage, then EndXMLMsgDocument. The two flags gate every step, so a call made out of
' order or after a failed step writes nothing. Exceptions are swallowed instead of reaching the
' caller.
Imports System
Imports System.Text
Imports System.Xml
Imports Interfaces
Imports EllaNex

Public Class CMessage

    ''' <summary>
    ''' AddMessage writes the member name, for example "Warning", as the Type attribute, not the
    ''' number.
    ''' </summary>
    Public Enum MessageType
        Info = 0
        Warning = 1
        Critical = 2
    End Enum

#Region "XML Implementation"

    Dim _xmlMsgWriter As XmlTextWriter = Nothing
    Private Const EDBI_MESSAGE_DIR As String = "C:\PRIVARIA Intl\Dlls\EnhancedDBI\Messages\"
    Dim _xmlInitialized As Boolean = False
    Dim _xmlActionStarted As Boolean = False
    Private Const XML_FILE_NAME As String = "EDBI.xml"

    Public Sub InitializeXMLMsgDocument(ByVal profileName As String, ByVal eventName As String)
        Try
            ' The file name is fixed, so each run replaces the previous file. If the directory is
            ' missing, the constructor throws and every later call becomes a no-op.
            _xmlMsgWriter = New XmlTextWriter("C:\PRIVARIA Intl\Dlls\EnhancedDBI\Messages\" & XML_FILE_NAME, System.Text.Encoding.UTF8)
            With _xmlMsgWriter
                .Formatting = Formatting.Indented
                .Indentation = 2
                .WriteStartDocument(True)
                .WriteStartElement("EnhancedDBI")
                .WriteAttributeString("Profile", profileName)
                .WriteAttributeString("Event", eventName)
            End With
            _xmlInitialized = True
        Catch ex As Exception
            _xmlInitialized = False
        End Try
    End Sub

    ''' <summary>
    ''' Empty optional arguments leave their attribute out. Calling this again before
    ''' EndActionMessage nests a second Action inside the first.
    ''' </summary>
    Public Sub BeginActionMessage(ByVal actionType As String, Optional ByVal key As String = "", Optional ByVal searchBy As String = "", Optional ByVal matchBy As String = "")
        Try
            If _xmlInitialized Then
                With _xmlMsgWriter
                    .WriteStartElement("Action")
                    .WriteAttributeString("Type", actionType)
                    If key <> "" Then
                        .WriteAttributeString("Key", key)
                    End If
                    If searchBy <> "" Then
                        .WriteAttributeString("SearchBy", searchBy)
                    End If
                    If matchBy <> "" Then
                        .WriteAttributeString("MatchBy", matchBy)
                    End If
                End With
                _xmlActionStarted = True
            End If
        Catch ex As Exception
            _xmlActionStarted = False
        End Try
    End Sub

    Public Sub AddMessage(ByVal message As String, ByVal type As MessageType)
        Try
            If _xmlActionStarted Then
                ' A Nothing message throws here, before anything is written; the Catch drops that message only.
                Dim text As String = message.Trim()
                With _xmlMsgWriter
                    .WriteStartElement("Message")
                    .WriteAttributeString("Type", type.ToString())
                    .WriteElementString("String", text)
                    .WriteEndElement()
                End With
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub EndActionMessage()
        Try
            If _xmlActionStarted Then
                _xmlMsgWriter.WriteEndElement()
                _xmlActionStarted = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub EndXMLMsgDocument()
        Try
            If _xmlInitialized Then
                With _xmlMsgWriter
                    ' WriteEndDocument also closes any Action left open, so an unmatched
                    ' BeginActionMessage still yields well-formed XML.
                    .WriteEndDocument()
                    .Close()
                End With
                _xmlInitialized = False
            End If
        Catch ex As Exception
        End Try
    End Sub

#End Region

End Class
