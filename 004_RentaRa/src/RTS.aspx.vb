' Code-behind for a shipping page that prices a shipment with one carrier and class of service, or
' builds a Best Way comparison across carriers. Choosing a carrier fills the class list, and
' choosing a class validates the inputs and asks CCarrier for a rate, which is written into the
' rate boxes. The Best Way button validates ZIP and weight, then hands the same shipment data to
' CCalendar and opens either an international grid or a domestic calendar popup. Session values
' ("User", "UserCarProfile", "UFD", "ShipperId") and configuration file paths are shared by all
' these paths. Postback event arguments containing "AutoSelect" or equal to "ResetCarDDL" change
' how the list handlers behave.
Imports log4net
Imports System.Web.UI.WebControls
Imports AlvoTor

Partial Public Class _Default
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Declared WithEvents so that handlers can be bound to the controls; the rate and Best Way
    ''' routines read the shipment date, type, weight and destination from these controls.
    ''' </summary>
    Protected WithEvents txtShipDate As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents rblShipType As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents txtLbs As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtOzs As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtShipToCountry As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtShipToZipCode As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents ddlNewShipToCountries As Global.System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' Shared message label: rating failures, Best Way validation errors and the carrier's own
    ''' message are all shown here.
    ''' </summary>
    Protected WithEvents lblCarMsg As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' The four rate boxes are filled only by a successful GetRate and are emptied by
    ''' ClearCarrierDetailsSection.
    ''' </summary>
    Protected WithEvents txtBaseRate As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtSpecialServices As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtFuelSurcharge As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtTotalRate As Global.System.Web.UI.WebControls.TextBox

    ''' <summary>
    ''' Loads the classes drop down list.
    ''' </summary>
    Private Sub LoadClassesDropDownList()
        ' Declared before the Try so that the Finally block can release them even when the lookup
        ' throws.
        Dim cls As CCarrier = Nothing
        Dim carsDS As DataSet = Nothing
        Dim row As DataRow
        Dim parentRow As DataRow
        Dim item As ListItem
        Dim fxhItem As ListItem

        Try
            cls = New CCarrier(_connectionFilePath)

            ' The placeholder must stay at index 0, because every handler on this page treats
            ' SelectedIndex 0 as "no class chosen".
            ddlClasses.Items.Clear()
            ddlClasses.Items.Add("Select a Class of Service...")

            ' Classes are requested for the carrier's display text, the current ship-to country
            ' and the user's carrier profile flag from session.
            carsDS = cls.GetClassesOfService(_webBestWayFilePath, ddlCarriers.SelectedItem.Text, _
                                            GetShipToCountry(), CBool(Session("UserCarProfile")), _
                                            CStr(Session("User")))

            ' Only rows in the second table that have a parent through the "Carrier" relation
            ' become list items; rows without a parent are skipped.
            For Each row In carsDS.Tables(1).Rows
                item = New ListItem()
                parentRow = row.GetParentRow("Carrier")
                If Not parentRow Is Nothing Then
                    ' Each item shows the carrier name and the class screen name joined by a
                    ' space, and its value is the row's Carrier_ID, which GetRate later passes on
                    ' as the class.
                    item.Text = row.Item("Carrier_Name_VC") & " " & row.Item("Class_Screen_Name_VC")
                    item.Value = row.Item("Carrier_ID")

                    ddlClasses.Items.Add(item)
                    ' A row whose Carrier_ID is 1000 gets an extra item with value "1001" placed
                    ' directly after it; the log text ties 1000 to FedEx Ground.
                    If row.Item("Carrier_ID") = 1000 Then
                        log.Debug("Making FedEx Home available since FedEx Ground is available")
                        fxhItem = New ListItem()
                        fxhItem.Text = "FedEx Home"
                        fxhItem.Value = "1001"
                        ddlClasses.Items.Add(fxhItem)
                    End If
                End If
                parentRow = Nothing
            Next

            ' The list is enabled only when at least one real class follows the placeholder;
            ' otherwise its enabled state is not changed here.
            If ddlClasses.Items.Count > 1 Then
                ddlClasses.Enabled = True
            End If

        Catch ex As Exception
            log.Error("RTS.LoadClassesDropDownList", ex)

            ' On any error the list goes back to only the placeholder and is disabled, so no
            ' classes from an earlier carrier stay selectable.
            ddlClasses.Items.Clear()
            ddlClasses.Items.Add("Select a Class of Service...")
            ddlClasses.Enabled = False
        Finally
            ' The DataSet is disposed whether loading succeeded or failed.
            If Not carsDS Is Nothing Then
                carsDS.Dispose()
                carsDS = Nothing
            End If
            cls = Nothing
        End Try
    End Sub

    Private Sub btnLoadCarDDLs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLoadCarDDLs.Click
        ReloadAvailableCarriers()
    End Sub

    ''' <summary>
    ''' Wraps LoadAvailableCarriers so that a failure is logged instead of reaching the page.
    ''' </summary>
    Private Sub ReloadAvailableCarriers()
        Try
            LoadAvailableCarriers()

        Catch ex As Exception
            log.Error("RTS.ReloadAvailableCarriers", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Called before each new rate attempt so that figures from an earlier carrier or class are
    ''' never left on screen next to a new result.
    ''' </summary>
    Private Sub ClearCarrierDetailsSection()
        Try
            log.Debug("Resetting Carrier Details section")

            lblCarMsg.Text = String.Empty
            txtBaseRate.Text = String.Empty
            txtSpecialServices.Text = String.Empty
            txtFuelSurcharge.Text = String.Empty
            txtTotalRate.Text = String.Empty

        Catch ex As Exception
            log.Error("RTS.ClearCarrierDetailsSection", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The postback event argument decides the path: "ResetCarDDL" forces the carrier back to the
    ''' placeholder, and any argument containing "AutoSelect" returns at once because
    ''' CheckForCalendarCarrierSelection loads the classes in that case. Any other argument clears
    ''' the rate details first.
    ''' </summary>
    Private Sub ddlCarriers_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlCarriers.SelectedIndexChanged
        log.Debug("RTS Page - ddlCarriers.SelectedIndexChanged")

        If Request(postEventArgumentID) = "ResetCarDDL" Then
            ddlCarriers.SelectedIndex = 0
        ElseIf Request(postEventArgumentID).Contains("AutoSelect") Then
            Exit Sub
        Else
            ClearCarrierDetailsSection()
        End If

        ' sender is typed Object, so SelectedIndex is resolved late-bound; after the "ResetCarDDL"
        ' reset it is 0, which disables the class list.
        If sender.SelectedIndex = 0 Then
            log.Debug("No Carrier selected, clear and disable Classes DropDownList")

            ddlClasses.SelectedIndex = 0
            ddlClasses.Enabled = False
            ShowSpecialServices(False)
        Else
            ' Passes -1, whereas the calendar path passes the carrier number taken from the event
            ' argument.
            LoadClassesOfService(-1)
        End If
    End Sub

    ''' <summary>
    ''' An exact "AutoSelect" argument only refreshes the certified forms option, without rating;
    ''' otherwise the placeholder clears the details, and a real class checks for an international
    ''' shipment before rating.
    ''' </summary>
    Private Sub ddlClasses_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlClasses.SelectedIndexChanged
        log.Debug("RTS Page - ddlClasses.SelectedIndexChanged")

        If Request(postEventArgumentID) = "AutoSelect" Then
            log.Debug("AutoSelect from Javascript function ProcessCalendarSelection(id)")

            ShowCertifiedFormsOption()
        Else
            If sender.SelectedIndex = 0 Then
                log.Debug("Class of Service not selected")
                ClearCarrierDetailsSection()
                ShowSpecialServices(False)
            Else
                log.Debug("Class of Service selected, attempt to rate")
                CheckForIntlShipment()
                GetRate()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gets the default carrier class.
    ''' </summary>
    ''' <param name="carrierNum">The carrier num.</param>
    ''' <param name="classID">The class ID.</param>
    Private Sub GetDefaultCarrierClass(ByRef carrierNum As Integer, ByRef classID As Integer, Optional ByVal shipToCountry As String = "", Optional ByRef countryCode As String = "")
        ' Results are returned through the ByRef carrierNum, classID and countryCode; the
        ' configuration is read once and used by every branch, including the Catch.
        Dim _config As New CConfig(_configFilePath)
        ' -1 marks "no usable configured carrier": either GetCarrierNumber returned it, or the
        ' configured class failed the class-type check, and either way the RentaRa defaults are
        ' used.
        Dim defaultCarrierNum As Integer = -1
        Dim notAvailableForDomestic As Boolean
        Dim cls As CCarrier

        Try
            log.Debug("Loading RentaRa user configured default Carrier Class")

            If Not IsInternationalShipment() Then
                ' Domestic path: the user's configured domestic class is first mapped to a carrier
                ' number and then checked against the Domestic class type.
                defaultCarrierNum = CInt(CCarrier.GetCarrierNumber(_config.DefaultDomesticClassID))

                log.Debug("Retrieved CarrierNumber from user configured default domestic class id [" & _config.DefaultDomesticClassID.ToString & "]: " & defaultCarrierNum.ToString)
                If defaultCarrierNum <> -1 Then
                    If Not CCarrier.IsValidClassType(CCarrier.ClassType.Domestic, _config.DefaultDomesticClassID) Then
                        log.Warn("User configured default domestic class id [" & _config.DefaultDomesticClassID & "] is NOT valid")
                        defaultCarrierNum = -1
                    End If

                    log.Debug("Verified that user configured default domestic class id [" & _config.DefaultDomesticClassID & "] is valid")
                End If

                ' A rejected configured class falls back to the RentaRa domestic carrier and
                ' class from configuration.
                If defaultCarrierNum = -1 Then
                    log.Debug("Invalid CarrierNumber -  set to RentaRa default")

                    carrierNum = _config.RentaRaDefaultDomCarrier
                    classID = _config.RentaRaDefaultDomClass
                Else
                    carrierNum = defaultCarrierNum
                    classID = _config.DefaultDomesticClassID
                End If

                'Test if the ship to country is available for DOMESTIC shipping
                notAvailableForDomestic = False
                ' shipToCountry is "" when the caller omits it, and that value is what the
                ' availability checks below receive.
                log.Debug("Verifying that ShipToCountry [" & shipToCountry & "] is available for domestic shipping")
                ' Carrier numbers other than USPS, UPS, FedEx and DHL leave the flag False, so the
                ' domestic choice above stands.
                Select Case carrierNum
                    Case CCarrier.Carrier.USPS
                        If Not CCarrier.IsAvailableForUSPSDomesticShipping(shipToCountry) Then
                            notAvailableForDomestic = True
                        End If
                    Case CCarrier.Carrier.UPS
                        If Not CCarrier.IsAvailableForUPSDomesticShipping(shipToCountry) Then
                            notAvailableForDomestic = True
                        End If
                    Case CCarrier.Carrier.FedEx
                        If Not CCarrier.IsAvailableForFedExDomesticShipping(shipToCountry) Then
                            notAvailableForDomestic = True
                        End If
                    Case CCarrier.Carrier.DHL
                        If Not CCarrier.IsAvailableForDHLDomesticShipping(shipToCountry) Then
                            notAvailableForDomestic = True
                        End If
                End Select

                ' A True flag overrides the domestic choice with the RentaRa international
                ' defaults. Only then can countryCode be filled.
                If notAvailableForDomestic Then
                    log.Debug("ShipToCountry [" & shipToCountry & "] is available for carrier domestic shipping")

                    carrierNum = _config.RentaRaDefaultIntlCarrier
                    classID = _config.RentaRaDefaultIntlClass

                    log.Debug("Loaded user configured default International carrier class")

                    ' countryCode is set only for USPS. For every other carrier the caller's
                    ' value is left unchanged.
                    If carrierNum = CCarrier.Carrier.USPS Then
                        'Pass the ShipToCountry text to get the 2 digit USPS code
                        log.Debug("Loading USPS Country Code")

                        cls = New CCarrier(_connectionFilePath)

                        ' The USPS international country code is looked up from the ship-to
                        ' country text and returned as a string through countryCode.
                        countryCode = cls.GetIntlCountryCode(CType(carrierNum, CCarrier.Carrier), shipToCountry).ToString()

                        cls = Nothing
                    End If
                End If
            Else
                ' International path: the same as the domestic one but checked against the
                ' International class type, and with no availability test, because the
                ' international defaults are already the fallback.
                defaultCarrierNum = CInt(CCarrier.GetCarrierNumber(_config.DefaultInternationalClassID))

                log.Debug("Retrieved CarrierNumber from user configured default International class id [" & _config.DefaultInternationalClassID.ToString & "]: " & defaultCarrierNum.ToString)
                If defaultCarrierNum <> -1 Then
                    If Not CCarrier.IsValidClassType(CCarrier.ClassType.International, _config.DefaultInternationalClassID) Then
                        log.Warn("User configured default International class id [" & _config.DefaultInternationalClassID & "] is NOT valid")
                        defaultCarrierNum = -1
                    End If

                    log.Debug("Verified that user configured default International class id [" & _config.DefaultInternationalClassID & "] is valid")
                End If

                If defaultCarrierNum = -1 Then
                    log.Debug("Invalid CarrierNumber -  set to RentaRa default")

                    carrierNum = _config.RentaRaDefaultIntlCarrier
                    classID = _config.RentaRaDefaultIntlClass
                Else
                    carrierNum = defaultCarrierNum
                    classID = _config.DefaultInternationalClassID
                End If

                ' Here countryCode is filled whenever the chosen carrier is USPS, whether it came
                ' from the user's configuration or from the RentaRa defaults.
                If carrierNum = CCarrier.Carrier.USPS Then
                    'Pass the ShipToCountry text to get the 2 digit USPS code
                    log.Debug("Loading USPS Country Code")

                    cls = New CCarrier(_connectionFilePath)

                    countryCode = cls.GetIntlCountryCode(CType(carrierNum, CCarrier.Carrier), shipToCountry).ToString()

                    cls = Nothing
                End If
            End If

            log.Debug("Successfully loaded RentaRa default Carrier Class")
            _config = Nothing

        Catch ex As Exception
            log.Error("RTS.GetDefaultCarrierClass", ex)

            ' Any exception replaces both outputs with the RentaRa domestic defaults, even on the
            ' international path; countryCode keeps whatever value it had by then.
            carrierNum = _config.RentaRaDefaultDomCarrier
            classID = _config.RentaRaDefaultDomClass
        Finally
            _config = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Runs only when DisplayRates is set, then clears, validates, fills a CCarrier with the
    ''' shipment and shows its figures; with DisplayRates off, the rate boxes and message are left
    ''' as they were.
    ''' </summary>
    Private Sub GetRate()
        Dim _config As CConfig = Nothing
        Dim cls As CCarrier = Nothing

        Try
            _config = New CConfig(_configFilePath)

            If _config.DisplayRates Then
                log.Debug("User configured to display rates in RentaRa")

                ' Clearing comes before validation, so insufficient input leaves the rate boxes
                ' empty instead of showing an old rate.
                ClearCarrierDetailsSection()

                If ValidRateInfo() Then

                    ' CheckForNewAddressOnTheFly picks between the new-address controls and the
                    ' existing ship-to controls; the same choice is repeated below for ZIP and
                    ' country, and again in ProcessBestWay.
                    If CheckForNewAddressOnTheFly() Then
                        cls = New CCarrier(_connectionFilePath, _webBestWayFilePath, _uspsXMLRateFilesDirectory, IsInternationalShipment(), txtNewShipToZipCode.Text)
                    Else
                        cls = New CCarrier(_connectionFilePath, _webBestWayFilePath, _uspsXMLRateFilesDirectory, IsInternationalShipment(), txtShipToZipCode.Text)
                    End If

                    ' Only the first radio item counts as a package; any other selection,
                    ' including none, is rated as a carrier envelope.
                    With cls
                        'Load CCarrier object with information
                        'Determine whether it is a Package or Letter
                        If rblShipType.Items(0).Selected = True Then
                            'Package
                            .PackageType = CCarrier.ShipmentType.Package
                        Else
                            'Letter
                            .PackageType = CCarrier.ShipmentType.CarrierEnvelope
                        End If

                        ' The ship date is passed as raw text here, while ProcessBestWay converts
                        ' it to a DateTime.
                        .ShipDate = txtShipDate.Text
                        log.Debug("Ship Date: " & txtShipDate.Text)

                        ' Session("UFD") is accessed late-bound; its CompanyState and
                        ' CompanyZIPCode supply the ship-from address.
                        .ShipFromState = Session("UFD").CompanyState
                        log.Debug("Company State: " & Session("UFD").CompanyState)

                        .ShipFromZipCode = Session("UFD").CompanyZIPCode
                        log.Debug("Company ZIP Code: " & Session("UFD").CompanyZIPCode)

                        If CheckForNewAddressOnTheFly() Then
                            .ShipToZipCode = txtNewShipToZipCode.Text
                            log.Debug("ShipTo ZIP Code: " & txtNewShipToZipCode.Text)

                            .ShipToCountry = ddlNewShipToCountries.SelectedItem.Text
                            log.Debug("ShipTo Country: " & ddlNewShipToCountries.SelectedItem.Text)
                        Else
                            .ShipToZipCode = txtShipToZipCode.Text
                            log.Debug("ShipTo ZIP Code: " & txtShipToZipCode.Text)

                            .ShipToCountry = txtShipToCountry.Text
                            log.Debug("ShipTo Country: " & txtShipToCountry.Text)
                        End If

                        ' TryParse writes 0 into the property when the text is not a number, as
                        ' in Best Way; ValidRateInfo has already rejected a weight of 0 lbs 0 ozs.
                        Int32.TryParse(txtLbs.Text, .WeightLbs)
                        log.Debug("Wt lbs: " & txtLbs.Text)

                        Decimal.TryParse(txtOzs.Text, .WeightOzs)
                        log.Debug("Wt ozs: " & txtOzs.Text)

                        .ResidentialFlag = IsShipToResidentialAddress()

                        ' The class value is either a Carrier_ID from LoadClassesDropDownList or
                        ' "1001" for the extra item added after carrier 1000.
                        If .GetRate(IsInternationalShipment(), ddlCarriers.SelectedValue, ddlClasses.SelectedValue) Then
                            log.Debug("Loading rate on page")
                            ' FormatNumber with 2 digits rounds to two decimals under the current
                            ' culture, for example 12.5 becomes "12.50"; the special services box
                            ' is always set to 0.00 on this path.
                            txtBaseRate.Text = FormatNumber(.BaseRate, 2)
                            txtSpecialServices.Text = FormatNumber(0, 2)
                            txtFuelSurcharge.Text = FormatNumber(.FuelSurchargeAmount, 2)
                            txtTotalRate.Text = FormatNumber(.TotalCharge, 2)

                            ShowCertifiedFormsOption()
                        Else
                            ' The carrier's own message is preferred, and the generic text is used
                            ' only when that message is empty.
                            If .Message <> String.Empty Then
                                lblCarMsg.Text = .Message
                            Else
                                lblCarMsg.Text = "Service Not Available"
                            End If

                            log.Debug("Service not available")
                            ShowSpecialServices(False)
                        End If
                    End With
                Else 'Not ValidRateInfo
                    'Not enough info provided to get rate
                    ShowSpecialServices(False)
                End If
            Else
                log.Debug("User configured not to display rates in RentaRa")
            End If

        Catch ex As Exception
            log.Error("RTS.GetRate", ex)

            ' An exception shows the generic message; the rate boxes stay as cleared earlier if
            ' execution got past that point.
            lblCarMsg.Text = "Service Not Available"

        Finally
            _config = Nothing
            cls = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Valids the rate info.
    ''' </summary>
    ''' <returns></returns>
    Private Function ValidRateInfo() As Boolean
        Dim errMsg As String = String.Empty
        Dim isValid As Boolean = True

        Try
            log.Debug("Verifying if sufficient info provided to get rate")

            ' Either list left on its placeholder fails at once; Or evaluates both sides, which is
            ' harmless here.
            If (ddlCarriers.SelectedIndex = 0 Or ddlClasses.SelectedIndex = 0) Then
                Return False
            End If

            'check whether there is at least one weight contraint to enable the rate
            If txtLbs.Text.Trim() = String.Empty And txtOzs.Text.Trim() = String.Empty Then
                ' Blank weight fields fail but checking continues; the zero-weight test below
                ' would reject this case as well, because both fields parse to 0.
                isValid = False
            End If

            'check whether the weight input will give a 0lb, 0oz shipment weight; if so do not enable the rate button
            Dim lbs As Integer = 0
            Dim ozs As Decimal = 0
            Int32.TryParse(txtLbs.Text, lbs)
            Decimal.TryParse(txtOzs.Text, ozs)
            ' Unparseable text counts as 0: "abc" lbs with "" ozs fails, while "0" lbs with "0.5"
            ' ozs passes because 0.5 is not 0.
            If lbs = 0 And ozs = 0 Then
                isValid = False
            End If

            ' A ZIP code is required only for domestic shipments; unlike ValidateForBestWay, no
            ' ZIP is demanded for Canada.
            If Not IsInternationalShipment() Then
                If (CheckForNewAddressOnTheFly()) Then
                    'check whether the ship to zip code entered
                    If txtNewShipToZipCode.Text = String.Empty Then
                        isValid = False
                    End If
                Else
                    If txtShipToZipCode.Text = String.Empty Then
                        isValid = False
                    End If
                End If
            End If

            If isValid Then
                log.Debug("Sufficient info provided to get rate")
            Else
                log.Debug("Not enough info provided to get rate")
            End If

            Return (isValid)

        Catch ex As Exception
            ' Any unexpected error lands here. The
            ' function then returns False, the default, since this path returns nothing
            ' explicitly.
            log.Error("RTS.ValidRateInfo", ex)

            errMsg = "An ERROR occurred while getting rate"
            isValid = False
        Finally
        End Try
    End Function

    Private Sub ResetCarrierSection()
        Try
            log.Debug("Resetting Carrier section")

            ' With exactly two items in each list (placeholder plus one entry), nothing is reset;
            ' And evaluates both counts.
            If ddlCarriers.Items.Count = 2 And ddlClasses.Items.Count = 2 Then
                'The page did not reload - default to showing all carriers after the save register event
            Else
                ClearCarrierDetailsSection()

                ' The carriers are reloaded before the class list is forced back to its
                ' placeholder and disabled, so the two lists cannot disagree.
                LoadAvailableCarriers()

                ddlClasses.SelectedIndex = 0
                ddlClasses.Enabled = False
            End If

        Catch ex As Exception
            log.Error("RTS.ResetCarrierSection", ex)
        End Try
    End Sub

    Private Sub CheckForCalendarCarrierSelection()
        Dim splitArray() As String

        ' Acts only on a postback raised by ddlCarriers whose argument contains "AutoSelect", the
        ' case that ddlCarriers_SelectedIndexChanged leaves without doing anything.
        If Request(postEventSourceID) = ddlCarriers.ClientID And Request(postEventArgumentID).Contains("AutoSelect") Then
            log.Debug("AutoSelect from Javascript function ProcessCalendarSelection(id)")

            lblCarMsg.Text = String.Empty

            ' The argument is split on commas, and the second element is read as the carrier
            ' number, for example "AutoSelect,3" loads the classes for carrier 3.
            splitArray = Request(postEventArgumentID).Split(","c)

            If splitArray.Count > 1 Then
                'Load the carrier's classes of service when the ddlCarriers is selected from the Best Way Calendar.
                'Pass the carrier number which is in the second index of the array
                LoadClassesOfService(Convert.ToInt32(splitArray(1)))
            End If
        End If
    End Sub

    Private Sub CheckClearCarrierSection()
        Try
            ' A non-empty hidden flag clears the message, and the flag is emptied on every call,
            ' so it applies to one postback only.
            If hdnClearCar.Value <> String.Empty Then
                'Clear out the Carrier Details section
                lblCarMsg.Text = String.Empty
            End If

            'Reset the hidden Save / Clear button indicator flag
            hdnClearCar.Value = String.Empty

        Catch ex As Exception
            log.Error("RTS.CheckClearCarrierSection", ex)
        End Try
    End Sub

    Private Sub btnBestWay_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBestWay.Click
        log.Debug("RTS Page - btnBestWay.Click")

        ProcessBestWay()
    End Sub

    ''' <summary>
    ''' Validation runs first and shows its own message; after that, only a successful
    ''' GetCalendarData opens a popup, and a failure is merely logged.
    ''' </summary>
    Private Sub ProcessBestWay()
        Dim cal As CCalendar = Nothing

        Try
            log.Debug("Attempting to process Best Way")

            If Not ValidateForBestWay() Then
                Exit Sub
            End If

            cal = New CCalendar(_connectionFilePath, _webBestWayFilePath, _uspsXMLRateFilesDirectory)

            With cal
                log.Debug("Loading Calendar object with Transaction information")

                ' Unlike GetRate, the date is converted here, so text that is not a date throws
                ' and ends in the Catch, which only logs.
                .ShipDate = Convert.ToDateTime(txtShipDate.Text)
                log.Debug("Ship Date: " & txtShipDate.Text)

                .UserName = Session("User")
                log.Debug("User: " & Session("User"))

                ' CInt converts the session ShipperId, and a missing or non-numeric value throws
                ' into the Catch.
                .ShipperId = CInt(Session("ShipperId"))

                .ShipFromState = Session("UFD").CompanyState
                .ShipFromZipCode = Session("UFD").CompanyZIPCode
                log.Debug("Company ZIP Code: " & Session("UFD").CompanyZIPCode.ToString())

                If CheckForNewAddressOnTheFly() Then
                    .ShipToZipCode = txtNewShipToZipCode.Text
                    log.Debug("ShipTo ZIP Code: " & txtNewShipToZipCode.Text)

                    .ShipToCountry = ddlNewShipToCountries.SelectedItem.Text
                    log.Debug("ShipTo Country: " & ddlNewShipToCountries.SelectedItem.Text)
                Else
                    .ShipToZipCode = txtShipToZipCode.Text
                    log.Debug("ShipTo ZIP Code: " & txtShipToZipCode.Text)

                    .ShipToCountry = txtShipToCountry.Text
                    log.Debug("ShipTo Country: " & txtShipToCountry.Text)
                End If

                Dim weightLbsStr As String = txtLbs.Text
                Int32.TryParse(weightLbsStr, .WeightLbs)
                log.Debug("Wt lbs: " & .WeightLbs.ToString())

                Dim weightOzsStr As String = txtOzs.Text
                ' Ounces are parsed as Decimal here, so values such as "4.5" are accepted, as in
                ' GetRate.
                Decimal.TryParse(weightOzsStr, .WeightOzs)
                log.Debug("Wt ozs: " & .WeightOzs.ToString())

                ' The shipment type uses CCalendar's Letter value for any non-package choice, not
                ' the CarrierEnvelope value of CCarrier used by GetRate.
                .ResidentialFlag = IsShipToResidentialAddress()

                'Determine whether it is a Package or Letter
                If rblShipType.Items(0).Selected = True Then
                    'Package
                    .PackageType = CCalendar.ShipmentType.Package
                    log.Debug("Shipment Type: Package")
                Else
                    'Letter
                    .PackageType = CCalendar.ShipmentType.Letter
                    log.Debug("Shipment Type: Letter")
                End If

                ' The international flag and the user's carrier profile from session drive the
                ' data request, and the international check is evaluated again to pick the grid or
                ' the calendar.
                If .GetCalendarData(IsInternationalShipment(), CBool(Session("UserCarProfile"))) Then
                    log.Debug("Best Way calendar data successfully retrieved")

                    If IsInternationalShipment() Then
                        LoadIntlBestWayGrid(cal)

                        log.Debug("Display Best Way modal popup")
                        mpeIntlBestWay.Show()
                    Else
                        LoadBestWayCalendar(cal)

                        log.Debug("Display Best Way Calendar modal popup")
                        mpeCalendar.Show()
                    End If
                Else
                    log.Warn("Unable to get Best Way data")
                End If
            End With
        Catch ex As Exception
            log.Error("RTS.ProcessBestWay", ex)
        Finally
            cal = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Valids the Best Way.
    ''' </summary>
    ''' <returns></returns>
    Private Function ValidateForBestWay() As Boolean
        ' errMsg is written to lblCarMsg and logged by the Finally block, so each rejection needs
        ' only to set it and return.
        Dim errMsg As String = String.Empty
        Dim zipError As Boolean = False

        Try
            ' Domestic shipments always need a ZIP code; international ones need one only when the
            ' destination is Canada.
            If Not IsInternationalShipment() Then
                If CheckForNewAddressOnTheFly() Then
                    'check whether the ship to zip code entered
                    If txtNewShipToZipCode.Text = String.Empty Then
                        zipError = True
                    End If
                Else
                    If txtShipToZipCode.Text = String.Empty Then
                        zipError = True
                    End If
                End If
            Else
                If IsIntlShipmentToCanada() Then
                    If CheckForNewAddressOnTheFly() Then
                        If txtNewShipToZipCode.Text = String.Empty Then
                            zipError = True
                        End If
                    Else
                        If txtShipToZipCode.Text = String.Empty Then
                            zipError = True
                        End If
                    End If
                End If
            End If

            If zipError Then
                errMsg = "ZIP Code required to process Best Way"
                Return False
            End If

            Dim lbs As Integer = 0
            Dim ozs As Decimal = 0
            Int32.TryParse(txtLbs.Text, lbs)
            Decimal.TryParse(txtOzs.Text, ozs)

            'check whether there is at least one weight contraint to enable the rate
            If lbs = 0 And ozs = 0 Then
                errMsg = "Weight required to process Best Way"
                Return False
            End If

            ' Any ounces round the weight up a whole pound before the 150 lb limit is applied: 150
            ' lbs 0 oz passes, 150 lbs 1 oz counts as 151 and fails, and 149 lbs 20 oz counts as
            ' 150 and passes.
            If ozs > 0 Then
                lbs += 1
            End If

            If lbs > 150 Then
                errMsg = "Best Way not available for weight over 150 lbs"
                Return False
            End If

            Return True

        Catch ex As Exception
            log.Error("RTS.ValidateBestWay", ex)

            errMsg = "An ERROR occurred while processing Best Way"
            Return False
        Finally
            ' Finally runs even after a Return, so every failure path, including the Catch, shows
            ' and logs its message, and success leaves the label as it was.
            If errMsg <> String.Empty Then
                lblCarMsg.Text = errMsg
                log.Warn(errMsg)
            End If
        End Try
    End Function

End Class
