Partial Public Class _Default
    Inherits System.Web.UI.Page

    '''<summary>
    '''btnValidateShipToNum control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnValidateShipToNum As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''txtNewShipToName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNewShipToName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtNewShipToAdd1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNewShipToAdd1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtNewShipToAdd2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNewShipToAdd2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtNewShipToAdd3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNewShipToAdd3 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblNewShipToZipFormat control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblNewShipToZipFormat As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtNewShipToZipCode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNewShipToZipCode As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblNewShipToInvalidZip control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblNewShipToInvalidZip As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''btnNewShipToCityStateLookup control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnNewShipToCityStateLookup As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''txtNewShipToCity control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNewShipToCity As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtNewShipToState control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNewShipToState As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblNewShipToInvalidState control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblNewShipToInvalidState As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblNewShipToPhoneReq control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblNewShipToPhoneReq As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtNewShipToPhone control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNewShipToPhone As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblNewShipToPhoneFormat control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblNewShipToPhoneFormat As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtNewShipToPhoneExt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNewShipToPhoneExt As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtNewShipToFax control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNewShipToFax As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblNewShipToFaxFormat control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblNewShipToFaxFormat As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''chkNewShipToRes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkNewShipToRes As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''pnlNewShipToAV control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlNewShipToAV As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''txtLblNewShipToAVStatus control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtLblNewShipToAVStatus As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''hdnNewShipToAddValidation control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnNewShipToAddValidation As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnNewShipToValidationDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnNewShipToValidationDate As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''btnNewShipToValidation control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnNewShipToValidation As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''pnlNewShipToAttn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlNewShipToAttn As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblNewShipToAttnMsg control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblNewShipToAttnMsg As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtNewShipToAttnName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNewShipToAttnName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtNewShipToAttnPhone control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNewShipToAttnPhone As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblNewShipToAttnPhoneFormat control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblNewShipToAttnPhoneFormat As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtNewShipToAttnPhoneExt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNewShipToAttnPhoneExt As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtNewShipToAttnFax control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNewShipToAttnFax As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblNewShipToAttnFaxFormat control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblNewShipToAttnFaxFormat As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtNewShipToAttnEmail1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNewShipToAttnEmail1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ddlNewShipToAttnEmail1Event control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlNewShipToAttnEmail1Event As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''pnlNewShipToGlobalEmail control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlNewShipToGlobalEmail As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblNewShipToGlobalEmailMsg control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblNewShipToGlobalEmailMsg As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Panel1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Panel1 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''txtNewShipToGlobalEmail1Name control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNewShipToGlobalEmail1Name As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtNewShipToGlobalEmail1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNewShipToGlobalEmail1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ddlNewShipToGlobalEmail1Event control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlNewShipToGlobalEmail1Event As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''txtNewShipToGlobalEmail2Name control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNewShipToGlobalEmail2Name As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtNewShipToGlobalEmail2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNewShipToGlobalEmail2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ddlNewShipToGlobalEmail2Event control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlNewShipToGlobalEmail2Event As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''pnlCarrierSection control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlCarrierSection As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''hdnPnlCarrierSectionState control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnPnlCarrierSectionState As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''lblCarrierRequired control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCarrierRequired As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''upnlCarrier control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents upnlCarrier As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''tblCarrier control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tblCarrier As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''pnlCarrierLabels control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlCarrierLabels As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''btnLoadCarDDLs control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnLoadCarDDLs As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''ddlCarriers control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlCarriers As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlClasses control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlClasses As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''btnBestWay control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnBestWay As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnFake control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnFake As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnFake4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnFake4 As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''hdnClearCar control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnClearCar As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''pnlSs control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlSs As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''hdnPnlSsState control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnPnlSsState As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''pnlSsSelection control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlSsSelection As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''hdnCertFormNo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnCertFormNo As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnCertAvailable control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnCertAvailable As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''chkCertMail control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkCertMail As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkReturnReceipt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkReturnReceipt As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkEReturnReceipt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkEReturnReceipt As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkRestrictedDelivery control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkRestrictedDelivery As Global.System.Web.UI.WebControls.CheckBox

End Class
