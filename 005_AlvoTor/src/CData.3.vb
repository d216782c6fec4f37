' Runs shipping-rate and RTS-transaction database work for the partial CData class.
' InsertRTSTransaction gives a CTransaction either the class's shared connection and SQL
' transaction or its connection settings, then lets that object record itself.
' DeleteRTSTransaction calls a delete stored procedure on a connection of its own and turns the
' procedure's return code into a result. GetBestWayRates builds a GetAllRatesAndTimes call with
' ten inputs and a long run of outputs, executes it, and copies the outputs into a CCarrier by
' parameter position and name. Each method writes to log, and unexpected exceptions are logged and
' then rethrown.
Imports System.Data.SqlClient
Imports log4net
Imports EllaNex.Utilities

Partial Public Class CData

#Region " Fields and Such "

#End Region

#Region " Methods "

	''' <summary>
	''' Returns True only when RecordG2RequestTransaction reports success. A False result falls
	''' through to End Function and yields the Boolean default False. An ApplicationException is
	''' logged as a warning and also gives False, while any other exception is logged and rethrown.
	''' The transaction object is changed in place: its end time and signature confirmation are
	''' overwritten on every call.
	''' </summary>
	Public Function InsertRTSTransaction(ByRef transaction As CTransaction, ByVal sqlTransaction As Boolean) As Boolean
		Dim cmd As SqlCommand = Nothing
		Dim conn As SqlConnection = Nothing

		Try

			' Fill in bogus values to circumvent null reference error
			transaction.Strings_EndTime = DateTime.Now
			transaction.Strings_SignatureConfirmation = 0
			' When True, the record runs on this class's open _sqlConnection inside
			' _sqlTransaction, and nothing here commits or rolls back, so that is left to whatever
			' owns them. When False, the transaction object gets the connection settings instead.
			If sqlTransaction Then
				' Populate the SQL connection and SQL Transaction object
				transaction.SqlConnection = _sqlConnection
				transaction.SqlTransaction = _sqlTransaction
			Else
				' Set the connection string information
				With transaction
					' The settings are copied field by field from this class, credentials
					' included, so the transaction object carries everything it needs to build its
					' own connection.
					.IntegratedSecurity = _integratedSecurity
					.DataSource = _dataSource
					.InitialCatalog = _catalog
					.UserID = _user
					.Password = _password
				End With
			End If
			' Record the RTS transaction
			If transaction.RecordG2RequestTransaction Then
				log.Debug(String.Format("RTS Transaction successfully submitted - [RTS{0}]", transaction.Main_ID.ToString))
				Return True
			End If
		Catch appExcept As ApplicationException
			log.Warn(String.Format("Unable to insert RTS Transaction - {0}", appExcept.Message))
			Return False
		Catch ex As Exception
			log.Error("CData.InsertRTSTransaction", ex)
			Throw
		Finally
			If Not (cmd Is Nothing) Then
				cmd.Dispose()
				cmd = Nothing
			End If

			If Not sqlTransaction Then
				If Not (conn Is Nothing) Then
					conn.Close()
					conn.Dispose()
					conn = Nothing
				End If
			End If

		End Try
	End Function

	''' <summary>
	''' Uses a new connection built from _connectionString rather than the shared one, so the delete
	''' does not take part in _sqlTransaction. A return code of 0 or below gives True, and a
	''' positive code gives False. For example, if the procedure returns 1, a warning is logged and
	''' False comes back. Any exception is logged and rethrown.
	''' </summary>
	Public Function DeleteRTSTransaction(ByVal transID As Integer)
		Dim conn As New SqlConnection(_connectionString)
		Dim cmd As New SqlCommand("sp_Delete_RTS_Transaction", conn)
		Try

			cmd.CommandType = CommandType.StoredProcedure

			' Add the parameters
			With cmd.Parameters
				' A ReturnValue-direction parameter receives the procedure's RETURN status, so its
				' name does not have to match anything declared in the procedure.
				.Add(New SqlParameter("RETURN_VALUE", SqlDbType.Int)).Direction = ParameterDirection.ReturnValue
				.Add("@TransactionID", SqlDbType.Int).Direction = ParameterDirection.Input
			End With

			With cmd
				' Set the value of the input parameters
				.Parameters("@TransactionID").Value = transID
			End With

			conn.Open()

			cmd.ExecuteNonQuery()

			conn.Close()

			' Return and output parameters are filled once ExecuteNonQuery completes, so reading
			' RETURN_VALUE after the connection is closed still sees the procedure's code.
			If cmd.Parameters("RETURN_VALUE").Value > 0 Then
				log.Warn("Unable to delete RTS Transaction [" & transID.ToString & "]")
				Return False
			Else
				log.Debug("Successfully deleted RTS Transaction [" & transID.ToString & "]")
				Return True
			End If
		Catch ex As Exception
			log.Error("CData.DeleteRTSTransaction", ex)
			Throw
		Finally

			If Not (cmd Is Nothing) Then
				cmd.Dispose()
				cmd = Nothing
			End If
			' Closing an already closed SqlConnection is allowed, so this second Close after the
			' earlier one does not throw.
			If Not (conn Is Nothing) Then
				conn.Close()
				conn.Dispose()
				conn = Nothing
			End If
		End Try
	End Function

	''' <summary>
	''' Fills carrier from one GetAllRatesAndTimes call with Saturday fees, transit days, named
	''' service rates and 120 custom-carrier transit and rate slots. It returns True on success and
	''' rethrows on failure, so it never returns False. The reads depend on parameter positions: 0–9
	''' are inputs, 10–15 fees, 16–22 transit, 23–46 named rates, 47–166 custom transit and 167–286
	''' custom rates. Adding, removing or reordering any Add shifts every index after it.
	''' </summary>
	Public Function GetBestWayRates(ByRef carrier As CCarrier) As Boolean
		Dim rCmd As SqlCommand = Nothing
		Dim rConn As SqlConnection = Nothing
		Dim parameterIndex As Integer
		Dim counter As Integer = 0
		Dim parmName As String

		Try
			' The command below runs on rConn, so this call has to leave an open connection in it.
			' The Finally block closes and disposes it.
			EstablishSQLClientConnection(rConn)

			' Instantiate an instance of the command object 
			rCmd = New SqlCommand("GetAllRatesAndTimes", rConn)
			rCmd.CommandType = CommandType.StoredProcedure


			' Setup the parameter object to retrieve the return value of the sp
			With rCmd.Parameters
				' These ten inputs take positions 0–9, and the output reads further down count
				' from position 10.
				.Add(New SqlClient.SqlParameter("@b2010Rates", SqlDbType.Bit)).Direction = ParameterDirection.Input
				.Add(New SqlClient.SqlParameter("@useUspsCommercialRates", SqlDbType.Bit)).Direction = ParameterDirection.Input
				.Add(New SqlClient.SqlParameter("@sUserName", SqlDbType.VarChar, 50)).Direction = ParameterDirection.Input
				.Add(New SqlClient.SqlParameter("@vcOriginZip", SqlDbType.VarChar, 5)).Direction = ParameterDirection.Input
				.Add(New SqlClient.SqlParameter("@vcDestinationZip", SqlDbType.VarChar, 5)).Direction = ParameterDirection.Input
				.Add(New SqlClient.SqlParameter("@iWeightOutside", SqlDbType.Int)).Direction = ParameterDirection.Input
				.Add(New SqlClient.SqlParameter("@dWeightOutOzs", SqlDbType.Decimal)).Direction = ParameterDirection.Input
				.Add(New SqlClient.SqlParameter("@bResidential", SqlDbType.Bit)).Direction = ParameterDirection.Input
				.Add(New SqlClient.SqlParameter("@bLetter", SqlDbType.Bit)).Direction = ParameterDirection.Input
				.Add(New SqlClient.SqlParameter("@UFDCoId", SqlDbType.VarChar, 2)).Direction = ParameterDirection.Input

				
				' Output data for initial "fees"
				.Add(New SqlClient.SqlParameter("@smUpsSatPickup", SqlDbType.Money)).Direction = ParameterDirection.Output
				.Add(New SqlClient.SqlParameter("@smUpsSatDelivery", SqlDbType.Money)).Direction = ParameterDirection.Output
				.Add(New SqlClient.SqlParameter("@smFedexSatPickup", SqlDbType.Money)).Direction = ParameterDirection.Output
				.Add(New SqlClient.SqlParameter("@smFedexSatDelivery", SqlDbType.Money)).Direction = ParameterDirection.Output
				.Add(New SqlClient.SqlParameter("@smDHLSatPickup", SqlDbType.Money)).Direction = ParameterDirection.Output
                .Add(New SqlClient.SqlParameter("@smDHLSatDelivery", SqlDbType.Money)).Direction = ParameterDirection.Output

				' Output data for initial transit times
                .Add(New SqlClient.SqlParameter("@iUpsGroundTransit", SqlDbType.Int)).Direction = ParameterDirection.Output
                .Add(New SqlClient.SqlParameter("@iFedexGroundTransit", SqlDbType.Int)).Direction = ParameterDirection.Output
                .Add(New SqlClient.SqlParameter("@iUspsMediaTransit", SqlDbType.Int)).Direction = ParameterDirection.Output
                .Add(New SqlClient.SqlParameter("@iUspsParcelPostTransit", SqlDbType.Int)).Direction = ParameterDirection.Output
                .Add(New SqlClient.SqlParameter("@iUspsPriorityTransit", SqlDbType.Int)).Direction = ParameterDirection.Output
                .Add(New SqlClient.SqlParameter("@iUspsFirstClassTransit", SqlDbType.Int)).Direction = ParameterDirection.Output
                .Add(New SqlClient.SqlParameter("@iDHLGroundTransit", SqlDbType.Int)).Direction = ParameterDirection.Output

				' Should be arranged by transit time service
				' & fees

                .Add(New SqlClient.SqlParameter("@smUPSGround", SqlDbType.Money)).Direction = ParameterDirection.Output
                .Add(New SqlClient.SqlParameter("@smUPS3Day", SqlDbType.Money)).Direction = ParameterDirection.Output
                .Add(New SqlClient.SqlParameter("@smUPS2DayAM", SqlDbType.Money)).Direction = ParameterDirection.Output
                .Add(New SqlClient.SqlParameter("@smUPS2Day", SqlDbType.Money)).Direction = ParameterDirection.Output
                .Add(New SqlClient.SqlParameter("@smUPSNextDay", SqlDbType.Money)).Direction = ParameterDirection.Output
                .Add(New SqlClient.SqlParameter("@smUPSNextDayAM", SqlDbType.Money)).Direction = ParameterDirection.Output
                .Add(New SqlClient.SqlParameter("@smUPSNextDaySaver", SqlDbType.Money)).Direction = ParameterDirection.Output

				.Add(New SqlClient.SqlParameter("@smFedexGround", SqlDbType.Money)).Direction = ParameterDirection.Output
                .Add(New SqlClient.SqlParameter("@smFedexGroundHome", SqlDbType.Money)).Direction = ParameterDirection.Output
                .Add(New SqlClient.SqlParameter("@smFedex2Day", SqlDbType.Money)).Direction = ParameterDirection.Output
                .Add(New SqlClient.SqlParameter("@smFedex2DayAM", SqlDbType.Money)).Direction = ParameterDirection.Output

                .Add(New SqlClient.SqlParameter("@smFedexSMStd", SqlDbType.Money)).Direction = ParameterDirection.Output
                .Add(New SqlClient.SqlParameter("@smFedexSMParcelpost", SqlDbType.Money)).Direction = ParameterDirection.Output
                .Add(New SqlClient.SqlParameter("@smFedexSMBpm", SqlDbType.Money)).Direction = ParameterDirection.Output
				.Add(New SqlClient.SqlParameter("@smFedexSMMedia", SqlDbType.Money)).Direction = ParameterDirection.Output

                .Add(New SqlClient.SqlParameter("@smFedex3Day", SqlDbType.Money)).Direction = ParameterDirection.Output
                .Add(New SqlClient.SqlParameter("@smFedexFirst", SqlDbType.Money)).Direction = ParameterDirection.Output
                .Add(New SqlClient.SqlParameter("@smFedexPriority", SqlDbType.Money)).Direction = ParameterDirection.Output
				.Add(New SqlClient.SqlParameter("@smFedexStandard", SqlDbType.Money)).Direction = ParameterDirection.Output

                .Add(New SqlClient.SqlParameter("@smDHLGround", SqlDbType.Money)).Direction = ParameterDirection.Output
                .Add(New SqlClient.SqlParameter("@smDHL2Day", SqlDbType.Money)).Direction = ParameterDirection.Output
                .Add(New SqlClient.SqlParameter("@smDHLNextDayAM", SqlDbType.Money)).Direction = ParameterDirection.Output
                .Add(New SqlClient.SqlParameter("@smDHLNextDayPM", SqlDbType.Money)).Direction = ParameterDirection.Output
				.Add(New SqlClient.SqlParameter("@smDHLNextDayNoon", SqlDbType.Money)).Direction = ParameterDirection.Output

				' For any custom carriers required their class rate transit time and class rates
				counter = 0
				' The start value 6000 + counter is evaluated once, while counter is 0, so the
				' loop runs 6000 to 6119, which is 120 passes. Names come from counter, not
				' parameterIndex: the first is @iCC6000Transit at position 47 and the last is
				' @iCC6119Transit at position 166.
				For parameterIndex = (6000 + counter) To 6119			 ' (Set Code) + Service Constant
					.Add(New SqlClient.SqlParameter("@i" & "CC" & CStr(6000 + counter) & "Transit", SqlDbType.Int)).Direction = ParameterDirection.Output
					counter += 1
				Next
				counter = 0
				' This adds the same 120 names as rates, @smCC6000 to @smCC6119, at positions
				' 167–286. This block must stay after the transit block, because the read loops
				' use those fixed ranges.
				For parameterIndex = (6000 + counter) To 6119			   ' (Set Code) + Service Constant
					.Add(New SqlClient.SqlParameter("@sm" & "CC" & CStr(6000 + counter), SqlDbType.Money)).Direction = ParameterDirection.Output
					counter += 1
				Next
			End With

			With rCmd
				.Parameters("@b2010Rates").Value = carrier.Jan2010Rates
                ' The commercial-rates flag is always sent as 0, whatever carrier holds.
                .Parameters("@useUspsCommercialRates").Value = 0
				.Parameters("@sUserName").Value = carrier.UserName
				.Parameters("@vcOriginZip").Value = carrier.ShipFromZipCode
				.Parameters("@vcDestinationZip").Value = carrier.ShipToZipCode
				.Parameters("@iWeightOutside").Value = carrier.WeightLbs
				.Parameters("@dWeightOutOzs").Value = carrier.WeightOzs
				.Parameters("@bResidential").Value = carrier.ResidentialFlag
				' @bLetter is a bit parameter fed from carrier.PackageType, so that value has to
				' convert to a bit.
				.Parameters("@bLetter").Value = carrier.PackageType
				.Parameters("@UFDCoId").Value = carrier.ShipperId
			End With

			' No result set is read. Every value comes back through the output parameters, which
			' are filled when this call returns.
			rCmd.ExecuteNonQuery()

			With carrier
				' Positions 16–22 hold the transit outputs. A DBNull output is skipped, which
				' leaves the carrier's existing value in place.
				For parameterIndex = 16 To 22
					If rCmd.Parameters(parameterIndex).Value IsNot System.DBNull.Value Then
						parmName = rCmd.Parameters(parameterIndex).ParameterName

						Select Case parmName

							Case "@iUpsGroundTransit"
								.UpsGroundTransit = CType(rCmd.Parameters(parameterIndex).Value, Int32)
							Case "@iFedexGroundTransit"
								.FedexGroundTransit = CType(rCmd.Parameters(parameterIndex).Value, Int32)
							Case "@iUspsMediaTransit"
								.UspsMediaTransit = CType(rCmd.Parameters(parameterIndex).Value, Int32)
							Case "@iUspsParcelPostTransit"
								.UspsParcelPostTransit = CType(rCmd.Parameters(parameterIndex).Value, Int32)
							Case "@iUspsPriorityTransit"
								.UspsPriorityTransit = CType(rCmd.Parameters(parameterIndex).Value, Int32)
							Case "@iUspsFirstClassTransit"
								.UspsFirstClassTransit = CType(rCmd.Parameters(parameterIndex).Value, Int32)
							Case "@iDHLGroundTransit"
								.DHLGroundTransit = CType(rCmd.Parameters(parameterIndex).Value, Int32)

						End Select
					End If
				Next

				' Positions 10–15 hold the Saturday fees, with the same DBNull skip as the transit
				' loop.
				For parameterIndex = 10 To 15
					If rCmd.Parameters(parameterIndex).Value IsNot System.DBNull.Value Then
						parmName = Trim(rCmd.Parameters(parameterIndex).ParameterName)
						Select Case parmName
							Case "@smUpsSatPickup"
								.UpsSatPickupFee = CType(rCmd.Parameters(parameterIndex).Value, Decimal)
							Case "@smUpsSatDelivery"
								.UpsSatDeliveryFee = CType(rCmd.Parameters(parameterIndex).Value, Decimal)
							Case "@smFedexSatPickup"
								.FedexSatPickupFee = CType(rCmd.Parameters(parameterIndex).Value, Decimal)
							Case "@smFedexSatDelivery"
								.FedexSatDeliveryFee = CType(rCmd.Parameters(parameterIndex).Value, Decimal)
							Case "@smDHLSatPickup"
								.DHLSatPickupFee = CType(rCmd.Parameters(parameterIndex).Value, Decimal)
							Case "@smDHLSatDelivery"
								.DHLSatDeliveryFee = CType(rCmd.Parameters(parameterIndex).Value, Decimal)
						End Select
					End If

				Next

				' Each position from 23 to 41 is matched by name, so a Case only takes effect when
				' its parameter sits inside that range. For example, position 23 is @smUPSGround
				' and sets UPSGround, and position 41 is @smFedexStandard and sets FedexStandard.
				' This loop assigns values without a DBNull check.
				For parameterIndex = 23 To 41
					parmName = rCmd.Parameters(parameterIndex).ParameterName

					Select Case parmName
						Case "@smUPSNextDay"
							.UPSNextDay = CType(rCmd.Parameters(parameterIndex).Value, Decimal)
						Case "@smUPSNextDayAM"
							.UPSNextDayAM = CType(rCmd.Parameters(parameterIndex).Value, Decimal)
						Case "@smUPSNextDaySaver"
							.UPSNextDaySaver = CType(rCmd.Parameters(parameterIndex).Value, Decimal)

						Case "@smFedexFirst"
							.FedexFirst = CType(rCmd.Parameters(parameterIndex).Value, Decimal)
						Case "@smFedexPriority"
							.FedexPriority = CType(rCmd.Parameters(parameterIndex).Value, Decimal)
						Case "@smFedexStandard"
							.FedexStandard = CType(rCmd.Parameters(parameterIndex).Value, Decimal)

						Case "@smDHLNextDayAM"
							.DHLNextDayAM = CType(rCmd.Parameters(parameterIndex).Value, Decimal)
						Case "@smDHLNextDayPM"
							.DHLNextDayPM = CType(rCmd.Parameters(parameterIndex).Value, Decimal)
						Case "@smDHLNextDayNoon"
							.DHLNextDayNoon = CType(rCmd.Parameters(parameterIndex).Value, Decimal)

						Case "@smUPS2DayAM"
							.UPS2DayAM = CType(rCmd.Parameters(parameterIndex).Value, Decimal)
						Case "@smUPS2Day"
							.UPS2Day = CType(rCmd.Parameters(parameterIndex).Value, Decimal)

						Case "@smFedex2Day"
							.Fedex2Day = CType(rCmd.Parameters(parameterIndex).Value, Decimal)
						Case "@smFedex2DayAM"
							.Fedex2DayAM = CType(rCmd.Parameters(parameterIndex).Value, Decimal)

						Case "@smDHL2Day"
							.DHL2Day = CType(rCmd.Parameters(parameterIndex).Value, Decimal)

						Case "@smUPS3Day"
							.UPS3Day = CType(rCmd.Parameters(parameterIndex).Value, Decimal)
						Case "@smFedex3Day"
							.Fedex3Day = CType(rCmd.Parameters(parameterIndex).Value, Decimal)

						Case "@smUPSGround"
							.UPSGround = CType(rCmd.Parameters(parameterIndex).Value, Decimal)
						Case "@smFedexGround"
							.FedexGround = CType(rCmd.Parameters(parameterIndex).Value, Decimal)
						Case "@smFedexGroundHome"
							' The parameter names and the property names differ here and for the
							' Smartpost cases, so renaming either side means changing this mapping
							' by hand.
							.FedexHome = CType(rCmd.Parameters(parameterIndex).Value, Decimal)
						Case "@smDHLGround"
							.DHLGround = CType(rCmd.Parameters(parameterIndex).Value, Decimal)

						Case "@smFedexSMStd"
							.SmartpostStd = CType(rCmd.Parameters(parameterIndex).Value, Decimal)
						Case "@smFedexSMParcelpost"
							.SmartpostParcelpost = CType(rCmd.Parameters(parameterIndex).Value, Decimal)
						Case "@smFedexSMBpm"
							.SmartpostBRM = CType(rCmd.Parameters(parameterIndex).Value, Decimal)
						Case "@smFedexSMMedia"
							.SmartpostMedia = CType(rCmd.Parameters(parameterIndex).Value, Decimal)
					End Select

				Next

				counter = 0
				For parameterIndex = 47 To 166
					' The first five characters, @iCC6, match every custom transit name. counter
					' moves forward only on a match, so position 47 fills slot 0 and position 166
					' fills slot 119.
					parmName = rCmd.Parameters(parameterIndex).ParameterName.Substring(0, 5)
					If parmName = "@iCC6" Then
						If Not IsDBNull(rCmd.Parameters(parameterIndex).Value) Then
							.CustomCarrierClassTransit(counter) = rCmd.Parameters(parameterIndex).Value
						Else
							' When the procedure returns no transit time for a custom class, the
							' slot gets 10 instead.
							.CustomCarrierClassTransit(counter) = 10
						End If
						counter += 1
					End If
				Next

				counter = 0
				For parameterIndex = 167 To 286
					' Six characters are needed here to reach the @smCC6 prefix. Position 167
					' fills CustomCarrierClassRate(0) and position 286 fills slot 119.
					parmName = rCmd.Parameters(parameterIndex).ParameterName.Substring(0, 6)
					If parmName = "@smCC6" Then
						If Not IsDBNull(rCmd.Parameters(parameterIndex).Value) Then
							.CustomCarrierClassRate(counter) = rCmd.Parameters(parameterIndex).Value
						Else
							' A missing custom class rate becomes 0.
							.CustomCarrierClassRate(counter) = 0
						End If
						counter += 1
					End If
				Next
			End With

			log.Debug("Successfully retrieved Best Way rates")
			Return True

		Catch ex As Exception
			log.Error("CData.GetBestWayRates", ex)
			Throw

		Finally

			' Runs whether the call succeeded or threw, disposing the command and then closing and
			' disposing the connection this method owns.
			If Not (rCmd Is Nothing) Then
				rCmd.Dispose()
				rCmd = Nothing
			End If
			If Not (rConn Is Nothing) Then
				rConn.Close()
				rConn.Dispose()
				rConn = Nothing
			End If
		End Try

	End Function

#End Region

End Class
