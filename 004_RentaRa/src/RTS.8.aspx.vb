' Configures a shipping page from a configuration file by hiding sections, renaming labels and
' registering startup JavaScript that checks a default shipment type radio button. Helpers fill
' and select drop-down items, show search outcome messages, store each search panel's drop-down
' choices in its own cookie, and copy a chosen address-book record into the ship-to fields. On
' postback, panel display styles are reapplied from hidden fields and the ship-to validation label
' is coloured from a hidden field that holds a ValidationStatus number. The address-validation
' branch runs only when one of three buttons raised the postback. Most methods catch and log
' exceptions instead of throwing, so a failure leaves the page partly configured rather than
' ending the request.
Imports System.IO
Imports System.Text
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.Services
Imports System.Web.UI.WebControls
Imports System.Web.Security
Imports AlvoTor
Imports log4net

Partial Public Class _Default
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Values start at 1, so a zero-initialized variable of this type matches no member.
    ''' </summary>
    Private Enum StyleType
        Required = 1
        Format = 2
    End Enum

    ''' <summary>
    ''' Members are 0 and 1, so an uninitialized variable of this type equals OnTheFly.
    ''' </summary>
    Private Enum ValidationType
        OnTheFly = 0
        AddressBook = 1
    End Enum

    ''' <summary>
    ''' PersistControlStateOnPostback compares these numbers as strings with a hidden field: "1"
    ''' means validated, "3" means overridden, and any other value, including empty, is treated as
    ''' neither.
    ''' </summary>
    Private Enum ValidationStatus
        Validated = 1
        NotValidated = 2
        Override = 3
    End Enum

    ''' <summary>
    ''' What the address-validation popup hands back in the hidden fields: the address was
    ''' validated (Processed) or the user acknowledged an invalid one (Ack).
    ''' </summary>
    Private Enum AddShipToCommands
        ''' <summary>
        ''' Each member reuses a ValidationStatus number, so Processed is 1 and Ack is 3, and a
        ''' popup command can be compared with the same strings as a validation status.
        ''' </summary>
        Processed = ValidationStatus.Validated
        Ack = ValidationStatus.Override
    End Enum

    ''' <summary>
    ''' GetSearchCookieName maps each member to one cookie name; any value outside 0 to 4 yields an
    ''' empty name, and then no cookie is read or written.
    ''' </summary>
    Private Enum SearchType
        ShipToAddress = 0
        Account1 = 1
        Account2 = 2
        Account3 = 3
        AddressBook = 4
    End Enum

    ''' <summary>
    ''' Members have no explicit values, so NoCriteria is 0; DisplaySearchMessage handles Other and
    ''' any unlisted value the same way, showing the caller's message in red.
    ''' </summary>
    Private Enum SearchResults
        NoCriteria
        None
        One
        Multiple
        Other
    End Enum

#Region "Initial Page Load"
    ''' <summary>
    ''' Reads the configuration once and hides each part by adding display:none to its style rather
    ''' than setting Visible, so hidden controls still render and client script can still reach
    ''' them. Any exception is logged and skips every setting after it, so those sections keep their
    ''' markup defaults.
    ''' </summary>
    Private Sub ApplyConfigSettings()
        Dim appConfig As CConfig = Nothing

        Try
            log.Debug("Attempting to apply RTS Page user config settings")

            'load the application configuration
            appConfig = New CConfig(MGlobal._configFilePath)

            'create javascript for default ship type radio button list selection
            RegisterShipmentTypeScript(appConfig.DisplayPackageType, appConfig.DisplayCarrierEnvelopeType, appConfig.DisplayBatchOfMailType, appConfig.DefaultShipmentType)

            'set default values for weight selection
            Me.txtLbs.Text = appConfig.DefaultWeightLbs.ToString
            Me.txtOzs.Text = appConfig.DefaultWeightOzs.ToString

            'apply the Shipment Weight section (display/hide optional section)
            If Not appConfig.DisplayWeight Then
                Me.pnlShipmentWeight.Style.Add("display", "none")
                ' The hidden field holds the same state as the panel style: "none" when the weight
                ' section is hidden, empty when it is shown.
                Me.hdnWtSection.Value = "none"
            Else
                Me.hdnWtSection.Value = String.Empty
            End If

            'apply the ship to address section (display/hide required section, display/hide required ship to label)
            If Not appConfig.DisplayShipToAddressSection Then
                Me.pnlShipToSection.Style.Add("display", "none")
            Else
                ' The section is shown but the address is optional, so only the required marker is
                ' hidden.
                If Not appConfig.ShipToAddressRequired Then
                    Me.lblShipToRequired.Style.Add("display", "none")
                End If
            End If

            'verify that the ship to address section is visible before displaying the carrier details section; otherwise rates cannot be calculated
            If Not appConfig.DisplayRates Or Not appConfig.DisplayShipToAddressSection Then
                ' Rates need a ship-to address, so turning off either setting hides the carrier
                ' details, the rates area and the calculate button together; for example,
                ' DisplayRates True with DisplayShipToAddressSection False still hides all three.
                Me.pnlCarDetailsContainer.Style.Add("display", "none")
                Me.divCarrierRates.Style.Add("display", "none")
                Me.divCalRate.Style.Add("display", "none") 'hide the calculate rate button since the ship to address is not visible
            End If

            'apply the Carrier section
            If Not appConfig.DisplayCarrierDropDownList And Not appConfig.DisplayCarrierBestWay Then
                ' Both carrier choices are off, so the hidden field records "none" and the carrier
                ' and shipment info areas are hidden.
                Me.hdnCarSection.Value = "none"
                Me.ShowCarrierSection(False)
                Me.pnlShipmentInfo.Style.Add("display", "none")
            Else
                Me.hdnCarSection.Value = String.Empty
                Me.ShowCarrierSection(True)

                'carrier dropdown list
                If Not appConfig.DisplayCarrierDropDownList Then
                    Me.pnlCarrierLabels.Style.Add("display", "none")
                    ' The cells are addressed by fixed position in the first row of tblCarrier, so
                    ' reordering that table's markup would hide the wrong cells.
                    Me.tblCarrier.Rows(0).Cells(1).Style.Add("display", "none") 'carrier drop down list header
                    Me.tblCarrier.Rows(0).Cells(2).Style.Add("display", "none") 'carrier drop down list
                Else
                    'best way checkbox & dropdown list
                    If Not appConfig.DisplayCarrierBestWay Or Not appConfig.DisplayShipToAddressSection Then
                        ' With the drop-down shown, the best-way controls in cells 2 and 3 are
                        ' hidden when best-way is off or when no ship-to address is shown to rate
                        ' against.
                        Me.tblCarrier.Rows(0).Cells(2).Style.Add("display", "none") 'blank cell
                        Me.tblCarrier.Rows(0).Cells(3).Style.Add("display", "none") 'best way and best way carriers dropdown list 
                    End If
                End If

                If Not appConfig.CarrierRequired Then
                    Me.lblCarrierRequired.Style.Add("display", "none")
                End If
            End If

            'apply the Account sections (display/hide required section, rename account display names)
            If Not appConfig.DisplayAccount1Section And Not appConfig.DisplayAccount2Section And Not appConfig.DisplayAccount3Section Then
                Me.pnlAccountSection.Style.Add("display", "none")
            Else
                'account 1
                If Not appConfig.DisplayAccount1Section Then
                    Me.pnlAcct1Section.Style.Add("display", "none")
                Else
                    ' An empty rename keeps the markup's label text; otherwise the same name feeds
                    ' the label, the clear link and its tooltip, so "Cost Center" gives the link
                    ' text "Clear Cost Center".
                    If appConfig.RenameAccount1 <> String.Empty Then
                        Me.lblAccount1.InnerText = appConfig.RenameAccount1
                        Me.lblClearAccount1.InnerText = "Clear " & appConfig.RenameAccount1
                        Me.lblClearAccount1.Attributes.Add("title", "Clear " & appConfig.RenameAccount1)
                    End If

                    If Not appConfig.Account1Required Then
                        Me.lblAcct1Required.Style.Add("display", "none")
                    End If
                End If

                'account 2
                If Not appConfig.DisplayAccount2Section Then
                    Me.pnlAcct2Section.Style.Add("display", "none")
                Else
                    If appConfig.RenameAccount2 <> String.Empty Then
                        Me.lblAccount2.InnerText = appConfig.RenameAccount2
                        Me.lblClearAccount2.InnerText = "Clear " & appConfig.RenameAccount2
                        Me.lblClearAccount2.Attributes.Add("title", "Clear " & appConfig.RenameAccount2)
                    End If

                    If Not appConfig.Account2Required Then
                        Me.lblAcct2Required.Style.Add("display", "none")
                    End If
                End If

                'account 3
                If Not appConfig.DisplayAccount3Section Then
                    Me.pnlAcct3Section.Style.Add("display", "none")
                Else
                    If appConfig.RenameAccount3 <> String.Empty Then
                        Me.lblAccount3.InnerText = appConfig.RenameAccount3
                        Me.lblClearAccount3.InnerText = "Clear " & appConfig.RenameAccount3
                        Me.lblClearAccount3.Attributes.Add("title", "Clear " & appConfig.RenameAccount3)
                    End If

                    If Not appConfig.Account3Required Then
                        Me.lblAcct3Required.Style.Add("display", "none")
                    End If
                End If
            End If

            'apply the Shipping Notes section
            If Not appConfig.DisplayShippingNotesSection Then
                Me.pnlShippingNotesSection.Style.Add("display", "none")
            Else
                If appConfig.RenameNotes <> String.Empty Then
                    Me.lblNotes.InnerText = appConfig.RenameNotes
                    Me.lblClearNotes.InnerText = "Clear " & appConfig.RenameNotes
                    Me.lblClearNotes.Attributes.Add("title", "Clear " & appConfig.RenameNotes)
                End If
            End If

            'initialize address book
            If appConfig.EnableEditAddressBook Then
                ' The flag is kept in session so later requests can check whether address-book
                ' editing is allowed without rereading the configuration.
                Session.Item("EditAddress") = True
            Else
                Session.Item("EditAddress") = False
                Me.tabAddressBook.Enabled = False 'disable tab and prevent tab click from occuring
            End If

            'apply the Attention Dropdown/textbox
            If Not appConfig.DisplayAttention Then
                Me.pnlNewShipToAttn.Style.Add("display", "none")
                Me.pnlAddBookAttn.Style.Add("display", "none") 'hide the attention for the address book record
            End If

            'apply the Global Email Notification textbox
            If Not appConfig.DisplayAdditionalEmails Then
                Me.pnlNewShipToGlobalEmail.Style.Add("display", "none")
                Me.pnlAddBookAdditionalEmails.Style.Add("display", "none") 'hide the global email address for the address book record
            End If

            'send email and email on demand checkbox
            If Not appConfig.SendEmail Or (appConfig.SendEmail And Not appConfig.EmailOnDemandOption) Then
                ' The condition reduces to SendEmail off or EmailOnDemandOption off; in either
                ' case the checkbox is unchecked before its panel is hidden, so a hidden box is
                ' never left checked.
                Me.chkEmailOnDemand.Checked = False
                Me.pnlEmailOnDemand.Style.Add("display", "none")
            End If

            'apply the Link controls
            LoadUserDefinedLink(Me.hplLink1, appConfig.Link1Display, appConfig.Link1URL, appConfig.Link1Text, appConfig.Link1ToolTip)
            LoadUserDefinedLink(Me.hplLink2, appConfig.Link2Display, appConfig.Link2URL, appConfig.Link2Text, appConfig.Link2ToolTip)
            LoadUserDefinedLink(Me.hplLink3, appConfig.Link3Display, appConfig.Link3URL, appConfig.Link3Text, appConfig.Link3ToolTip)
            LoadUserDefinedLink(Me.hplLink4, appConfig.Link4Display, appConfig.Link4URL, appConfig.Link4Text, appConfig.Link4ToolTip)
            ' The links caption shows only when LoadUserDefinedLink made at least one of the four
            ' links visible.
            If Me.hplLink1.Visible Or Me.hplLink2.Visible Or Me.hplLink3.Visible Or Me.hplLink4.Visible Then
                Me.lblLinks.Visible = True
            Else
                Me.lblLinks.Visible = False
            End If

            log.Debug("RTS Page user config settings applied")
        Catch ex As Exception
            log.Error("RTS.ApplyConfigSettings", ex)
        Finally
            'release resources
            If Not appConfig Is Nothing Then
                ' Setting the local to Nothing only drops the reference; the CConfig object is not
                ' disposed here.
                appConfig = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds one startup script that finds the three radio inputs by the list's ClientID plus the
    ''' suffixes _0, _1 and _2, unchecks all of them, hides the disabled ones, checks one default
    ''' and then calls the client function CheckShipmentType. The suffixes assume the items are in
    ''' the order package, envelope, batch of mail. Registration uses the key "ShipmentType", so a
    ''' second registration with that key in the same request is ignored.
    ''' </summary>
    Private Sub RegisterShipmentTypeScript(ByVal displayPackage As Boolean, ByVal displayCarEnvelope As Boolean, ByVal displayBatchOfMail As Boolean, ByVal defaultShipmentType As String)
        Dim shipTypeJs As StringBuilder = Nothing

        Try
            log.Debug("Creating startup Javascript for default shipment type")
            shipTypeJs = New StringBuilder

            ' Both lines fetch the same element: ctrlId builds the radio ids below, and ctrl is
            ' used to blank the captions next to hidden buttons.
            shipTypeJs.AppendLine("var ctrlId = document.getElementById('" & Me.rblShipType.ClientID & "').id;")
            shipTypeJs.AppendLine("var ctrl = document.getElementById('" & Me.rblShipType.ClientID & "');")
            ' These names are assigned without var, so in non-strict script they become page-level
            ' variables that other client script can read.
            shipTypeJs.AppendLine("shipTypePkgClientID = ctrlId + '_0';") 'first radio button in the control list is package '_0'
            shipTypeJs.AppendLine("shipTypeLtrClientID = ctrlId + '_1';") 'second radio button in the control list is carrier envelope '_1'
            shipTypeJs.AppendLine("shipTypeMailClientID = ctrlId + '_2';") 'third radio button in the control list is batch of mail '_2'
            ' All three are cleared first so that only the button chosen below ends up checked,
            ' whatever state the browser restored.
            shipTypeJs.AppendLine("document.getElementById(shipTypePkgClientID).checked = false;")
            shipTypeJs.AppendLine("document.getElementById(shipTypeLtrClientID).checked = false;")
            shipTypeJs.AppendLine("document.getElementById(shipTypeMailClientID).checked = false;")

            'hide entire panel if all three radio selections are disabled - display message
            If Not displayPackage And Not displayCarEnvelope And Not displayBatchOfMail Then
                Me.pnlShipmentType.Style.Add("display", "none")
            End If

            ' Starts at the full count of three and loses one for each hidden button.
            Dim btnCount As Integer = 3
            If Not displayPackage Then 'hide first radio button selection - package
                shipTypeJs.AppendLine("document.getElementById(shipTypePkgClientID).style.display = 'none';")
                ' Blanks the second child node of the cell that holds the hidden button, expected
                ' to be its caption; this depends on the list rendering as a table with one cell
                ' per item.
                shipTypeJs.AppendLine("ctrl.cells[0].childNodes[1].innerText = '';")
                btnCount -= 1
            End If
            If Not displayCarEnvelope Then 'hide second radio button selection - carrier envelope
                shipTypeJs.AppendLine("document.getElementById(shipTypeLtrClientID).style.display = 'none';")
                shipTypeJs.AppendLine("ctrl.cells[1].childNodes[1].innerText = '';")
                btnCount -= 1
            End If
            If Not displayBatchOfMail Then 'hide third radio button selection - batch of mail
                shipTypeJs.AppendLine("document.getElementById(shipTypeMailClientID).style.display = 'none';")
                shipTypeJs.AppendLine("ctrl.cells[2].childNodes[1].innerText = '';")
                btnCount -= 1
            End If
            ' Any hidden button narrows the list to 215 pixels; for example, hiding only the
            ' envelope gives btnCount 2, so the width is set, while showing all three keeps the
            ' markup width.
            If btnCount < 3 Then 'at least one but not all three radio selections are visible
                Me.rblShipType.Width = 215
            End If

            'set the default shipment type
            Select Case defaultShipmentType.ToUpper
                ' Example: default "PACKAGE" with package hidden and envelope shown checks the
                ' envelope button; with both hidden the batch-of-mail button is checked.
                Case "PACKAGE" 'check the package radio selection if visible; otherwise default to next visible shipment type
                    If displayPackage Then
                        shipTypeJs.AppendLine("document.getElementById(shipTypePkgClientID).checked = true;")
                    ElseIf displayCarEnvelope Then
                        shipTypeJs.AppendLine("document.getElementById(shipTypeLtrClientID).checked = true;")
                    Else
                        shipTypeJs.AppendLine("document.getElementById(shipTypeMailClientID).checked = true;")
                    End If
                Case "CARRIERENVELOPE" 'check the carrier envelope radio selection if visible; otherwise default to next visible shipment type
                    If displayCarEnvelope Then
                        shipTypeJs.AppendLine("document.getElementById(shipTypeLtrClientID).checked = true;")
                    ElseIf displayPackage Then
                        shipTypeJs.AppendLine("document.getElementById(shipTypePkgClientID).checked = true;")
                    Else
                        shipTypeJs.AppendLine("document.getElementById(shipTypeMailClientID).checked = true;")
                    End If
                Case "BATCHOFMAIL" 'check the batch of mail radio selection if visible; otherwise default to next visible shipment type
                    If displayBatchOfMail Then
                        shipTypeJs.AppendLine("document.getElementById(shipTypeMailClientID).checked = true;")
                    ElseIf displayPackage Then
                        shipTypeJs.AppendLine("document.getElementById(shipTypePkgClientID).checked = true;")
                    Else
                        shipTypeJs.AppendLine("document.getElementById(shipTypeLtrClientID).checked = true;")
                    End If
                ' Matching uses ToUpper, so "package" also matches; any other text falls back in
                ' the order package, envelope, batch of mail.
                Case Else 'invalid default value chosen
                    If displayPackage Then
                        shipTypeJs.AppendLine("document.getElementById(shipTypePkgClientID).checked = true;")
                    ElseIf displayCarEnvelope Then
                        shipTypeJs.AppendLine("document.getElementById(shipTypeLtrClientID).checked = true;")
                    Else
                        shipTypeJs.AppendLine("document.getElementById(shipTypeMailClientID).checked = true;")
                    End If
            End Select

            ' Runs after the default is checked so the client routine sees the final selection.
            shipTypeJs.AppendLine("CheckShipmentType();")
            ' A Nothing defaultShipmentType throws at ToUpper, and the catch logs it, so in that
            ' case no script is registered.
            ClientScript.RegisterStartupScript(Me.GetType, "ShipmentType", shipTypeJs.ToString, True)
        Catch ex As Exception
            log.Error("RTS.RegisterShipmentTypeScript", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Leaves the list holding a single placeholder whose value "-1" stands for no attention
    ''' chosen, so later items are added after it.
    ''' </summary>
    Private Sub InitializeAttnDropDown(ByRef ddl As DropDownList)
        Try
            log.Debug("Initializing Attention DropDownList")

            ddl.Items.Clear()

            'attention defaulty value
            Dim item As New ListItem
            item.Text = "No Attention Selected"
            item.Value = "-1"
            ddl.Items.Add(item)
        Catch ex As Exception
            log.Error("RTS.InitializeAttnDropDown", ex)
        End Try
    End Sub
#End Region

#Region "Generic Display and Control Operations"
    ''' <summary>
    ''' Maps a search outcome to fixed text, red for missing criteria, no records or other messages
    ''' and black when results are found; msg is used, trimmed, only for Other and unlisted values,
    ''' so Other with " Timeout " shows "Timeout". Exceptions are swallowed without logging.
    ''' </summary>
    Private Sub DisplaySearchMessage(ByRef msgLabel As Label, ByVal results As SearchResults, Optional ByVal msg As String = "")
        Try
            Select Case results
                Case SearchResults.NoCriteria
                    With msgLabel
                        .Text = "Please enter a search criteria"
                        .ForeColor = Color.Red
                    End With
                Case SearchResults.None
                    With msgLabel
                        .Text = "No records found"
                        .ForeColor = Color.Red
                    End With
                Case SearchResults.One
                    With msgLabel
                        .Text = "One record found"
                        .ForeColor = Color.Black
                    End With
                Case SearchResults.Multiple
                    With msgLabel
                        .Text = "Search results listed below"
                        .ForeColor = Color.Black
                    End With
                Case Else
                    With msgLabel
                        .Text = msg.Trim
                        .ForeColor = Color.Red
                    End With
            End Select
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' A visible link gets the given URL and tooltip, while empty text keeps the markup's link
    ''' text; a hidden link only has Visible changed. Exceptions are swallowed without logging.
    ''' </summary>
    Private Sub LoadUserDefinedLink(ByRef link As HyperLink, ByVal display As Boolean, ByVal url As String, ByVal text As String, ByVal toolTip As String)
        Try
            If display Then
                link.Visible = True
                link.NavigateUrl = url
                If text <> String.Empty Then
                    link.Text = text
                End If
                link.ToolTip = toolTip
            Else
                link.Visible = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Shows the shared application version string on the page and writes it to the debug log.
    ''' </summary>
    Private Sub SetVersion()
        Try
            Me.lblVersion.Text = MGlobal._appVersion
            log.Debug("G2 WebView " & MGlobal._appVersion)
        Catch ex As Exception
            log.Error("RTS.SetVersion", ex)
        End Try
    End Sub

    Private Sub SetCopyright()
        Try
            Me.lblRTSCopyright.Text = "Copyright © 2009-2012 Selveto USA. All Rights Reserved. | Best viewed at a minimum 1024 x 768 resolution using Microsoft Internet Explorer 6.0+."
        Catch ex As Exception
            log.Error("RTS.SetCopyright", ex)
        End Try
    End Sub

    Private Sub ShowConfigureLink()
        Try
            ' The Configure link appears only when the session's User item equals "ADMIN"; a
            ' missing User item compares unequal, so the link stays hidden.
            If Session.Item("User") = "ADMIN" Then
                log.Debug("User [ADMIN] - display Configure link")
                Me.hplRTSConfig.Visible = True
            Else
                log.Debug("User [" & Session.Item("User") & "] - do not display Configure link")
                Me.hplRTSConfig.Visible = False
            End If
        Catch ex As Exception
            log.Error("RTS.ShowConfigureLink", ex)
            ' On any error the link is hidden, so a failed check never shows it.
            Me.hplRTSConfig.Visible = False
        End Try
    End Sub

    ''' <summary>
    ''' Creates or overwrites a file whose path is a fixed prefix joined to fileName and writes txt
    ''' followed by a line break. It has no Try block, so I/O errors reach the caller.
    ''' </summary>
    Private Sub WriteTextFile(ByVal fileName As String, ByVal txt As String)
        Dim objWriter As New System.IO.StreamWriter("C:\LANLADEX_" & fileName)
        objWriter.WriteLine(txt)
        objWriter.Flush()  'make sure the writer wrote everthing to the file
        objWriter.Close()  'close the connection to the buffer
        objWriter.Dispose()  'dispose the buffer's memory container
        objWriter = Nothing
    End Sub

    ''' <summary>
    ''' Order matters: the grids are unbound, the forms authentication ticket is removed, and the
    ''' session is emptied and abandoned before the redirect. Passing False to Redirect lets the
    ''' request finish instead of raising ThreadAbortException.
    ''' </summary>
    Private Sub Logout()
        Try
            log.Debug("User clicked Logout")

            'clear the datasource of all the GridViews for security purposes
            ClearSearchGridsDataSource()

            FormsAuthentication.SignOut()
            ' Clear empties the session items at once, while Abandon ends the session only after
            ' the current request completes.
            Session.Clear()
            Session.Abandon()

            'redirect
            Response.Redirect("Logout.aspx", False)

        Catch ex As Exception
            log.Error("RTS.Logout", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Emptying DataSourceID detaches all five result grids from their data source controls, so
    ''' they no longer bind automatically.
    ''' </summary>
    Private Sub ClearSearchGridsDataSource()
        Try
            log.Debug("Clearing all GridViews' datasource upon Logout")

            'remove the datasource from the Gridview for security measure
            Me.grdAddressSearchResults.DataSourceID = String.Empty
            Me.grdAcct1SearchResults.DataSourceID = String.Empty
            Me.grdAcct2SearchResults.DataSourceID = String.Empty
            Me.grdAcct3SearchResults.DataSourceID = String.Empty
            Me.grdAddBookSearchResults.DataSourceID = String.Empty
        Catch ex As Exception
            log.Error("RTS.ClearSearchGridsDataSource", ex)
        End Try
    End Sub

    ''' <summary>
    ''' FindByText returns Nothing when no item matches, and IndexOf(Nothing) gives -1, which clears
    ''' the selection instead of throwing.
    ''' </summary>
    Private Sub SetDropDownListSelectedItemByText(ByRef ddl As DropDownList, ByVal text As String)
        Try
            ddl.SelectedIndex = ddl.Items.IndexOf(ddl.Items.FindByText(text))
        Catch ex As Exception
            log.Error("RTS.SetDropDownListSelectedItemByText", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The same lookup by Value; on the attention list, passing "-1" selects the placeholder added
    ''' by InitializeAttnDropDown.
    ''' </summary>
    Private Sub SetDropDownListSelectedItemByValue(ByRef ddl As DropDownList, ByVal value As String)
        Try
            ddl.SelectedIndex = ddl.Items.IndexOf(ddl.Items.FindByValue(value))
        Catch ex As Exception
            log.Error("RTS.SetDropDownListSelectedItemByValue", ex)
        End Try
    End Sub
#End Region

#Region "HTML GridView Cleaner"
    ''' <summary>
    ''' Copies a CAddressBook record into the ship-to text boxes, then calls ProcessAddressLoad and
    ''' refreshes the address update panel. When not called from the address book, it also looks up
    ''' the ship-to number with FindAddress and refreshes the address-book panel only when that
    ''' returns True.
    ''' </summary>
    Private Sub ProcessAddressRowSelection(ByRef addBook As CAddressBook, Optional ByVal fromAddBook As Boolean = False)
        Try
            log.Debug("Loading selected RTS Address record from Add Book")

            With addBook
                SetShipToResComLabel(.ShipTo_ResidentialFlag)

                txtShipToNumber.Text = .ShipTo_Number
                txtShipToName.Text = .ShipTo_Name
                txtShipToAdd1.Text = .ShipTo_Address1
                txtShipToAdd2.Text = .ShipTo_Address2
                txtShipToAdd3.Text = .ShipTo_Address3
                txtShipToCity.Text = .ShipTo_City
                txtShipToState.Text = .ShipTo_State
                txtShipToZipCode.Text = .ShipTo_ZipCode
                txtShipToCountry.Text = .ShipTo_Country

                LoadRTSPageAttention(addBook) 'add attention to dropdown list if one is present

            End With

            ' Runs after every ship-to field is filled, so the call sees the complete address.
            ProcessAddressLoad() 'populate rest of page with selected address's info

            upnlAddress.Update()

            If Not fromAddBook Then
                If FindAddress(Me.txtShipToNumber.Text, True) Then 'record found
                    upnlAddBook.Update()
                End If
            End If

            log.Debug("Successfully loaded RTS Address record from Add Book")
        Catch ex As Exception
            log.Error("RTS.ProcessAddressRowSelection", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Decodes only the four entities below and keeps their order; for example,
    ''' "R&amp;amp;D&amp;nbsp;" becomes "R&amp;D". A Nothing input throws inside the Try, is logged,
    ''' and Nothing is returned.
    ''' </summary>
    Private Function CleanGridViewText(ByVal text As String) As String
        Dim cleanText As String

        Try
            cleanText = text
            ' GridView renders empty cells as &nbsp;, so this turns them into empty strings.
            cleanText = cleanText.Replace("&nbsp;", String.Empty)

            cleanText = cleanText.Replace("&amp;", "&")
            cleanText = cleanText.Replace("&lt;", "<")
            cleanText = cleanText.Replace("&gt;", ">")

            Return cleanText
        Catch ex As Exception
            log.Error("RTS.CleanGridViewText", ex)
            Return text
        End Try
    End Function
#End Region

#Region "Cookie Setting and Getting Functions"
    ''' <summary>
    ''' Saves the selected indexes, not the values, of the two lists in a cookie named for the
    ''' search type with the subkeys searchBy and matchBy. An empty selection stores -1, and
    ''' reordering list items changes what a stored cookie restores.
    ''' </summary>
    Private Sub SetSearchCookieValue(ByVal search As SearchType, ByRef searchByDDL As DropDownList, ByRef matchByDDL As DropDownList)
        Dim cookieName As String
        Dim searchBy As Integer
        Dim matchBy As Integer

        Try
            searchBy = searchByDDL.SelectedIndex
            matchBy = matchByDDL.SelectedIndex
            cookieName = GetSearchCookieName(search)

            If cookieName = String.Empty Then
                Exit Sub
            End If

            ' The Response.Cookies indexer creates the cookie on first access, so no separate Add
            ' is needed; it expires two years from now.
            Response.Cookies(cookieName).Expires = Date.Now.AddYears(2)
            Response.Cookies(cookieName).Item("searchBy") = searchBy.ToString
            Response.Cookies(cookieName).Item("matchBy") = matchBy.ToString
        Catch ex As Exception
            log.Error("RTS.SetSearchCookieValue", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Restores both indexes only if the cookie came with the request. A missing subkey converts to
    ''' 0 and selects the first item. An index past the end of a list makes the setter throw, which
    ''' is logged, and if searchBy fails then matchBy is not restored.
    ''' </summary>
    Private Sub GetSearchCookieValue(ByVal search As SearchType, ByRef searchByDDL As DropDownList, ByRef matchByDDL As DropDownList)
        Dim cookieName As String

        Try
            cookieName = GetSearchCookieName(search)

            If cookieName = String.Empty Then
                Exit Sub
            End If

            If Not Request.Cookies(cookieName) Is Nothing Then
                searchByDDL.SelectedIndex = Convert.ToInt32(Request.Cookies(cookieName).Item("searchBy"))
                matchByDDL.SelectedIndex = Convert.ToInt32(Request.Cookies(cookieName).Item("matchBy"))
            End If
        Catch ex As Exception
            log.Error("RTS.GetSearchCookieValue", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Each search panel gets its own cookie so their choices are stored apart; the empty name for
    ''' an unknown type tells both callers to do nothing.
    ''' </summary>
    Private Function GetSearchCookieName(ByVal search As SearchType) As String
        Dim cookieName As String = String.Empty

        Try
            Select Case search
                Case SearchType.ShipToAddress
                    cookieName = "shipTo"
                Case SearchType.Account1
                    cookieName = "acct1"
                Case SearchType.Account2
                    cookieName = "acct2"
                Case SearchType.Account3
                    cookieName = "acct3"
                Case SearchType.AddressBook
                    cookieName = "addBook"
            End Select

            Return cookieName
        Catch ex As Exception
            log.Error("RTS.GetSearchCookieName", ex)
            Return String.Empty
        End Try
    End Function
#End Region

#Region "Persist Panel State On Postback"
    ''' <summary>
    ''' Copies each hidden field's value into its panel's display style, so the display state the
    ''' hidden fields carry back on postback is applied again on the server; an empty value clears
    ''' the inline display.
    ''' </summary>
    Private Sub PersistPanelStateOnPostback()
        Try
            Me.pnlAddressSearchResults.Style("display") = Me.hdnPnlAddressSearchResultsState.Value
            Me.pnlShipTo.Style("display") = Me.hdnPnlShipToState.Value
            Me.pnlCarrierSection.Style("display") = Me.hdnPnlCarrierSectionState.Value
            Me.pnlSs.Style("display") = Me.hdnPnlSsState.Value
        Catch ex As Exception
            log.Error("RTS.PersistPanelStateOnPostback", ex)
        End Try
    End Sub
#End Region

#Region "Persist Control State on Postback"                 'application flow control here
    Protected Delegate Sub AsyncTaskDelegate()
    ''' <summary>
    ''' Colours the validation status label, runs the address branch only when one of three ship-to
    ''' buttons raised the postback, and then calls CheckClearCarrierSection on every postback.
    ''' </summary>
    Private Sub PersistControlStateOnPostback()
        Try
            'new ship to fields
            If Me.hdnNewShipToAddValidation.Value = Convert.ToInt32(ValidationStatus.Validated).ToString Then 'ship to address is validated
                Me.txtLblNewShipToAVStatus.ForeColor = Color.Green
            ElseIf Me.hdnNewShipToAddValidation.Value = Convert.ToInt32(ValidationStatus.Override).ToString Then 'ship to address is overridden
                Me.txtLblNewShipToAVStatus.ForeColor = Color.Red
            Else
                Me.txtLblNewShipToAVStatus.ForeColor = Color.Black
            End If

            ' Reads the request value named by postEventSourceID and compares it with each
            ' button's UniqueID to find which button caused the postback.
            Dim eventSrc As String = Request(postEventSourceID)
            If eventSrc = btnValidateShipToNum.UniqueID OrElse _
               eventSrc = btnNewShipToCityStateLookup.UniqueID OrElse _
               eventSrc = btnNewShipToValidation.UniqueID Then
                ' Nothing more happens in this branch unless CheckForNewAddressOnTheFly returns
                ' True.
                If CheckForNewAddressOnTheFly() Then
                    ' A non-empty hdnClearAddNew works as a one-time flag: the messages are
                    ' cleared and the flag is reset, so the next qualifying postback runs the
                    ' validation check instead.
                    If hdnClearAddNew.Value <> String.Empty Then
                        ClearAddNewShipToMessages()
                        Me.hdnClearAddNew.Value = String.Empty
                    Else
                        CheckForAddressOnTheFlyValidation()
                    End If
                End If
            End If

            'carrier search fields
            CheckClearCarrierSection()
        Catch ex As Exception
            log.Error("RTS.PersistControlStateOnPostback", ex)
        End Try
    End Sub


#End Region

End Class
