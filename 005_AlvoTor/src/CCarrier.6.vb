' Turns class IDs into display text for shipping services and maps short class names back to IDs,
' using tables held in fields of the class. GetUPSAirCommitTime formats commit times from the
' first row of _upsAirCommitTable. The name lookups query _bestWayTable for ordinary IDs and send
' IDs 6000 to 6119 to the custom carrier tables through translation helpers. GetClassID searches
' the same Class_Calendar_Name_VC column that GetShortClassName returns, then falls back to
' _carrierClassTable. A missing table gives "Not Avail", an empty string or -1, and each method
' rethrows any exception it catches.
Partial Public Class CCarrier

#Region "Get Air Commit Properties"
    'Returns UPS Air Commit time as string ("Not Avail" if not available).
    '   Checks for different end of day and rate increase names.
    Public Function GetUPSAirCommitTime(ByVal classID As Integer, ByVal residential As Boolean, Optional ByVal blnSatDelivery As Boolean = False) As String
        Try
            ' The test parses as Not ((table Is Nothing) = True), so this branch runs only when
            ' the table exists. Only Rows(0) is ever read, so a table with no rows makes Rows(0)
            ' throw, and the Catch passes that exception to the caller.
            If Not _upsAirCommitTable Is Nothing = True Then
                Dim currentClassID As Integer = classID
                Dim tempNDATime As String
                Dim tempTDATime As String
                Dim tempSatNDATime As String

                ' classID picks which column of the first row is read and how it is turned into
                ' text; IDs with no Case here fall to Case Else and give "Not Avail".
                Select Case currentClassID
                    Case 1  'NDA
                        ' When Saturday delivery is requested, SAT_NDA_Time_VC alone decides the
                        ' result and the weekday NDA column below is never reached.
                        If blnSatDelivery Then
                            tempSatNDATime = Trim(CType(_upsAirCommitTable.Rows(0)("SAT_NDA_Time_VC"), String))
                            ' An empty value means no Saturday service on this lane, and any of
                            ' the listed values gives "End of Day" instead of a clock time.
                            If tempSatNDATime = "" Then
                                'Sat Del not Avail on this lane
                                Return "Not Avail"
                            ElseIf tempSatNDATime = "2400" Or tempSatNDATime = "4800" Or tempSatNDATime = "7200" Or tempSatNDATime = "9600" Or tempSatNDATime = "12000" Or tempSatNDATime = "14400" Or tempSatNDATime = "16800" Then
                                'No Sat del after end of day cut off
                                Return "End of Day"
                            End If
                            ' Times are HHMM strings compared numerically through Val: below 1000
                            ' drops the stored leading zero, 1000 to 1199 keeps two hour digits
                            ' with A.M., and 1200 or more gets P.M. For example "0930" gives 9:30
                            ' A.M., "1030" gives 10:30 A.M. and "1200" gives 12:00 P.M.
                            If (Val(_upsAirCommitTable.Rows(0)("SAT_NDA_Time_VC")) < 1200) Then
                                If Val(_upsAirCommitTable.Rows(0)("SAT_NDA_Time_VC")) < 1000 Then
                                    ' Mid takes only the second character as the hour, so a value
                                    ' below 1000 must be four characters including its leading
                                    ' zero; the minutes are always the last two characters.
                                    Return Mid(Trim(CType(_upsAirCommitTable.Rows(0)("SAT_NDA_Time_VC"), String)), 2, 1) & ":" & Right(Trim(CType(_upsAirCommitTable.Rows(0)("SAT_NDA_Time_VC"), String)), 2) & " A.M."
                                Else
                                    Return Left(Trim(CType(_upsAirCommitTable.Rows(0)("SAT_NDA_Time_VC"), String)), 2) & ":" & Right(Trim(CType(_upsAirCommitTable.Rows(0)("SAT_NDA_Time_VC"), String)), 2) & " A.M."
                                End If
                            Else
                                Return Left(Trim(CType(_upsAirCommitTable.Rows(0)("SAT_NDA_Time_VC"), String)), 2) & ":" & Right(Trim(CType(_upsAirCommitTable.Rows(0)("SAT_NDA_Time_VC"), String)), 2) & " P.M."
                            End If
                        End If

                        ' Reached only when no Saturday delivery is requested. It uses the same
                        ' empty and end-of-day checks and the same HHMM formatting as the Saturday
                        ' branch.
                        tempNDATime = Trim(CType(_upsAirCommitTable.Rows(0)("NDA_Time_VC"), String))
                        If tempNDATime = "" Then
                            'NDA not Avail on this lane.
                            Return "Not Avail"
                        ElseIf tempNDATime = "2400" Or tempNDATime = "4800" Or tempNDATime = "7200" Or tempNDATime = "9600" Or tempNDATime = "12000" Or tempNDATime = "14400" Or tempNDATime = "16800" Then
                            'No NDA delivery after end of day cut off
                            Return "End of Day"
                        End If
                        If (Val(_upsAirCommitTable.Rows(0)("NDA_Time_VC")) < 1200) Then
                            If Val(_upsAirCommitTable.Rows(0)("NDA_Time_VC")) < 1000 Then
                                'The leading zero is stored in the table, so skip it
                                Return Mid(Trim(CType(_upsAirCommitTable.Rows(0)("NDA_Time_VC"), String)), 2, 1) & ":" & Right(Trim(CType(_upsAirCommitTable.Rows(0)("NDA_Time_VC"), String)), 2) & " A.M."
                            Else
                                Return Left(Trim(CType(_upsAirCommitTable.Rows(0)("NDA_Time_VC"), String)), 2) & ":" & Right(Trim(CType(_upsAirCommitTable.Rows(0)("NDA_Time_VC"), String)), 2) & " A.M."
                            End If
                        Else
                            Return Left(Trim(CType(_upsAirCommitTable.Rows(0)("NDA_Time_VC"), String)), 2) & ":" & Right(Trim(CType(_upsAirCommitTable.Rows(0)("NDA_Time_VC"), String)), 2) & " P.M."
                        End If

                    ' Follows the same rules as the weekday NDA path, applied to the TDA_Time_VC
                    ' column; there is no Saturday or residential handling for this class.
                    Case 3
                        tempTDATime = Trim(CType(_upsAirCommitTable.Rows(0)("TDA_Time_VC"), String))
                        If tempTDATime = "" Then
                            'TDA not Avail on this lane.
                            Return "Not Avail"
                        ElseIf tempTDATime = "2400" Or tempTDATime = "4800" Or tempTDATime = "7200" Or tempTDATime = "9600" Or tempTDATime = "12000" Or tempTDATime = "14400" Or tempTDATime = "16800" Then
                            Return "End of Day"
                        End If
                        If (Val(_upsAirCommitTable.Rows(0)("TDA_Time_VC")) < 1200) Then
                            If Val(_upsAirCommitTable.Rows(0)("TDA_Time_VC")) < 1000 Then
                                'The leading zero is stored in the table, so skip it
                                Return Mid(Trim(CType(_upsAirCommitTable.Rows(0)("TDA_Time_VC"), String)), 2, 1) & ":" & Right(Trim(CType(_upsAirCommitTable.Rows(0)("TDA_Time_VC"), String)), 2) & " A.M."
                            Else
                                Return Left(Trim(CType(_upsAirCommitTable.Rows(0)("TDA_Time_VC"), String)), 2) & ":" & Right(Trim(CType(_upsAirCommitTable.Rows(0)("TDA_Time_VC"), String)), 2) & " A.M."
                            End If
                        Else
                            Return Left(Trim(CType(_upsAirCommitTable.Rows(0)("TDA_Time_VC"), String)), 2) & ":" & Right(Trim(CType(_upsAirCommitTable.Rows(0)("TDA_Time_VC"), String)), 2) & " P.M."
                        End If


                    Case 11
                        ' Only the NDA column is read and no clock time is ever returned. An empty
                        ' value, or a listed value other than "2400", gives "Not Avail". Any other
                        ' value, including "2400" or an ordinary time such as "1030", gives "End
                        ' of Day".
                        tempNDATime = Trim(CType(_upsAirCommitTable.Rows(0)("NDA_Time_VC"), String))
                        'Rate Increase does not affect UPS Air Commit times 2DA or 3DA

                        If tempNDATime = "" OrElse tempNDATime = "4800" OrElse tempNDATime = "7200" OrElse tempNDATime = "9600" OrElse tempNDATime = "12000" OrElse tempNDATime = "14400" OrElse tempNDATime = "16800" Then
                            Return "Not Avail"
                        Else
                            Return "End of Day"
                        End If

                    ' Residential requests get "Not Avail" before the table is read. Otherwise
                    ' only NDA values "1030" and "1200" map to a time, and every other value,
                    ' end-of-day ones included, gives "Not Avail".
                    Case 14
                        'Dont show results for residential deliveries
                        If residential Then
                            Return "Not Avail"
                        End If

                        tempNDATime = Trim(CType(_upsAirCommitTable.Rows(0)("NDA_Time_VC"), String))
                        If tempNDATime = "" Then
                            'NDA not Avail on this lane.
                            Return "Not Avail"
                        ElseIf tempNDATime = "1030" Then
                            Return "10:30 A.M."
                        ElseIf tempNDATime = "1200" Then
                            Return "12:00 P.M."
                        Else
                            Return "Not Avail"
                        End If

                    ' The NDA value selects a fixed answer instead of being formatted. An empty
                    ' value gives "Not Avail" whether or not the delivery is residential.
                    Case 16
                        tempNDATime = Trim(CType(_upsAirCommitTable.Rows(0)("NDA_Time_VC"), String))
                        If tempNDATime = "" Then
                            'NDA not Avail on this lane.
                            Return "Not Avail"
                        End If

                        ' Residential requests never get a clock time: "1030" or "1200" gives "End
                        ' of Day", and any other value gives "Not Avail".
                        If residential Then
                            'Residential is tested before the time,
                            'otherwise the time would not be blanked out

                            tempNDATime = Trim(CType(_upsAirCommitTable.Rows(0)("NDA_Time_VC"), String))

                            If tempNDATime = "1030" OrElse tempNDATime = "1200" Then
                                'This will change for each Rate Increase
                                Return "End of Day"
                            Else
                                Return "Not Avail"
                            End If
                        End If

                        ' For non-residential requests "1030" maps to 3:00 P.M., "1200" maps to
                        ' 4:30 P.M., and any other value gives "Not Avail". Reading the column
                        ' again returns the same value that was read above.
                        tempNDATime = Trim(CType(_upsAirCommitTable.Rows(0)("NDA_Time_VC"), String))
                        If tempNDATime = "1030" Then
                            Return "3:00 P.M."
                        ElseIf tempNDATime = "1200" Then
                            Return "4:30 P.M."
                        Else
                            Return "Not Avail"
                        End If


                    Case 20
                        If blnSatDelivery Then
                            ' Saturday requests read SAT_EAM_Time_VC; tempSatNDATime is reused to
                            ' hold that column's value.
                            tempSatNDATime = Trim(CType(_upsAirCommitTable.Rows(0)("SAT_EAM_Time_VC"), String))
                            If tempSatNDATime = "" Then
                                'Sat Del not Avail with Next Day Air Early Am
                                Return "Not Avail"
                            End If

                            ' Unlike the NDA and TDA classes, only "2400" counts as end of day for
                            ' the early AM columns. Any other non-empty value goes through the
                            ' HHMM formatting.
                            If tempSatNDATime = "2400" Then
                                Return "End of Day"
                            End If

                            If (Val(_upsAirCommitTable.Rows(0)("SAT_EAM_Time_VC")) < 1200) Then
                                If Val(_upsAirCommitTable.Rows(0)("SAT_EAM_Time_VC")) < 1000 Then
                                    Return Mid(Trim(CType(_upsAirCommitTable.Rows(0)("SAT_EAM_Time_VC"), String)), 2, 1) & ":" & Right(Trim(CType(_upsAirCommitTable.Rows(0)("SAT_EAM_Time_VC"), String)), 2) & " A.M."
                                Else
                                    Return Left(Trim(CType(_upsAirCommitTable.Rows(0)("SAT_EAM_Time_VC"), String)), 2) & ":" & Right(Trim(CType(_upsAirCommitTable.Rows(0)("SAT_EAM_Time_VC"), String)), 2) & " A.M."
                                End If
                            Else
                                Return Left(Trim(CType(_upsAirCommitTable.Rows(0)("SAT_EAM_Time_VC"), String)), 2) & ":" & Right(Trim(CType(_upsAirCommitTable.Rows(0)("SAT_EAM_Time_VC"), String)), 2) & " P.M."
                            End If
                        End If

                        tempNDATime = Trim(CType(_upsAirCommitTable.Rows(0)("EAM_Time_VC"), String))
                        If tempNDATime = "" Then
                            'NDA EAM not Avail on this lane.
                            Return "Not Avail"
                        ElseIf tempNDATime = "2400" Then
                            'No NDA EAM delivery after end of day cut off
                            Return "End of Day"
                        ElseIf (Val(_upsAirCommitTable.Rows(0)("EAM_Time_VC")) < 1200) Then
                            ' Values below 1000 return from inside this block. Values from 1000 to
                            ' 1199 fall through to the two-digit A.M. format that follows.
                            If Val(_upsAirCommitTable.Rows(0)("EAM_Time_VC")) < 1000 Then
                                'The leading zero is stored in the table, so skip it
                                Return Mid(Trim(CType(_upsAirCommitTable.Rows(0)("EAM_Time_VC"), String)), 2, 1) & ":" & Right(Trim(CType(_upsAirCommitTable.Rows(0)("EAM_Time_VC"), String)), 2) & " A.M."
                            End If
                            Return Left(Trim(CType(_upsAirCommitTable.Rows(0)("EAM_Time_VC"), String)), 2) & ":" & Right(Trim(CType(_upsAirCommitTable.Rows(0)("EAM_Time_VC"), String)), 2) & " A.M."
                        Else
                            Return Left(Trim(CType(_upsAirCommitTable.Rows(0)("EAM_Time_VC"), String)), 2) & ":" & Right(Trim(CType(_upsAirCommitTable.Rows(0)("EAM_Time_VC"), String)), 2) & " P.M."
                        End If

                    Case Else
                        Return "Not Avail"
                End Select
            Else
                Return "Not Avail"
            End If
        Catch ex As Exception
            ' Throw without an argument rethrows the caught exception with its stack trace
            ' unchanged.
            Throw
        End Try
    End Function

