' Writes one request record through the sp_Insert_Request_PLD200 stored procedure, using the
' class's shared _connection and, when one is open, its _transaction. InsertPld200RequestTrans
' copies the _pld* fields of this partial class into typed parameters, runs the procedure, and
' reads its return status. A nonzero status becomes an ApplicationException whose text comes from
' the procedure's @Message output. The _pld* fields must therefore be filled and the connection
' opened before the call.
Imports System.Data.SqlClient

Partial Public Class CG2Transaction

#Region "Global Variables"

    '## General Transaction Table Fields

    '## Package Transaction Table Fields

    '## Shipment Transaction Table Fields

#End Region

#Region "Private Methods"

#Region "Insertion Functions"

    ''' <summary>
    ''' Returns True only on success; a failure is never reported as False but always as a thrown
    ''' exception, so callers must catch rather than test the result.
    ''' </summary>
    Private Function InsertPld200RequestTrans() As Boolean
        Dim cmd As SqlCommand = Nothing
        Dim msgArray As String()

        Try
            'Create our command...
            cmd = New SqlCommand("sp_Insert_Request_PLD200", _connection)
            ' SqlClient rejects a command run on a connection that has a pending local transaction
            ' unless the command is enlisted in it, so the command is attached here; without an
            ' open transaction it runs on the bare connection.
            If Not _transaction Is Nothing Then cmd.Transaction = _transaction
            cmd.CommandType = CommandType.StoredProcedure

            With cmd.Parameters
                ' The name is arbitrary; the ReturnValue direction captures the procedure's RETURN
                ' status, which the check after execution treats as success only when it equals 0.
                .Add(New SqlParameter("RETURN_VALUE", SqlDbType.Int)).Direction = ParameterDirection.ReturnValue

                .Add("@TransID", SqlDbType.Int).Value = _pldTransId
                .Add("@ShipToID", SqlDbType.Int).Value = _pldShipToId
                ' The declared sizes (50, 35, 150, 69, 300) cap what is sent; longer strings are
                ' cut to these lengths, so they should match the procedure's parameter
                ' definitions.
                .Add("@ShipToNumber", SqlDbType.VarChar, 50).Value = _pldShipToNum
                .Add("@CarrierID", SqlDbType.Int).Value = _pldCarId
                .Add("@PackageType", SqlDbType.Int).Value = _pldPkgType
                .Add("@PackageLength", SqlDbType.Int).Value = _pldPkgLen
                .Add("@PackageHeight", SqlDbType.Int).Value = _pldPkgHt
                .Add("@PackageWidth", SqlDbType.Int).Value = _pldPkgWidth
                .Add("@CallTagFee", SqlDbType.Money).Value = _pldCallTagFee
                .Add("@Closed", SqlDbType.SmallInt).Value = _pldClosed
                .Add("@SenderName", SqlDbType.VarChar, 35).Value = _pldSender
                .Add("@CWTSinglePcRating", SqlDbType.Bit).Value = _pldCwtSnglPcRating
                .Add("@ShipmentRef1", SqlDbType.VarChar, 35).Value = _pldShipRef1
                .Add("@ShipmentRef2", SqlDbType.VarChar, 35).Value = _pldShipRef2
                .Add("@ShipmentRef1Type", SqlDbType.SmallInt).Value = _pldShipRefType1
                .Add("@ShipmentRef2Type", SqlDbType.SmallInt).Value = _pldShipRefType2
                .Add("@ShipmentEmail1", SqlDbType.Bit).Value = _pldShipEmail1
                .Add("@ShipmentEmail2", SqlDbType.Bit).Value = _pldShipEmail2
                .Add("@ShipmentEmail3", SqlDbType.Bit).Value = _pldShipEmail3
                .Add("@ShipmentEmail4", SqlDbType.Bit).Value = _pldShipEmail4
                .Add("@ShipmentEmail5", SqlDbType.Bit).Value = _pldShipEmail5
                .Add("@ShipmentFax1", SqlDbType.Bit).Value = _pldShipFax1
                .Add("@ShipmentFax2", SqlDbType.Bit).Value = _pldShipFax2
                .Add("@ShipmentInbound", SqlDbType.Bit).Value = _pldInbound
                .Add("@ShipmentQVRate", SqlDbType.Money).Value = _pldQvRate
                .Add("@ShipmentVerbalFee", SqlDbType.Money).Value = _pldVerbalFee
                .Add("@MerchantDescription", SqlDbType.VarChar, 35).Value = _pldMerchDescription

                .Add("@PackageRef1", SqlDbType.VarChar, 35).Value = _pldPkgRef1
                .Add("@PackageRef2", SqlDbType.VarChar, 35).Value = _pldPkgRef2
                .Add("@PackageRef3", SqlDbType.VarChar, 35).Value = _pldPkgRef3
                .Add("@PackageRef4", SqlDbType.VarChar, 35).Value = _pldPkgRef4
                .Add("@PackageRef5", SqlDbType.VarChar, 35).Value = _pldPkgRef5
                .Add("@PackageRef1Type", SqlDbType.SmallInt).Value = _pldPkgRefType1
                .Add("@PackageRef2Type", SqlDbType.SmallInt).Value = _pldPkgRefType2
                .Add("@PackageRef3Type", SqlDbType.SmallInt).Value = _pldPkgRefType3
                .Add("@PackageRef4Type", SqlDbType.SmallInt).Value = _pldPkgRefType4
                .Add("@PackageRef5Type", SqlDbType.SmallInt).Value = _pldPkgRefType5

                .Add("@PackageEmail1", SqlDbType.Bit).Value = _pldPkgEmail1
                .Add("@PackageEmail2", SqlDbType.Bit).Value = _pldPkgEmail2
                .Add("@PackageEmail3", SqlDbType.Bit).Value = _pldPkgEmail3
                .Add("@PackageEmail4", SqlDbType.Bit).Value = _pldPkgEmail4
                .Add("@PackageEmail5", SqlDbType.Bit).Value = _pldPkgEmail5
                .Add("@PackageFax1", SqlDbType.Bit).Value = _pldPkgFax1
                .Add("@PackageFax2", SqlDbType.Bit).Value = _pldPkgFax2

                .Add("@ShipmentFFTEmail1", SqlDbType.VarChar, 150).Value = _pldShipFreeEmail1
                .Add("@ShipmentFFTEmail2", SqlDbType.VarChar, 150).Value = _pldShipFreeEmail2
                .Add("@ShipmentFFTEmail3", SqlDbType.VarChar, 150).Value = _pldShipFreeEmail3
                .Add("@ShipmentFFTEmail4", SqlDbType.VarChar, 150).Value = _pldShipFreeEmail4
                .Add("@ShipmentFFTEmail5", SqlDbType.VarChar, 150).Value = _pldShipFreeEmail5
                .Add("@ShipmentFFTFax1", SqlDbType.VarChar, 150).Value = _pldShipFreeFax1
                .Add("@ShipmentFFTFax2", SqlDbType.VarChar, 150).Value = _pldShipFreeFax2
                .Add("@PackageFFTEmail1", SqlDbType.VarChar, 150).Value = _pldPkgFreeEmail1
                .Add("@PackageFFTEmail2", SqlDbType.VarChar, 150).Value = _pldPkgFreeEmail2
                .Add("@PackageFFTEmail3", SqlDbType.VarChar, 150).Value = _pldPkgFreeEmail3
                .Add("@PackageFFTEmail4", SqlDbType.VarChar, 150).Value = _pldPkgFreeEmail4
                .Add("@PackageFFTEmail5", SqlDbType.VarChar, 150).Value = _pldPkgFreeEmail5
                .Add("@PackageFFTFax1", SqlDbType.VarChar, 150).Value = _pldPkgFreeFax1
                .Add("@PackageFFTFax2", SqlDbType.VarChar, 150).Value = _pldPkgFreeFax2
                .Add("@SpecialInstructions", SqlDbType.VarChar, 69).Value = _pldSpecialInstruct

                .Add("@ERLEmail", SqlDbType.VarChar, 50).Value = _pldEReturnLblEmail
                .Add("@ERLEmailMemo", SqlDbType.VarChar, 150).Value = _pldEReturnLblMemo
                .Add("@ERLEmailFailed", SqlDbType.VarChar, 50).Value = _pldEReturnLblFailEmail
                ' No input value is needed; a declared size is required for a variable-length
                ' output parameter, and this text is read only when the status is nonzero.
                .Add("@Message", SqlDbType.VarChar, 300).Direction = ParameterDirection.Output
            End With

            ' No rows are read back; every result arrives through the return status and the
            ' @Message parameter.
            cmd.ExecuteNonQuery()

            If cmd.Parameters("RETURN_VALUE").Value <> 0 Then
                ' Only the text before the first caret becomes the exception message. For example,
                ' "Ship-to not found^code 12" gives "Ship-to not found", and a message without a
                ' caret is used whole.
                msgArray = cmd.Parameters("@Message").Value.ToString.Split("^"c)
                Throw New ApplicationException(msgArray(0))
            End If

            Return True

        Catch ex As Exception
            ' Rethrows the same exception with its stack intact, so procedure errors and
            ' SqlExceptions both reach the caller unchanged.
            Throw
        Finally
            ' Runs on success and on failure; only the command is disposed, while the connection
            ' and transaction remain owned by the class.
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
        End Try
    End Function

#End Region

#End Region

End Class
