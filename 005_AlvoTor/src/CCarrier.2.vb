' Looks up carrier classes of service, shipping zones and parcel post rates by combining XML
' reference files with queries run through _localData. The XML-based methods load a file into a
' DataSet, filter its first table with a DataView, and then either copy the matching rows into a
' new table or read fields from the first match. GetClassesOfService and GetClassOfServiceInfo
' then add a database table and relate it to the copied rows by carrier ID. ReRateParcelPost reads
' weight and ZIP fields already set on the class, picks a parcel post class, uses IsIntraBMC and
' Zip_To_Zone_T to find the zone, and reads the rate for that zone.
Option Strict On
Option Explicit On

Imports System.Text

Partial Public Class CCarrier

#Region "Class Members"

#End Region


#Region "Methods"
	'This function return a dataset with classes of services for a passed-in carrier
	Public Function GetClassesOfService(ByVal xmlFilePath As String, ByVal carrier As String, _
			   ByVal country As String, ByVal userCarrierProfile As Boolean, ByVal userName As String) As DataSet

		Dim results As DataSet = Nothing
		Dim data As DataTable = Nothing
		Dim sqlString As StringBuilder = Nothing
		Dim view As DataView = Nothing
		Dim rel As DataRelation = Nothing

		Try
			results = New DataSet()

			results.ReadXml(xmlFilePath)
			view = results.Tables(0).DefaultView
			view.RowFilter = "Carrier_Name_VC = '" & carrier & "'"
			view.Sort = "DisplayOrder"
			' ToTable copies the filtered rows, sorted by DisplayOrder, into a new table named
			' RelatedData. When the XML yields a single table, this becomes Tables(1), and the
			' relation below relies on that index.
			results.Tables.Add(view.ToTable("RelatedData"))

			sqlString = New StringBuilder()

			' Carrier_ID is cast to VARCHAR so it has the same string type as the Carrier_ID
			' column read from the XML, since a DataRelation needs both columns to be of one type.
			sqlString.Append("SELECT CAST(Carrier_Data_T.Carrier_ID AS VARCHAR) AS Carrier_ID, Carrier_Data_T.Class_VC, Carrier_Number_T.Carrier_Number_ID, Carrier_Data_T.Carrier_VC, Carrier_Data_T.FuelSurcharge_FL, Carrier_Info_T.MaxWeight AS MaxWeight_Ozs_FL")
			sqlString.Append(" FROM Carrier_Data_T")
			sqlString.Append(" LEFT OUTER JOIN Carrier_Number_T ON Carrier_Data_T.Carrier_VC = Carrier_Number_T.Carrier_Name_VC LEFT OUTER JOIN Carrier_Info_T ON Carrier_Data_T.Carrier_ID = Carrier_Info_T.CarrierNumber")
			sqlString.Append(" WHERE Carrier_Data_T.BestWay_BT = 1 AND Carrier_Data_T.Carrier_VC = '" & carrier.Replace("'", "''") & "'")

			' Only the four named carriers add a class filter, and any other carrier name keeps
			' just the BestWay and carrier conditions. With an empty country, the domestic and
			' international filters are joined by OR inside one pair of parentheses, e.g. USPS
			' gives AND (domestic OR intl).
			Select Case carrier.Trim().ToUpper()
				Case "USPS"
					If country.Trim() = String.Empty Then
						sqlString.Append(" AND (" & GetUSPSDomesticClassesQuery())
						sqlString.Append(" OR " & GetUSPSIntlClassesQuery() & ")")
					Else
						' With a country given, the carrier's domestic check picks exactly one of
						' the two filters.
						If IsAvailableForUSPSDomesticShipping(country) Then
							sqlString.Append(" AND (" & GetUSPSDomesticClassesQuery() & ")")
						Else
							sqlString.Append(" AND (" & GetUSPSIntlClassesQuery() & ")")
						End If
					End If
				Case "UPS"
					If country.Trim() = String.Empty Then
						sqlString.Append(" AND (" & GetUPSDomesticClassesQuery())
						sqlString.Append(" OR " & GetUPSIntlClassesQuery() & ")")
					Else
						If IsAvailableForUPSDomesticShipping(country) Then
							sqlString.Append(" AND (" & GetUPSDomesticClassesQuery() & ")")
						Else
							sqlString.Append(" AND (" & GetUPSIntlClassesQuery() & ")")
						End If
					End If
				Case "FEDEX"
					If country.Trim() = String.Empty Then
						sqlString.Append(" AND (" & GetFedExDomesticClassesQuery())
						sqlString.Append(" OR " & GetFedExIntlClassesQuery() & ")")
					Else
						If IsAvailableForFedExDomesticShipping(country) Then
							sqlString.Append(" AND (" & GetFedExDomesticClassesQuery() & ")")
						Else
							sqlString.Append(" AND (" & GetFedExIntlClassesQuery() & ")")
						End If
					End If
				Case "DHL"
					If country.Trim() = String.Empty Then
						sqlString.Append(" AND (" & GetDHLDomesticClassesQuery())
						sqlString.Append(" OR " & GetDHLIntlClassesQuery() & ")")
					Else
						If IsAvailableForDHLDomesticShipping(country) Then
							sqlString.Append(" AND (" & GetDHLDomesticClassesQuery() & ")")
						Else
							sqlString.Append(" AND (" & GetDHLIntlClassesQuery() & ")")
						End If
					End If
			End Select

			'get classes for this user's profile 
			If userCarrierProfile Then
				' Restricts the classes to those listed for this user in vwProfileCarrierByUser,
				' with quotes in the name doubled for the SQL literal.
				sqlString.Append(" AND Carrier_ID IN (SELECT Carrier_ID FROM vwProfileCarrierByUser WHERE User_Name_VC = '" & userName.Trim().Replace("'", "''") & "')")
			End If

			data = _localData.GetDataTable(sqlString.ToString())

			results.Tables.Add(data)

			' The database table is the parent and the XML rows are the child. Passing False
			' creates no constraints, so duplicate or unmatched carrier IDs do not make Add fail.
			rel = New DataRelation("Carrier", data.Columns("Carrier_ID"), results.Tables(1).Columns("Carrier_ID"), False)
			results.Relations.Add(rel)

			Return results
		Catch ex As Exception
			Throw
		Finally
			If Not (results Is Nothing) Then
				results.Dispose()
				results = Nothing
			End If

			If Not (view Is Nothing) Then
				view.Dispose()
				view = Nothing
			End If

			If Not (data Is Nothing) Then
				data.Dispose()
				data = Nothing
			End If

			rel = Nothing
			sqlString = Nothing
		End Try
	End Function

	'This function return a datareader with classes of services for a domestic shipping
	Public Function GetDomesticClassesOfService() As DataTableReader
		Dim sqlString As StringBuilder = Nothing
		
		Try
			sqlString = New StringBuilder()

			' Only the USPS, UPS and FedEx domestic filters are joined here, so DHL has no
			' domestic part in this list.
			sqlString.Append("SELECT Carrier_ID, Carrier_VC, Class_VC FROM Carrier_Data_T WHERE Carrier_Data_T.BestWay_BT = 1 AND ")
			'--- get DOMESTIC
			sqlString.Append(" (")
			sqlString.Append(GetUSPSDomesticClassesQuery())
			sqlString.Append(" OR ")
			sqlString.Append(GetUPSDomesticClassesQuery())
			sqlString.Append(" OR ")
			sqlString.Append(GetFedExDomesticClassesQuery())
			sqlString.Append(") ")

			' Rows come grouped by carrier name in descending order, then by Carrier_ID within
			' each carrier.
			sqlString.Append(" ORDER BY Carrier_VC DESC, Carrier_ID")

			Return _localData.GetDataTableReader(sqlString.ToString())
		Catch ex As Exception
			log.Error("CCarrier.GetDomesticClassesOfService", ex)
			Throw
		Finally
			sqlString = Nothing
		End Try
	End Function

	'This function return a datareader with classes of services for an international shipping
	Public Function GetIntlClassesOfService() As DataTableReader
		Dim sqlString As StringBuilder = Nothing
		Try
			sqlString = New StringBuilder()
			sqlString.Append("SELECT Carrier_ID, Carrier_VC, Class_VC FROM Carrier_Data_T WHERE Carrier_Data_T.BestWay_BT = 1 AND ")

			sqlString.Append(" (" & GetUSPSIntlClassesQuery())
			sqlString.Append(" OR " & GetUPSIntlClassesQuery())
			sqlString.Append(" OR " & GetFedExIntlClassesQuery())
			' Unlike the domestic list, the international list also includes DHL, closing the OR
			' group after the fourth filter.
			sqlString.Append(" OR " & GetDHLIntlClassesQuery() & ")")

			'--- order clause
			sqlString.Append(" ORDER BY Carrier_VC DESC, Carrier_ID")

			Return _localData.GetDataTableReader(sqlString.ToString())
		Catch ex As Exception
			log.Error("CCarrier.GetDomesticClassesOfService", ex)
			Throw
		Finally
			sqlString = Nothing
		End Try
	End Function

	'This function return a dataset with info for a particular class of service
	Public Function GetClassOfServiceInfo(ByVal xmlFilePath As String, ByVal classID As Integer) As DataSet
		Dim results As DataSet = Nothing
		Dim data As DataTable = Nothing
		Dim view As DataView = Nothing
		Dim rel As DataRelation = Nothing

		Try
			results = New DataSet()

			results.ReadXml(xmlFilePath)
			view = results.Tables(0).DefaultView
			' The ID is quoted, so it is matched against Carrier_ID as text.
			view.RowFilter = "Carrier_ID = '" & classID.ToString & "'"
			results.Tables.Add(view.ToTable("RelatedData"))

			' CarrierNumber is cast to VARCHAR to match the string Carrier_ID column of
			' RelatedData, which the relation below requires.
			data = _localData.GetDataTable("SELECT CAST(CarrierNumber AS VARCHAR) AS CarrierNumber, MaxWeight AS MaxWeight_Ozs_FL FROM Carrier_Info_T WHERE CarrierNumber = '" & classID.ToString() & "'")

			results.Tables.Add(data)

			rel = New DataRelation("Carrier", data.Columns("CarrierNumber"), results.Tables(1).Columns("Carrier_ID"), False)
			results.Relations.Add(rel)

			Return results
		Catch ex As Exception
			Throw
		Finally
			If Not (results Is Nothing) Then
				results.Dispose()
				results = Nothing
			End If

			If Not (view Is Nothing) Then
				view.Dispose()
				view = Nothing
			End If

			If Not (data Is Nothing) Then
				data.Dispose()
				data = Nothing
			End If

			rel = Nothing
		End Try
	End Function

	'This function returns true if the Carrier and Class exists in the Carrier_Data_T table or false.
	Public Function GetBestWayClassInfo(ByVal xmlFilePath As String, ByVal classId As Integer) As Boolean
		Dim ds As DataSet = Nothing, dv As DataView = Nothing, row As DataRowView

		Try
			ds = New DataSet()
			ds.ReadXml(xmlFilePath)
			dv = ds.Tables(0).DefaultView
			' The filter selects the XML rows for this class; a class with no row leads straight
			' to False.
			dv.RowFilter = String.Format("Carrier_ID = '{0}'", classId.ToString())

			If dv.Count > 0 Then

				' Only the first matching row is used: its carrier and class screen names go into
				' _carName and _className before returning True.
				For Each row In dv
					_carName = CType(row("Carrier_Name_VC"), String)
					_className = CType(row("Class_Screen_Name_VC"), String)
					Return True
				Next row
			End If

			Return False
		Catch ex As Exception
			' After logging, the function reaches its end without a Return, so Visual Basic
			' returns the default False.
			log.Error("CCarrier.GetBestWayClassInfo", ex)
		Finally
			If Not (ds Is Nothing) Then
				ds.Dispose()
				ds = Nothing
			End If

			If Not (dv Is Nothing) Then
				dv.Dispose()
				dv = Nothing
			End If
		End Try
	End Function

	'This function returns true if the two passed-in ZIP codes are in the same BMC, otherwise returns false.
	Public Function IsIntraBMC(ByVal shipFromZIPCode As String, ByVal shipToZIPCode As String) As Boolean
		'--- as of 7/8/2008 we will be using an xml file instead of calling the webservice
		Dim ds As DataSet = Nothing
		Dim fBMC, tBMC As Integer
		Dim fDataRow, tDataRow As DataRow

		' Intialize
		fBMC = 0
		tBMC = 0

		Try
			ds = New DataSet()

			ds.ReadXml(_uspsXMLFileDir & "IntraBMCZips.xml")

			' Convert.ToInt32 drops leading zeros, so prefix "021" is looked up as "21". A ZIP
			' that is shorter than three characters or not numeric throws, is logged, and yields
			' False.
			For Each fDataRow In ds.Tables(0).Select("ZipCode = '" & Convert.ToInt32(shipFromZIPCode.Substring(0, 3)).ToString() & "'")
				' Only the first matching row counts. A prefix missing from the file leaves its
				' BMC at 0, and a BMC of 0 is never treated as intra-BMC.
				fBMC = CType(fDataRow("BMC"), Integer)
				Exit For
			Next

			For Each tDataRow In ds.Tables(0).Select("ZipCode = '" & Convert.ToInt32(shipToZIPCode.Substring(0, 3)).ToString() & "'")
				tBMC = CType(tDataRow("BMC"), Integer)
				Exit For
			Next

			' For example, two prefixes that both map to BMC 7 return True, while an unmatched
			' origin (BMC 0) returns False even if the destination is also 0.
			If fBMC <> 0 AndAlso fBMC = tBMC Then
				Return True
			Else
				Return False
			End If
		Catch ex As Exception
			log.Error("CCarrier.IsIntraBMC", ex)
			Return False
		Finally
			If Not (ds Is Nothing) Then
				ds.Dispose()
				ds = Nothing
			End If
		End Try
	End Function

	''' <summary>
	''' Returns the parcel post rate for the weight and ZIP fields already set on this object, or 0
	''' when no rate row matches.
	''' </summary>
	Public Function ReRateParcelPost() As Decimal
		Dim data As DataTable = Nothing
		Dim data2 As DataTable = Nothing
		Dim weight As Integer
		Dim zone As Integer
		Dim originalClass As Integer
		Dim row As DataRow, row2 As DataRow

		originalClass = 2440 '--- Parcel Post Domestic
		zone = 0
		weight = 0

		Try
			' Any leftover ounces round the weight up to the next pound, so 3 lbs 2 oz rates as 4
			' and 3 lbs 0 oz rates as 3.
			If _wtOzs > 0 Then
				weight = _wtLbs + 1
			Else
				weight = _wtLbs
			End If

			'--- see if weight is > 35-pounds or < 6 ozs

			If weight > 35 Or _wtLbs = 0 And (CType(_wtOzs, Double) > 0.01 And _wtOzs < 6) Then
				originalClass = 2441 '--- Parcel Post Weight > 35 lbs or < 6 ozs
			End If

			'-- See if Parcel Post is an Intra BMC
			If IsIntraBMC(_shipFromZipCode.Substring(0, 3).Trim(), _shipToZipCode.Substring(0, 3).Trim()) Then
				Select Case originalClass
					Case 2440
						originalClass = 2450
					Case 2441
						originalClass = 2451
				End Select
			End If

			' Destination prefixes 967, 968 and 995 to 999 are looked up by full ZIP, and all
			' others by their three-digit prefix.
			Select Case _shipToZipCode.Substring(0, 3).Trim()
				Case "967", "968", "995", "996", "997", "998", "999"
					'-- pass in the full 5-digit ZIP
					data = _localData.GetDataTable("SELECT USPS_SI FROM Zip_To_Zone_T WHERE Origin_Zip_VC = '" & _shipFromZipCode.Substring(0, 3).Trim().Replace("'", "''") & "' AND Destination_Zip_VC = '" & _shipToZipCode.Replace("'", "''") & "'")
				Case Else
					'-- pass in just the 3-digit ZIP
					data = _localData.GetDataTable("SELECT USPS_SI FROM Zip_To_Zone_T WHERE Origin_Zip_VC = '" & _shipFromZipCode.Substring(0, 3).Trim().Replace("'", "''") & "' AND Destination_Zip_VC = '" & _shipToZipCode.Substring(0, 3).Trim().Replace("'", "''") & "'")
			End Select

			' Only the first zone row is read, and with no row the zone stays 0.
			For Each row In data.Rows
				zone = CType(row("USPS_SI"), Integer)
				Exit For
			Next

			' The zone number names the rate column, so zone 5 selects column [5]. The rounded
			' weight is matched as text, e.g. '4'.
			Dim sqlString As String = "SELECT [" & zone & "] FROM USPS_Domestic_Book_Rates_T WHERE Carrier_Class_Code_IN = " & originalClass & " AND Pkg_Weight_VC = '" & weight & "'"
			data2 = _localData.GetDataTable(sqlString)

			' The first rate row's value is returned at once.
			For Each row2 In data2.Rows
				Return CType(row2(0), Decimal)
			Next

			Return CDec(0)
		Catch ex As Exception
			Throw
		End Try
	End Function

	'This function returns the Zone for the passed-in destination and zips.
	Public Function GetZone(ByVal [carrier] As Carrier, ByVal classID As Integer, ByVal fromZIP As String, ByVal toZIP As String) As Integer
		Dim data As DataTable = Nothing
		Dim zone As Integer = 0

		Try
			log.Debug("Attempting to get Zone based on FromZIP [" & fromZIP & "] and ToZIP [" & toZIP & "]")

			' The prefix is compared as a number, so a destination ZIP that is not numeric or is
			' shorter than three characters throws, is logged, and is rethrown.
			Select Case Convert.ToInt32(toZIP.Substring(0, 3))
				Case 967, 968, 995 To 999
					'-- pass in the full 5-digit ZIP
					data = _localData.GetDataTable("SELECT * FROM Zip_To_Zone_T WHERE Origin_Zip_VC = '" & fromZIP.Substring(0, 3).Replace("'", "''") & "' AND Destination_Zip_VC = '" & toZIP.Substring(0, 5).Replace("'", "''") & "'")
				Case Else
					'-- pass in just the 3-digit ZIP
					data = _localData.GetDataTable("SELECT * FROM Zip_To_Zone_T WHERE Origin_Zip_VC = '" & fromZIP.Substring(0, 3).Replace("'", "''") & "' AND Destination_Zip_VC = '" & toZIP.Substring(0, 3).Replace("'", "''") & "'")
			End Select

			' Every matching row is read, so if several rows match, the last one sets the zone.
			For Each row As DataRow In data.Rows
				Select Case [carrier]
					Case Carrier.USPS
						zone = CType(row("USPS_SI"), Integer)
					Case Carrier.UPS

						' A UPS class ID outside the listed values leaves the zone at 0.
						Select Case classID
							Case 0
								zone = CType(row("UPS_Ground_SI"), Integer)
							Case 1, 20
								zone = CType(row("UPS_Next_Day_SI"), Integer)
							Case 3
								zone = CType(row("UPS_2_Day_SI"), Integer)
							Case 11
								zone = CType(row("UPS_3_Day_SI"), Integer)
							Case 14
								zone = CType(row("UPS_2_Day_AM_SI"), Integer)
							Case 16
								zone = CType(row("UPS_Next_Day_Saver_SI"), Integer)
						End Select
					Case Carrier.FedEx

						' FedEx class IDs are offset by 1000: 1000 and 1001 use the ground zone,
						' and any other ID, e.g. 1005, uses the express zone.
						Select Case classID - 1000
							Case 0, 1 '--- Ground Services
								zone = CType(row("FedEx_Ground_SI"), Integer)
							Case Else '--- Express Freight
								zone = CType(row("FedEx_Express_SI"), Integer)
						End Select
					Case Carrier.DHL
						zone = CType(row("DHL_SI"), Integer)
				End Select
			Next

			' A zone of 0 means no row matched or the class had no zone column, and callers
			' receive 0 rather than an error.
			If zone > 0 Then
				log.Warn("Successfully retrieved Zone: " & zone.ToString())
			Else
				log.Warn("Unable to get Zone")
			End If

			Return zone
		Catch ex As Exception
			log.Error("CCarrier.GetZone", ex)
			Throw
		Finally
			If Not (data Is Nothing) Then
				data.Dispose()
				data = Nothing
			End If
		End Try
	End Function

	Public Function GetZone(ByVal classID As Integer, ByVal fromZIP As String, ByVal toZIP As String) As Integer
		Dim zone As Integer = 0

		Try
			' The carrier follows from the class ID; the zone is read from Zip_To_Zone_T.
			zone = GetZone(GetCarrierNumber(classID), classID, fromZIP, toZIP)

			' The overload being called already logs the same outcome, so each call logs it twice.
			If zone > 0 Then
				log.Warn("Successfully retrieved Zone: " & zone.ToString())
			Else
				log.Warn("Unable to get Zone")
			End If

			Return zone
		Catch ex As Exception
			log.Error("CCarrier.GetZone", ex)
			Throw
		End Try
	End Function

	Public Function GetIntlCountryCode(ByVal carrier As Carrier, ByVal shipToCountry As String) As String
		' The country is stored in the shared field first, so it is already set when the overload
		' is called with -1.
		_shipToCountry = shipToCountry
		Return GetIntlCountryCode(carrier, -1)
	End Function

#End Region

End Class
