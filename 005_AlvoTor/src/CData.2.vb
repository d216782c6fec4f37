Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Data.SqlClient.SqlConnection
Imports System.Drawing.Printing
Imports System.Math
Imports Microsoft.Win32
Imports EllaNex

Partial Public Class CData

#Region " Class Data "

    ' Routine to insert a new record
    Public Function InsertRTSTrans(ByRef transaction As AlvoTor.CTransaction, ByVal trans As Boolean) As Boolean

        ' Inserts one transaction through sp_Insert_Request_Transaction. It returns True and sets
        ' Main_ID on the passed object when the procedure returns zero. It returns False and
        ' leaves the refusal text in _message when the procedure returns anything else. Any
        ' exception is logged and rethrown. When trans is False the method opens and closes its
        ' own connection. When it is True the method runs on the class's _sqlConnection inside
        ' _sqlTransaction, and committing or rolling back is left to the caller.
        Dim objCommand As SqlCommand = Nothing
        ' Stays Nothing when trans is True, because only the stand-alone branch calls
        ' EstablishSQLClientConnection. On the stand-alone path the command is built on whatever
        ' this variable holds once that call returns. That call must therefore leave an open
        ' connection here before ExecuteNonQuery runs. The Finally block checks trans before it
        ' touches this variable, so the shared path never closes anything through it.
        Dim objConnection As SqlConnection = Nothing
        ' Points at the command's own parameter collection and shortens the long run of Add calls.
        ' Adding through it adds to objCommand, because the collection belongs to the command and
        ' is not a separate list that would later need copying.
        Dim parametersCollection As SqlParameterCollection
        ' Filled only on the refusal branch, from the @Message output text split at carets. The
        ' success branch and the Catch block never read it.
        Dim pieces As String()

        ' Every exit passes through Finally, including the two Return statements inside this Try.
        ' The command is disposed, and a connection opened here is closed, whether the method
        ' returns True, returns False or throws.
        Try

            ' This is stamped before anything else so that the @EndTime value sent below is the
            ' moment of submission. The stamp stays on the caller's object even when the insert is
            ' refused or throws. Moving it after the @EndTime assignment would send whatever value
            ' the object held before.
            transaction.Strings_EndTime = DateTime.Now

            ' Only the stand-alone case gets a connection of its own. The Finally block closes
            ' exactly this one and never the shared connection.
            If Not trans Then Call Me.EstablishSQLClientConnection(objConnection)

            ' Both branches name the same stored procedure and differ only in the connection and
            ' whether a transaction is attached. With trans True, the shared connection must
            ' already be open and _sqlTransaction must have been begun on it. SqlClient throws
            ' InvalidOperationException at execution when the connection is closed or the
            ' transaction belongs to another connection.
            If Not trans Then
                objCommand = New SqlCommand("sp_Insert_Request_Transaction", objConnection)
            Else
                ' This method neither opens nor closes _sqlConnection. Several calls with trans
                ' True can run one after another on the same connection and transaction. All of
                ' their rows are then kept or dropped together by the caller's single commit or
                ' rollback.
                objCommand = New SqlCommand("sp_Insert_Request_Transaction", _sqlConnection)
                ' A command on a connection with a pending local transaction must carry that
                ' transaction, or ExecuteNonQuery throws InvalidOperationException. Nothing in
                ' this method commits it, so the row only persists once the caller commits.
                objCommand.Transaction = _sqlTransaction
            End If

            ' This is needed so the command text is called as a procedure and the return value and
            ' output parameters get filled.
            objCommand.CommandType = CommandType.StoredProcedure

            ' Every Add below must run before the With block looks the names up. The order of the
            ' Add calls themselves does not have to match the order of the assignments.
            parametersCollection = objCommand.Parameters
            ' The procedure's return code lands here, and any value other than zero after
            ' execution is treated as a refusal. The name is only the key used to read the code
            ' back, so it must match that later lookup.
            parametersCollection.Add(New SqlParameter("RETURN_VALUE", SqlDbType.Int)).Direction = ParameterDirection.ReturnValue
            ' Each name here is also the key the With block uses to set its value, so a name must
            ' be spelled identically in both places. Looking up a name that was never added throws
            ' IndexOutOfRangeException and lands in the Catch block. The procedure receives these
            ' by name, so each must also match one of its parameters.
            parametersCollection.Add(New SqlParameter("@AccountID", SqlDbType.Int)).Direction = ParameterDirection.Input
            ' Float maps to the SQL float type, which holds a double, so a weight such as 12.75
            ' ounces is sent without rounding. The size of 8 matches that type's storage and does
            ' not cap the value the way a size caps strings.
            parametersCollection.Add(New SqlParameter("@Ounces", SqlDbType.Float, 8)).Direction = ParameterDirection.Input
            ' Uses the same float type as @Ounces. The actual and dimensional weights travel as
            ' two separate values, and this method neither compares nor combines them.
            parametersCollection.Add(New SqlParameter("@DimensionalOunces", SqlDbType.Float, 8)).Direction = ParameterDirection.Input
            ' Int parameters carry a 32-bit signed value. Anything beyond roughly plus or minus
            ' 2.1 billion fails at execution instead of being cut the way over-long strings are.
            parametersCollection.Add(New SqlParameter("@CarrierID", SqlDbType.Int)).Direction = ParameterDirection.Input
            ' The piece count is its own Int. Nothing in this method ties it to @MPINumOfPkgs
            ' further down.
            parametersCollection.Add(New SqlParameter("@NumberOfPieces", SqlDbType.Int)).Direction = ParameterDirection.Input
            ' Money keeps four decimal places on the server, so a rate of 7.5 is stored as 7.5000.
            ' Every parameter whose name ends in Fee below uses this same type.
            parametersCollection.Add(New SqlParameter("@BaseRate", SqlDbType.Money)).Direction = ParameterDirection.Input
            ' SQL datetime cannot hold the smallest .NET DateTime value. A property that was never
            ' set and still holds that value fails at execution instead of being stored.
            parametersCollection.Add(New SqlParameter("@SystemDateTime", SqlDbType.DateTime)).Direction = ParameterDirection.Input
            ' Follows the same datetime range rule as @SystemDateTime. Neither value is derived
            ' from the other here.
            parametersCollection.Add(New SqlParameter("@ManifestDateTime", SqlDbType.DateTime)).Direction = ParameterDirection.Input
            ' Bit sends True as 1 and False as 0. This flag is taken from the transaction, unlike
            ' @RentaRa, which is fixed further down.
            parametersCollection.Add(New SqlParameter("@Uploaded", SqlDbType.Bit)).Direction = ParameterDirection.Input
            ' Declared Int rather than Bit, so the procedure can receive values other than 0 and 1
            ' for this field.
            parametersCollection.Add(New SqlParameter("@Closed", SqlDbType.Int)).Direction = ParameterDirection.Input
            ' For variable-length strings the size is a cap. SqlClient cuts a longer input value
            ' to this length instead of failing, so a 60-character zone is sent as its first 50
            ' characters. The same rule applies to every VarChar and Char size below.
            parametersCollection.Add(New SqlParameter("@Zone", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            ' The company, ship-from and carrier-number identifiers are plain Int keys copied from
            ' the transaction. This method does not look them up or check that they exist.
            parametersCollection.Add(New SqlParameter("@CompanyID", SqlDbType.Int)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@ShipFromID", SqlDbType.Int)).Direction = ParameterDirection.Input
            ' The total is sent exactly as the transaction holds it. This method does not add up
            ' the fee parameters, so a total that disagrees with them is passed on unchanged.
            parametersCollection.Add(New SqlParameter("@TotalCharges", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@CarrierNumberID", SqlDbType.Int)).Direction = ParameterDirection.Input
            ' The machine key has the 50-character cap shared by most identifier strings here.
            parametersCollection.Add(New SqlParameter("@MachineKey", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            ' Only eight characters of the estimated delivery date and time are sent; anything
            ' longer is cut.
            parametersCollection.Add(New SqlParameter("@EstDelDate", SqlDbType.VarChar, 8)).Direction = ParameterDirection.Input
            ' The time is capped at eight characters as well. A value such as 12:30:45 fits
            ' exactly, while 12:30:45 PM would arrive as 12:30:45.
            parametersCollection.Add(New SqlParameter("@EstDelTime", SqlDbType.VarChar, 8)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@SignBy", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@RecordStatus", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            ' Saturday delivery appears twice: as this Bit flag and as a Money fee further down.
            ' The two are set from different properties, and this method does not keep them in
            ' step.
            parametersCollection.Add(New SqlParameter("@SatDelivery", SqlDbType.Bit)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@ShipperID", SqlDbType.Int)).Direction = ParameterDirection.Input
            ' The first account number may hold 128 characters, while the second and third are
            ' capped at 50. The same text can therefore fit whole in slot 1 and be cut in slot 2
            ' or 3.
            parametersCollection.Add(New SqlParameter("@AccountNumber1", SqlDbType.VarChar, 128)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@AccountName1", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@AccountGroup", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@AccountAlias", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@AccountNumber2", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@AccountName2", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@AccountNumber3", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@AccountName3", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            ' The ten comment slots each take up to 150 characters. They map one to one onto
            ' Comment1 through Comment10 on the transaction.
            parametersCollection.Add(New SqlParameter("@Comment1", SqlDbType.VarChar, 150)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@Comment2", SqlDbType.VarChar, 150)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@Comment3", SqlDbType.VarChar, 150)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@Comment4", SqlDbType.VarChar, 150)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@Comment5", SqlDbType.VarChar, 150)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@Comment6", SqlDbType.VarChar, 150)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@Comment7", SqlDbType.VarChar, 150)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@Comment8", SqlDbType.VarChar, 150)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@Comment9", SqlDbType.VarChar, 150)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@Comment10", SqlDbType.VarChar, 150)).Direction = ParameterDirection.Input
            ' Declared here, but the With block always gives it an empty string and never a value
            ' from the transaction.
            parametersCollection.Add(New SqlParameter("@MeterNumber", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            ' The four register amounts and three counters that follow keep their real types,
            ' Money and Int. Every insert from this method still sends zero for each of them.
            parametersCollection.Add(New SqlParameter("@StartingAscendingRegisterAmount", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@StartingDescendingRegisterAmount", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@EndingAscendingRegisterAmount", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@EndingDescendingRegisterAmount", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@StartBatchCounter", SqlDbType.Int)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@EndBatchCounter", SqlDbType.Int)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@NumberOfLetters", SqlDbType.Int)).Direction = ParameterDirection.Input
            ' The job identifier is an Int, while the job number and name are 50-character
            ' strings. All three are copied from the transaction.
            parametersCollection.Add(New SqlParameter("@JobID", SqlDbType.Int)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@JobNumber", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@JobName", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            ' COD, insurance and registered mail each get an amount and a fee as Money and an
            ' article number as a 50-character string. Certified mail has only the fee and the
            ' article.
            parametersCollection.Add(New SqlParameter("@CODAmount", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@CODFee", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@CODArticle", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@InsuranceAmount", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@InsuranceFee", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@InsuranceArticle", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            ' This alternate insurance pair is separate from the main insurance pair. A flat fee
            ' and a percentage for alternate insurance arrive later as @AltInsuranceFlatFee and
            ' @AltInsurancePercent.
            parametersCollection.Add(New SqlParameter("@AlternateInsuranceAmount", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@AlternateInsuranceFee", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@RegisteredAmount", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@RegisteredFee", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@RegisteredArticle", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@CertifiedFee", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@CertifiedArticle", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@ReturnReceiptFee", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@ReturnReceiptMerchandiseFee", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@ReturnReceiptMerchandiseArticle", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@SpecialDeliveryFee", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@SpecialHandlingFee", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@RestrictedDeliveryFee", SqlDbType.Money)).Direction = ParameterDirection.Input
            ' Although its name lacks Fee, this is a Money parameter and is filled from the
            ' return-service fee property. The text value @ReturnServiceType further down is a
            ' separate VarChar.
            parametersCollection.Add(New SqlParameter("@ReturnService", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@ProofOfDeliveryFee", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@HazardousMaterialFee", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@SaturdayDeliveryFee", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@SaturdayPickupFee", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@SundayDeliveryFee", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@AcknowledgementOfDeliveryFee", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@CourierPickupFee", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@OversizeFee", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@QuantumViewFee", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@DeliveryConfirmationFee", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@SignatureConfirmationFee", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@PALFee", SqlDbType.Money)).Direction = ParameterDirection.Input
            ' The barcode discount is one more Money value. Whether it lowers a total is left to
            ' the procedure, since this method does no arithmetic on fees.
            parametersCollection.Add(New SqlParameter("@BarcodeDiscount", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@MiscPostage", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@HandlingCharge", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@ResidualShapeSurcharge", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@ShipNotificationFee", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@CallTagFee", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@FuelSurcharge", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@FedExAppointment", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@FedExAutoPOD", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@FedExDateCertain", SqlDbType.Money)).Direction = ParameterDirection.Input
            ' This date travels as text of at most eight characters, not as a datetime. Its format
            ' is whatever the transaction property holds, and nothing here parses or checks it.
            parametersCollection.Add(New SqlParameter("@FedExDateCertainDate", SqlDbType.VarChar, 8)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@FedExEvening", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@FedExSignature", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@DeliveryDutyPaid", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@AreaSurcharge", SqlDbType.Money)).Direction = ParameterDirection.Input
            ' Five custom service slots follow. Each has a 25-character name, a Money fee and a
            ' Bit flag marking it as used.
            parametersCollection.Add(New SqlParameter("@CustomSS1Name", SqlDbType.VarChar, 25)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@CustomSS1Fee", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@CustomSS1Used", SqlDbType.Bit)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@CustomSS2Name", SqlDbType.VarChar, 25)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@CustomSS2Fee", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@CustomSS2Used", SqlDbType.Bit)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@CustomSS3Name", SqlDbType.VarChar, 25)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@CustomSS3Fee", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@CustomSS3Used", SqlDbType.Bit)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@CustomSS4Name", SqlDbType.VarChar, 25)).Direction = ParameterDirection.Input
            ' Only slots 4 and 5 carry a Money value beside the fee. Giving slots 1 to 3 a value
            ' would need both a new Add here and a new assignment in the With block.
            parametersCollection.Add(New SqlParameter("@CustomSS4Value", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@CustomSS4Fee", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@CustomSS4Used", SqlDbType.Bit)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@CustomSS5Name", SqlDbType.VarChar, 25)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@CustomSS5Value", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@CustomSS5Fee", SqlDbType.Money)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@CustomSS5Used", SqlDbType.Bit)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@ProActiveResponse", SqlDbType.Money)).Direction = ParameterDirection.Input
            ' This overload builds the parameter from name and type alone and works like the New
            ' SqlParameter form used around it. No size is given, and Money and Bit are
            ' fixed-length types that do not take one.
            parametersCollection.Add("@CarbonNeutral", SqlDbType.Money).Direction = ParameterDirection.Input
            parametersCollection.Add("@Refrigeration", SqlDbType.Money).Direction = ParameterDirection.Input
            parametersCollection.Add("@HoldForPickup", SqlDbType.Bit).Direction = ParameterDirection.Input
            parametersCollection.Add("@EReturnReceipt", SqlDbType.Bit).Direction = ParameterDirection.Input
            ' The hazardous-material number and quantity are Int. The hazardous-material type and
            ' weight further down come from the Strings_ properties and are sent as Int and Float.
            parametersCollection.Add(New SqlParameter("@HazMatNumber", SqlDbType.Int)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@HazMatQuantity", SqlDbType.Int)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@PackageNumber", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            ' Filled from the same transaction property as @ShipTrackingNumber, so the two columns
            ' receive identical text.
            parametersCollection.Add(New SqlParameter("@TrackingNumber", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@MachineOperator", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@DestinationZone", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@PickupRecordNumber", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@ReturnServiceType", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@OversizedType", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@SignatureConfirmation", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@AirborneHold", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@PackageLetterType", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@CallTagNumber", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            ' The reference offset is an Int and its text a 50-character string. They are sent
            ' side by side, and this method does not use the offset to cut or index the text.
            parametersCollection.Add(New SqlParameter("@RTIReferenceOffset", SqlDbType.Int)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@RTIReferenceText", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            ' The begin time is copied from the transaction. The end time is the moment stamped
            ' when this method starts, so the two bracket the work done before submission.
            parametersCollection.Add(New SqlParameter("@BeginTime", SqlDbType.DateTime)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@EndTime", SqlDbType.DateTime)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@ShipTrackingNumber", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@AltInsuranceFlatFee", SqlDbType.Money)).Direction = ParameterDirection.Input
            ' The alternate insurance percentage is a Float, while the flat fee above it is Money.
            ' A rate such as 1.25 is therefore sent as a double rather than a fixed four-place
            ' amount.
            parametersCollection.Add(New SqlParameter("@AltInsurancePercent", SqlDbType.Float, 8)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@HazMatType", SqlDbType.Int)).Direction = ParameterDirection.Input
            ' The hazardous-material weight and the three dimensional measures all travel as float
            ' and are not combined here.
            parametersCollection.Add(New SqlParameter("@HazMatWt", SqlDbType.Float, 8)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@DimWtLength", SqlDbType.Float, 8)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@DimWtWidth", SqlDbType.Float, 8)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@DimWtHeight", SqlDbType.Float, 8)).Direction = ParameterDirection.Input
            ' The ship date is a string of up to 150 characters rather than a datetime, so the
            ' datetime range rule does not apply to it.
            parametersCollection.Add(New SqlParameter("@ShipDate", SqlDbType.VarChar, 150)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@FedExPickup", SqlDbType.Int)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@FedExAdmissPkgType", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@DHLDomInsuranceType", SqlDbType.Int)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@IntlDocDescription", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@IntlShipDescription", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@MPINumOfPkgs", SqlDbType.Int)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@SEDIDType", SqlDbType.Int)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@SEDSendersEIN", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@SEDNum", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@DHLIntlPkgType", SqlDbType.Int)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@MPIID", SqlDbType.Int)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@UserGroup", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            ' From here to @Pending each parameter is a Bit. The With block fills each one from a
            ' Flags_ property of the same meaning.
            parametersCollection.Add(New SqlParameter("@HundredWeightCandidate", SqlDbType.Bit)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@HundredWeightShipped", SqlDbType.Bit)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@Document", SqlDbType.Bit)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@IntraBMC", SqlDbType.Bit)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@MailManifested", SqlDbType.Bit)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@DeliveryConfirmation", SqlDbType.Bit)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@UPSShipperRelease", SqlDbType.Bit)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@ModifiedRecord", SqlDbType.Bit)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@USPSWaiveSig", SqlDbType.Bit)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@USPSNoHoliday", SqlDbType.Bit)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@USPSNoWeekend", SqlDbType.Bit)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@MPI", SqlDbType.Bit)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@MPIIdenticalPkgs", SqlDbType.Bit)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@IntlBillingPage", SqlDbType.Bit)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@NeedSED", SqlDbType.Bit)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@PrintComInvoice", SqlDbType.Bit)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@SEDNotRequired", SqlDbType.Bit)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@DocCustValue", SqlDbType.Bit)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@UPSHundredWt", SqlDbType.Bit)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@FedExMultiWt", SqlDbType.Bit)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@ManualHandling", SqlDbType.Bit)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@CancelHandling", SqlDbType.Bit)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@Pending", SqlDbType.Bit)).Direction = ParameterDirection.Input
            ' Added with the shorter name-and-type overload. It is the one flag in this stretch
            ' that the With block does not take from the transaction.
            parametersCollection.Add("@RentaRa", SqlDbType.Bit).Direction = ParameterDirection.Input
            ' The ship-to identifier is an Int. The ship-to strings after it are capped at 50
            ' characters, except state and zip at 10 and the tax ID at 15.
            parametersCollection.Add(New SqlParameter("@ShipToID", SqlDbType.Int)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@ShipToNumber", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@ShipToAttentionName", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@ShipToName", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@ShipToAddress1", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@ShipToAddress2", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@ShipToAddress3", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@ShipToCity", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@ShipToState", SqlDbType.VarChar, 10)).Direction = ParameterDirection.Input
            ' A postal code such as 12345-6789 is exactly ten characters and fits whole. Anything
            ' longer is cut to its first ten.
            parametersCollection.Add(New SqlParameter("@ShipToZip", SqlDbType.VarChar, 10)).Direction = ParameterDirection.Input
            ' The residential and order-download flags are Bit values placed among the ship-to
            ' strings.
            parametersCollection.Add(New SqlParameter("@ShipToResidential", SqlDbType.Bit)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@OrderDownload", SqlDbType.Bit)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@ShipToPhone", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@ShipToPhoneExt", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@ShipToFax", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@ShipToCountry", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            ' The size expression evaluates to 15, so @ShipToTaxID carries at most 15 characters
            ' while the neighbouring ShipTo strings allow 50.
            parametersCollection.Add(New SqlParameter("@ShipToTaxID", SqlDbType.VarChar, 50 - 35)).Direction = ParameterDirection.Input
            ' Filled from the Private_Address property on the transaction, not from a property
            ' with a matching name.
            parametersCollection.Add(New SqlParameter("@AvailableToName", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@PreferredCarrier", SqlDbType.Int)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@CODOnly", SqlDbType.Bit)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@CODCashOnly", SqlDbType.Bit)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@GlobalEmail", SqlDbType.Bit)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@AttnEmail", SqlDbType.Bit)).Direction = ParameterDirection.Input
            ' SmallInt holds -32768 to 32767, so a value such as 40000 fails at execution. The
            ' validation status codes and every email event code here use this type.
            parametersCollection.Add(New SqlParameter("@AddressValidation", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            ' This validation date allows 25 characters. The second validation date further down
            ' allows only 12.
            parametersCollection.Add(New SqlParameter("@AddressValidationDate", SqlDbType.VarChar, 25)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@AttnEmailAddress", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@AttnEmailEvent", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            ' Ten global email slots follow, numbered 1 to 10. Each has a name and an address of
            ' up to 50 characters and a SmallInt event code.
            parametersCollection.Add(New SqlParameter("@GlobalEmailName1", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@GlobalEmailAddress1", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@GlobalEmailEvent1", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@GlobalEmailName2", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@GlobalEmailAddress2", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@GlobalEmailEvent2", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@GlobalEmailName3", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@GlobalEmailAddress3", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@GlobalEmailEvent3", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@GlobalEmailName4", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@GlobalEmailAddress4", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@GlobalEmailEvent4", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@GlobalEmailName5", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@GlobalEmailAddress5", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@GlobalEmailEvent5", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@GlobalEmailName6", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            ' This name ends with a trailing space, and the value assignment for the sixth global
            ' address uses the same string with the same space. The two must stay identical, or
            ' the lookup throws and the insert fails.
            parametersCollection.Add(New SqlParameter("@GlobalEmailAddress6 ", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@GlobalEmailEvent6", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@GlobalEmailName7", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@GlobalEmailAddress7", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@GlobalEmailEvent7", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@GlobalEmailName8", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@GlobalEmailAddress8", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@GlobalEmailEvent8", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@GlobalEmailName9", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@GlobalEmailAddress9", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@GlobalEmailEvent9", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@GlobalEmailName10", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@GlobalEmailAddress10", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@GlobalEmailEvent10", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@VerbalConfirmationName", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@VerbalConfirmationPhone", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            ' A second address validation status and date, separate from @AddressValidation and
            ' filled from different properties.
            parametersCollection.Add(New SqlParameter("@UPSAddressValid", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@UPSAddressValidDate", SqlDbType.VarChar, 12)).Direction = ParameterDirection.Input
            ' Payment and charge types are SmallInt codes. This method passes them through without
            ' checking their range or meaning.
            parametersCollection.Add(New SqlParameter("@PaymentType", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@ChargeType", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            ' Card numbers here and in the later billing groups are plain 50-character strings.
            ' This method sends them as given, with no masking or checking.
            parametersCollection.Add(New SqlParameter("@UPSCreditCardNumber", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            ' Card expiry text is capped at 10 characters.
            parametersCollection.Add(New SqlParameter("@UPSCreditCardExpire", SqlDbType.VarChar, 10)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@AccountNumber", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@ThirdPartyBillingNumber", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@TaxID", SqlDbType.VarChar, 25)).Direction = ParameterDirection.Input
            ' The parameter names in this group end in _SI or _VC, and those endings match their
            ' declared SmallInt and VarChar types.
            parametersCollection.Add(New SqlParameter("@UPSIntBST_Payment_Type_SI", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@UPSIntBST_Account_Number_VC", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@UPSIntBST_Charge_Card_VC", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@UPSIntBST_Charge_Card_Type_SI", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@UPSIntBST_Charge_Card_Expiration_Date_VC", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@UPSIntBDT_Payment_Type_SI", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@UPSIntBDT_Account_Number_VC", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@UPSToolsBST3rdPartyCountry", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@UPSToolsBST3rdPartyPostalCode", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@UPSToolsBDT3rdPartyCountry", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@UPSToolsBDT3rdPartyPostalCode", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            ' The BST and BDT pairs each carry a SmallInt payment type plus an account number and
            ' a country as 50-character strings.
            parametersCollection.Add(New SqlParameter("@BSTPaymentType", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@BSTAccountNumber", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@BSTThirdCountry", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@BDTPaymentType", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@BDTAccountNumber", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@BDTThirdCountry", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@FedExCreditCardNumber", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@FedExCreditCardExpire", SqlDbType.VarChar, 10)).Direction = ParameterDirection.Input
            ' The card type allows only five characters, so a longer code is cut to its first
            ' five.
            parametersCollection.Add(New SqlParameter("@FedExCreditCardType", SqlDbType.VarChar, 5)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@DHLBSTPaymentType", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@DHLBSTAccountNumber", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@DHLBDTPaymentType", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@DHLBDTAccountNumber", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@DHLBDTChargeCard", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@DHLBDTChargeCardType", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@DHLBDTCardApproval", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@DHLBDTCardExpiration", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@DHLBSTDomesticPaymentType", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@DHLBSTDomesticAccountNumber", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            ' The release and ship-alert flags are Bit values. The release number between them is
            ' a 50-character string.
            parametersCollection.Add(New SqlParameter("@ReleaseFlag", SqlDbType.Bit)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@ReleaseNumber", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@ShipAlertFlag", SqlDbType.Bit)).Direction = ParameterDirection.Input
            ' The sender, recipient and two other addresses are each capped at 50 characters. The
            ' message text that follows them has the same cap.
            parametersCollection.Add(New SqlParameter("@SenderEmail", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@RecipientEmail", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@OtherEmail1", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@OtherEmail2", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@EmailMsg", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            ' Five QV email slots follow, each with a SmallInt type and level further down. Slot n
            ' of the address, the type and the level is filled from properties with the same
            ' number n.
            parametersCollection.Add(New SqlParameter("@QVEmail1", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@QVEmail2", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@QVEmail3", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@QVEmail4", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@QVEmail5", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@QVEmailType1", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@QVEmailType2", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@QVEmailType3", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@QVEmailType4", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@QVEmailType5", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@QVEmailLevel1", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@QVEmailLevel2", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@QVEmailLevel3", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@QVEmailLevel4", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@QVEmailLevel5", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            ' Two QV fax slots follow the same pattern as the email slots, with their own SmallInt
            ' type and level.
            parametersCollection.Add(New SqlParameter("@QVFax1", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@QVFax2", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@QVFaxType1", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@QVFaxType2", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@QVFaxLevel1", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@QVFaxLevel2", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@QVAttnName", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@QVAttnPhoneNumber", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@QVSubjectCode", SqlDbType.SmallInt)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@QVReplyEmail", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@QVFailureEmail", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            ' The location identifier is capped at 10 characters, the shortest of the QV strings.
            parametersCollection.Add(New SqlParameter("@QVLocationID", SqlDbType.VarChar, 10)).Direction = ParameterDirection.Input
            ' The alias identifier is an Int, while the rest of the alias block is strings.
            parametersCollection.Add(New SqlParameter("@AliasID", SqlDbType.Int)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@AliasCompany", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@AliasAddress1", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@AliasAddress2", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@AliasAddress3", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@AliasCity", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            ' A Char of size 2 takes at most two characters; a longer value is cut to its first
            ' two.
            parametersCollection.Add(New SqlParameter("@AliasDivisionCode", SqlDbType.Char, 2)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@AliasDivisionName", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            ' Char has a fixed length on the server, so a one-character country code is stored
            ' padded with a trailing space to two characters.
            parametersCollection.Add(New SqlParameter("@AliasCountryCode", SqlDbType.Char, 2)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@AliasPostalCode", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@AliasCountryName", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            ' The alias phone is capped at 15 characters, while the other alias strings allow 50.
            parametersCollection.Add(New SqlParameter("@AliasPhone", SqlDbType.VarChar, 15)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@AliasContact", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            ' The broker and hold fields use their own smaller caps of 12, 14, 15, 16, 18 and 35
            ' characters, and longer values are cut to those lengths.
            parametersCollection.Add(New SqlParameter("@FedExBrokerID", SqlDbType.VarChar, 12)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@FedExBrokerName", SqlDbType.VarChar, 35)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@FedExBrokerContact", SqlDbType.VarChar, 35)).Direction = ParameterDirection.Input
            ' The broker country allows 50 characters, more than the 35 of the broker name,
            ' contact, address and city.
            parametersCollection.Add(New SqlParameter("@FedExBrokerCountry", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@FedExBrokerAddress1", SqlDbType.VarChar, 35)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@FedExBrokerAddress2", SqlDbType.VarChar, 35)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@FedEXBrokerCity", SqlDbType.VarChar, 35)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@FedExBrokerState", SqlDbType.VarChar, 14)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@FedExBrokerPostalCode", SqlDbType.VarChar, 16)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@FedExBrokerPhone", SqlDbType.VarChar, 15)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@FedExBrokerFax", SqlDbType.VarChar, 15)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@FedExBrokerSSN", SqlDbType.VarChar, 18)).Direction = ParameterDirection.Input
            ' The broker email allows 120 characters, the longest broker field.
            parametersCollection.Add(New SqlParameter("@FedExBrokerEmail", SqlDbType.VarChar, 120)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@FedExHoldLocation", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@FedExHoldAddress", SqlDbType.VarChar, 35)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@FedExHoldCity", SqlDbType.VarChar, 35)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@FedExHoldState", SqlDbType.VarChar, 14)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@FedExHoldPostalCode", SqlDbType.VarChar, 16)).Direction = ParameterDirection.Input
            parametersCollection.Add(New SqlParameter("@FedExHoldPhone", SqlDbType.VarChar, 15)).Direction = ParameterDirection.Input
            ' 8000 is the largest length SQL Server allows for varchar short of varchar(max), so
            ' longer notes are cut to 8000 characters.
            parametersCollection.Add(New SqlParameter("@Notes", SqlDbType.VarChar, 8000)).Direction = ParameterDirection.Input
            ' Declared as Bit, and the With block always sets it to 0.
            parametersCollection.Add(New SqlParameter("@RecordSTD", SqlDbType.Bit)).Direction = ParameterDirection.Input
            ' An output string parameter needs an explicit size, because SqlClient rejects an
            ' output VarChar of size 0 at execution. The 300 caps how much refusal text can come
            ' back.
            parametersCollection.Add(New SqlParameter("@Message", SqlDbType.VarChar, 300)).Direction = ParameterDirection.Output
            ' This is read only on the success branch, after the return code has been checked.
            parametersCollection.Add(New SqlParameter("@TransID", SqlDbType.Int)).Direction = ParameterDirection.Output


            ' Only the local reference is dropped. The parameters stay on objCommand, which is why
            ' the assignments below go through objCommand.Parameters.
            parametersCollection = Nothing


            ' Each leading-dot member below reads from the transaction argument. The only writes
            ' to that object happen outside this block: the end-time stamp before it and Main_ID
            ' after execution.
            With transaction

                ' Under Option Strict Off every value is assigned as Object, so no type is checked
                ' here. A value that cannot convert to the declared SqlDbType fails only at
                ' ExecuteNonQuery. A property that yields Nothing leaves the parameter without a
                ' value, which SqlClient treats as not supplied, so the procedure uses its default
                ' or rejects the call. DBNull.Value is what sends NULL.
                objCommand.Parameters("@AccountID").Value = .Main_AccountID
                ' Each line looks up its parameter by name in the collection, so these lines need
                ' not follow the order of the Add calls. A parameter added above but never
                ' assigned here would go out without a value.
                objCommand.Parameters("@Ounces").Value = .Main_Ounces
                objCommand.Parameters("@DimensionalOunces").Value = .Main_DimensionalOunces
                objCommand.Parameters("@CarrierID").Value = .Main_CarrierID
                objCommand.Parameters("@NumberOfPieces").Value = .Main_NumberOfPieces
                objCommand.Parameters("@BaseRate").Value = .Main_BaseRate
                objCommand.Parameters("@SystemDateTime").Value = .Main_SystemDateTime
                objCommand.Parameters("@ManifestDateTime").Value = .Main_ManifestDateTime
                objCommand.Parameters("@Uploaded").Value = .Main_Uploaded
                objCommand.Parameters("@Closed").Value = .Main_Closed
                objCommand.Parameters("@Zone").Value = .Main_Zone
                objCommand.Parameters("@CompanyID").Value = .Main_CompanyID
                objCommand.Parameters("@ShipFromID").Value = .Main_ShipFromID
                ' The plural parameter @TotalCharges is filled from the singular property
                ' Main_TotalCharge.
                objCommand.Parameters("@TotalCharges").Value = .Main_TotalCharge
                objCommand.Parameters("@CarrierNumberID").Value = .Main_CarrierNumberID
                objCommand.Parameters("@MachineKey").Value = .Main_MachineKey
                ' The estimated delivery date and time are each cut to eight characters on the way
                ' out. They survive whole only if they are already that short.
                objCommand.Parameters("@EstDelDate").Value = .Internet_EstimatedDeliveryDate
                objCommand.Parameters("@EstDelTime").Value = .Internet_EstimatedDeliveryTime
                objCommand.Parameters("@SignBy").Value = .Internet_SignedBy
                objCommand.Parameters("@RecordStatus").Value = .Internet_RecordStatus
                objCommand.Parameters("@SatDelivery").Value = .Internet_SaturdayDelivery
                objCommand.Parameters("@ShipperID").Value = .Shipper_ID
                ' The three account number and name pairs map by number. The group and alias
                ' values are sent between the first and second pairs.
                objCommand.Parameters("@AccountNumber1").Value = .Account_Number1
                objCommand.Parameters("@AccountName1").Value = .Account_Name1
                objCommand.Parameters("@AccountGroup").Value = .Account_Group
                ' @AccountAlias takes Account_Alias_Number, not a property named for the alias
                ' itself.
                objCommand.Parameters("@AccountAlias").Value = .Account_Alias_Number
                objCommand.Parameters("@AccountNumber2").Value = .Account_Number2
                objCommand.Parameters("@AccountName2").Value = .Account_Name2
                objCommand.Parameters("@AccountNumber3").Value = .Account_Number3
                objCommand.Parameters("@AccountName3").Value = .Account_Name3
                objCommand.Parameters("@Comment1").Value = .Comment1
                objCommand.Parameters("@Comment2").Value = .Comment2
                objCommand.Parameters("@Comment3").Value = .Comment3
                objCommand.Parameters("@Comment4").Value = .Comment4
                objCommand.Parameters("@Comment5").Value = .Comment5
                objCommand.Parameters("@Comment6").Value = .Comment6
                objCommand.Parameters("@Comment7").Value = .Comment7
                objCommand.Parameters("@Comment8").Value = .Comment8
                objCommand.Parameters("@Comment9").Value = .Comment9
                objCommand.Parameters("@Comment10").Value = .Comment10
                ' The meter, register and batch values are fixed for every record this method
                ' inserts: an empty meter number and zero for the seven counters and amounts that
                ' follow.
                objCommand.Parameters("@MeterNumber").Value = ""
                objCommand.Parameters("@StartingAscendingRegisterAmount").Value = 0
                objCommand.Parameters("@StartingDescendingRegisterAmount").Value = 0
                objCommand.Parameters("@EndingAscendingRegisterAmount").Value = 0
                objCommand.Parameters("@EndingDescendingRegisterAmount").Value = 0
                objCommand.Parameters("@StartBatchCounter").Value = 0
                objCommand.Parameters("@EndBatchCounter").Value = 0
                objCommand.Parameters("@NumberOfLetters").Value = 0
                ' The job identifier, number and name come from three separate Job_ properties.
                ' Nothing here checks that they describe the same job.
                objCommand.Parameters("@JobID").Value = .Job_ID
                objCommand.Parameters("@JobNumber").Value = .Job_Number
                objCommand.Parameters("@JobName").Value = .Job_Name
                ' The COD amount, fee and article number come from Service_ properties, and the
                ' other article numbers below follow the same pattern.
                objCommand.Parameters("@CODAmount").Value = .Service_CODAmount
                objCommand.Parameters("@CODFee").Value = .Service_CODFee
                objCommand.Parameters("@CODArticle").Value = .Service_CODArticleNumber
                objCommand.Parameters("@InsuranceAmount").Value = .Service_InsuranceAmount
                objCommand.Parameters("@InsuranceFee").Value = .Service_InsuranceFee
                objCommand.Parameters("@InsuranceArticle").Value = .Service_InsuranceArticleNumber
                objCommand.Parameters("@AlternateInsuranceAmount").Value = .Service_AlternateInsuranceAmount
                objCommand.Parameters("@AlternateInsuranceFee").Value = .Service_AlternateInsuranceFee
                objCommand.Parameters("@RegisteredAmount").Value = .Service_RegisteredAmount
                objCommand.Parameters("@RegisteredFee").Value = .Service_RegisteredFee
                objCommand.Parameters("@RegisteredArticle").Value = .Service_RegisteredArticleNumber
                objCommand.Parameters("@CertifiedFee").Value = .Service_CertifiedFee
                objCommand.Parameters("@CertifiedArticle").Value = .Service_CertifiedArticleNumber
                objCommand.Parameters("@ReturnReceiptFee").Value = .Service_ReturnReceiptFee
                objCommand.Parameters("@ReturnReceiptMerchandiseFee").Value = .Service_ReturnReceiptMerchandiseFee
                objCommand.Parameters("@ReturnReceiptMerchandiseArticle").Value = .Service_ReturnReceiptMerchandiseArticleNumber
                objCommand.Parameters("@SpecialDeliveryFee").Value = .Service_SpecialDeliveryFee
                objCommand.Parameters("@SpecialHandlingFee").Value = .Service_SpecialHandlingFee
                objCommand.Parameters("@RestrictedDeliveryFee").Value = .Service_RestrictedDeliveryFee
                ' @ReturnService takes the fee property, while the return service type text is
                ' filled later from a Strings_ property.
                objCommand.Parameters("@ReturnService").Value = .Service_ReturnServiceFee
                objCommand.Parameters("@ProofOfDeliveryFee").Value = .Service_ProofOfDeliveryFee
                objCommand.Parameters("@HazardousMaterialFee").Value = .Service_HazardousMaterialFee
                objCommand.Parameters("@SaturdayDeliveryFee").Value = .Service_SaturdayDeliveryFee
                objCommand.Parameters("@SaturdayPickupFee").Value = .Service_SaturdayPickupFee
                objCommand.Parameters("@SundayDeliveryFee").Value = .Service_SundayDeliveryFee
                objCommand.Parameters("@AcknowledgementOfDeliveryFee").Value = .Service_AcknowledgementofDeliveryFee
                objCommand.Parameters("@CourierPickupFee").Value = .Service_CourierPickupFee
                objCommand.Parameters("@OversizeFee").Value = .Service_OversizeFee
                objCommand.Parameters("@QuantumViewFee").Value = .Service_QuantumnViewFee
                objCommand.Parameters("@DeliveryConfirmationFee").Value = .Service_DeliveryConfirmationFee
                objCommand.Parameters("@SignatureConfirmationFee").Value = .Service_SignatureConfirmationFee
                objCommand.Parameters("@PALFee").Value = .Service_PALFee
                objCommand.Parameters("@BarcodeDiscount").Value = .Service_BarcodeDiscount
                objCommand.Parameters("@MiscPostage").Value = .Service_MiscPostage
                objCommand.Parameters("@HandlingCharge").Value = .Service_HandlingCharge
                objCommand.Parameters("@ResidualShapeSurcharge").Value = .Service_ResidualShapeSurcharge
                objCommand.Parameters("@ShipNotificationFee").Value = .Service_ShipNotificationFee
                objCommand.Parameters("@CallTagFee").Value = .Service_CallTagFee
                objCommand.Parameters("@FuelSurcharge").Value = .Service_FuelSurcharge
                objCommand.Parameters("@FedExAppointment").Value = .Service_FedExAppointment
                objCommand.Parameters("@FedExAutoPOD").Value = .Service_FedExAutoPOD
                objCommand.Parameters("@FedExDateCertain").Value = .Service_FedExDateCertain
                ' The date for the date-certain fee is text of up to eight characters. It comes
                ' from a different property than the fee on the line above.
                objCommand.Parameters("@FedExDateCertainDate").Value = .Service_FedExCertainDate
                objCommand.Parameters("@FedExEvening").Value = .Service_FedExEvening
                objCommand.Parameters("@FedExSignature").Value = .Service_FedExSignature
                objCommand.Parameters("@DeliveryDutyPaid").Value = .Service_DeliveryDutyPaid
                objCommand.Parameters("@AreaSurcharge").Value = .Service_AreaSurcharge
                ' The custom slots are filled by slot number: a name, a fee and a used flag. Slots
                ' 4 and 5 also send their value.
                objCommand.Parameters("@CustomSS1Name").Value = .Service_CustomSS1Name
                objCommand.Parameters("@CustomSS1Fee").Value = .Service_CustomSS1Fee
                objCommand.Parameters("@CustomSS1Used").Value = .Service_CustomSS1Used
                objCommand.Parameters("@CustomSS2Name").Value = .Service_CustomSS2Name
                objCommand.Parameters("@CustomSS2Fee").Value = .Service_CustomSS2Fee
                objCommand.Parameters("@CustomSS2Used").Value = .Service_CustomSS2Used
                objCommand.Parameters("@CustomSS3Name").Value = .Service_CustomSS3Name
                objCommand.Parameters("@CustomSS3Fee").Value = .Service_CustomSS3Fee
                objCommand.Parameters("@CustomSS3Used").Value = .Service_CustomSS3Used
                objCommand.Parameters("@CustomSS4Name").Value = .Service_CustomSS4Name
                ' Only slots 4 and 5 send a value, so a value set on slots 1 to 3 has no parameter
                ' to reach.
                objCommand.Parameters("@CustomSS4Value").Value = .Service_CustomSS4Value
                objCommand.Parameters("@CustomSS4Fee").Value = .Service_CustomSS4Fee
                objCommand.Parameters("@CustomSS4Used").Value = .Service_CustomSS4Used
                objCommand.Parameters("@CustomSS5Name").Value = .Service_CustomSS5Name
                objCommand.Parameters("@CustomSS5Value").Value = .Service_CustomSS5Value
                objCommand.Parameters("@CustomSS5Fee").Value = .Service_CustomSS5Fee
                objCommand.Parameters("@CustomSS5Used").Value = .Service_CustomSS5Used
                objCommand.Parameters("@ProActiveResponse").Value = .Service_ProactiveResponse
                objCommand.Parameters("@CarbonNeutral").Value = .Service_CarbonNeutral
                objCommand.Parameters("@Refrigeration").Value = .Service_Refrigeration
                objCommand.Parameters("@HoldForPickup").Value = .Service_HoldForPickup
                ' Hold-for-pickup and electronic return receipt are Bit values from Service_
                ' properties. Carbon neutral and refrigeration just above them are Money amounts.
                objCommand.Parameters("@EReturnReceipt").Value = .Service_ElectronicReturnReceipt
                objCommand.Parameters("@HazMatNumber").Value = .Hazardous_MaterialNumber
                objCommand.Parameters("@HazMatQuantity").Value = .Hazardous_MaterialQuantity
                ' The Strings_ prefix does not reflect the SQL type. These properties feed
                ' VarChar, Int, Float, Money and DateTime parameters alike, so each value must
                ' convert to the type declared for its name.
                objCommand.Parameters("@PackageNumber").Value = .Strings_PackageNumber
                objCommand.Parameters("@TrackingNumber").Value = .Strings_TrackingNumber
                objCommand.Parameters("@MachineOperator").Value = .Strings_MachineOperator
                objCommand.Parameters("@DestinationZone").Value = .Strings_DestinationZone
                objCommand.Parameters("@PickupRecordNumber").Value = .Strings_PickupRecordNumber
                objCommand.Parameters("@ReturnServiceType").Value = .Strings_ReturnServiceType
                objCommand.Parameters("@OversizedType").Value = .Strings_OversizedType
                objCommand.Parameters("@SignatureConfirmation").Value = .Strings_SignatureConfirmation
                objCommand.Parameters("@AirborneHold").Value = .Strings_AirborneHold
                objCommand.Parameters("@PackageLetterType").Value = .Strings_PackageLetterType
                objCommand.Parameters("@CallTagNumber").Value = .Strings_CallTagNumber
                ' The reference offset is a Strings_ property sent to an Int parameter, so its
                ' value must convert to an integer at execution.
                objCommand.Parameters("@RTIReferenceOffset").Value = .Strings_RTIReferenceOffset
                objCommand.Parameters("@RTIReferenceText").Value = .Strings_RTIReferenceText
                objCommand.Parameters("@BeginTime").Value = .Strings_BeginTime
                ' This carries the time stamped at the start of the method, not a value set by the
                ' caller.
                objCommand.Parameters("@EndTime").Value = .Strings_EndTime
                ' Both @TrackingNumber and @ShipTrackingNumber take Strings_TrackingNumber, so the
                ' two receive the same text.
                objCommand.Parameters("@ShipTrackingNumber").Value = .Strings_TrackingNumber
                objCommand.Parameters("@AltInsuranceFlatFee").Value = .Strings_AltInsuranceFlatFee
                ' The percentage goes to a Float parameter, while the flat fee on the line above
                ' goes to Money.
                objCommand.Parameters("@AltInsurancePercent").Value = .Strings_AltInsurancePercent
                objCommand.Parameters("@HazMatType").Value = .Strings_HazmatType
                objCommand.Parameters("@HazMatWt").Value = .Strings_HazmatWT
                objCommand.Parameters("@DimWtLength").Value = .Strings_DimWeightLength
                objCommand.Parameters("@DimWtWidth").Value = .Strings_DimWeightWidth
                objCommand.Parameters("@DimWtHeight").Value = .Strings_DimWeightHeight
                ' The ship date is sent as text, capped at 150 characters.
                objCommand.Parameters("@ShipDate").Value = .Strings_ShipDate
                objCommand.Parameters("@FedExPickup").Value = .Strings_FedexPickup
                objCommand.Parameters("@FedExAdmissPkgType").Value = .Strings_FedexAdmissPkgType
                objCommand.Parameters("@DHLDomInsuranceType").Value = .Strings_DHLDomInsuranceType
                objCommand.Parameters("@IntlDocDescription").Value = .Strings_IntlDocDescription
                objCommand.Parameters("@IntlShipDescription").Value = .Strings_IntlShipDescription
                ' The multi-piece package count is a Strings_ property sent as an Int.
                objCommand.Parameters("@MPINumOfPkgs").Value = .Strings_MPINumOfPackages
                objCommand.Parameters("@SEDIDType").Value = .Strings_SEDIDType
                objCommand.Parameters("@SEDSendersEIN").Value = .Strings_SEDSendersEIN
                objCommand.Parameters("@SEDNum").Value = .Strings_SEDNum
                objCommand.Parameters("@DHLIntlPkgType").Value = .Strings_DHLIntlPkgType
                objCommand.Parameters("@MPIID").Value = .Strings_MPIID
                objCommand.Parameters("@UserGroup").Value = .Strings_UserGroup
                ' Each Flags_ property feeds exactly one Bit parameter in the run that ends at
                ' @Pending.
                objCommand.Parameters("@HundredWeightCandidate").Value = .Flags_HundredWeightCandidate
                objCommand.Parameters("@HundredWeightShipped").Value = .Flags_HundredWeightShipped
                objCommand.Parameters("@Document").Value = .Flags_Document
                objCommand.Parameters("@IntraBMC").Value = .Flags_IntraBMC
                objCommand.Parameters("@MailManifested").Value = .Flags_MailManifested
                objCommand.Parameters("@DeliveryConfirmation").Value = .Flags_DeliveryConfirmation
                objCommand.Parameters("@UPSShipperRelease").Value = .Flags_UPSShipperRelease
                objCommand.Parameters("@ModifiedRecord").Value = .Flags_ModifiedRecord
                objCommand.Parameters("@USPSWaiveSig").Value = .Flags_UspsWaiveSignature
                objCommand.Parameters("@USPSNoHoliday").Value = .Flags_UspsNoHoliday
                objCommand.Parameters("@USPSNoWeekend").Value = .Flags_UspsNoWeekend
                objCommand.Parameters("@MPI").Value = .Flags_Mpi
                objCommand.Parameters("@MPIIdenticalPkgs").Value = .Flags_MpiIdenticalPackages
                objCommand.Parameters("@IntlBillingPage").Value = .Flags_InternationalBillingPage
                objCommand.Parameters("@NeedSED").Value = .Flags_NeedSed
                objCommand.Parameters("@PrintComInvoice").Value = .Flags_PrintCommercialInvoice
                objCommand.Parameters("@SEDNotRequired").Value = .Flags_SedNotRequired
                objCommand.Parameters("@DocCustValue").Value = .Flags_DocumentCustomsValue
                objCommand.Parameters("@UPSHundredWt").Value = .Flags_UpsHundredWeight
                objCommand.Parameters("@FedExMultiWt").Value = .Flags_FedExMultiWeight
                objCommand.Parameters("@ManualHandling").Value = .Flags_ManualHandling
                objCommand.Parameters("@CancelHandling").Value = .Flags_CancelHandling
                objCommand.Parameters("@Pending").Value = .Flags_Pending
                ' This is always True for every record inserted here, whatever the transaction
                ' object holds.
                objCommand.Parameters("@RentaRa").Value = True
                ' The ship-to values follow the same order as their Add calls. The identifier is
                ' an Int and the rest are strings or flags.
                objCommand.Parameters("@ShipToID").Value = .ShipTo_ID
                objCommand.Parameters("@ShipToNumber").Value = .ShipTo_Number
                objCommand.Parameters("@ShipToAttentionName").Value = .ShipTo_AttentionName
                objCommand.Parameters("@ShipToName").Value = .ShipTo_Name
                objCommand.Parameters("@ShipToAddress1").Value = .ShipTo_Address1
                objCommand.Parameters("@ShipToAddress2").Value = .ShipTo_Address2
                objCommand.Parameters("@ShipToAddress3").Value = .ShipTo_Address3
                objCommand.Parameters("@ShipToCity").Value = .ShipTo_City
                objCommand.Parameters("@ShipToState").Value = .ShipTo_State
                objCommand.Parameters("@ShipToZip").Value = .ShipTo_ZipCode
                objCommand.Parameters("@ShipToResidential").Value = .ShipTo_ResidentialFlag
                objCommand.Parameters("@OrderDownload").Value = .ShipTo_OrderDownload
                objCommand.Parameters("@ShipToPhone").Value = .ShipTo_PhoneNumber
                objCommand.Parameters("@ShipToPhoneExt").Value = .ShipTo_PhoneExtension
                objCommand.Parameters("@ShipToFax").Value = .ShipTo_FaxNumber
                objCommand.Parameters("@ShipToCountry").Value = .ShipTo_Country
                ' The tax ID is cut to 15 characters, so a 20-character ID arrives as its first
                ' 15.
                objCommand.Parameters("@ShipToTaxID").Value = .ShipTo_TaxID
                objCommand.Parameters("@AvailableToName").Value = .Private_Address
                objCommand.Parameters("@PreferredCarrier").Value = .Misc_PreferredCarrier
                objCommand.Parameters("@CODOnly").Value = .Misc_CODOnlyFlag
                objCommand.Parameters("@CODCashOnly").Value = .Misc_CODCashOnlyFlag
                ' The global and attention email flags come from the transaction, but every
                ' address slot below is blank. A row can therefore be stored with a flag set and
                ' no address behind it.
                objCommand.Parameters("@GlobalEmail").Value = .Misc_GlobalEmailFlag
                objCommand.Parameters("@AttnEmail").Value = .Misc_AttnEmailFlag
                ' The validation status goes out as a SmallInt and its date as text of up to 25
                ' characters.
                objCommand.Parameters("@AddressValidation").Value = .Misc_AddressValidation
                objCommand.Parameters("@AddressValidationDate").Value = .Misc_AddressValidationDate
                ' The attention slot and all ten global notification slots are always sent empty,
                ' with event 0. Nothing stored on the transaction reaches these columns; only the
                ' two email flags above come from it.
                objCommand.Parameters("@AttnEmailAddress").Value = String.Empty
                objCommand.Parameters("@AttnEmailEvent").Value = 0
                objCommand.Parameters("@GlobalEmailName1").Value = String.Empty
                objCommand.Parameters("@GlobalEmailAddress1").Value = String.Empty
                objCommand.Parameters("@GlobalEmailEvent1").Value = 0
                objCommand.Parameters("@GlobalEmailName2").Value = String.Empty
                objCommand.Parameters("@GlobalEmailAddress2").Value = String.Empty
                objCommand.Parameters("@GlobalEmailEvent2").Value = 0
                objCommand.Parameters("@GlobalEmailName3").Value = String.Empty
                objCommand.Parameters("@GlobalEmailAddress3").Value = String.Empty
                objCommand.Parameters("@GlobalEmailEvent3").Value = 0
                objCommand.Parameters("@GlobalEmailName4").Value = String.Empty
                objCommand.Parameters("@GlobalEmailAddress4").Value = String.Empty
                objCommand.Parameters("@GlobalEmailEvent4").Value = 0

                ' Slots 5 to 10 repeat the blank pattern of slots 1 to 4: an empty name, an empty
                ' address and event 0.
                objCommand.Parameters("@GlobalEmailName5").Value = String.Empty
                objCommand.Parameters("@GlobalEmailAddress5").Value = String.Empty
                objCommand.Parameters("@GlobalEmailEvent5").Value = 0
                objCommand.Parameters("@GlobalEmailName6").Value = String.Empty
                ' The trailing space must match the name the parameter was added under, or this
                ' lookup throws IndexOutOfRangeException.
                objCommand.Parameters("@GlobalEmailAddress6 ").Value = String.Empty
                objCommand.Parameters("@GlobalEmailEvent6").Value = 0
                objCommand.Parameters("@GlobalEmailName7").Value = String.Empty
                objCommand.Parameters("@GlobalEmailAddress7").Value = String.Empty
                objCommand.Parameters("@GlobalEmailEvent7").Value = 0
                objCommand.Parameters("@GlobalEmailName8").Value = String.Empty
                objCommand.Parameters("@GlobalEmailAddress8").Value = String.Empty
                objCommand.Parameters("@GlobalEmailEvent8").Value = 0
                objCommand.Parameters("@GlobalEmailName9").Value = String.Empty
                objCommand.Parameters("@GlobalEmailAddress9").Value = String.Empty
                objCommand.Parameters("@GlobalEmailEvent9").Value = 0
                objCommand.Parameters("@GlobalEmailName10").Value = String.Empty
                objCommand.Parameters("@GlobalEmailAddress10").Value = String.Empty
                objCommand.Parameters("@GlobalEmailEvent10").Value = 0

                ' The verbal confirmation name and phone are each cut to 50 characters.
                objCommand.Parameters("@VerbalConfirmationName").Value = .UPSMisc_VerbalConfirmationName
                objCommand.Parameters("@VerbalConfirmationPhone").Value = .UPSMisc_VerbalConfirmationPhone
                ' This status and date come from their own properties, separate from the two Misc_
                ' validation values sent earlier.
                objCommand.Parameters("@UPSAddressValid").Value = .UPSMisc_AddressValidated
                objCommand.Parameters("@UPSAddressValidDate").Value = .UPSMisc_AddressValidationDate
                ' The payment and charge type codes go to SmallInt parameters, so each value must
                ' fit that range.
                objCommand.Parameters("@PaymentType").Value = .UPSBilling_PaymentType
                objCommand.Parameters("@ChargeType").Value = .UPSBilling_ChargeType
                objCommand.Parameters("@UPSCreditCardNumber").Value = .UPSBilling_CreditCardNumber
                objCommand.Parameters("@UPSCreditCardExpire").Value = .UPSBilling_CreditCardExpire
                ' The account number, third-party billing number and tax ID follow. The tax ID
                ' here is capped at 25 characters, not the 15 used for the ship-to tax ID.
                objCommand.Parameters("@AccountNumber").Value = .UPSBilling_AccountNumber
                objCommand.Parameters("@ThirdPartyBillingNumber").Value = .UPSBilling_ThirdPartyBillingNumber
                objCommand.Parameters("@TaxID").Value = .UPSBilling_TaxID
                objCommand.Parameters("@UPSIntBST_Payment_Type_SI").Value = .UPSTools_BSTPaymentType
                objCommand.Parameters("@UPSIntBST_Account_Number_VC").Value = .UPSTools_BSTAccountNumber
                objCommand.Parameters("@UPSIntBST_Charge_Card_VC").Value = .UPSTools_BSTChargeCard
                objCommand.Parameters("@UPSIntBST_Charge_Card_Type_SI").Value = .UPSTools_BDTChargeCardType
                objCommand.Parameters("@UPSIntBST_Charge_Card_Expiration_Date_VC").Value = .UPSTools_BDTChargeCardExpirationDate
                ' The BDT payment type and account number complete this suffixed group.
                objCommand.Parameters("@UPSIntBDT_Payment_Type_SI").Value = .UPSTools_BDTPaymentType
                objCommand.Parameters("@UPSIntBDT_Account_Number_VC").Value = .UPSTools_BDTAccountNumber
                ' The third-party countries and postal codes are each capped at 50 characters.
                objCommand.Parameters("@UPSToolsBST3rdPartyCountry").Value = .UPSTools_BST3rdPartyCountry
                objCommand.Parameters("@UPSToolsBST3rdPartyPostalCode").Value = .UPSTools_BST3rdPartyPostalCode
                objCommand.Parameters("@UPSToolsBDT3rdPartyCountry").Value = .UPSTools_BDT3rdPartyCountry
                objCommand.Parameters("@UPSToolsBDT3rdPartyPostalCode").Value = .UPSTools_BDT3rdPartyPostalCode
                ' The next six values come from a second billing group on the transaction, paired
                ' as BST and BDT. Each pair has a payment type, an account number and a country.
                objCommand.Parameters("@BSTPaymentType").Value = .FedexBilling_BSTPaymentType
                objCommand.Parameters("@BSTAccountNumber").Value = .FedexBilling_BSTAccountNumber
                objCommand.Parameters("@BSTThirdCountry").Value = .FedexBilling_BSTThirdCountry
                objCommand.Parameters("@BDTPaymentType").Value = .FedexBilling_BDTPaymentType
                objCommand.Parameters("@BDTAccountNumber").Value = .FedexBilling_BDTAccountNumber
                objCommand.Parameters("@BDTThirdCountry").Value = .FedexBilling_BDTThirdCountry
                ' The card number, expiry and type here are separate from the card values sent
                ' earlier. The type is cut to five characters.
                objCommand.Parameters("@FedExCreditCardNumber").Value = .FedexBilling_CreditCardNumber
                objCommand.Parameters("@FedExCreditCardExpire").Value = .FedexBilling_CreditCardExpire
                objCommand.Parameters("@FedExCreditCardType").Value = .FedexBilling_CreditCardType
                ' A third billing group supplies the BST and BDT payment types and account
                ' numbers, followed by the card details for BDT.
                objCommand.Parameters("@DHLBSTPaymentType").Value = .DHLBilling_BSTPaymentType
                objCommand.Parameters("@DHLBSTAccountNumber").Value = .DHLBilling_BSTAccountNumber
                objCommand.Parameters("@DHLBDTPaymentType").Value = .DHLBilling_BDTPaymentType
                objCommand.Parameters("@DHLBDTAccountNumber").Value = .DHLBilliing_BDTAccountNumber
                objCommand.Parameters("@DHLBDTChargeCard").Value = .DHLBilling_BDTChargeCard
                objCommand.Parameters("@DHLBDTChargeCardType").Value = .DHLBilling_BDTChargeCardType
                objCommand.Parameters("@DHLBDTCardApproval").Value = .DHLBilling_BDTCardApproval
                objCommand.Parameters("@DHLBDTCardExpiration").Value = .DHLBilling_BDTCardExpiration
                ' The domestic BST payment type and account number close the billing values.
                objCommand.Parameters("@DHLBSTDomesticPaymentType").Value = .DHLBilling_BSTDomesticPaymentType
                objCommand.Parameters("@DHLBSTDomesticAccountNumber").Value = .DHLBilling_BSTDomesticAccountNumber
                ' The release flag, release number and ship-alert flag are copied from the email
                ' group on the transaction.
                objCommand.Parameters("@ReleaseFlag").Value = .FedexEmail_ReleaseFlag
                objCommand.Parameters("@ReleaseNumber").Value = .FedexEmail_ReleaseNumber
                objCommand.Parameters("@ShipAlertFlag").Value = .FedexEmail_ShipAlertFlag
                objCommand.Parameters("@SenderEmail").Value = .FedexEmail_SenderEmail
                objCommand.Parameters("@RecipientEmail").Value = .FedexEmail_RecipientEmail
                objCommand.Parameters("@OtherEmail1").Value = .FedexEmail_OtherEmail1
                objCommand.Parameters("@OtherEmail2").Value = .FedexEmail_OtherEmail2
                ' The email message is capped at 50 characters like the addresses, so longer text
                ' is cut.
                objCommand.Parameters("@EmailMsg").Value = .FedexEmail_EmailMessage
                objCommand.Parameters("@QVEmail1").Value = .UPSQV_Email1
                objCommand.Parameters("@QVEmail2").Value = .UPSQV_Email2
                objCommand.Parameters("@QVEmail3").Value = .UPSQV_Email3
                objCommand.Parameters("@QVEmail4").Value = .UPSQV_Email4
                objCommand.Parameters("@QVEmail5").Value = .UPSQV_Email5
                ' The QV type codes map one to one onto slots 1 to 5.
                objCommand.Parameters("@QVEmailType1").Value = .UPSQV_EmailType1
                objCommand.Parameters("@QVEmailType2").Value = .UPSQV_EmailType2
                objCommand.Parameters("@QVEmailType3").Value = .UPSQV_EmailType3
                objCommand.Parameters("@QVEmailType4").Value = .UPSQV_EmailType4
                objCommand.Parameters("@QVEmailType5").Value = .UPSQV_EmailType5
                ' The QV level codes map one to one onto slots 1 to 5, just as the types do.
                objCommand.Parameters("@QVEmailLevel1").Value = .UPSQV_EmailLevel1
                objCommand.Parameters("@QVEmailLevel2").Value = .UPSQV_EmailLevel2
                objCommand.Parameters("@QVEmailLevel3").Value = .UPSQV_EmailLevel3
                objCommand.Parameters("@QVEmailLevel4").Value = .UPSQV_EmailLevel4
                objCommand.Parameters("@QVEmailLevel5").Value = .UPSQV_EmailLevel5
                ' The two fax numbers and their types and levels follow the numbering used for the
                ' email slots.
                objCommand.Parameters("@QVFax1").Value = .UPSQV_Fax1
                objCommand.Parameters("@QVFax2").Value = .UPSQV_Fax2
                objCommand.Parameters("@QVFaxType1").Value = .UPSQV_FaxType1
                objCommand.Parameters("@QVFaxType2").Value = .UPSQV_FaxType2
                objCommand.Parameters("@QVFaxLevel1").Value = .UPSQV_FaxLevel1
                objCommand.Parameters("@QVFaxLevel2").Value = .UPSQV_FaxLevel2
                objCommand.Parameters("@QVAttnName").Value = .UPSQV_AttnName
                objCommand.Parameters("@QVAttnPhoneNumber").Value = .UPSQV_AttnPhoneNumber
                objCommand.Parameters("@QVSubjectCode").Value = .UPSQV_SubjectCode
                objCommand.Parameters("@QVReplyEmail").Value = .UPSQV_ReplyEmail
                objCommand.Parameters("@QVFailureEmail").Value = .UPSQV_FailureEmail
                objCommand.Parameters("@QVLocationID").Value = .UPSQV_LocationID
                ' @AliasID is filled from Alias_CompanyID.
                objCommand.Parameters("@AliasID").Value = .Alias_CompanyID
                objCommand.Parameters("@AliasCompany").Value = .Alias_CompanyName
                objCommand.Parameters("@AliasAddress1").Value = .Alias_Address1
                objCommand.Parameters("@AliasAddress2").Value = .Alias_Address2
                objCommand.Parameters("@AliasAddress3").Value = .Alias_Address3
                objCommand.Parameters("@AliasCity").Value = .Alias_City
                ' The division code is cut to two characters and padded to two on the server.
                objCommand.Parameters("@AliasDivisionCode").Value = .Alias_DivisionCode
                objCommand.Parameters("@AliasDivisionName").Value = .Alias_DivisionName
                objCommand.Parameters("@AliasCountryCode").Value = .Alias_CountryCode
                objCommand.Parameters("@AliasPostalCode").Value = .Alias_PostalCode
                objCommand.Parameters("@AliasCountryName").Value = .Alias_CountryName
                objCommand.Parameters("@AliasPhone").Value = .Alias_Phone
                objCommand.Parameters("@AliasContact").Value = .Alias_Contact
                ' The broker values go into parameters with the tighter caps set above, such as 12
                ' characters for the ID and 35 for the name.
                objCommand.Parameters("@FedExBrokerID").Value = .FedexBroker_ID
                objCommand.Parameters("@FedExBrokerName").Value = .FedexBroker_Name
                objCommand.Parameters("@FedExBrokerContact").Value = .FedexBroker_Contact
                objCommand.Parameters("@FedExBrokerCountry").Value = .FedexBroker_Country
                objCommand.Parameters("@FedExBrokerAddress1").Value = .FedexBroker_Address1
                objCommand.Parameters("@FedExBrokerAddress2").Value = .FedexBroker_Address2
                objCommand.Parameters("@FedEXBrokerCity").Value = .FedexBroker_City
                objCommand.Parameters("@FedExBrokerState").Value = .FedexBroker_State
                objCommand.Parameters("@FedExBrokerPostalCode").Value = .FedexBroker_PostalCode
                objCommand.Parameters("@FedExBrokerPhone").Value = .FedexBroker_Phone
                objCommand.Parameters("@FedExBrokerFax").Value = .FedexBroker_Fax
                ' The broker SSN is cut to 18 characters.
                objCommand.Parameters("@FedExBrokerSSN").Value = .FedexBroker_SSN
                objCommand.Parameters("@FedExBrokerEmail").Value = .FedexBroker_Email
                ' The hold location allows 50 characters, while the hold address and city allow
                ' 35.
                objCommand.Parameters("@FedExHoldLocation").Value = .FedexHold_Location
                objCommand.Parameters("@FedExHoldAddress").Value = .FedexHold_Address
                objCommand.Parameters("@FedExHoldCity").Value = .FedexHold_City
                objCommand.Parameters("@FedExHoldState").Value = .FedexHold_State
                objCommand.Parameters("@FedExHoldPostalCode").Value = .FedexHold_PostalCode
                objCommand.Parameters("@FedExHoldPhone").Value = .FedexHold_Phone
                ' The notes are capped at 8000 characters, the largest cap used for any parameter
                ' in this method.
                objCommand.Parameters("@Notes").Value = .TransactionNotes
                ' The standard indicator is used to determine if a transaction has been entered by the
                ' Customer Service Department. In this case, the customer is submitting the transaction
                ' through WebView, so we explicitly do not indicate that this is such an entry
                ' The false value is for the RecordSTD parameter
                objCommand.Parameters("@RecordSTD").Value = 0

            End With

            ' The row count returned here is not used. The outcome comes from the return code and
            ' the two output parameters, which SqlClient fills once execution completes. An error
            ' the server raises with severity above 10 surfaces as a SqlException and goes to the
            ' Catch block, not to the False branch.
            objCommand.ExecuteNonQuery()

            ' This comparison is late-bound under Option Strict Off. Zero means the procedure
            ' accepted the row. Any other code, positive or negative, takes the refusal branch.
            If objCommand.Parameters("RETURN_VALUE").Value <> 0 Then

                ' Only the text before the first caret is kept, so "A^B" yields "A". Split always
                ' returns at least one element, so pieces(0) exists even when the message has no
                ' caret. A DBNull message becomes an empty string through ToString rather than
                ' failing.
                pieces = objCommand.Parameters("@Message").Value.ToString.Split("^"c)
                ' _message keeps the piece untrimmed; only the log line trims it.
                _message = pieces(0)

                ' For a message of " Address rejected ^ 42", _message holds " Address rejected "
                ' and the log shows "Unable to insert RTS Transaction - Address rejected".
                log.Warn("Unable to insert RTS Transaction - " + pieces(0).Trim)

                ' A refusal returns False rather than throwing, so callers must check the result.
                ' In the shared-transaction case nothing is rolled back here, and the caller
                ' decides what happens to work already done in that transaction.
                Return False

            Else
                ' Main_ID is set only on success. A DBNull transaction number would make CLng
                ' throw InvalidCastException, which is logged and rethrown like any other failure.
                transaction.Main_ID = CLng(objCommand.Parameters("@TransID").Value)
                ' The id is logged with an RTS prefix, so transaction 1234 appears as [RTS1234].
                log.Debug("RTS Transaction successfully submitted - [RTS" + objCommand.Parameters("@TransID").Value.ToString + "]")
                ' Returns only after Main_ID has been set. The Finally block then disposes the
                ' command and closes a connection opened here.
                Return True

            End If

        Catch e As Exception
            ' The log entry uses this literal rather than the method's own name, so search logs
            ' for this string.
            log.Error("CData.InsertRTSTransaction", e)
            ' Throw keeps the original stack trace. The Finally block still runs before the
            ' exception reaches the caller, disposing the command and closing a connection opened
            ' here.
            Throw

        Finally

            ' Disposing the command does not close its connection. That is handled separately
            ' below, and only for a connection this method opened.
            If Not (objCommand Is Nothing) Then
                ' Releases the command and its parameter collection. The values still needed have
                ' already been copied to the transaction and to _message.
                objCommand.Dispose()
                objCommand = Nothing
            End If

            ' The shared connection and transaction stay open so the caller can keep working in
            ' them. The Nothing check also covers a failure that happened before a connection was
            ' obtained.
            If Not trans Then

                ' Skips the close when the failure happened before a connection was obtained.
                If Not objConnection Is Nothing Then
                    ' Close ends this method's use of the connection. With connection pooling,
                    ' which SqlClient uses unless the connection string turns it off, the
                    ' connection returns to the pool rather than being torn down.
                    objConnection.Close()
                    ' Dispose follows Close on the same object, so no open connection is left
                    ' behind even if Close were removed.
                    objConnection.Dispose()
                    objConnection = Nothing
                End If
            End If


        End Try

    End Function

#End Region

End Class