#End Region


#Region "Get Short Class Name"
    'Returns Short Class Name
    Public Function GetShortClassName(ByVal classID As Integer) As String
        Dim bwDataRow As DataRow = Nothing
        Dim bwDataRows() As DataRow
        Dim currentClassID As Integer                          'Classes 6000 to 6119 are non-core classes

        Try
            currentClassID = classID
            ' IDs 6000 to 6119 are resolved from the custom carrier tables and never reach
            ' _bestWayTable; every other ID drops out of the Select Case.
            Select Case currentClassID
                Case 6000 To 6119   'non-core classes provided by carriers which are somewhere else 
                    Return CustomCarrierClassName(classID)
            End Select

            If Not _bestWayTable Is Nothing = True Then
                'Test for Best Route service info
                bwDataRows = _bestWayTable.Select("Carrier_ID = '" & classID & "'")
                ' classID is matched as a quoted string against the Carrier_ID column, and the
                ' first matching row returns its name. With no table or no match, the loop is
                ' skipped and the empty string below is returned.
                For Each bwDataRow In bwDataRows
                    Return CType(bwDataRow("Class_Calendar_Name_VC"), String)
                Next
            End If

            'No results, so return an empty string
            Return ""
        Catch ex As System.Exception
            Throw ex
        Finally
            If Not bwDataRow Is Nothing Then bwDataRow = Nothing
        End Try
    End Function
