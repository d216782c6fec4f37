Imports log4net
Imports EllaNex
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Security
Imports System.Data.SqlClient
Imports System.Configuration
Imports AlvoTor
Imports System.DateTime

Partial Public Class _Default
    Inherits System.Web.UI.Page

    Private Sub Page_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        log = Nothing
    End Sub

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        log.Debug("RTS Page - Me.Init")

        ' Register any controls needed for JS
        RegisterCtrlsForJavascript()

        ' hide script divs 
        ClientScript.RegisterStartupScript(Me.GetType(), "HideDivs", HideDivsScript(), True)

    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        log.Debug("RTS Page - MyBase.Load")

        ' Make sure this page does not cache.  EventValidation messages can occur
        ' if user clicks browser forward or backward buttons and page was cached.
        Response.Cache.SetCacheability(HttpCacheability.NoCache)
        ' Expiring a month in the past, along with NoCache, makes the browser treat any stored
        ' copy as stale. Back/forward navigation then refetches the page instead of reposting an
        ' old form.
        Response.ExpiresAbsolute = DateTime.Now.AddMonths(-1)
        log.Debug("RTS Page set to no caching")

        ' Check if the user is logged in to the WebView application.
        If Not Request.IsAuthenticated Then
            log.Warn("User not authenticated - redirected to Login page")
            ' Return keeps the rest of the load, which reads Session values such as User and UFD,
            ' from running for a signed-out request.
            FormsAuthentication.RedirectToLoginPage()
            Return
        End If
        log.Debug("User authenticated")

        CheckSessionTimeoutScript()

        ' if form is posting back
        If Not IsPostBack Then

            log.Debug("RTS Page Not Postback")

            ' Initialize hidden field so intl form will print on first submission.
            hdnIntl.Value = String.Empty

            ApplyConfigSettings()

            ' Set/Display WV version. 
            SetVersion()

            ' Set/Display copyright year.
            SetCopyright()

            ' Show/hide link that points to configuration file.
            ShowConfigureLink()

            ' Load available countries for sender and recipient dropdownlists - configured in web.config
            LoadCountryDDLs()

            ' Display Add Validation label on left side panel if configured
            DisplayAddValidationButton()

            ' Check if this is an Account1 profile.
            CheckForAccount1Profile()

            ' Set certain input fields to Read-Only so they cannot be edited.
            SetTextBoxReadOnlyAttributes()

            ' Sets attributes on checkbox, ensuring user must select one or the other (private for new)
            SetNewShipToPrivateCheckBox()

            InitializeAttnDropDown(ddlShipToAttention)

            ' Client-side JS that allows labels to be underlined/non-underlined
            btnLogout.Attributes.Add("onmouseover", "UnderlineText('" & btnLogout.ClientID & "');")
            btnLogout.Attributes.Add("onmouseout", "RemoveUnderlineText('" & btnLogout.ClientID & "');")

            ' Initialize ship date with today's date.
            txtShipDate.Text = Date.Today

            ' Initialize values for 'other' services.
            Dim cfg As CConfig = Nothing
            ' Built from _configFilePath on each first load, so config edits show up without
            ' restarting.
            cfg = New CConfig(_configFilePath)

            ' Rate on weight only, so only allow numeric input.
            txtLbs.Attributes.Add("onkeypress", "return OnlyNumbers(event);")

            ' Allow entry of period
            txtOzs.Attributes.Add("onkeypress", "return OnlyNumbersAndDecimal(event);")

            ' Allow Enter key search on sender, recipient, and quick address search
            txtFindAddress.Attributes.Add("onkeypress", "return IsEnterKey(event);")

            ShowShipToPanel(False)

            ShowAddressSearchResults(False)

            IsCertifiedFormsAvailable()

            ' Make sure special services panel is hidden
            ShowSpecialServices(False)

            btnEditShipTo.Attributes.Add("onmouseover", "UnderlineText('" & btnEditShipTo.ClientID & "');")
            btnEditShipTo.Attributes.Add("onmouseout", "RemoveUnderlineText('" & btnEditShipTo.ClientID & "');")

            ' Allow Enter key to add new address book entry
            txtNewShipToNumber.Attributes.Add("onkeydown", "AddBookKeyDown(event);")
            txtNewShipToZipCode.Attributes.Add("onkeydown", "AddBookKeyDown(event);")

            ' Allow Enter key to perform Account search
            txtFindAcct1.Attributes.Add("onkeypress", "return IsEnterKey(event);")
            ' Each account search box gets the same Enter key handling as the address search.
            txtFindAcct2.Attributes.Add("onkeypress", "return IsEnterKey(event);")
            txtFindAcct3.Attributes.Add("onkeypress", "return IsEnterKey(event);")

            ' Reprint Labels
            btnReprint.Attributes.Add("onmouseover", "UnderlineText('" & btnReprint.ClientID & "');")
            btnReprint.Attributes.Add("onmouseout", "RemoveUnderlineText('" & btnReprint.ClientID & "');")

            ' Indicate who's logged in and when
            lblWelcome.Text = String.Format("Welcome, {0}", Session("User"))
            ' Assumes LoginTime was put in the session at sign-in; a missing entry throws here.
            lblLoginTime.Text = String.Format("Logged in at {0}", Session("LoginTime").ToString())

            ' Display logged in user's company info
            lblShipper.Text = String.Format("{0}&nbsp;&nbsp;&nbsp;&nbsp;{1} {2}", Session("UFD").CompanyName, Session("UFD").CompanyZIPCode, Session("UFD").CompanyState)

            ' If any labels exist for new shipto verbiage, hide them all
            HideNewShipToLabels()

            ' Load the payment (available carriers) and select the first one. Shipments will go out with the first carrier by default.
            LoadAvailableCarriers()

            ' Display last record entered (on Ship tab) and check if there's any fill to be done
            DisplayLastRecord(False)

            ' Make mail matched by zip code by default
            ddlAddressMatchBy.SelectedIndex = 1
            ' Each match-by list needs at least two items for index 1. These are only defaults,
            ' set before the cookie values below so a saved choice wins.
            ddlAcct1MatchBy.SelectedIndex = 1
            ddlAcct2MatchBy.SelectedIndex = 1
            ddlAcct3MatchBy.SelectedIndex = 1

            ' Set searchby dropdownlists from cookie if possible
            GetSearchCookieValue(SearchType.ShipToAddress, ddlAddressSearchBy, ddlAddressMatchBy)
            ' Runs after the defaults above so a value stored in the cookie overrides them.
            GetSearchCookieValue(SearchType.Account1, ddlAcct1SearchBy, ddlAcct1MatchBy)
            GetSearchCookieValue(SearchType.Account2, ddlAcct2SearchBy, ddlAcct2MatchBy)
            GetSearchCookieValue(SearchType.Account3, ddlAcct3SearchBy, ddlAcct3MatchBy)

            ' Postback attributes for changing the address selected in the Add Book Attention dropdownlist
            ddlAddBookAttn.Attributes.Add("onchange", "if (!ValidateAttnDetail(event)) return false;")
            ddlAddBookAttn.Attributes.Add("onclick", "HoldAddBookAttnIndex();")

            ' Validate name and address & phone 1 and 2 before postback
            ' This will set the global variable NewAttnIndex to the new index to be
            ' displayed when postback is done
            btnAddAttn.Attributes.Add("onclick", "if (!ValidateAttnDetail(event)) return false;")

            ' Allow Enter key to add new address book entry
            txtFindAddBook.Attributes.Add("onkeypress", "return IsEnterKey(event);")

            ' Add Address Book Entry (*New)
            btnAddNewAddBook.Attributes.Add("onmouseover", "UnderlineText('" & btnAddNewAddBook.ClientID & "');")
            btnAddNewAddBook.Attributes.Add("onmouseout", "RemoveUnderlineText('" & btnAddNewAddBook.ClientID & "');")

            ' Delete Address Book Entry
            btnDelete.Attributes.Add("onmouseover", "UnderlineText('" & btnDelete.ClientID & "');")
            btnDelete.Attributes.Add("onmouseout", "RemoveUnderlineText('" & btnDelete.ClientID & "');")

            ' Add/Edit Attention Entries
            btnAddAttn.Attributes.Add("onmouseover", "UnderlineText('" & btnAddAttn.ClientID & "');")
            btnAddAttn.Attributes.Add("onmouseout", "RemoveUnderlineText('" & btnAddAttn.ClientID & "');")
            btnDelAttn.Attributes.Add("onmouseover", "UnderlineText('" & btnDelAttn.ClientID & "');")
            btnDelAttn.Attributes.Add("onmouseout", "RemoveUnderlineText('" & btnDelAttn.ClientID & "');")
            btnSaveNewAttn.Attributes.Add("onmouseover", "UnderlineText('" & btnSaveNewAttn.ClientID & "');")
            btnSaveNewAttn.Attributes.Add("onmouseout", "RemoveUnderlineText('" & btnSaveNewAttn.ClientID & "');")
            btnCancelNewAttn.Attributes.Add("onmouseover", "UnderlineText('" & btnCancelNewAttn.ClientID & "');")
            btnCancelNewAttn.Attributes.Add("onmouseout", "RemoveUnderlineText('" & btnCancelNewAttn.ClientID & "');")

            ' Add rollover attributes for address cleanse
            btnAcceptClean.Attributes.Add("onmouseover", "ChangeStyleColor('" & btnAcceptClean.ClientID & "','yellow');")
            btnAcceptClean.Attributes.Add("onmouseout", "ChangeStyleColor('" & btnAcceptClean.ClientID & "','white');")
            btnAcceptDirty.Attributes.Add("onmouseover", "ChangeStyleColor('" & btnAcceptDirty.ClientID & "','yellow');")
            btnAcceptDirty.Attributes.Add("onmouseout", "ChangeStyleColor('" & btnAcceptDirty.ClientID & "','white');")

            ' Allow user to search via enter key on textboxes
            txtAddBookNumber.Attributes.Add("onkeydown", "AddBookKeyDown(event);")
            txtAddBookZipCode.Attributes.Add("onkeydown", "AddBookKeyDown(event);")

            ' Hide validation labels on Address Book panel
            HideAddressBookLabels()

            ' Reset address book for new customers
            ResetAddressBook()

            ' Use NIX search by default
            ddlAddBookMatchBy.SelectedIndex = 1
            ' Must follow the SelectedIndex default just above so the cookie value, if present,
            ' takes precedence.
            GetSearchCookieValue(SearchType.AddressBook, ddlAddBookSearchBy, ddlAddBookMatchBy)

            ' Initialize the Inquiry page
            ResetInquiryPage()
            ShowInquiryAdminAllUsers()

        Else ' form is postback
            log.Debug("RTS Page Postback")

            ' Clear add book success/failure message
            lblAddBookMsg.Text = String.Empty
            ' The cleared text reaches the browser on a partial postback only if this panel is
            ' refreshed.
            upnlAddBook.Update()

            ' Clear submit message if it was set
            lblSubmitMessage.Text = String.Empty
            ' Same reason as above: without Update the old submit message stays on screen after an
            ' async postback.
            upnlSubmit.Update()

            ' Must check this every time too, controls do not retain style between postbacks.
            CheckForCalendarCarrierSelection()

        End If ' ************************* End of IsPostBack check ********************************

        ' Runs on every request, first load and postback alike, after the branch above has set up
        ' the controls.
        PersistPanelStateOnPostback()
        PersistControlStateOnPostback()

        ' Check to see if edit record button should be enabled
        ShowEditShipToRecordButton()

    End Sub

    ''' <summary>
    ''' Use this method to set shipment type depending upon config settings.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ResetShipmentType()
        Dim cfg As CConfig = Nothing
        Try
            ' Shipment type options come from the config file read on every call. No value is
            ' cached on the page.
            cfg = New CConfig(_configFilePath)
            RegisterShipmentTypeScript(cfg.DisplayPackageType, _
                                       cfg.DisplayCarrierEnvelopeType, _
                                       cfg.DisplayBatchOfMailType, _
                                       cfg.DefaultShipmentType)
        Catch ex As Exception
            ' On any failure no shipment type script is registered; the error is logged.
            log.Error("RTS.ResetShipmentType", ex)
            Exit Sub
        Finally
            cfg = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Use this method to hide the carrier/classes of service dropdown section.
    ''' If dropdowns are enabled/disabled you want to show/hide them accordingly.
    ''' </summary>
    ''' <param name="how">Boolean value to determine if section should be shown or hid</param>
    ''' <remarks>Call this at page load must check. This procedure remembers the state
    ''' in a hidden field which is used on postbacks.</remarks>
    Private Sub ShowCarrierSection(ByVal how As Boolean)
        Try
            If how Then
                log.Debug("Display Carrier Section")
                pnlCarrierSection.Style.Add("display", "block")
                ' The hidden field carries the display state across postbacks, since the inline
                ' style set here is not kept.
                hdnPnlCarrierSectionState.Value = "block"
            Else
                log.Debug("Hide Carrier Section")
                pnlCarrierSection.Style.Add("display", "none")
                ' Keep this value in step with the style above, because the hidden field is what
                ' postbacks rely on.
                hdnPnlCarrierSectionState.Value = "none"
            End If
        Catch ex As Exception
            log.Error("RTS.ShowCarrierSection", ex)
        End Try
    End Sub

    ''' <summary>
    ''' This method will load all the Carriers that this user can use.
    ''' Always select the first carrier by default.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadAvailableCarriers()
        ' Get the previously selected carrier if any so user doesn't lose their selection
        Dim carrierID As Nullable(Of Integer)

        ' Data readers are good candidates for being wrapped in Try/Catch statements
        ' to make sure they get disposed of. A reader uses DB resources and can cause
        ' DB timeouts if not disposed of. Finally clauses always execute even if exceptions
        ' are trapped in the Catch statement. A reader should always be declared outside
        ' the Try/Catch/Finally block so it remains in scope during the finally clause so
        ' it can be closed.
        ' A SqlDataClass or Data Access object shares resources and should not be declared
        ' more than once. It should also be wrapped in a Try/Catch statement and in the 
        ' instance of any class, all DB dependent methods should be checking if the connection
        ' is open or closed.
        Dim drCars As DataTableReader = Nothing
        Dim da As CCarrier = Nothing

        Try
            log.Debug("Loading Available Carriers")

            ' Get the previously selected carrier if any so user doesn't lose their selection
            If ddlCarriers.SelectedIndex > 0 Then
                ' Captured before Items.Clear below wipes the selection. Index 0 is the
                ' placeholder, so only a real carrier is kept. The value parses as an integer
                ' because it was written from Carrier_Number_ID.
                carrierID = CType(ddlCarriers.SelectedValue, Integer)
            End If

            ' Created after the saved carrier is read so the lookup above never depends on the
            ' data object.
            da = New CCarrier(_connectionFilePath)

            ' Clear the items of the dropdownlist.
            ddlCarriers.Items.Clear()

            ' Add generic text for default
            ddlCarriers.Items.Add("Select a Carrier...")

            ' Retrieve carriers available for this user
            drCars = da.GetAvailableCarriers(Session("UserCarProfile"), _
                                             Session("User"), _
                                             GetShipToCountry)
            If drCars.HasRows Then
                Do While drCars.Read
                    ' Add an entry to the dropdownlist of the available carriers.
                    Dim li As New ListItem
                    li.Text = CType(drCars("Carrier_Name_VC"), String)
                    ' Stored as a string; the ID is read back with CType when the list is rebuilt.
                    li.Value = drCars("Carrier_Number_ID").ToString
                    ddlCarriers.Items.Add(li)
                Loop
                log.Debug("Carriers available")
            Else
                log.Debug("No Carriers available")
            End If

            ' Always set index to top of list.
            ddlCarriers.SelectedIndex = 0

            ' Count includes the placeholder, so 1 means no rows came back. For example, a reader
            ' with no rows leaves only "Select a Carrier..." in the list.
            If ddlCarriers.Items.Count <= 1 Then
                ' There are no carriers available, disable carrier and class dropdownlists
                ddlCarriers.Items(0).Text = "No Carriers Available"
                ' ddlClasses must already hold at least its placeholder item here, otherwise
                ' Items(0) throws.
                ddlClasses.Items(0).Text = "No Classes Available"
                ddlCarriers.Enabled = False
                log.Debug("Carrier DropDownList disabled")

            ElseIf ddlCarriers.Items.Count = 2 Then
                ' There's only one carrier available. Select the default item and
                ' Load the classes of service for that carrier
                log.Debug("One Carrier available - auto-loading Class DropDownList")

                ' Set the first one in the list as selected.
                ddlCarriers.SelectedIndex = 1

                ' We know that options 0 and 1 in the ddlCarriers will always be available.
                LoadClassesOfService()

            Else
                ' More than one carrier, its a user selection
                log.Debug("More than one carrier available")
                ' Reset so the lookup below starts from the placeholder, not from an earlier
                ' selection.
                ddlCarriers.SelectedIndex = 0
                If carrierID.HasValue Then
                    ' Index 0 after this lookup means the saved carrier could not be reselected
                    ' from the reloaded list. The carrier list depends on the ship-to country, so
                    ' a saved carrier can drop out. The Else branch then leaves classes disabled
                    ' rather than loading classes for the placeholder.
                    SetDropDownListSelectedItemByValue(ddlCarriers, carrierID)
                    If ddlCarriers.SelectedIndex > 0 Then
                        LoadClassesOfService()
                    Else
                        ddlClasses.SelectedIndex = 0
                        ' Classes stay disabled until a carrier is chosen, because class options
                        ' depend on the carrier.
                        ddlClasses.Enabled = False
                    End If

                Else
                    ' No carrier was selected previously, disable class of service dropdownlist
                    ddlClasses.SelectedIndex = 0
                    ddlClasses.Enabled = False
                End If

            End If

        Catch ex As Exception
            log.Error("RTS.LoadAvailableCarriers", ex)
            ' On failure both lists show the unavailable text and the carrier list is disabled, as
            ' in the empty case above.
            ddlCarriers.Items(0).Text = "No Carriers Available"
            ddlClasses.Items(0).Text = "No Classes Available"
            ddlCarriers.Enabled = False

        Finally
            ' Since readers wrap resources that the code consumes, they MUST be
            ' disposed of.
            If drCars IsNot Nothing Then
                ' Runs even when the Try body throws, so the reader is always closed once it has
                ' been opened.
                drCars.Close()
                drCars = Nothing
            End If

            ' The data object is only released here. No connection is closed on it in this method.
            da = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Load classes of service for selected carrier 
    ''' </summary>
    ''' <param name="classId"></param>
    ''' <remarks>Set the classId parameter when selection already exists but update
    ''' is necessary, otherwise use the default value of -1</remarks>
    Private Sub LoadClassesOfService(Optional ByVal classId As Integer = -1)

        Dim i As Nullable(Of Integer) ' classIndex

        Try
            log.Debug("Attempting to load Classes Of Service for selected Carrier")

            ' Get and Hold the current class of service index value if available
            ' Otherwise, we lose the previously selected class of service.
            If classId <> -1 Then
                ' -1 is the "not supplied" sentinel, so a class whose ID is -1 can never be
                ' requested through this parameter.
                i = classId
            Else
                If ddlClasses.SelectedIndex > 0 Then
                    ' Read before LoadClassesDropDownList reloads the list and loses the current
                    ' selection. Index 0 is the placeholder and is not kept.
                    i = CType(ddlClasses.SelectedValue, Integer)
                End If
            End If

            ' For the selected carrier, load its classes of service
            LoadClassesDropDownList()

            ' Two items are the placeholder plus one class, so that class is chosen and rated at
            ' once. A list holding only the placeholder falls to the Else branch.
            If ddlClasses.Items.Count = 2 Then
                ' There is only one class of service returned, the default item and the one class.
                ' Select the one class
                log.Debug("Only one class available, auto-selecting class")
                ddlClasses.SelectedIndex = 1

                ' Class of service selected, get the rate and tariff breakdown
                log.Debug("Class of Service selected, attempt to rate")
                ' CheckForIntlShipment runs before GetRate in both branches; keep that order when
                ' changing either one.
                CheckForIntlShipment()
                GetRate()

            Else
                ' There is more than one class of service returned
                log.Debug("More than one class loaded into DropDownList")
                ddlClasses.SelectedIndex = 0
                If i.HasValue Then
                    ' A class of service was previously selected, so maintain it.
                    SetDropDownListSelectedItemByValue(ddlClasses, i)
                    log.Debug("Class of Service selected, attempt to rate")
                    CheckForIntlShipment()
                    GetRate()
                End If

            End If

            log.Debug("Loading classes of service complete")

        Catch ex As Exception
            log.Error("RTS.LoadClassesOfService", ex)
            ' On failure the list is reset to just its placeholder and disabled. Later code that
            ' reads Items(0) still finds an item.
            ddlClasses.Items.Clear()
            ddlClasses.Items.Add("Select a Class of Service...")
            ddlClasses.Enabled = False

        End Try

    End Sub

