Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports AlvoTor

Partial Public Class _Default
    Inherits System.Web.UI.Page


    '*****************************************************************
    ' Subroutine:	LoadSelectedAddBookAttnDetail
    ' Abstract:		loads selected Address Book attention detail info (phone, fax)
    '               and email(s)
    '*****************************************************************
    Private Sub LoadSelectedAddBookAttnDetail()
        Try
            log.Debug("Loading selected Address Book Attention")

            HoldSelectedAttnInMemory(Convert.ToInt32(hdnAttnIndex.Value))

            If ddlAddBookAttn.SelectedIndex = 0 Then
                log.Debug("No Attention selected")
                'no attention selected, hide info
                ResetAddBookAttentionSection()
                EnableAddBookAttnControls(False)
            Else
                'load selected attention
                Dim i As Integer = Convert.ToInt32(ddlAddBookAttn.SelectedValue)
                hdnAttnIndex.Value = i

                'attention has been selected, enable controls and load corresponding info
                EnableAddBookAttnControls(True)

                txtAddBookAttnPhone.Text = Session("AddBookAttnDetail")(i)(1)
                txtAddBookAttnPhoneExt.Text = Session("AddBookAttnDetail")(i)(2)
                txtAddBookAttnFax.Text = Session("AddBookAttnDetail")(i)(3)

                LoadAttnEmails(i)
            End If
        Catch ex As Exception
            log.Error("RTS.LoadSelectedAddBookAttnDetail", ex)
        End Try
    End Sub

    '*****************************************************************
    ' Subroutine:	LoadAttnEmails
    ' Abstract:		loads the emails of the selected attention
    '*****************************************************************
    Private Sub LoadAttnEmails(ByVal index As Integer)
        Dim emailTxtBoxes As Hashtable = Nothing
        Dim emailDDLs As Hashtable = Nothing

        Try
            'reset any previous record loaded
            ResetAttnEmail()

            'if attention has email, load attention email
            If Not Session("AddBookAttnEmail")(index) Is Nothing Then
                log.Debug("Loading selected Attention Emails")
                'load controls into hash table
                LoadAttnEmailCtrlsIntoHashTable(emailTxtBoxes, emailDDLs)

                'load attn emails into controls
                If Session("AddBookAttnEmail")(index).Count > 0 Then
                    If Not Session("AddBookAttnEmail")(index)(0) Is Nothing Then

                        'attention 1
                        emailTxtBoxes(0).text = Session("AddBookAttnEmail")(index)(0)(0)

                        emailDDLs(0).SelectedIndex = Session("AddBookAttnEmail")(index)(0)(1)
                    End If

                End If
            Else
                log.Debug("No emails saved for selected Attention")
            End If

        Catch ex As Exception
            log.Error("RTS.LoadAttnEmails", ex)
        Finally
            emailTxtBoxes = Nothing
            emailDDLs = Nothing
        End Try
    End Sub

    '*****************************************************************
    ' Subroutine:	LoadAttnEmailCtrlsIntoHashTable
    ' Abstract:		Load selected Attention Email controls into hash tables
    '*****************************************************************
    Private Sub LoadAttnEmailCtrlsIntoHashTable(ByRef txtBoxes As Hashtable, ByRef ddls As Hashtable)
        Try
            'email 1
            txtBoxes = New Hashtable(10)
            txtBoxes.Add(0, txtAddBookAttnEmail1)

            ddls = New Hashtable(10)
            ddls.Add(0, ddlAddBookAttnEmail1Event)
        Catch ex As Exception
            log.Error("RTS.LoadAttnEmailCtrlsIntoHashTable", ex)
        End Try
    End Sub

    '*****************************************************************
    ' Subroutine:	LoadGlobalEmailCtrlsIntoHashTable
    ' Abstract:		Load global email controls into hash tables
    '*****************************************************************
    Private Sub LoadGlobalEmailCtrlsIntoHashTable(ByRef nameTxtBoxes As Hashtable, ByRef emailTxtBoxes As Hashtable, ByRef ddls As Hashtable)
        Try
            'email 1 / email 2
            nameTxtBoxes = New Hashtable(10)
            nameTxtBoxes.Add(0, txtGlobalEmail1Name)
            nameTxtBoxes.Add(1, txtGlobalEmail2Name)

            emailTxtBoxes = New Hashtable(10)
            emailTxtBoxes.Add(0, txtGlobalEmail1)
            emailTxtBoxes.Add(1, txtGlobalEmail2)

            ddls = New Hashtable(10)
            ddls.Add(0, ddlGlobalEmail1Event)
            ddls.Add(1, ddlGlobalEmail2Event)
        Catch ex As Exception

        End Try
    End Sub

    '*****************************************************************
    '
    ' Abstract:	Loads countries from database to dropdown list
    '           Used by Address Book country DDL
    '*****************************************************************
    Private Sub LoadCountryDDLs()
        Dim addBook As CAddressBook = Nothing
        Dim dtr As DataTableReader = Nothing

        Try
            log.Debug("Loading Countries in Address Book DropDownList")

            addBook = New CAddressBook(_connectionFilePath)
            dtr = addBook.GetShipToCountries()

            If dtr.HasRows Then
                log.Debug("Countries loaded from database")

                While dtr.Read()
                    ddlAddBookCountries.Items.Add(dtr.Item("ISO_Code_VC") & "-" & dtr.Item("Country_Name_VC"))

                    'when loading address info to GUI, action will get value from address object and set it to GUI.
                    'this creates a problem because not all countries will be loaded in the New Record tab, 
                    'just a subset.
                    ddlNewShipToCountries.Items.Add(dtr.Item("ISO_Code_VC") & "-" & dtr.Item("Country_Name_VC"))
                End While

                'set to US by default
                SetDropDownListSelectedItemByText(ddlAddBookCountries, "US-UNITED STATES")
                SetDropDownListSelectedItemByText(ddlNewShipToCountries, "US-UNITED STATES")
                SetAddBookForSelectedCountry()

            Else
                log.Warn("No countries found in database")

            End If

        Catch ex As Exception
            log.Error("RTS.LoadCountries", ex)
        Finally
            addBook = Nothing
            If Not dtr Is Nothing Then
                dtr.Close()
                dtr = Nothing
            End If
        End Try
    End Sub

    '*****************************************************************
    ' Subroutine:	SaveAddressBookRecord()
    ' Abstract:		send data to be saved in database here
    '
    ' Called by:    Save/Edit Button, Delete button
    '*****************************************************************
    Private Sub SaveAddressBookRecord()
        Dim addBook As CAddressBook = Nothing
        Dim errResponse As String
        Dim i As Integer

        Try
            log.Debug("Attempting to save/update Address Book record")

            lblAddBookMsg.Text = String.Empty

            If hdnAddBookShipToID.Value.Trim() <> "0" Then
                addBook = New CAddressBook(_connectionFilePath, Convert.ToInt32(hdnAddBookShipToID.Value.Trim()))
            Else
                addBook = New CAddressBook(_connectionFilePath)
            End If

            'add info from Address Book tab to address object to be saved on db
            With addBook
                .ShipTo_ID = Convert.ToInt32(hdnAddBookShipToID.Value)
                .ShipTo_ResidentialFlag = chkAddBookRes.Checked
                .ShipTo_Country = ddlAddBookCountries.SelectedItem.Text
                .ShipTo_Number = txtAddBookNumber.Text
                .ShipTo_Name = txtAddBookName.Text
                .ShipTo_Address1 = txtAddBookAdd1.Text
                .ShipTo_Address2 = txtAddBookAdd2.Text
                .ShipTo_Address3 = txtAddBookAdd3.Text
                .ShipTo_City = txtAddBookCity.Text
                .ShipTo_State = txtAddBookState.Text
                .ShipTo_ZipCode = txtAddBookZipCode.Text
                .ShipTo_PhoneNumber = txtAddBookPhone.Text
                .ShipTo_PhoneExtension = txtAddBookPhoneExt.Text
                .ShipTo_FaxNumber = txtAddBookFax.Text
                .ShipTo_AvailableToName = DeterminePrivateAddress(.ShipTo_AvailableToName, chkAddBookPubPriv)
                .Misc_AddressValidated = CType(hdnAddValidation.Value, Integer)
                .Misc_AddressValidationDate = hdnValidationDate.Value
                .Misc_AttentionEmailFlag = chkEnableAttnEmail.Checked
                .Misc_GlobalEmailFlag = chkEnableGlobalEmail.Checked

                If ddlAddBookAttn.SelectedIndex > 0 Then
                    .ShipTo_AttentionName = ddlAddBookAttn.SelectedItem.Text
                Else
                    .ShipTo_AttentionName = String.Empty
                End If

                'before saving, ensure current selected attention info is held in memory
                HoldSelectedAttnInMemory(Convert.ToInt32(ddlAddBookAttn.SelectedValue))

                'added per feature 9528, send attention info as well as Global Email info
                .AttnDetail = CType(Session("AddBookAttnDetail"), ArrayList)
                .AttnEmail = CType(Session("AddBookAttnEmail"), Hashtable)

                '...add Global Email
                i = 0
                If txtGlobalEmail1Name.Text.Trim() <> String.Empty Then
                    If .GlobalEmail.Count > i Then
                        .GlobalEmail(i) = New String() {txtGlobalEmail1Name.Text, txtGlobalEmail1.Text, ddlGlobalEmail1Event.SelectedIndex}
                    Else
                        .GlobalEmail.Add(New String() {txtGlobalEmail1Name.Text, txtGlobalEmail1.Text, ddlGlobalEmail1Event.SelectedIndex})
                    End If
                Else
                    If .GlobalEmail.Count > i Then .GlobalEmail(i) = Nothing
                End If
                i += 1

                If txtGlobalEmail2Name.Text.Trim() <> String.Empty Then
                    If .GlobalEmail.Count > i Then
                        .GlobalEmail(i) = New String() {txtGlobalEmail2Name.Text, txtGlobalEmail2.Text, ddlGlobalEmail2Event.SelectedIndex}
                    Else
                        .GlobalEmail.Add(New String() {txtGlobalEmail2Name.Text, txtGlobalEmail2.Text, ddlGlobalEmail2Event.SelectedIndex})
                    End If
                Else
                    If .GlobalEmail.Count > i Then .GlobalEmail(i) = Nothing
                End If
                i += 1
            End With
            'end with addBook object

            'save/update record in database
            errResponse = String.Empty
            If addBook.SaveAddressBookRecord(errResponse) Then
                RemoveStylesOnAddBookFields()

                If Convert.ToInt32(hdnAddBookShipToID.Value) = 0 Then
                    lblAddBookMsg.Text = "Address Book Record successfully ADDED."
                    hdnAddBookShipToID.Value = addBook.ShipTo_ID
                    ShowAddBookDeleteButton(True)
                Else
                    lblAddBookMsg.Text = "Address Book Record successfully UPDATED."
                End If

                'if it is a new record, let system assign account number and reload it into Add Book account number field
                txtAddBookNumber.Text = addBook.ShipTo_Number

                'set accountNumebr in hidden field (needed for Clear method)
                hdnAddBookNumber.Value = addBook.ShipTo_Number

                'when clicking on Edit button from the RTS tab, system takes a snapshot of the address
                ProcessAddressRowSelection(addBook, True)

                SwitchBackToRTSTab()
            Else
                lblAddBookMsg.Text = errResponse.Trim()
            End If

        Catch ex As Exception
            log.Error("RTS.SaveAddressBookRecord", ex)

            If Convert.ToInt32(hdnAddBookShipToID.Value) = 0 Then
                lblAddBookMsg.Text = "An ERROR has occurred while saving New Address Book Record."
            Else
                lblAddBookMsg.Text = "An ERROR has occurred while updating Address Book Record."
            End If
        End Try
    End Sub

    '*****************************************************************
    ' Subroutine:	SwitchBackToRTSTab
    ' Abstract:		when a Address Book record is loaded to the GUI, it brings
    '               the User back to the RTS tab.
    '               That is done by changing the value of the hidden HTML element.
    '
    '               A scroll bar may be revealed automativally. The webpage will be 
    '               reset to the top of the page.
    '*****************************************************************
    Private Sub SwitchBackToRTSTab()
        If hdnEditAddress.Value.Trim().Length > 0 Then
            hdnAddress.Value &= "showTab(0);"
            hdnEditAddress.Value = String.Empty

            upnlAddress.Update()

            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "CallResetScrollPosition", "ResetScrollPosition();", True)
        End If
    End Sub
    '*****************************************************************
    ' Subroutine:	ResetPageScrollPosition
    ' Abstract:		This subroutine should be called before the scroll window
    '               is activated. It sets the scroll X and Y positions to zero.
    '               There is no need to reset the scroll when the screen is refreshed.
    '*****************************************************************
    Private Sub ResetPageScrollPosition()
        'add the scrollHidden text (only once per page)
        If Not ClientScript.IsClientScriptBlockRegistered(Me.GetType, "CreateResetScrollPosition") Then
            ClientScript.RegisterClientScriptBlock(Me.GetType(), _
                                                   "CreateResetScrollPosition", _
                                                   "function ResetScrollPosition() {" & vbCrLf & _
                                                    " var scrollX = document.getElementById('__SCROLLPOSITIONX');" & vbCrLf & _
                                                    " var scrollY = document.getElementById('__SCROLLPOSITIONY');" & vbCrLf & _
                                                    " if (scrollX && scrollY) {" & vbCrLf & _
                                                       "    scrollX.value = 0;" & vbCrLf & _
                                                       "    scrollY.value = 0;" & vbCrLf & _
                                                    " }" & vbCrLf & _
                                                    "}", _
                                                   True)
            ClientScript.RegisterStartupScript(Me.GetType(), "CallResetScrollPosition", "ResetScrollPosition();", True)

        End If
    End Sub

    '*****************************************************************
    ' Function:	    DeterminePrivateAddress()
    ' Abstract:		If a User has selected "PRIVATE" and is not "ADMIN", then the address
    '               available to value will be changed to the name of the User.
    '               If the User is "ADMIN", nothing will change.
    '
    ' Called by:    Save Button
    '*****************************************************************
    Private Function DeterminePrivateAddress(ByVal currentAvailUser As String, ByRef chkBox As CheckBox) As String
        Static publicName As String = "G2Public"

        Try
            If currentAvailUser.Trim() = String.Empty Then
                currentAvailUser = publicName
            End If

            If Session("User") = "ADMIN" Then
                'admin is the only one that can have address PUBLIC
                If chkBox.Checked Then
                    Return publicName
                Else
                    Return currentAvailUser
                End If
            Else
                'not an admin
                If chkBox.Checked Then
                    Return Session("User")
                Else
                    Return publicName
                End If
            End If

        Catch ex As Exception
            log.Error("RTS.DeterminePrivateAddress", ex)

            Return publicName
        End Try
    End Function

    '*****************************************************************
    ' Subroutine:	HoldSelectedAttnInMemory
    ' Abstract:		Save selected Attention info in memory
    '*****************************************************************
    Private Sub HoldSelectedAttnInMemory(ByVal index As Integer)
        Dim attnCount As Integer

        Try
            If index > -1 Then
                log.Debug("Save selected Attention info in memory")

                'hold attn info
                Session("AddBookAttnDetail")(index) = {ddlAddBookAttn.Items.FindByValue(index.ToString()).Text, _
                                                    txtAddBookAttnPhone.Text, _
                                                    txtAddBookAttnPhoneExt.Text, _
                                                    txtAddBookAttnFax.Text}

                '...attn email
                If Session("AddBookAttnEmail")(index) Is Nothing Then
                    Session("AddBookAttnEmail")(index) = New ArrayList(10)
                End If

                attnCount = 0
                If txtAddBookAttnEmail1.Text.Trim() <> String.Empty Then
                    If Session("AddBookAttnEmail")(index).count > attnCount Then
                        'if record already exists, overwrite it
                        Session("AddBookAttnEmail")(index)(attnCount) = New String() {txtAddBookAttnEmail1.Text, ddlAddBookAttnEmail1Event.SelectedIndex}
                    Else
                        'record doesn't exists, add it
                        Session("AddBookAttnEmail")(index).Add(New String() {txtAddBookAttnEmail1.Text, ddlAddBookAttnEmail1Event.SelectedIndex})
                    End If
                Else
                    'record not allowed, delete existing code
                    If Session("AddBookAttnEmail")(index).count > attnCount Then
                        Session("AddBookAttnEmail")(index)(attnCount) = Nothing
                    End If
                End If
                attnCount += 1
            End If
        Catch ex As Exception
            log.Error("RTS.HoldSelectedAttnInMemory", ex)
        End Try
    End Sub

    '*****************************************************************
    ' Subroutine:	SetAddBookSaveButton	
    ' Abstract:		chooses the coorect text for the button based on
    '               if the record is new or existing
    '*****************************************************************
    Private Sub SetAddBookSaveButton(ByVal forNewRec As Boolean)
        If forNewRec Then
            log.Debug("New Record - Set Address Book Button to Save")

            btnSaveAddBook.Text = "SAVE"
            btnSaveAddBook.ToolTip = "Save Address Book Record"
        Else
            log.Debug("Existing Record - Set Address Book Button to Update")

            btnSaveAddBook.Text = "UPDATE"
            btnSaveAddBook.ToolTip = "Update Address Book Record"
        End If
    End Sub

    '*****************************************************************
    ' Subroutine:	ShowAddBookDeleteButton
    ' Abstract:		shows or hides the Address Book Delete button.
    '*****************************************************************
    Private Sub ShowAddBookDeleteButton(ByVal how As Boolean)
        If how Then
            log.Debug("Display Address Book Delete record button")
        Else
            log.Debug("Hide Address Book Delete record button")
        End If

        lblDeleteDivider.Visible = how
        btnDelete.Visible = how
    End Sub

    '*****************************************************************
    ' Subroutine:	EnableAddressBookControls
    ' Abstract:		Enables Address Book Controls.
    '*****************************************************************
    Private Sub EnableAddressBookControls()
        Try
            chkAddBookRes.Attributes.Remove("disabled")
            ddlAddBookCountries.Attributes.Remove("disabled")
            txtAddBookNumber.Attributes.Remove("readonly")
            txtAddBookName.Attributes.Remove("readonly")
            txtAddBookAdd1.Attributes.Remove("readonly")
            txtAddBookAdd2.Attributes.Remove("readonly")
            txtAddBookAdd3.Attributes.Remove("readonly")
            txtAddBookCity.Attributes.Remove("readonly")
            txtAddBookState.Attributes.Remove("readonly")
            txtAddBookZipCode.Attributes.Remove("readonly")
            txtAddBookPhone.Attributes.Remove("readonly")
            txtAddBookPhoneExt.Attributes.Remove("readonly")
            txtAddBookFax.Attributes.Remove("readonly")
            ddlAddBookAttn.Attributes.Remove("disabled")
            txtAddBookAttnPhone.Attributes.Remove("readonly")
            txtAddBookAttnPhoneExt.Attributes.Remove("readonly")
            txtAddBookAttnFax.Attributes.Remove("readonly")
            chkEnableAttnEmail.Attributes.Remove("disabled")
            txtAddBookAttnEmail1.Attributes.Remove("readonly")
            ddlAddBookAttnEmail1Event.Attributes.Remove("disabled")
            chkEnableGlobalEmail.Attributes.Remove("disabled")
            txtGlobalEmail1Name.Attributes.Remove("readonly")
            txtGlobalEmail2Name.Attributes.Remove("readonly")
            txtGlobalEmail1.Attributes.Remove("readonly")
            txtGlobalEmail2.Attributes.Remove("readonly")
            ddlGlobalEmail1Event.Attributes.Remove("disabled")
            ddlGlobalEmail2Event.Attributes.Remove("disabled")
        Catch ex As Exception

        End Try
    End Sub

    '*****************************************************************
    ' Subroutine:	DisableAddressBookControls
    ' Abstract:		disables Address Book Controls, including the number
    '               field (account number).
    '*****************************************************************
    Private Sub DisableAddressBookControls()
        chkAddBookRes.Attributes.Add("disabled", "true")
        ddlAddBookCountries.Attributes.Add("disabled", "true")
        txtAddBookNumber.Attributes.Add("readonly", "readonly")
        txtAddBookName.Attributes.Add("readonly", "readonly")
        txtAddBookAdd1.Attributes.Add("readonly", "readonly")
        txtAddBookAdd2.Attributes.Add("readonly", "readonly")
        txtAddBookAdd3.Attributes.Add("readonly", "readonly")
        txtAddBookCity.Attributes.Add("readonly", "readonly")
        txtAddBookState.Attributes.Add("readonly", "readonly")
        txtAddBookZipCode.Attributes.Add("readonly", "readonly")
        txtAddBookPhone.Attributes.Add("readonly", "readonly")
        txtAddBookPhoneExt.Attributes.Add("readonly", "readonly")
        txtAddBookFax.Attributes.Add("readonly", "readonly")
        ddlAddBookAttn.Attributes.Add("disabled", "true")
        txtAddBookAttnPhone.Attributes.Add("readonly", "readonly")
        txtAddBookAttnPhoneExt.Attributes.Add("readonly", "readonly")
        txtAddBookAttnFax.Attributes.Add("readonly", "readonly")
        chkEnableAttnEmail.Attributes.Add("disabled", "true")
        txtAddBookAttnEmail1.Attributes.Add("readonly", "readonly")
        ddlAddBookAttnEmail1Event.Attributes.Add("disabled", "true")
        chkEnableGlobalEmail.Attributes.Add("disabled", "true")
        txtGlobalEmail1Name.Attributes.Add("readonly", "readonly")
        txtGlobalEmail2Name.Attributes.Add("readonly", "readonly")
        txtGlobalEmail1.Attributes.Add("readonly", "readonly")
        txtGlobalEmail2.Attributes.Add("readonly", "readonly")
        ddlGlobalEmail1Event.Attributes.Add("disabled", "true")
        ddlGlobalEmail2Event.Attributes.Add("disabled", "true")
    End Sub

    '*****************************************************************
    ' Subroutine:	CancelAddBookRecord()
    ' Abstract:		Reset tab to original state when user clicks on Cancel button.
    '               If the tab is in "New Record" state, the tab will be cleared.
    '               If this tab was generated from clicking on the Edit button from
    '               the Showing Records tab, then it will revert back to the original content.
    '               No record will be saved.
    '*****************************************************************
    Private Sub CancelAddBookRecord()
        Try
            If hdnAddBookShipToID.Value <> String.Empty Then
                If Not FindAddress(Convert.ToInt32(hdnAddBookShipToID.Value)) Then
                    ResetAddressBook()
                End If
            Else
                ResetAddressBook()
            End If

            SwitchBackToRTSTab()

        Catch ex As Exception
            log.Error("RTS.CancelAddBookRecord", ex)
        End Try
    End Sub
    

End Class
