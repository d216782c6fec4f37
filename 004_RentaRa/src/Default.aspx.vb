' Declares the server-side fields through which the page's code reaches its controls: a tab
' container with three tab panels, several update panels, search grids with their data sources,
' two modal popups and a footer. Each Protected WithEvents field is filled in by the ASP.NET page
' build with the control whose ID matches the field name. Server code can then read and set that
' control's state and attach handlers to it with Handles clauses. ScriptManager1 has to be present
' for the UpdatePanels and AjaxControlToolkit extenders declared here to work. HiddenField values
' carry state between browser script and the server, because they are posted back with every
' request.
Imports log4net
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Drawing
Imports System.Web.Services
Imports AlvoTor
Imports AlvoTor.LANLADEXSharedModels
Imports System.Web.Script.Serialization
Imports AjaxControlToolkit
Imports System.Web.UI.WebControls.WebControl
Imports System.Web
Imports EllaNex

Partial Public Class _Default
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' A field is matched to a markup control by ID when the page builds its control tree. A field
    ''' with no matching control stays Nothing. A field whose declared type differs from the
    ''' control's type stops the page from compiling. Rename or retype any field here only together
    ''' with the control it mirrors.
    ''' </summary>
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
    ''' <summary>
    ''' A page allows only one ScriptManager. UpdatePanels and AjaxControlToolkit extenders look for
    ''' it when they initialise, so removing it makes them throw instead of rendering.
    ''' </summary>
    Protected WithEvents ScriptManager1 As System.Web.UI.ScriptManager
    ''' <summary>
    ''' A HiddenField's Value is a string that client script can rewrite before each postback.
    ''' Server code sees only what the browser last stored, so it must parse and range-check any
    ''' number read from it.
    ''' </summary>
    Protected WithEvents hdnWidth As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnHeight As System.Web.UI.WebControls.HiddenField
    Protected WithEvents lblWelcome As System.Web.UI.WebControls.Label
    Protected WithEvents btnLogout As System.Web.UI.WebControls.Button
    Protected WithEvents lblLoginTime As System.Web.UI.WebControls.Label
    Protected WithEvents lblShipper As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' TabContainer1 holds the TabPanels tabRTS, tabAddressBook and tabInquiry. Which tab is active
    ''' is kept by the container's own client state, so the selection survives postbacks without
    ''' server code restoring it.
    ''' </summary>
    Protected WithEvents TabContainer1 As AjaxControlToolkit.TabContainer
    Protected WithEvents tabRTS As AjaxControlToolkit.TabPanel
    Protected WithEvents hdnWtSection As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnCarSection As System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' A CalendarExtender adds a popup date picker to the TextBox named in its TargetControlID. It
    ''' works only in the browser, and the server still receives plain text that must be parsed as a
    ''' date.
    ''' </summary>
    Protected WithEvents CalendarExtender1 As AjaxControlToolkit.CalendarExtender
    Protected WithEvents pnlShipmentInfo As System.Web.UI.WebControls.Panel
    Protected WithEvents pnlShipmentType As System.Web.UI.WebControls.Panel
    Protected WithEvents pnlShipmentWeight As System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' Controls inside an UpdatePanel are re-rendered on an asynchronous postback. A control
    ''' outside every refreshed panel keeps its old look in the browser, even if server code changes
    ''' it during that postback.
    ''' </summary>
    Protected WithEvents upnlAddress As System.Web.UI.UpdatePanel
    Protected WithEvents hdnIntl As System.Web.UI.WebControls.HiddenField
    Protected WithEvents pnlShipToSection As System.Web.UI.WebControls.Panel
    Protected WithEvents lblShipToRequired As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' A CollapsiblePanelExtender expands and collapses its target panel in the browser without a
    ''' postback. Its collapsed state reaches the server only with the next postback.
    ''' </summary>
    Protected WithEvents CollapsiblePanelExtender4 As AjaxControlToolkit.CollapsiblePanelExtender
    Protected WithEvents pnlAddressHeader As System.Web.UI.WebControls.Panel
    Protected WithEvents lblAddressSearch As System.Web.UI.WebControls.Label
    Protected WithEvents imgAddressSearch As System.Web.UI.WebControls.Image
    Protected WithEvents lblEditShipToDivider As System.Web.UI.WebControls.Label
    Protected WithEvents btnEditShipTo As System.Web.UI.WebControls.Button
    Protected WithEvents hdnClearAddNew As System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Unlike the HiddenField controls around it, this is an HtmlInputHidden. Its change event is
    ''' ServerChange rather than ValueChanged, and its content is read and written through Value.
    ''' </summary>
    Protected WithEvents hdnAddress As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents pnlAddressSearch As System.Web.UI.WebControls.Panel
    Protected WithEvents Label4 As System.Web.UI.WebControls.Label
    Protected WithEvents txtFindAddress As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnAddressSearch As System.Web.UI.WebControls.Button
    Protected WithEvents ddlAddressSearchBy As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddlAddressMatchBy As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblAddressSearchMsg As System.Web.UI.WebControls.Label
    Protected WithEvents pnlAddressSearchResults As System.Web.UI.WebControls.Panel
    Protected WithEvents hdnPnlAddressSearchResultsState As System.Web.UI.WebControls.HiddenField
    Protected WithEvents grdAddressSearchResults As System.Web.UI.WebControls.GridView
    ''' <summary>
    ''' An ObjectDataSource creates its configured business type and calls the select method by
    ''' reflection each time a bound control data-binds. Errors from that call therefore surface
    ''' during binding, not where the data source is declared.
    ''' </summary>
    Protected WithEvents odsAddress As System.Web.UI.WebControls.ObjectDataSource
    Protected WithEvents pnlShipTo As System.Web.UI.WebControls.Panel
    Protected WithEvents hdnPnlShipToState As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnEditAddress As System.Web.UI.WebControls.HiddenField
    Protected WithEvents lblPrivateAddress As System.Web.UI.WebControls.Label
    Protected WithEvents hdnAddressAvailUser As System.Web.UI.WebControls.HiddenField
    Protected WithEvents ddlShipToAttention As System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtShipToNumber As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtShipToName As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtShipToAdd1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtShipToAdd2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtShipToAdd3 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtShipToCity As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtShipToState As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblShipToResCom As System.Web.UI.WebControls.Label
    Protected WithEvents CollapsiblePanelExtender6 As AjaxControlToolkit.CollapsiblePanelExtender
    Protected WithEvents pnlNewShipTo As System.Web.UI.WebControls.Panel
    Protected WithEvents lblNewShipToAddressMsg As System.Web.UI.WebControls.Label
    Protected WithEvents hdnNewShipToFlag As System.Web.UI.WebControls.HiddenField
    Protected WithEvents chkNewShipToPrivate As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtNewShipToNumber As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblNewShipToNumMsg As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' RadioButton controls are mutually exclusive in the browser only when they share a GroupName.
    ''' Server code reading the Checked value of this one and rbUseCEL43 should not assume exactly
    ''' one is set.
    ''' </summary>
    Protected WithEvents rbUseLCD811 As System.Web.UI.WebControls.RadioButton
    Protected WithEvents lblUseLCD811 As System.Web.UI.WebControls.Label
    Protected WithEvents rbUseCEL43 As System.Web.UI.WebControls.RadioButton
    ''' <summary>
    ''' A CheckBox posts a value only when it is ticked, and ASP.NET treats a missing value as
    ''' unchecked. A box disabled on the client therefore reads as False on the server, whatever it
    ''' showed.
    ''' </summary>
    Protected WithEvents chkUseCEL43B As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblUseCEL43 As System.Web.UI.WebControls.Label
    Protected WithEvents btnPrintCertForm As System.Web.UI.WebControls.Button
    Protected WithEvents pnlCarDetailsContainer As System.Web.UI.WebControls.Panel
    Protected WithEvents hdnSatDelivery As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnSatPickup As System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' An HtmlGenericControl has no typed content properties. Its markup is changed through
    ''' InnerHtml or InnerText, Style and Attributes, and setting InnerHtml replaces any child
    ''' controls.
    ''' </summary>
    Protected WithEvents divCarrierRates As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents pnlCalendar As System.Web.UI.WebControls.Panel
    Protected WithEvents imgShipShop As System.Web.UI.WebControls.Image
    Protected WithEvents divCalCarrierInfo As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents imgCalCarrierLogo As System.Web.UI.WebControls.Image
    Protected WithEvents lblCalClassName As System.Web.UI.WebControls.Label
    Protected WithEvents Label12 As System.Web.UI.WebControls.Label
    Protected WithEvents lblCalEstDelivery As System.Web.UI.WebControls.Label
    Protected WithEvents Label14 As System.Web.UI.WebControls.Label
    Protected WithEvents lblCalWeightLimit As System.Web.UI.WebControls.Label
    Protected WithEvents divCalRate As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Label16 As System.Web.UI.WebControls.Label
    Protected WithEvents lblCalBaseRate As System.Web.UI.WebControls.Label
    Protected WithEvents Label18 As System.Web.UI.WebControls.Label
    Protected WithEvents lblCalFuelSurcharge As System.Web.UI.WebControls.Label
    Protected WithEvents Label20 As System.Web.UI.WebControls.Label
    Protected WithEvents lblCalTotalCharge As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' tblCalendar is a server-side HtmlTable. Its cells td1 to td10 each contain a WebControls
    ''' Table, tblDay1 to tblDay10. Days one to nine each declare one row and two cells.
    ''' </summary>
    Protected WithEvents tblCalendar As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents td1 As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tblDay1 As System.Web.UI.WebControls.Table
    Protected WithEvents TableRow1 As System.Web.UI.WebControls.TableRow
    Protected WithEvents TableCell1 As System.Web.UI.WebControls.TableCell
    Protected WithEvents TableCell2 As System.Web.UI.WebControls.TableCell
    Protected WithEvents td2 As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tblDay2 As System.Web.UI.WebControls.Table
    Protected WithEvents TableRow12 As System.Web.UI.WebControls.TableRow
    Protected WithEvents TableCell23 As System.Web.UI.WebControls.TableCell
    Protected WithEvents TableCell24 As System.Web.UI.WebControls.TableCell
    Protected WithEvents td3 As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tblDay3 As System.Web.UI.WebControls.Table
    Protected WithEvents TableRow13 As System.Web.UI.WebControls.TableRow
    Protected WithEvents TableCell25 As System.Web.UI.WebControls.TableCell
    Protected WithEvents TableCell26 As System.Web.UI.WebControls.TableCell
    Protected WithEvents td4 As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tblDay4 As System.Web.UI.WebControls.Table
    Protected WithEvents TableRow14 As System.Web.UI.WebControls.TableRow
    Protected WithEvents TableCell27 As System.Web.UI.WebControls.TableCell
    Protected WithEvents TableCell28 As System.Web.UI.WebControls.TableCell
    Protected WithEvents td5 As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tblDay5 As System.Web.UI.WebControls.Table
    Protected WithEvents TableRow15 As System.Web.UI.WebControls.TableRow
    Protected WithEvents TableCell29 As System.Web.UI.WebControls.TableCell
    Protected WithEvents TableCell30 As System.Web.UI.WebControls.TableCell
    Protected WithEvents td6 As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tblDay6 As System.Web.UI.WebControls.Table
    Protected WithEvents TableRow16 As System.Web.UI.WebControls.TableRow
    Protected WithEvents TableCell31 As System.Web.UI.WebControls.TableCell
    Protected WithEvents TableCell32 As System.Web.UI.WebControls.TableCell
    Protected WithEvents td7 As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tblDay7 As System.Web.UI.WebControls.Table
    Protected WithEvents TableRow17 As System.Web.UI.WebControls.TableRow
    Protected WithEvents TableCell33 As System.Web.UI.WebControls.TableCell
    Protected WithEvents TableCell34 As System.Web.UI.WebControls.TableCell
    Protected WithEvents td8 As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tblDay8 As System.Web.UI.WebControls.Table
    Protected WithEvents TableRow18 As System.Web.UI.WebControls.TableRow
    Protected WithEvents TableCell35 As System.Web.UI.WebControls.TableCell
    Protected WithEvents TableCell36 As System.Web.UI.WebControls.TableCell
    Protected WithEvents td9 As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tblDay9 As System.Web.UI.WebControls.Table
    Protected WithEvents TableRow19 As System.Web.UI.WebControls.TableRow
    Protected WithEvents TableCell37 As System.Web.UI.WebControls.TableCell
    Protected WithEvents TableCell38 As System.Web.UI.WebControls.TableCell
    Protected WithEvents td10 As System.Web.UI.HtmlControls.HtmlTableCell
    ''' <summary>
    ''' Only the table and row are declared for the tenth day.
    ''' </summary>
    Protected WithEvents tblDay10 As System.Web.UI.WebControls.Table
    Protected WithEvents TableRow20 As System.Web.UI.WebControls.TableRow
    Protected WithEvents lblSubmitMessage As System.Web.UI.WebControls.Label
    Protected WithEvents chkResetForm As System.Web.UI.WebControls.CheckBox
    ''' <summary>
    ''' A Button submits the whole form, so every HiddenField and input on the page is posted along
    ''' with it. Handlers see the values from the moment of the click.
    ''' </summary>
    Protected WithEvents btnSubmit As System.Web.UI.WebControls.Button
    Protected WithEvents hdnSubmit As System.Web.UI.WebControls.HiddenField
    Protected WithEvents tabAddressBook As AjaxControlToolkit.TabPanel
    ''' <summary>
    ''' The address-book tab has its own UpdatePanels, so its searches and edits can post back
    ''' without redrawing the shipping tab's panels.
    ''' </summary>
    Protected WithEvents upnlAddBookSearch As System.Web.UI.UpdatePanel
    Protected WithEvents CollapsiblePanelExtender5 As AjaxControlToolkit.CollapsiblePanelExtender
    Protected WithEvents pnlAddBookHeader As System.Web.UI.WebControls.Panel
    Protected WithEvents lblAddBookSearch As System.Web.UI.WebControls.Label
    Protected WithEvents imgAddBookSearch As System.Web.UI.WebControls.Image
    Protected WithEvents pnlAddBookSearch As System.Web.UI.WebControls.Panel
    Protected WithEvents Label6 As System.Web.UI.WebControls.Label
    Protected WithEvents txtFindAddBook As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnAddBookSearch As System.Web.UI.WebControls.Button
    Protected WithEvents ddlAddBookSearchBy As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddlAddBookMatchBy As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblAddBookSearchMsg As System.Web.UI.WebControls.Label
    Protected WithEvents grdAddBookSearchResults As System.Web.UI.WebControls.GridView
    ''' <summary>
    ''' odsAddBook is paired with grdAddBookSearchResults by declaration order only. Which grid
    ''' actually binds to it is set by DataSourceID in markup, or by server code.
    ''' </summary>
    Protected WithEvents odsAddBook As System.Web.UI.WebControls.ObjectDataSource
    Protected WithEvents upnlAddBook As System.Web.UI.UpdatePanel
    Protected WithEvents btnAddNewAddBook As System.Web.UI.WebControls.Button
    Protected WithEvents lblDeleteDivider As System.Web.UI.WebControls.Label
    Protected WithEvents btnDelete As System.Web.UI.WebControls.Button
    Protected WithEvents btnClear As System.Web.UI.WebControls.Button
    Protected WithEvents lblAddBookAddressMsg As System.Web.UI.WebControls.Label
    Protected WithEvents hdnAddBookShipToID As System.Web.UI.WebControls.HiddenField
    Protected WithEvents lblPrivateAddBook As System.Web.UI.WebControls.Label
    Protected WithEvents chkAddBookPubPriv As System.Web.UI.WebControls.CheckBox
    Protected WithEvents ddlAddBookCountries As System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtAddBookNumber As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblAddBookNumMsg As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' This HiddenField sits beside txtAddBookNumber. Its value can differ from the TextBox when
    ''' client script changes one without the other, so code that compares them must read both.
    ''' </summary>
    Protected WithEvents hdnAddBookNumber As System.Web.UI.WebControls.HiddenField
    Protected WithEvents btnValidateAddBookNum As System.Web.UI.WebControls.Button
    Protected WithEvents txtAddBookName As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAddBookAdd1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAddBookAdd2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAddBookAdd3 As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblAddBookZIPFormat As System.Web.UI.WebControls.Label
    Protected WithEvents txtAddBookZipCode As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblAddBookInvalidZip As System.Web.UI.WebControls.Label
    Protected WithEvents btnAddBookCityStateLookup As System.Web.UI.WebControls.Button
    Protected WithEvents txtAddBookCity As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAddBookState As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblAddBookInvalidState As System.Web.UI.WebControls.Label
    Protected WithEvents lblAddBookPhoneReq As System.Web.UI.WebControls.Label
    Protected WithEvents txtAddBookPhone As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblAddBookPhoneFormat As System.Web.UI.WebControls.Label
    Protected WithEvents txtAddBookPhoneExt As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAddBookFax As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblAddBookFaxFormat As System.Web.UI.WebControls.Label
    Protected WithEvents chkAddBookRes As System.Web.UI.WebControls.CheckBox
    Protected WithEvents pnlAV As System.Web.UI.WebControls.Panel
    Protected WithEvents lblAVStatus As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' hdnAddValidation and hdnValidationDate are strings posted back from the browser. A date read
    ''' from hdnValidationDate needs a parse that tolerates text that is not a date.
    ''' </summary>
    Protected WithEvents hdnAddValidation As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnValidationDate As System.Web.UI.WebControls.HiddenField
    Protected WithEvents btnValidate As System.Web.UI.WebControls.Button
    Protected WithEvents pnlAddBookAttn As System.Web.UI.WebControls.Panel
    Protected WithEvents lblAddBookAttnMsg As System.Web.UI.WebControls.Label
    Protected WithEvents ddlAddBookAttn As System.Web.UI.WebControls.DropDownList
    Protected WithEvents btnAddAttn As System.Web.UI.WebControls.Button
    Protected WithEvents Label5 As System.Web.UI.WebControls.Label
    Protected WithEvents btnDelAttn As System.Web.UI.WebControls.Button
    Protected WithEvents btnFake2 As System.Web.UI.WebControls.Button
    ''' <summary>
    ''' hdnAttnIndex holds a list position as text. Code that uses it to pick an item in
    ''' ddlAddBookAttn must parse it and check it against Items.Count first.
    ''' </summary>
    Protected WithEvents hdnAttnIndex As System.Web.UI.WebControls.HiddenField
    Protected WithEvents txtAddBookAttnPhone As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblAddBookAttnPhoneFormat As System.Web.UI.WebControls.Label
    Protected WithEvents txtAddBookAttnPhoneExt As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAddBookAttnFax As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblAddBookAttnFaxFormat As System.Web.UI.WebControls.Label
    Protected WithEvents pnlAddBookNewAttn As System.Web.UI.WebControls.Panel
    Protected WithEvents txtNewAttnName As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtNewAttnPhone As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblNewAttnPhoneFormat As System.Web.UI.WebControls.Label
    Protected WithEvents txtNewAttnPhoneExt As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtNewAttnFax As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblNewAttnFaxFormat As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' HtmlInputButton raises ServerClick, not Click. A handler for this button or btnCancelNewAttn
    ''' must be attached with Handles btnSaveNewAttn.ServerClick, and that event fires only when the
    ''' input is a submit element with runat set to server.
    ''' </summary>
    Protected WithEvents btnSaveNewAttn As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnCancelNewAttn As System.Web.UI.HtmlControls.HtmlInputButton
    ''' <summary>
    ''' A ModalPopupExtender shows and hides its target panel in the browser. Show() or Hide()
    ''' called from server code takes effect only in the response to the postback that called it.
    ''' </summary>
    Protected WithEvents mpeAddBookNewAttn As AjaxControlToolkit.ModalPopupExtender
    ''' <summary>
    ''' chkEnableAttnEmail shares the CheckBox posting rule: when the box is unticked, the server
    ''' reads False, and so does any state in pnlAddBookAttnEmail that depends on it.
    ''' </summary>
    Protected WithEvents chkEnableAttnEmail As System.Web.UI.WebControls.CheckBox
    Protected WithEvents pnlAddBookAttnEmail As System.Web.UI.WebControls.Panel
    Protected WithEvents txtAddBookAttnEmail1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents ddlAddBookAttnEmail1Event As System.Web.UI.WebControls.DropDownList
    Protected WithEvents pnlAddBookAdditionalEmails As System.Web.UI.WebControls.Panel
    Protected WithEvents lblAddBookGlobalEmailMsg As System.Web.UI.WebControls.Label
    Protected WithEvents pnlAddBookGlobalEmail As System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' chkEnableGlobalEmail works like chkEnableAttnEmail. It is unrelated to the per-contact email
    ''' fields above, so each pair of name, address and event controls below must be read on its
    ''' own.
    ''' </summary>
    Protected WithEvents chkEnableGlobalEmail As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtGlobalEmail1Name As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtGlobalEmail1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents ddlGlobalEmail1Event As System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtGlobalEmail2Name As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtGlobalEmail2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents ddlGlobalEmail2Event As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblAddBookMsg As System.Web.UI.WebControls.Label
    Protected WithEvents btnSaveAddBook As System.Web.UI.WebControls.Button
    Protected WithEvents btnCancelAddBook As System.Web.UI.WebControls.Button
    Protected WithEvents tabInquiry As AjaxControlToolkit.TabPanel
    ''' <summary>
    ''' The inquiry tab refreshes through upnlInquiry. Its grid, search fields and detail TextBoxes
    ''' update on asynchronous postbacks without touching the other tabs.
    ''' </summary>
    Protected WithEvents upnlInquiry As System.Web.UI.UpdatePanel
    Protected WithEvents pnlInquirySearch As System.Web.UI.WebControls.Panel
    Protected WithEvents lblFromDate As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' The from and to dates arrive as text through CalendarExtender2 and CalendarExtender3. Any
    ''' range check between them must parse both fields first.
    ''' </summary>
    Protected WithEvents txtInquiryFromDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents CalendarExtender2 As AjaxControlToolkit.CalendarExtender
    Protected WithEvents ddlInquirySearchType As System.Web.UI.WebControls.DropDownList
    Protected WithEvents btnInquiryReset As System.Web.UI.WebControls.Button
    Protected WithEvents lblToDate As System.Web.UI.WebControls.Label
    Protected WithEvents txtInquiryToDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents CalendarExtender3 As AjaxControlToolkit.CalendarExtender
    Protected WithEvents chkInquiryAdminAllTrans As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblInquirySearchMsg As System.Web.UI.WebControls.Label
    Protected WithEvents grdInquiry As System.Web.UI.WebControls.GridView
    ''' <summary>
    ''' odsInquiry follows the same reflection-based select as the other ObjectDataSource controls.
    ''' Paging or sorting grdInquiry, when enabled, calls through it again on every page change.
    ''' </summary>
    Protected WithEvents odsInquiry As System.Web.UI.WebControls.ObjectDataSource
    Protected WithEvents btnInquiryReprint As System.Web.UI.WebControls.Button
    Protected WithEvents btnInquiryGetSignature As System.Web.UI.WebControls.Button
    Protected WithEvents btnInquiryDemoGetSignature As System.Web.UI.WebControls.Button
    Protected WithEvents btnInquiryTrackIt As System.Web.UI.WebControls.Button
    Protected WithEvents btnInquirySearch As System.Web.UI.WebControls.Button
    Protected WithEvents lblTransDetail As System.Web.UI.WebControls.Label
    Protected WithEvents hdnInqCarrierNum As System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' These TextBoxes display a selected transaction's fields. Because they are ordinary inputs,
    ''' whatever they hold is posted back and can be edited unless ReadOnly or Enabled is set.
    ''' </summary>
    Protected WithEvents txtInqRTSId As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtInqTracking As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtInqTotalPieces As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtInqDateCreated As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtInqService As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtInqTotWt As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtInqDateProcessed As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtInqShipTo As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtInqTotCharges As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' The validation popup has its own UpdatePanel, upnlAddValidation. Buttons inside it can post
    ''' back and redraw the popup while the rest of the page stays as it was.
    ''' </summary>
    Protected WithEvents pnlAddValidation As System.Web.UI.WebControls.Panel
    Protected WithEvents upnlAddValidation As System.Web.UI.UpdatePanel
    Protected WithEvents pnlAVError As System.Web.UI.WebControls.Panel
    Protected WithEvents Label7 As System.Web.UI.WebControls.Label
    Protected WithEvents Label8 As System.Web.UI.WebControls.Label
    Protected WithEvents Label9 As System.Web.UI.WebControls.Label
    Protected WithEvents Label10 As System.Web.UI.WebControls.Label
    Protected WithEvents Label11 As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' A Literal writes its Text with no wrapping element. Unless its Mode is Encode, that text is
    ''' not HTML-encoded, so whatever is placed in it reaches the browser as markup. ltlDirtyAddress
    ''' and ltlResults behave the same way.
    ''' </summary>
    Protected WithEvents ltlCleanAddress As System.Web.UI.WebControls.Literal
    Protected WithEvents ltlDirtyAddress As System.Web.UI.WebControls.Literal
    Protected WithEvents btnAcceptClean As System.Web.UI.WebControls.Button
    Protected WithEvents btnAcceptDirty As System.Web.UI.WebControls.Button
    Protected WithEvents ltlResults As System.Web.UI.WebControls.Literal
    Protected WithEvents pnlAccumailExpiration As System.Web.UI.WebControls.Panel
    Protected WithEvents lblAccumailExpiration As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' hdnAVResFlag and hdnRDIResponse are the popup's posted-back strings. btnRDIResponse submits
    ''' them, so a handler for that button reads the values the browser held at the click.
    ''' </summary>
    Protected WithEvents hdnAVResFlag As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnRDIResponse As System.Web.UI.WebControls.HiddenField
    Protected WithEvents btnRDIResponse As System.Web.UI.WebControls.Button
    Protected WithEvents btnFake3 As System.Web.UI.WebControls.Button
    ''' <summary>
    ''' mpeAddValidation controls the validation popup under the same rule as mpeAddBookNewAttn: a
    ''' server-side Show() or Hide() appears only after the current postback returns.
    ''' </summary>
    Protected WithEvents mpeAddValidation As AjaxControlToolkit.ModalPopupExtender
    Protected WithEvents pnlRTSFooter As System.Web.UI.WebControls.Panel
    Protected WithEvents Label13 As System.Web.UI.WebControls.Label
    Protected WithEvents lblVersion As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' A HyperLink navigates in the browser without a postback. Its NavigateUrl is written into the
    ''' page as it stands, so it must be a valid URL when it renders.
    ''' </summary>
    Protected WithEvents hplRTSConfig As System.Web.UI.WebControls.HyperLink
    Protected WithEvents lblRTSCopyright As System.Web.UI.WebControls.Label
    Protected WithEvents lblLinks As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' hplLink1 to hplLink4 are separate HyperLink fields, not a collection. Code that fills them
    ''' must set each one, and a link left without NavigateUrl renders as inactive text.
    ''' </summary>
    Protected WithEvents hplLink1 As System.Web.UI.WebControls.HyperLink
    Protected WithEvents hplLink2 As System.Web.UI.WebControls.HyperLink
    Protected WithEvents hplLink3 As System.Web.UI.WebControls.HyperLink
    Protected WithEvents hplLink4 As System.Web.UI.WebControls.HyperLink

End Class
