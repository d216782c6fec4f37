' Builds the rate-shopping calendar and the international grid on the page. For the calendar, each
' row of the calendar view goes into one of 21 day tables and their matching column cells. That
' row shows the month and date, marks the ship date and non-delivery days, and adds one clickable
' row per carrier class, with that class's details held in hidden cells. Two helpers map day
' numbers 1 to 21 to the page's tables and columns. Row order matters: the Saturday flag found on
' a ship-day row is applied to every class row that follows it. The loaders log errors and rethrow
' them, while the small display helpers log errors and carry on.
Imports AlvoTor
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports EllaNex


Partial Public Class _Default
    Inherits System.Web.UI.Page

#Region "Page Methods"
    ''' <summary>
    ''' Walks calendar.CalendarView once and uses each row's Day as the key into both hashtables;
    ''' member access through them is late-bound, since Hashtable returns Object. A Day outside 1 to
    ''' 21 gets Nothing from the hashtable, so the next member access throws, and that error is
    ''' logged and rethrown below.
    ''' </summary>
    Private Function LoadBestWayCalendar(ByRef calendar As CCalendar) As Boolean
        Dim tblArray As Hashtable = Nothing 'hold the html tables
        Dim colArray As Hashtable = Nothing 'hold the html columns
        Dim iDay As Integer = 0
        Dim sCalMonth As String = String.Empty
        ' Set once a day table is full and cleared when Day changes, so extra classes for a full
        ' day are dropped.
        Dim bEndOfView As Boolean = False
        ' Carries across rows: it is set on the ship-day row and read by every later class row, so
        ' the view must list the ship day before the days it affects.
        Dim bSaturdayShipDate As Boolean = False
        Dim config As CConfig = Nothing

        Try
            log.Debug("Attempting to load Best Way Calendar")

            'retreive configuration set in web.config
            config = New CConfig(_configFilePath)

            tblArray = LoadTablesInHash()
            colArray = LoadColumnsInHash()

            For Each dr As DataRowView In calendar.CalendarView
                ' Several rows share one Day, and the cap flag resets only on the first row of a
                ' new day. For example, Days 3, 3, 3, 4 reset it at the first 3 and again at 4.
                If iDay <> dr("Day") Then bEndOfView = False
                iDay = dr("Day")

                'clear the column background color
                colArray(iDay).BgColor = String.Empty
                'set the row font to black
                tblArray(iDay).rows(0).cells(1).ForeColor = Drawing.Color.Black


                ' Day 1 always shows its month abbreviation and never gets class rows or a
                ' non-delivery mark. Later days show the month only when it differs from the
                ' previous row's, so a run of Jan 30, Jan 31, Feb 1 labels only the Feb cell.
                If iDay = 1 Then
                    'add month
                    tblArray(iDay).rows(0).cells(0).text = dr("CalendarMonth").ToString.Substring(0, 3)
                    'add date
                    tblArray(iDay).rows(0).cells(1).text = dr("CalendarDate")

                    ' The ship day gets the banner and the Saturday check; the result stays in
                    ' force until another ship-day row replaces it.
                    If dr("ShipDay") Then
                        SetShipDate(colArray(iDay), tblArray(iDay).rows(0))
                        bSaturdayShipDate = IsSaturday(dr("CalendarMonth"), dr("CalendarDate"))
                    End If
                Else
                    'month
                    If sCalMonth <> dr("CalendarMonth") Then
                        tblArray(iDay).rows(0).cells(0).text = dr("CalendarMonth").ToString.Substring(0, 3)
                    End If
                    'date
                    tblArray(iDay).rows(0).cells(1).text = dr("CalendarDate")

                    If dr("ShipDay") Then
                        SetShipDate(colArray(iDay), tblArray(iDay).rows(0))
                        bSaturdayShipDate = IsSaturday(dr("CalendarMonth"), dr("CalendarDate"))
                    Else
                        ' A ClassID of -1 or below adds no class row. And evaluates both sides, so
                        ' ClassID is read even after the day is full.
                        If dr("ClassID") > -1 And Not bEndOfView Then
                            Dim newRow As New TableRow

                            ' The ID comes from RecordID, so the client handlers below get an
                            ' identifier tied to the data row.
                            newRow.ID = dr("RecordID")    'INDEX
                            newRow.ToolTip = "Click To Select Class"
                            newRow.Font.Size = 9

                            ' Fills the page summary labels from this row; if more than one row is
                            ' marked cheapest, the last one processed leaves its values in the
                            ' labels.
                            If dr("CheapestRate") Then
                                LoadCheapestRate(dr, newRow, config.DisplayRates)
                            End If

                            ' Only the first two cells are visible. The rest are hidden with
                            ' display:none but still rendered, so each value's cell position
                            ' follows this exact sequence of Cells.Add calls.
                            Dim newCell As New TableCell 'carrier / class

                            With newCell
                                .HorizontalAlign = HorizontalAlign.Left
                                .Text = dr("CarrierName") & " " & dr("ShortClassName")
                            End With

                            newRow.Cells.Add(newCell)
                            newCell = New TableCell 'total rate

                            With newCell
                                .HorizontalAlign = HorizontalAlign.Right
                                ' With DisplayRates off, the total cell is still added but left
                                ' empty, which keeps every later cell at the same position. The 2
                                ' gives two decimals, e.g. 12.5 shows as 12.50.
                                If config.DisplayRates Then
                                    .Text = FormatNumber(dr("TotalRate"), 2)
                                End If
                            End With

                            newRow.Cells.Add(newCell)
                            newCell = New TableCell 'classLogo

                            With newCell
                                .Text = dr("ImageURL")
                                .Style.Add("display", "none")
                            End With

                            newRow.Cells.Add(newCell)
                            newCell = New TableCell 'classDesc

                            With newCell
                                .Text = dr("LongClassName")
                                .Style.Add("display", "none")
                            End With

                            newRow.Cells.Add(newCell)
                            newCell = New TableCell 'deliveryDate

                            With newCell
                                .Text = dr("DeliveryBy")
                                .Style.Add("display", "none")
                            End With

                            newRow.Cells.Add(newCell)
                            newCell = New TableCell 'weightlimit

                            With newCell
                                .Text = dr("WeightLimit")
                                .Style.Add("display", "none")
                            End With

                            newRow.Cells.Add(newCell)
                            newCell = New TableCell 'base rate

                            With newCell
                                .Text = dr("BaseRate")
                                .Style.Add("display", "none")
                            End With

                            newRow.Cells.Add(newCell)
                            newCell = New TableCell 'fuel surcharge

                            With newCell
                                .Text = dr("FuelSurcharge")
                                .Style.Add("display", "none")
                            End With

                            newRow.Cells.Add(newCell)
                            newCell = New TableCell 'carrier name

                            With newCell
                                .Text = dr("CarrierName")
                                .Style.Add("display", "none")
                            End With

                            newRow.Cells.Add(newCell)
                            newCell = New TableCell 'classID

                            With newCell
                                .Text = dr("ClassID")
                                .Style.Add("display", "none")
                            End With

                            newRow.Cells.Add(newCell)
                            newCell = New TableCell 'saturday delivery                       

                            With newCell
                                ' Rendered as the text "1" or "0" from IsSaturdayDelivery for this
                                ' class and calendar date.
                                If IsSaturdayDelivery(dr("ClassID"), dr("CalendarMonth"), dr("CalendarDate")) Then
                                    .Text = "1"
                                Else
                                    .Text = "0"
                                End If

                                .Style.Add("display", "none")
                            End With
                            newRow.Cells.Add(newCell)
                            newCell = New TableCell 'saturday pickup charge  

                            With newCell
                                ' The flag is "1" only when the ship date is a Saturday and the
                                ' class is eligible. And evaluates both operands, so the
                                ' eligibility check runs for every class row.
                                If (bSaturdayShipDate And CCarrier.EligibleForSaturdayPickupCharge(dr("ClassID"))) Then
                                    .Text = "1"
                                Else
                                    .Text = "0"
                                End If

                                .Style.Add("display", "none")
                            End With

                            newRow.Cells.Add(newCell)
                            newRow.Style.Add("cursor", "pointer")
                            ' The three handlers receive the row's ClientID, which is read here
                            ' before the row is added to the table.
                            newRow.Attributes.Add("onmouseover", "CalendarOnHover('" & newRow.ClientID & "');")
                            newRow.Attributes.Add("onmouseout", "CalendarOutHover('" & newRow.ClientID & "');")
                            newRow.Attributes.Add("onclick", "ProcessCalendarSelection('" & newRow.ClientID & "');")
                            tblArray(iDay).rows.Add(newRow)

                            ' The count includes the date row at index 0, so 11 means ten class
                            ' rows; further rows for this day are skipped until Day changes.
                            If tblArray(iDay).rows.count = 11 Then bEndOfView = True
                        End If

                        ' Checked on every non-ship day whatever the ClassID, so a day with no
                        ' classes can still be marked.
                        If dr("UserDefinedNonDeliveryDay") Then
                            SetNonDeliveryDay(colArray(iDay))
                        End If
                    End If
                End If

                ' Stores this row's month so the next row's month comparison works.
                sCalMonth = dr("CalendarMonth")
            Next

            log.Debug("Best Way Calendar loaded")
        Catch ex As Exception
            log.Error("RTS.LoadBestWayCalendar", ex)
            Throw
        Finally
            config = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Appends one row per international view record to tblIntlBestWay. Row IDs are 1-based
    ''' positions, so the third record gets ID "3".
    ''' </summary>
    Private Sub LoadIntlBestWayGrid(ByRef calendar As CCalendar)
        Dim index As Integer = 0

        Try
            For Each dr As DataRowView In calendar.InternationalView
                Dim newRow As New TableRow

                index = index + 1
                newRow.ID = index.ToString
                newRow.ToolTip = "Click To Select Class"

                Dim newCell As New TableCell 'logo

                With newCell
                    Dim classLogo As New Image

                    classLogo.ImageUrl = dr("ImageURL")
                    classLogo.CssClass = "intlCarLogo"
                    .Controls.Add(classLogo)
                    .CssClass = "intlPopupTableCell1"
                End With

                newRow.Cells.Add(newCell)
                newCell = New TableCell 'class

                With newCell
                    .Text = dr("ClassScreenName")
                    .CssClass = "intlPopupTableCell2"
                End With

                newRow.Cells.Add(newCell)
                newCell = New TableCell 'base rate

                With newCell
                    ' Called without a digit count, FormatNumber uses the regional-settings number
                    ' of decimals, unlike the fixed two-decimal total in the calendar.
                    .Text = FormatNumber(dr("BaseRate"))
                    .CssClass = "intlPopupTableCell3"
                End With

                newRow.Cells.Add(newCell)
                newCell = New TableCell 'fuel surcharge

                With newCell
                    .Text = FormatNumber(dr("FuelSurcharge"))
                    .CssClass = "intlPopupTableCell4"
                End With

                newRow.Cells.Add(newCell)
                newCell = New TableCell 'delivery by

                With newCell
                    .Text = dr("DeliveryBy")
                    .CssClass = "intlPopupTableCell5"
                End With

                newRow.Cells.Add(newCell)
                newCell = New TableCell 'weightlimit

                With newCell
                    .Text = dr("WeightLimit")
                    .CssClass = "intlPopupTableCell6"
                End With

                newRow.Cells.Add(newCell)
                newCell = New TableCell 'carrier name

                With newCell
                    ' Reads the column "Carrier" here, whereas the calendar view uses
                    ' "CarrierName".
                    .Text = dr("Carrier")
                    .Style("display") = "none"
                End With

                newRow.Cells.Add(newCell)
                newCell = New TableCell 'classID

                With newCell
                    .Text = dr("ClassID")
                    .Style("display") = "none"
                End With

                newRow.Cells.Add(newCell)
                newCell = New TableCell 'total charges

                With newCell
                    .Text = FormatNumber(dr("TotalRate"))
                    .Style("display") = "none"
                End With

                newRow.Cells.Add(newCell)

                ' Rows at even positions (2nd, 4th, and so on) get the yellow background, which
                ' gives alternating bands.
                If index Mod 2 = 0 Then
                    newRow.Style("background-color") = "#FFFF99"
                End If

                newRow.Style.Add("cursor", "pointer")
                newRow.Attributes.Add("onmouseover", "IntlBestWayOnHover('" & newRow.ClientID & "');")
                newRow.Attributes.Add("onmouseout", "IntlBestWayOutHover('" & newRow.ClientID & "');")
                newRow.Attributes.Add("onclick", "ProcessIntlBestWaySelection('" & newRow.ClientID & "');")
                tblIntlBestWay.Rows.Add(newRow)
            Next
        Catch ex As Exception
            log.Error("RTS.LoadIntlBestWayGrid", ex)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Builds "month date, year" using the current year, moved to the next year when that date is
    ''' nearer to today, and parses it with the current culture. On
    ''' a parse failure it logs the error and returns False.
    ''' </summary>
    Private Function IsSaturday(ByVal calMonth As String, ByVal calDate As String) As Boolean
        Dim dtShipDate As Date = Today
        Dim iYear As Integer

        Try
            log.Debug("Checking if Ship Date is a Saturday")

            ' Example: on December 30, "Jan" "2" parses to Jan 2 of this year, about 362 days
            ' away, while Jan 2 of next year is 3 days away, so next year is used. Dates only ever
            ' move forward a year, never back.
            iYear = Year(Today)
            dtShipDate = Convert.ToDateTime(calMonth & " " & calDate & ", " & iYear.ToString)
            If dtShipDate.AddYears(1).Subtract(Today).Duration() < dtShipDate.Subtract(Today).Duration() Then
                dtShipDate = dtShipDate.AddYears(1)
            End If

            ' With Monday as the first day, Weekday returns 1 for Monday through 7 for Sunday.
            ' Saturday therefore gives 6, which equals the value of DayOfWeek.Saturday.
            If Weekday(dtShipDate, Microsoft.VisualBasic.FirstDayOfWeek.Monday) = DayOfWeek.Saturday Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            log.Error("RTS.IsSaturday", ex)
        End Try
    End Function

    ''' <summary>
    ''' Maps keys 1 to 21 to tblDay1 through tblDay21. The keys are boxed Integers, so lookups must
    ''' also use Integer keys; a Long or String 1 would not match.
    ''' </summary>
    Private Function LoadTablesInHash() As Hashtable
        Dim tblArray As New Hashtable

        Try
            With tblArray
                .Add(1, tblDay1)
                .Add(2, tblDay2)
                .Add(3, tblDay3)
                .Add(4, tblDay4)
                .Add(5, tblDay5)
                .Add(6, tblDay6)
                .Add(7, tblDay7)
                .Add(8, tblDay8)
                .Add(9, tblDay9)
                .Add(10, tblDay10)
                .Add(11, tblDay11)
                .Add(12, tblDay12)
                .Add(13, tblDay13)
                .Add(14, tblDay14)
                .Add(15, tblDay15)
                .Add(16, tblDay16)
                .Add(17, tblDay17)
                .Add(18, tblDay18)
                .Add(19, tblDay19)
                .Add(20, tblDay20)
                .Add(21, tblDay21)
            End With

            Return tblArray
        Catch ex As Exception
            log.Error("RTS.LoadtablesInHash", ex)
            Throw
        Finally
            ' Clearing the local here does not affect the caller, because Return has already
            ' evaluated the reference it hands back.
            tblArray = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Does the same for columns td1 through td21, with the same key rule, so a Day number selects
    ''' a table and a column with the same number.
    ''' </summary>
    Private Function LoadColumnsInHash() As Hashtable
        Dim colArray As New Hashtable

        Try
            With colArray
                .Add(1, td1)
                .Add(2, td2)
                .Add(3, td3)
                .Add(4, td4)
                .Add(5, td5)
                .Add(6, td6)
                .Add(7, td7)
                .Add(8, td8)
                .Add(9, td9)
                .Add(10, td10)
                .Add(11, td11)
                .Add(12, td12)
                .Add(13, td13)
                .Add(14, td14)
                .Add(15, td15)
                .Add(16, td16)
                .Add(17, td17)
                .Add(18, td18)
                .Add(19, td19)
                .Add(20, td20)
                .Add(21, td21)
            End With

            Return colArray
        Catch ex As Exception
            log.Error("RTS.LoadColumnsInHash", ex)
            Throw
        Finally
            colArray = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Adds a centered "SHIP DATE" banner to the day's column and turns the month and date cells
    ''' white on the teal background. Cells(0) and Cells(1) must exist in the row. Failures are
    ''' logged but not rethrown, so the calendar keeps loading.
    ''' </summary>
    Private Sub SetShipDate(ByRef cell As HtmlTableCell, ByRef dateRow As TableRow)
        Try
            log.Debug("Setting Ship Date on calendar")

            Dim div As New HtmlGenericControl("div")
            div.ID = "divShipDate"
            div.Attributes.Add("style", "height:90%; width:100%; line-height:120px; text-align:center")
            Dim lbl As New Label
            lbl.Attributes.Add("style", "font-size:20px; font-weight:bold; color:White")
            lbl.Text = "SHIP DATE"
            div.Controls.Add(lbl)
            cell.Controls.Add(div)
            cell.BgColor = "#0099AD"
            dateRow.Cells(0).ForeColor = Drawing.Color.White
            dateRow.Cells(1).ForeColor = Drawing.Color.White
        Catch ex As Exception
            log.Error("RTS.SetShipDate", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The div ID is "divNonDelivery" plus the column's own ID (a column with ID td5 gives
    ''' divNonDelivery followed by td5), so each marked column's div gets a distinct ID. Failures
    ''' are logged and the load continues.
    ''' </summary>
    Private Sub SetNonDeliveryDay(ByRef cell As HtmlTableCell)
        Try
            log.Debug("Setting Non Delivery Days on calendar")

            Dim div As New HtmlGenericControl("div")
            div.ID = "divNonDelivery" & cell.ID
            div.Attributes.Add("style", "height:90%; width:100%; line-height:120px; text-align:center")
            Dim lbl As New Label
            lbl.Attributes.Add("style", "font-size:15px; font-weight:bold")
            lbl.Text = "Non Delivery Day"
            div.Controls.Add(lbl)
            cell.Controls.Add(div)
            cell.BgColor = "#FFFF99"
        Catch ex As Exception
            log.Error("RTS.SetNonDeliveryDay", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the cheapest class's logo, name, delivery estimate and weight limit into the summary
    ''' controls. The lime row highlight and the three rate labels are set only when displayRates is
    ''' true; otherwise the labels keep their existing text.
    ''' </summary>
    Private Sub LoadCheapestRate(ByRef row As DataRowView, ByRef tableRow As TableRow, ByVal displayRates As Boolean)
        Try
            log.Debug("Displaying Cheapest Rate")

            imgCalCarrierLogo.ImageUrl = row("ImageURL")
            lblCalClassName.Text = row("LongClassName")
            lblCalEstDelivery.Text = row("DeliveryBy")
            lblCalWeightLimit.Text = row("WeightLimit")

            If displayRates Then
                tableRow.BackColor = Drawing.Color.Lime
                lblCalBaseRate.Text = row("BaseRate")
                lblCalFuelSurcharge.Text = row("FuelSurcharge")
                lblCalTotalCharge.Text = row("TotalRate")
            End If
        Catch ex As Exception
            log.Error("RTS.LoadCheapestRate", ex)
        End Try
    End Sub

    ''' <summary>
    ''' If the availability check or the first ShowSpecialServices call throws, the error is logged
    ''' and ShowSpecialServices is called again with False.
    ''' </summary>
    Private Sub ShowCertifiedFormsOption()
        Try
            ShowSpecialServices(IsCertifiedFormsAvailable)
        Catch ex As Exception
            log.Error("RTS.ShowCertifiedFormsOption", ex)
            ShowSpecialServices(False)
        End Try
    End Sub
#End Region

End Class