#End Region

#Region "Get Long Class Name"
    'Returns Long Class Name
    Public Function GetLongClassName(ByVal classID As Integer) As String
        Dim bwDataRow As DataRow = Nothing
        Dim bwDataRows() As DataRow = Nothing    'Used with _bestWayTable.Select...code

        Dim currentClassID As Integer                          'Classes 6000 to 6119 are non-core classes

        Try
            currentClassID = classID
            ' This is the same range split as in GetShortClassName, so a custom class gets the
            ' same string for its short name and its long name.
            Select Case currentClassID
                Case 6000 To 6119   'non-core classes provided by carriers which are somewhere else 
                    Return CustomCarrierClassName(classID)
            End Select
            'Test for Best Route service info
            If Not _bestWayTable Is Nothing = True Then
                bwDataRows = _bestWayTable.Select("Carrier_ID = '" & classID & "'")
                For Each bwDataRow In bwDataRows
                    ' The first match gives Carrier_Name_VC and Class_Screen_Name_VC joined by one
                    ' space; carrier "X" with screen name "Y" gives "X Y".
                    Return CType(bwDataRow("Carrier_Name_VC") & " " & bwDataRow("Class_Screen_Name_VC"), String)
                Next
            End If

            'No results, so return an empty string
            Return ""
        Catch ex As System.Exception
            Throw
        Finally
            If Not bwDataRows Is Nothing Then bwDataRows = Nothing
            If Not bwDataRow Is Nothing Then bwDataRow = Nothing
        End Try
    End Function

