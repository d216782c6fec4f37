' Writes an address book entry's related records (attention names, their phone details, their
' email addresses and global emails) through stored procedures, and turns the same input lists
' into XML fragments. The inputs use a fixed layout: each attnDetail item is an array of name,
' phone, extension and fax; attnEmail maps each attnDetail index to arrays of address and event;
' each globalEmail item is an array of contact name, address and event.
' InsertAllAddressBookRelations clears the existing relations through
' DeleteAllAddressBookRelations and then calls the four single-row inserts. Every database method
' runs either on its own short-lived connection or, when trans is True, on the shared
' _sqlConnection inside _sqlTransaction. A positive procedure return value means failure, and the
' text before the first '^' in @Message is then copied into _message.
Option Strict Off
Option Explicit On

Imports EllaNex.CParser
Imports AddressValidationClient.AddressValidationService
Imports MOSUSPSRates
Imports System.Data.SqlClient

Imports System.Xml

Imports System.Web.Mail


Imports log4net
Imports log4net.Config

Partial Public Class CData

#Region "Insert"

    ''' <summary>
    ''' Builds a "&lt;Data&gt;" element with one "&lt;Attn&gt;&lt;Name&gt;" child for each
    ''' non-Nothing attnDetail item. For example, three items whose second is Nothing give two Attn
    ''' elements. It returns an empty string when the list is empty, when every item is Nothing, or
    ''' when anything throws.
    ''' </summary>
    Private Function GetAddBookAttnXML(ByRef attnDetail As ArrayList) As String

        Dim strXML As String
        Dim sb As Text.StringBuilder = Nothing
        Dim xml As XmlWriter
        Dim i As Integer
        Dim anyData As Boolean = False

        Try

            ' Option Strict Off makes item(0) a late-bound index into whatever array the ArrayList
            ' holds. If attnDetail itself is Nothing, this line throws, and the catch below turns
            ' that into an empty string.
            If attnDetail.Count > 0 Then
                sb = New Text.StringBuilder
                ' Writing into a StringBuilder makes WriteStartDocument emit an XML declaration
                ' ahead of the elements; the Substring below removes it.
                xml = XmlWriter.Create(sb)

                With xml
                    .WriteStartDocument()
                    .WriteStartElement("Data")

                    For i = 0 To attnDetail.Count() - 1

                        If (Not attnDetail.Item(i) Is Nothing) Then

                            anyData = True
                            .WriteStartElement("Attn")
                            .WriteElementString("Name", attnDetail.Item(i)(0))
                            .WriteEndElement()

                        End If

                    Next

                    .WriteEndDocument()

                    ' Close flushes buffered output into sb, so sb must not be read before this
                    ' call.
                    .Close()
                End With

                xml = Nothing

                ' The anyData guard also matters for the Substring. An empty Data element is
                ' written self-closed as "<Data />", so IndexOf("<Data>") would return -1 and
                ' Substring would throw.
                If (anyData = True) Then
                    ' Keeps everything from "<Data>" onward, so the caller receives the element
                    ' fragment without the declaration.
                    strXML = sb.ToString.Substring(sb.ToString.IndexOf("<Data>"))
                Else
                    strXML = String.Empty
                End If

            Else
                strXML = String.Empty
            End If

        Catch ex As Exception
            log.Error("CData.GetAddBookAttnXML", ex)
            strXML = String.Empty
        Finally
            If (sb IsNot Nothing) Then sb = Nothing
        End Try

        Return strXML

    End Function

    ''' <summary>
    ''' Builds "&lt;Data&gt;" with one "&lt;Phone&gt;" element (Name, PhNum, Ext, Fax) for each
    ''' attention that has at least one of phone, extension or fax filled in. For example,
    ''' {"ANN","","","5551234"} yields a Phone element with empty PhNum and Ext and Fax 5551234,
    ''' while {"BOB","","",""} yields nothing. Empty results and errors give an empty string.
    ''' </summary>
    Private Function GetAddBookAttnPhoneXML(ByRef attnDetail As ArrayList) As String

        Dim strXML As String
        Dim sb As Text.StringBuilder = Nothing
        Dim xml As XmlWriter
        Dim i As Integer
        Dim anyData As Boolean = False

        Try

            If attnDetail.Count > 0 Then
                sb = New Text.StringBuilder
                xml = XmlWriter.Create(sb)

                With xml
                    .WriteStartDocument()
                    .WriteStartElement("Data")

                    For i = 0 To attnDetail.Count() - 1

                        If (Not attnDetail.Item(i) Is Nothing) Then

                            ' This is the same "any phone data" test that
                            ' InsertAllAddressBookRelations uses, so the XML and the inserted rows
                            ' cover the same attentions. Or evaluates all three comparisons.
                            If (attnDetail.Item(i)(1) <> String.Empty Or attnDetail.Item(i)(2) <> String.Empty Or attnDetail.Item(i)(3) <> String.Empty) Then

                                anyData = True
                                .WriteStartElement("Phone")
                                .WriteElementString("Name", attnDetail.Item(i)(0))
                                .WriteElementString("PhNum", attnDetail.Item(i)(1))
                                .WriteElementString("Ext", attnDetail.Item(i)(2))
                                .WriteElementString("Fax", attnDetail.Item(i)(3))
                                .WriteEndElement()

                            End If

                        End If

                    Next

                    .WriteEndDocument()

                    .Close()
                End With

                xml = Nothing

                If (anyData = True) Then
                    ' anyData guarantees at least one child element, so "<Data>" is present to cut
                    ' from.
                    strXML = sb.ToString.Substring(sb.ToString.IndexOf("<Data>"))
                Else
                    strXML = String.Empty
                End If

            Else
                strXML = String.Empty
            End If

        Catch ex As Exception
            log.Error("CData.GetAddBookAttnPhoneXML", ex)
            strXML = String.Empty
        Finally
            If (sb IsNot Nothing) Then sb = Nothing
        End Try

        Return strXML

    End Function

    ''' <summary>
    ''' Builds "&lt;Data&gt;" with one "&lt;Emails&gt;" element per address listed in attnEmail for
    ''' each non-Nothing attention. The attention's name is repeated in each element, so an
    ''' attention with two addresses produces two elements with the same Name.
    ''' </summary>
    Private Function GetAddBookAttnEmailXML(ByRef attnDetail As ArrayList, ByRef attnEmail As Hashtable) As String

        Dim strXML As String
        Dim sb As Text.StringBuilder = Nothing
        Dim xml As XmlWriter
        Dim i As Integer
        Dim anyData As Boolean = False
        Dim strEmail() As String

        Try

            If attnDetail.Count > 0 Then
                sb = New Text.StringBuilder
                xml = XmlWriter.Create(sb)

                With xml
                    .WriteStartDocument()
                    .WriteStartElement("Data")

                    For i = 0 To attnDetail.Count() - 1

                        If (Not attnDetail.Item(i) Is Nothing) Then

                            ' attnEmail is looked up by the attnDetail position i, boxed as
                            ' Integer. A Hashtable filled with keys of another numeric type, such
                            ' as Long, would not match and those emails would be skipped.
                            If (Not attnEmail.Item((i)) Is Nothing) Then

                                ' Each value must be enumerable, yielding string arrays whose
                                ' index 0 is the address and index 1 is the event.
                                For Each strEmail In attnEmail.Item((i))

                                    anyData = True
                                    .WriteStartElement("Emails")
                                    .WriteElementString("Name", attnDetail.Item(i)(0))
                                    .WriteElementString("Email", strEmail(0))
                                    .WriteElementString("Evt", strEmail(1))
                                    .WriteEndElement()

                                Next

                            End If

                        End If

                    Next

                    .WriteEndDocument()

                    .Close()
                End With

                xml = Nothing

                If (anyData = True) Then
                    strXML = sb.ToString.Substring(sb.ToString.IndexOf("<Data>"))
                Else
                    strXML = String.Empty
                End If

            Else
                strXML = String.Empty
            End If

        Catch ex As Exception
            log.Error("CData.GetAddBookAttnEmailXML", ex)
            strXML = String.Empty
        Finally
            If (sb IsNot Nothing) Then sb = Nothing
        End Try

        Return strXML

    End Function

    ''' <summary>
    ''' Rebuilds every relation for shipToID: it deletes them all first, then inserts each
    ''' attention, its phone row if any, its emails, and finally the global emails. An attention
    ''' whose own insert returns False is skipped together with its phone and emails while the loop
    ''' goes on, but a failed phone, email or global email insert returns False at once. Rows
    ''' already written before that point are not removed here. With trans True they are all part of
    ''' _sqlTransaction.
    ''' </summary>
    Private Function InsertAllAddressBookRelations(ByVal shipToID As Integer, ByRef attnDetail As ArrayList, ByRef attnEmail As Hashtable, ByRef globalEmail As ArrayList, ByVal trans As Boolean) As Boolean

        Dim i As Integer
        Dim strEmail() As String
        Dim strEmailGlobal() As String

        Try

            ' Clearing first makes the lists passed in the complete set of relations for this
            ' address book entry. If the delete fails, nothing is inserted.
            If (DeleteAllAddressBookRelations(shipToID, trans) = True) Then

                For i = 0 To attnDetail.Count() - 1

                    If (Not attnDetail.Item(i) Is Nothing) Then

                        'attention name information
                        If (InsertAddressBookAttention(shipToID, attnDetail.Item(i)(0), trans)) Then

                            'phone info
                            Dim anyData As Boolean = attnDetail.Item(i)(1) <> String.Empty Or attnDetail.Item(i)(2) <> String.Empty Or attnDetail.Item(i)(3) <> String.Empty
                            ' The phone row is written only when phone, extension or fax is
                            ' non-empty. This matches the filter in GetAddBookAttnPhoneXML.
                            If (anyData = True) Then
                                ' The unmodified name is passed here;
                                ' InsertAddressBookAttentionPhone upper-cases it the same way the
                                ' attention insert does, so both rows carry the same name.
                                If Not InsertAddressBookAttentionPhone(shipToID, attnDetail.Item(i)(0), attnDetail.Item(i)(1), attnDetail.Item(i)(2), attnDetail.Item(i)(3), trans) Then Return False
                            End If

                            'email info
                            If (Not attnEmail.Item((i)) Is Nothing) Then
                                ' As in GetAddBookAttnEmailXML, the email list is found by the
                                ' same index i, and each entry's (0) is the address and (1) the
                                ' event.
                                For Each strEmail In attnEmail.Item((i))
                                    If Not InsertAddressBookAttentionEmail(shipToID, attnDetail.Item(i)(0), strEmail(0), strEmail(1), trans) Then Return False
                                Next
                            End If

                        End If

                    End If

                Next

                'global email info
                For Each strEmailGlobal In globalEmail
                    ' The global entry's event at index 2 is converted to Integer by late binding.
                    ' A non-numeric string throws, and the Catch below logs it.
                    If Not InsertAddressBookGlobalEmail(shipToID, strEmailGlobal(0), strEmailGlobal(1), strEmailGlobal(2), trans) Then Return False
                Next

                log.Debug("Successfully inserted all Address Book relations")
                Return True

            Else
                Return False
            End If

        Catch ex As Exception
            ' The inner methods rethrow their exceptions, and they end up here. Because no Return
            ' runs on this path, the function returns its default value, False.
            log.Error("CData.InsertAllAddressBookRelations", ex)
        End Try

    End Function

    ''' <summary>
    ''' Inserts one attention name for shipToID. When trans is False it opens its own connection and
    ''' closes it in Finally. When trans is True it uses _sqlConnection and _sqlTransaction and
    ''' leaves them open for the caller. It returns False when the procedure reports failure and
    ''' rethrows any exception.
    ''' </summary>
    Private Function InsertAddressBookAttention(ByVal shipToID As Integer, ByVal attnName As String, ByVal trans As Boolean) As Boolean

        Dim conn As SqlClient.SqlConnection = Nothing
        Dim cmdToExecute As SqlClient.SqlCommand = Nothing
        Dim parms As SqlClient.SqlParameterCollection
        Dim cmdparameter As SqlClient.SqlParameter
        Dim aryErr() As String

        Try

            If (Not trans) Then
                EstablishSQLClientConnection(conn)
            End If

            If (Not trans) Then
                'no conn object passed from outside, must generate new
                cmdToExecute = New SqlClient.SqlCommand("sp_Insert_AddressBookAttn", conn)
            Else
                'conn object passed from outside, use it
                cmdToExecute = New SqlClient.SqlCommand("sp_Insert_AddressBookAttn", _sqlConnection)
                ' SqlClient rejects a command on a connection with a pending local transaction
                ' unless the command's Transaction is set. This line also makes the insert commit
                ' or roll back with the rest of the caller's work.
                cmdToExecute.Transaction = _sqlTransaction
            End If

            cmdToExecute.CommandType = CommandType.StoredProcedure

            parms = cmdToExecute.Parameters
            ' RETURN_VALUE receives the procedure's RETURN code; the check after execution treats
            ' anything above zero as failure.
            cmdparameter = New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)
            cmdparameter.Direction = ParameterDirection.ReturnValue
            parms.Add(cmdparameter)

            parms.Add("@ShipToID", SqlDbType.Int).Direction = ParameterDirection.Input
            ' The name is sent as VarChar with a declared size of 50.
            parms.Add("@AttnName", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
            parms.Add("@Message", SqlDbType.VarChar, 300).Direction = ParameterDirection.Output
            parms = Nothing

            With cmdToExecute

                .Parameters("@ShipToID").Value = shipToID
                ' Upper-casing the name here, and in the phone and email inserts, keeps the same
                ' name value across all three tables. For example, "Ann Lee" is stored as "ANN
                ' LEE".
                .Parameters("@AttnName").Value = attnName.ToUpper

            End With

            cmdToExecute.ExecuteNonQuery()

            ' Value is an Object; under Option Strict Off, > compares it to 0 by late binding.
            If cmdToExecute.Parameters("RETURN_VALUE").Value > 0 Then
                ' Only the part before the first '^' is kept. For example, "Name exists^17" sets
                ' _message to "Name exists". A DBNull message becomes an empty string through
                ' ToString.
                aryErr = cmdToExecute.Parameters("@Message").Value.ToString.Split("^"c)
                _message = aryErr(0)
                log.Warn("Unable to insert Address Book Attention [" & attnName.ToUpper & "] - " & aryErr(0).Trim)
                Return False
            Else
                log.Debug("Successfully inserted Address Book Attention [" & attnName.ToUpper & "]")
                Return True
            End If

        Catch ex As Exception
            log.Error("CData.InsertAddressBookAttention", ex)
            ' Throw rethrows the original exception with its stack trace; the Finally block still
            ' runs first.
            Throw
        Finally
            If Not cmdToExecute Is Nothing Then
                cmdToExecute.Dispose()
                cmdToExecute = Nothing
            End If
            ' Only a connection this method opened is closed. The shared _sqlConnection stays open
            ' for the remaining calls in the transaction.
            If Not trans Then
                If Not conn Is Nothing Then
                    conn.Close()
                    conn.Dispose()
                    conn = Nothing
                End If
            End If
        End Try

    End Function

    ''' <summary>
    ''' Inserts the phone, extension and fax of one attention, using the same connection,
    ''' transaction and return-code handling as InsertAddressBookAttention. The three numbers are
    ''' passed exactly as given, including empty strings.
    ''' </summary>
    Private Function InsertAddressBookAttentionPhone(ByVal shipToID As Integer, ByVal attnName As String, ByVal attnPhone As String, ByVal attnPhoneExt As String, ByVal attnFax As String, ByVal trans As Boolean) As Boolean

        Dim conn As SqlClient.SqlConnection = Nothing
        Dim cmdToExecute As SqlClient.SqlCommand = Nothing
        Dim parms As SqlClient.SqlParameterCollection
        Dim cmdparameter As SqlClient.SqlParameter
        Dim aryErr() As String

        Try

            If (Not trans) Then
                EstablishSQLClientConnection(conn)
            End If

            If (Not trans) Then
                'no conn object passed from outside, must generate new
                cmdToExecute = New SqlClient.SqlCommand("sp_Insert_AddressBookAttnPhone", conn)
            Else
                'conn object passed from outside, use it
                cmdToExecute = New SqlClient.SqlCommand("sp_Insert_AddressBookAttnPhone", _sqlConnection)
                cmdToExecute.Transaction = _sqlTransaction
            End If

            cmdToExecute.CommandType = CommandType.StoredProcedure

            parms = cmdToExecute.Parameters
            cmdparameter = New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)
            cmdparameter.Direction = ParameterDirection.ReturnValue
            parms.Add(cmdparameter)

            parms.Add("@ShipToID", SqlDbType.Int).Direction = ParameterDirection.Input
            parms.Add("@AttnName", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
            ' Phone, extension and fax are each sent as VarChar with a declared size of 25.
            parms.Add("@PhoneNumber", SqlDbType.VarChar, 25).Direction = ParameterDirection.Input
            parms.Add("@PhoneExt", SqlDbType.VarChar, 25).Direction = ParameterDirection.Input
            parms.Add("@FaxNumber", SqlDbType.VarChar, 25).Direction = ParameterDirection.Input
            parms.Add("@Message", SqlDbType.VarChar, 300).Direction = ParameterDirection.Output
            parms = Nothing

            With cmdToExecute

                .Parameters("@ShipToID").Value = shipToID
                ' The upper-cased name ties this phone row to the attention inserted under the
                ' same shipToID.
                .Parameters("@AttnName").Value = attnName.ToUpper
                .Parameters("@PhoneNumber").Value = attnPhone
                .Parameters("@PhoneExt").Value = attnPhoneExt
                .Parameters("@FaxNumber").Value = attnFax

            End With

            cmdToExecute.ExecuteNonQuery()

            ' As with the attention insert, a positive code stops InsertAllAddressBookRelations,
            ' which then returns False.
            If cmdToExecute.Parameters("RETURN_VALUE").Value > 0 Then
                aryErr = cmdToExecute.Parameters("@Message").Value.ToString.Split("^"c)
                _message = aryErr(0)
                log.Warn("Unable to insert Address Book Phone info for [" & attnName.ToUpper & "] - " & aryErr(0).Trim)
                Return False
            Else
                log.Debug("Successfully inserted Address Book Phone info for [" & attnName.ToUpper & "]")
                Return True
            End If

        Catch ex As Exception
            log.Error("CData.InsertAddressBookAttentionPhone", ex)
            Throw
        Finally
            If Not cmdToExecute Is Nothing Then
                cmdToExecute.Dispose()
                cmdToExecute = Nothing
            End If
            If Not trans Then
                If Not conn Is Nothing Then
                    conn.Close()
                    conn.Dispose()
                    conn = Nothing
                End If
            End If
        End Try

    End Function

    ''' <summary>
    ''' Inserts one email address and event for one attention, with the same connection and
    ''' transaction handling as the other inserts. The event arrives as a string from the caller's
    ''' array and is converted to Integer on the way in, so "3" becomes 3.
    ''' </summary>
    Private Function InsertAddressBookAttentionEmail(ByVal shipToID As Integer, ByVal attnName As String, ByVal attnEmailAdd As String, ByVal attnEmailEvent As Integer, ByVal trans As Boolean) As Boolean

        Dim conn As SqlClient.SqlConnection = Nothing
        Dim cmdToExecute As SqlClient.SqlCommand = Nothing
        Dim parms As SqlClient.SqlParameterCollection
        Dim cmdparameter As SqlClient.SqlParameter
        Dim aryErr() As String

        Try

            If (Not trans) Then
                EstablishSQLClientConnection(conn)
            End If

            If (Not trans) Then
                'no conn object passed from outside, must generate new
                cmdToExecute = New SqlClient.SqlCommand("sp_Insert_AddressBookAttnEmail", conn)
            Else
                'conn object passed from outside, use it
                cmdToExecute = New SqlClient.SqlCommand("sp_Insert_AddressBookAttnEmail", _sqlConnection)
                cmdToExecute.Transaction = _sqlTransaction
            End If

            cmdToExecute.CommandType = CommandType.StoredProcedure

            parms = cmdToExecute.Parameters
            cmdparameter = New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)
            cmdparameter.Direction = ParameterDirection.ReturnValue
            parms.Add(cmdparameter)

            parms.Add("@ShipToID", SqlDbType.Int).Direction = ParameterDirection.Input
            parms.Add("@AttnName", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
            ' The address is sent as VarChar with a declared size of 50.
            parms.Add("@AttnEmailAdd", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
            parms.Add("@AttnEmailEvent", SqlDbType.Int).Direction = ParameterDirection.Input
            parms.Add("@Message", SqlDbType.VarChar, 300).Direction = ParameterDirection.Output
            parms = Nothing

            With cmdToExecute

                .Parameters("@ShipToID").Value = shipToID
                ' The name is upper-cased here too, matching the stored attention name.
                .Parameters("@AttnName").Value = attnName.ToUpper
                .Parameters("@AttnEmailAdd").Value = attnEmailAdd
                .Parameters("@AttnEmailEvent").Value = attnEmailEvent

            End With

            cmdToExecute.ExecuteNonQuery()

            ' A positive code leaves the first '^' segment of @Message in _message for the caller
            ' to read.
            If cmdToExecute.Parameters("RETURN_VALUE").Value > 0 Then
                aryErr = cmdToExecute.Parameters("@Message").Value.ToString.Split("^"c)
                _message = aryErr(0)
                log.Warn("Unable to insert Address Book Email for [" & attnName.ToUpper & "] - " & aryErr(0).Trim)
                Return False
            Else
                log.Debug("Successfully inserted Address Book Email for [" & attnName.ToUpper & "]")
                Return True
            End If

        Catch ex As Exception
            log.Error("CData.InsertAddressBookAttentionEmail", ex)
            Throw
        Finally
            If Not cmdToExecute Is Nothing Then
                cmdToExecute.Dispose()
                cmdToExecute = Nothing
            End If
            If Not trans Then
                If Not conn Is Nothing Then
                    conn.Close()
                    conn.Dispose()
                    conn = Nothing
                End If
            End If
        End Try

    End Function

    ''' <summary>
    ''' Inserts one email that belongs to the address book entry itself rather than to an attention,
    ''' using the same connection and transaction handling. Unlike the attention inserts, the
    ''' contact name is stored exactly as given, without upper-casing.
    ''' </summary>
    Private Function InsertAddressBookGlobalEmail(ByVal shipToID As Integer, ByVal emailName As String, ByVal emailAdd As String, ByVal emailEvent As Integer, ByVal trans As Boolean) As Boolean

        Dim conn As SqlClient.SqlConnection = Nothing
        Dim cmdToExecute As SqlClient.SqlCommand = Nothing
        Dim parms As SqlClient.SqlParameterCollection
        Dim cmdparameter As SqlClient.SqlParameter
        Dim aryErr() As String

        Try

            If (Not trans) Then
                EstablishSQLClientConnection(conn)
            End If

            If (Not trans) Then
                'no conn object passed from outside, must generate new
                cmdToExecute = New SqlClient.SqlCommand("sp_Insert_AddressBookEmail", conn)
            Else
                'conn object passed from outside, use it
                cmdToExecute = New SqlClient.SqlCommand("sp_Insert_AddressBookEmail", _sqlConnection)
                cmdToExecute.Transaction = _sqlTransaction
            End If

            cmdToExecute.CommandType = CommandType.StoredProcedure

            parms = cmdToExecute.Parameters
            cmdparameter = New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)
            cmdparameter.Direction = ParameterDirection.ReturnValue
            parms.Add(cmdparameter)

            parms.Add("@ShipToID", SqlDbType.Int).Direction = ParameterDirection.Input
            parms.Add("@ContactName", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
            parms.Add("@EmailAddress", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
            parms.Add("@EmailEvent", SqlDbType.Int).Direction = ParameterDirection.Input
            parms.Add("@Message", SqlDbType.VarChar, 300).Direction = ParameterDirection.Output
            parms = Nothing

            With cmdToExecute

                .Parameters("@ShipToID").Value = shipToID
                ' The name is passed without ToUpper; the upper-cased and trimmed forms below
                ' appear only in log text.
                .Parameters("@ContactName").Value = emailName
                .Parameters("@EmailAddress").Value = emailAdd
                .Parameters("@EmailEvent").Value = emailEvent

            End With

            cmdToExecute.ExecuteNonQuery()

            ' The failure path sets _message in the same way as the other inserts.
            If cmdToExecute.Parameters("RETURN_VALUE").Value > 0 Then
                aryErr = cmdToExecute.Parameters("@Message").Value.ToString.Split("^"c)
                _message = aryErr(0)
                log.Warn("Unable to insert Address Book Global Email [" & emailName.Trim & "] - " & aryErr(0).Trim)
                Return False
            Else
                log.Debug("Successfully inserted Address Book Global Email [" & emailName.ToUpper & "]")
                Return True
            End If

        Catch ex As Exception
            log.Error("CData.InsertAddressBookGlobalEmail", ex)
            Throw
        Finally
            If Not cmdToExecute Is Nothing Then
                cmdToExecute.Dispose()
                cmdToExecute = Nothing
            End If
            If Not trans Then
                If Not conn Is Nothing Then
                    conn.Close()
                    conn.Dispose()
                    conn = Nothing
                End If
            End If
        End Try

    End Function

#End Region

#Region "Delete"

    ''' <summary>
    ''' Public, so it can also be called on its own to remove every relation for one entry. It uses
    ''' the same own-connection or shared-transaction rule. It returns False when the procedure
    ''' reports failure and rethrows exceptions, which InsertAllAddressBookRelations then logs.
    ''' </summary>
    Public Function DeleteAllAddressBookRelations(ByVal intShipToID As Long, ByVal trans As Boolean) As Boolean

        Dim conn As SqlClient.SqlConnection = Nothing
        Dim cmdToExecute As SqlClient.SqlCommand = Nothing
        Dim parms As SqlClient.SqlParameterCollection
        Dim cmdparameter As SqlClient.SqlParameter
        Dim aryErr() As String

        Try

            If (Not trans) Then
                EstablishSQLClientConnection(conn)
            End If

            If (Not trans) Then
                'no conn object passed from outside, must generate new
                cmdToExecute = New SqlClient.SqlCommand("sp_Delete_AddressBookAllRelations", conn)
            Else
                'conn object passed from outside, use it
                cmdToExecute = New SqlClient.SqlCommand("sp_Delete_AddressBookAllRelations", _sqlConnection)
                cmdToExecute.Transaction = _sqlTransaction
            End If

            cmdToExecute.CommandType = CommandType.StoredProcedure

            parms = cmdToExecute.Parameters
            cmdparameter = New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)
            cmdparameter.Direction = ParameterDirection.ReturnValue
            parms.Add(cmdparameter)

            ' The parameter is declared Int while the argument is Long. A value outside the Int32
            ' range cannot be converted, so the call throws when the command runs.
            parms.Add("@ShipToID", SqlDbType.Int).Direction = ParameterDirection.Input
            parms.Add("@Message", SqlDbType.VarChar, 300).Direction = ParameterDirection.Output
            parms = Nothing

            cmdToExecute.Parameters("@ShipToID").Value = intShipToID

            cmdToExecute.ExecuteNonQuery()

            ' Only the return code is checked; how many rows were deleted does not affect the
            ' result.
            If cmdToExecute.Parameters("RETURN_VALUE").Value > 0 Then
                aryErr = cmdToExecute.Parameters("@Message").Value.ToString.Split("^"c)
                _message = aryErr(0)
                log.Warn("Unable to delete all Address Book Record relations - " & aryErr(0).Trim)
                Return False
            Else
                log.Debug("All Address Book Record relations successfully deleted.")
                Return True
            End If

        Catch ex As Exception
            log.Error("CData.DeleteAllAddressBookRelations", ex)
            Throw
        Finally
            If Not cmdToExecute Is Nothing Then
                cmdToExecute.Dispose()
                cmdToExecute = Nothing
            End If
            ' As in the insert methods, the Finally block disposes only a connection opened here
            ' and never _sqlConnection.
            If Not trans Then
                If Not conn Is Nothing Then
                    conn.Close()
                    conn.Dispose()
                    conn = Nothing
                End If
            End If
        End Try

    End Function

#End Region

End Class
