// Client functions the pages register on their controls.
function ChangeStyleColor(id, color) {
    var e = document.getElementById(id);
    if (e) e.style.color = color;
}
// Enter in a login or search box presses its button (the search text boxes of Default.aspx).
var EnterKeyButtons = { txtUserName: 'btnLogin', txtPassword: 'btnLogin', txtFindAddress: 'btnAddressSearch', txtFindAcct1: 'btnAcct1Search',
    txtFindAcct2: 'btnAcct2Search', txtFindAcct3: 'btnAcct3Search', txtFindAddBook: 'btnAddBookSearch' };
function IsEnterKey(e) {
    var key = e.keyCode || e.which, src = e.target || e.srcElement;
    if (key == 13) {
        var b = document.getElementById((src && EnterKeyButtons[src.id]) || 'btnLogin');
        if (b) b.click();
        return false;
    }
    return true;
}

// Default.aspx: link-like buttons
function UnderlineText(id) { var e = document.getElementById(id); if (e) e.style.textDecoration = 'underline'; }
function RemoveUnderlineText(id) { var e = document.getElementById(id); if (e) e.style.textDecoration = 'none'; }
function HideCtrl(id) { var e = document.getElementById(id); if (e) e.style.display = 'none'; }
function ShowCtrl(id) { var e = document.getElementById(id); if (e) e.style.display = 'block'; }
function showTab(n) { if (window.ActTab) ActTab('TabContainer1', n); }

// Key filters for the weight boxes
function OnlyNumbers(e) { var k = e.keyCode || e.which; return k < 32 || (k >= 48 && k <= 57); }
function OnlyNumbersAndDecimal(e) { var k = e.keyCode || e.which; return k < 32 || k == 46 || (k >= 48 && k <= 57); }

// Enter in a ship-to number or ZIP box checks the number or looks up city and state
var AddBookKeyButtons = { txtNewShipToNumber: 'btnValidateShipToNum', txtNewShipToZipCode: 'btnNewShipToCityStateLookup',
    txtAddBookNumber: 'btnValidateAddBookNum', txtAddBookZipCode: 'btnAddBookCityStateLookup' };
function AddBookKeyDown(e) {
    var key = e.keyCode || e.which, src = e.target || e.srcElement;
    if (key == 13 && src && AddBookKeyButtons[src.id]) {
        if (e.preventDefault) e.preventDefault();
        document.getElementById(AddBookKeyButtons[src.id]).click();
        return false;
    }
    return true;
}

// Address book attentions: the selected attention's details must be whole before moving on
function HoldAddBookAttnIndex() { document.getElementById('hdnAttnIndex').value = document.getElementById('ddlAddBookAttn').value; }
function ValidateAttnDetail(e) {
    var ids = ['txtAddBookAttnPhone', 'txtAddBookAttnFax'];
    for (var i = 0; i < ids.length; i++) {
        var t = document.getElementById(ids[i]);
        if (t && t.value != '' && !/^[0-9()\-. +]+$/.test(t.value)) { alert('Please enter a valid phone or fax number.'); t.focus(); return false; }
    }
    return true;
}
function EnableEmail(chk, panelId) { var p = document.getElementById(panelId); if (p) p.style.display = chk.checked ? 'block' : 'none'; }