#End Region

#Region "Custom Carrier Class Name"
    'Returns Custom Carrier Class Name
    Public Function CustomCarrierClassName(ByVal ccClassID As Integer) As String
        Dim rows() As DataRow
        Dim dr As DataRow
        Dim ccclsName As String = ""
        rows = Nothing
        dr = Nothing

        Try
            If Not _customCarrierClassTable Is Nothing = True Then

                ' The class ID goes through TranslateCustomCarrierToClassFKeyID, and the result is
                ' matched as a quoted string against FKey_ID.
                rows = _customCarrierClassTable.Select("FKey_ID = '" & TranslateCustomCarrierToClassFKeyID(ccClassID) & "'")
                For Each dr In rows
                    ' IsDBNull is tested first so that AndAlso skips the <> comparison for null
                    ' values. Each non-empty line is trimmed and added after a space, so lines "A"
                    ' and "B" give "A B", while an empty Line_1 with Line_2 "B" gives " B".
                    If Not IsDBNull(dr("Line_1_VC")) AndAlso dr("Line_1_VC") <> "" Then
                        ccclsName = Trim(CType(dr("Line_1_VC"), String))
                    End If
                    If Not IsDBNull(dr("Line_2_VC")) AndAlso dr("Line_2_VC") <> "" Then
                        ccclsName = ccclsName & " " & Trim(CType(dr("Line_2_VC"), String))
                    End If
                    If Not IsDBNull(dr("Line_3_VC")) AndAlso dr("Line_3_VC") <> "" Then
                        ccclsName = ccclsName & " " & Trim(CType(dr("Line_3_VC"), String))
                    End If
                    ' Only the first matching row is used; Exit For leaves the loop after it.
                    Exit For
                Next dr
            End If
            ' The result is the empty string when the table is Nothing, no row matches, or all
            ' three lines are empty or null.
            Return ccclsName
        Catch ex As Exception
            Throw ex
        Finally
            If Not rows Is Nothing Then rows = Nothing
            If Not dr Is Nothing Then dr = Nothing
        End Try
    End Function