#Region "Shipment Type"
    Private Sub rblShipType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles rblShipType.SelectedIndexChanged
        log.Debug("RTS Page - rblShipType.SelectedIndexChanged")

        ' Mail Type 
        If Not sender.Items(2).Selected Then
            ' Package or Letter
            log.Debug("Attempt to Get Rate since user selected Package or Letter")
            ' Package and Letter are rated from the current weight; Batch of Mail waits for other
            ' input.
            GetRate()
        Else
            ' Batch of Mail
            log.Debug("User has selected Shipment Type: Batch of Mail")
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Fires on the next postback only when the pounds text differs from before. The rate then uses
    ''' whatever both weight fields hold.
    ''' </summary>
    Private Sub txtLbs_TextChanged(sender As Object, e As EventArgs) Handles txtLbs.TextChanged
        log.Debug("RTS Page - txtLbs.TextChanged")

        ' Get Rate
        GetRate()
    End Sub

    ''' <summary>
    ''' Same as pounds: either weight field changing triggers a rate with both current values.
    ''' </summary>
    Private Sub txtOzs_TextChanged(sender As Object, e As EventArgs) Handles txtOzs.TextChanged
        log.Debug("RTS Page - txtOzs.TextChanged")

        ' Get Rate
        GetRate()
    End Sub

End Class