// Ship-to section
function CollapseAddressSearch() { var o = $find('CollapsiblePanelExtender4'); if (o) o.collapsePanel(); HideCtrl('pnlAddressSearchResults'); }
function AddNewShipTo() {
    document.getElementById('hdnNewShipToFlag').value = '1';
    var o = $find('CollapsiblePanelExtender6'); if (o) o.expandPanel();
}
function CancelAddNewShipTo(clear) {
    var o = $find('CollapsiblePanelExtender6'); if (o) o.collapsePanel();
    document.getElementById('hdnNewShipToFlag').value = '';
    if (clear) document.getElementById('hdnClearAddNew').value = '1';
}
function ClearAddressSection() {
    var ids = ['txtShipToNumber', 'txtShipToName', 'txtShipToAdd1', 'txtShipToAdd2', 'txtShipToAdd3', 'txtShipToCity', 'txtShipToState', 'txtShipToZipCode', 'txtShipToCountry'];
    for (var i = 0; i < ids.length; i++) document.getElementById(ids[i]).value = '';
    HideCtrl('pnlShipTo');
}
function ClearAcctSearch(n) { document.getElementById('txtFindAcct' + n).value = ''; document.getElementById('lblAcct' + n + 'SearchMsg').innerHTML = ''; }
function ClearAcct1Search() { ClearAcctSearch(1); }
function ClearAcct2Search() { ClearAcctSearch(2); }
function ClearAcct3Search() { ClearAcctSearch(3); }
function ClearAccount(n) { document.getElementById('txtAcct' + n + 'Number').value = ''; document.getElementById('txtAcct' + n + 'Name').value = ''; }
function ClearNotes() { document.getElementById('txtNotes').value = ''; }

// Shipment type: the weight section shows for packages and carrier envelopes, not for a batch of mail
function CheckShipmentType() {
    var mail = document.getElementById('rblShipType_2'), w = document.getElementById('pnlShipmentWeight');
    if (w && document.getElementById('hdnWtSection').value != 'none') w.style.display = (mail && mail.checked) ? 'none' : 'block';
}

// Best-way calendar and international grid: a row's hidden cells hold the carrier name and class ID
function CalendarOnHover(id) { var r = document.getElementById(id); r.oldColor = r.style.backgroundColor; r.style.backgroundColor = '#99CCFF'; }
function CalendarOutHover(id) { var r = document.getElementById(id); r.style.backgroundColor = r.oldColor || ''; }
function IntlBestWayOnHover(id) { CalendarOnHover(id); }
function IntlBestWayOutHover(id) { CalendarOutHover(id); }
function SelectCarrierClass(carrierName, classId, satDelivery, satPickup) {
    var ddl = document.getElementById('ddlCarriers');
    for (var i = 0; i < ddl.options.length; i++) {
        if (ddl.options[i].text == carrierName) { ddl.selectedIndex = i; break; }
    }
    document.getElementById('hdnSatDelivery').value = satDelivery;
    document.getElementById('hdnSatPickup').value = satPickup;
    __doPostBack('ddlCarriers', 'AutoSelect,' + classId);
}
function ProcessCalendarSelection(id) {
    var c = document.getElementById(id).cells;
    SelectCarrierClass(c[8].innerHTML, c[9].innerHTML, c[10].innerHTML, c[11].innerHTML);
}
function ProcessIntlBestWaySelection(id) {
    var c = document.getElementById(id).cells;
    SelectCarrierClass(c[6].innerHTML, c[7].innerHTML, '0', '0');
}

// After each load, tell the server the window's size (hdnWidth, hdnHeight: the RTS form window is centred
// in it) and run the scripts the server left in the hidden fields (hdnAddress, hdnAccount1-3)
function RunHiddenScripts() {
    var w = document.getElementById('hdnWidth'), h = document.getElementById('hdnHeight');
    if (w && h) { w.value = document.documentElement.clientWidth; h.value = document.documentElement.clientHeight; }
    var ids = ['hdnAddress', 'hdnAccount1', 'hdnAccount2', 'hdnAccount3'];
    for (var i = 0; i < ids.length; i++) {
        var h = document.getElementById(ids[i]);
        if (h && h.value != '') { var s = h.value; h.value = ''; eval(s); }
    }
    if (cityStateLookupPrompt != '') { var p = cityStateLookupPrompt; cityStateLookupPrompt = ''; eval(p); }
    if (avErrorMsg != '') { alert(avErrorMsg); avErrorMsg = ''; }
}
// Set by the server's startup scripts: a city/state confirm to run, an address validation message to show
var cityStateLookupPrompt = '', avErrorMsg = '';
if (window.addEventListener) window.addEventListener('load', RunHiddenScripts);