#End Region

#Region "Get Carrier Name"
    'Returns Carrier Name for ClassID passed in
    Public Function GetCarrierName(ByVal classID As Integer) As String
        Dim ccDataRow As DataRow = Nothing
        Dim ccDataRows() As DataRow                'Used with.Select and custom carriers

        Dim bwDataRow As DataRow = Nothing
        Dim bwDataRows() As DataRow                'Used with.Select and best ways
        'Classes 6000 to 6119 are non-core classes
        Try
            ' Custom IDs 6000 to 6119 are matched on FKey_ID in _customCarrierTable through
            ' TranslateCustomCarrierToCarrierFKeyID. Every other ID is matched on Carrier_ID in
            ' _bestWayTable. The first match returns Carrier_Name_VC.
            Select Case classID
                Case 6000 To 6119   'non-core classes provided by carriers which are somewhere else 
                    If Not _customCarrierTable Is Nothing = True Then
                        ccDataRows = _customCarrierTable.Select("FKey_ID = '" & TranslateCustomCarrierToCarrierFKeyID(classID) & "'")
                        For Each ccDataRow In ccDataRows
                            Return CType(ccDataRow("Carrier_Name_VC"), String)
                        Next
                    End If
                Case Else
                    If Not _bestWayTable Is Nothing = True Then
                        bwDataRows = _bestWayTable.Select("Carrier_ID = '" & classID & "'")
                        For Each bwDataRow In bwDataRows
                            Return CType(bwDataRow("Carrier_Name_VC"), String)
                        Next
                    End If
            End Select
            ' Reached when the relevant table is Nothing or no row matches, including custom IDs,
            ' which never fall back to _bestWayTable.
            Return ""
        Catch ex As Exception
            Throw
        Finally
            ccDataRow = Nothing
            bwDataRow = Nothing
        End Try
    End Function
#End Region

#Region "Retrieve ClassID from ClassShortName"

    Public Function GetClassID(ByVal classShortName As String) As Integer
        'Retrieve ClassID from ClassShortName - compare the ClassShortName to _bestWayTable and _carrierClassTable and return ClassID if found
        Dim bwDataRow As DataRow = Nothing
        Dim bwDataRows() As DataRow                'Used with.Select for best ways
        Dim ccDataRow As DataRow = Nothing
        Dim ccDataRows() As DataRow                'Used with .Select for Follow-Me

        Try
            ' _bestWayTable is searched first, so a name found in both tables resolves to the
            ' Class_ID from _bestWayTable.
            If Not _bestWayTable Is Nothing = True Then
                ' The name is trimmed and each single quote is doubled so it stays inside the
                ' quoted literal of the Select filter; for example A'B becomes A''B.
                bwDataRows = _bestWayTable.Select("Class_Calendar_Name_VC = '" & Replace(Trim(classShortName), "'", "''") & "'")
                For Each bwDataRow In bwDataRows
                    Return CType(bwDataRow("Class_ID"), Integer)
                Next
            End If

            If Not _carrierClassTable Is Nothing = True Then
                ' The fallback matches the same trimmed and escaped name against Class_VC and
                ' returns the first row's Class_ID.
                ccDataRows = _carrierClassTable.Select("Class_VC = '" & Replace(Trim(classShortName), "'", "''") & "'")
                For Each ccDataRow In ccDataRows
                    Return CType(ccDataRow("Class_ID"), Integer)
                Next
            End If

            ' -1 is returned when neither table holds the name or both tables are Nothing.
            Return -1

        Catch ex As Exception
            Throw ex
        Finally
            bwDataRow = Nothing
            ccDataRow = Nothing
        End Try
    End Function
#End Region
End Class
