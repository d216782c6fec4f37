' Backs the address book section of the page: searching, loading a record, resetting the form and
' adding attentions in memory. A search binds the results grid; zero, one or many rows decide the
' message and whether the results panel is shown, and a single row is loaded straight away.
' Loading goes FindAddress → LoadAddressBookRecord, which fills every field and first copies the
' record's attention lists into Session("AddBookAttnDetail") and Session("AddBookAttnEmail"). In
' those session collections, a position in the attention list is also the key in the email table
' and the Value of its drop-down item. SaveNewAttnInMemory and RemoveAddBookAttentionFromMemory
' therefore need a record to have been loaded first.
Imports System.Collections
Imports System.Configuration
Imports System.Web.UI.WebControls
Imports System.Web.UI

Partial Public Class _Default
	Inherits System.Web.UI.Page

#Region "Search Address Book"

       Private Sub ProcessFindAddressBook()
		Dim controlID As String = "divAddBookSearchResults"

           Try
               ' The search-by and match-by choices are saved before the criteria check, so they
               ' are kept even when the search is rejected.
               SetSearchCookieValue(SearchType.AddressBook, ddlAddBookSearchBy, ddlAddBookMatchBy)

			If txtFindAddBook.Text.Trim() = String.Empty Then
				log.Debug("Address Book search criteria not entered")
				DisplaySearchMessage(lblAddBookSearchMsg, SearchResults.NoCriteria)
                   ScriptManager.RegisterStartupScript(Me, [GetType](), "addBookResults", "HideCtrl('divAddBookSearchResults');", True)
				' Exit Sub still runs the Finally block. If this session never set the flag, the
				' IsNot Nothing check there keeps the key from being created.
				Exit Sub
			End If

			log.Debug("Attempting to search for Address Book record(s)")
			' The data source is attached only on the first real search, so the grid stays unbound
			' until criteria are entered.
			If grdAddBookSearchResults.DataSourceID = String.Empty Then
				log.Debug("Setting Address Book search results grid datasource")
				grdAddBookSearchResults.DataSourceID = "odsAddBook"
			End If
               ' Session is kept per user, so other users do not see the flag.
               ' The flag is set only while this search binds the grid, and Finally sets it back
               ' to False.
               Session("AddBookNewSearch") = True
			log.Debug("Executing Address Book search")
			grdAddBookSearchResults.DataBind()

			' The row count after binding chooses the outcome: 0 shows "none" and hides the panel,
			' 1 auto-loads that row, and 2 or more show the list for the user to pick from.
			If grdAddBookSearchResults.Rows.Count = 0 Then
				log.Debug("No Address Book records found")
				DisplaySearchMessage(lblAddBookSearchMsg, SearchResults.None)
                   ScriptManager.RegisterStartupScript(Me, [GetType](), "addBookResults", "HideCtrl('divAddBookSearchResults');", True)
			ElseIf grdAddBookSearchResults.Rows.Count = 1 Then
				log.Debug("One Address Book record found")
				DisplaySearchMessage(lblAddBookSearchMsg, SearchResults.One)
				' Setting SelectedIndex to 0 makes SelectedRow return the only row, which is then
				' passed on to load its record.
				grdAddBookSearchResults.SelectedIndex = 0
				log.Debug("Auto-selecting Address Book record found")
				ProcessAddressBookRowSelection(grdAddBookSearchResults.SelectedRow)
			Else
				log.Debug("Multiple Address Book records found")
				DisplaySearchMessage(lblAddBookSearchMsg, SearchResults.Multiple)
				' Clears any earlier selection so that no row appears chosen among several
				' results.
				grdAddBookSearchResults.SelectedIndex = -1
				ScriptManager.RegisterStartupScript(Me, [GetType](), "addBookResults", "ShowCtrl('divAddBookSearchResults');", True)
			End If
		Catch ex As Exception
			log.Error("RTS.ProcessFindAddressBook", ex)
			' Any failure, including one rethrown from the row-selection path, ends here with a
			' generic message and a hidden panel.
			DisplaySearchMessage(lblAddBookSearchMsg, SearchResults.Other, "An ERROR occurred while searching for records")
               ScriptManager.RegisterStartupScript(Me, [GetType](), "addBookResults", "HideCtrl('divAddBookSearchResults');", True)
           Finally
               If Session("AddBookNewSearch") IsNot Nothing Then
                   Session("AddBookNewSearch") = False
               End If

           End Try
	End Sub

	''' <summary>
	''' invoked when a row is selected.  Selects TO location from database
	''' </summary>
	''' <param name="gridViewRow">Row that was selected</param>
	''' <remarks></remarks>
	Private Sub ProcessAddressBookRowSelection(ByVal gridViewRow As GridViewRow)
		Try
			log.Debug("Loading selected Address Book record")
			' The cell text is a String, so this calls the ship-number overload with fromRTSPage
			' left False, which also runs ProcessAddressRowSelection. False means no record
			' matched that number.
			If FindAddress(gridViewRow.Cells(1).Text.Trim()) Then
				log.Debug("Selected Address Book record loaded")
			Else
				DisplaySearchMessage(lblAddBookSearchMsg, SearchResults.Other, "A possible ERROR occurred while loading record")
			End If

		Catch ex As Exception
			log.Error("RTS.ProcessAddressBookRowSelection", ex)
			' The exception is rethrown so that ProcessFindAddressBook's handler shows the error
			' message.
			Throw
		End Try
	End Sub

#End Region

#Region "Save Address Book"

	''' <summary>
	''' commits new Attention contact and email in memory
	''' </summary>
	''' <remarks></remarks>
	Private Sub SaveNewAttnInMemory()
		Try
			' The currently selected attention is handed to HoldSelectedAttnInMemory before the
			' new one is appended. A non-numeric SelectedValue throws here and is only logged
			' below.
			HoldSelectedAttnInMemory(Convert.ToInt32(ddlAddBookAttn.SelectedValue))

			log.Debug("Attempting to save New Address Book Attention in memory")

               ' Each attention is a four-string array: name, phone, extension and fax. Element 0
               ' is the name that LoadAttentionIntoDropDown shows. If the session list is missing,
               ' TryCast gives Nothing and the NullReferenceException is only logged.
               TryCast(Session("AddBookAttnDetail"), ArrayList).Add(New String() {txtNewAttnName.Text, txtNewAttnPhone.Text, txtNewAttnPhoneExt.Text, txtNewAttnFax.Text})
			' The email table gets a key equal to the new list position, with no email yet. For
			' example, with 3 attentions already held, the new one sits at index 3 and gets key 3.
			TryCast(Session("AddBookAttnEmail"), Hashtable).Add(TryCast(Session("AddBookAttnDetail"), ArrayList).Count - 1, Nothing)

			log.Debug("Adding new Address Book Attention to DropDownList")
			Dim newItem As New ListItem()
			newItem.Text = txtNewAttnName.Text.ToUpper()
			' The item Value is the list position, not a database key, so the drop-down maps
			' straight onto the session list. Only the displayed text is uppercased; the stored
			' name keeps its case.
			newItem.Value = Convert.ToString(TryCast(Session("AddBookAttnDetail"), ArrayList).Count - 1)
			ddlAddBookAttn.Items.Add(newItem)
               hdnAttnIndex.Value = newItem.Value
			SetDropDownListSelectedItemByValue(ddlAddBookAttn, Convert.ToString(TryCast(Session("AddBookAttnDetail"), ArrayList).Count - 1))

			EnableAddBookAttnControls(True)
               ' The attention detail fields are filled from the popup inputs, so they must be
               ' copied before ClearAddNewPopup empties them.
               txtAddBookAttnPhone.Text = txtNewAttnPhone.Text
               txtAddBookAttnPhoneExt.Text = txtNewAttnPhoneExt.Text
               txtAddBookAttnFax.Text = txtNewAttnFax.Text

               ResetAttnEmail()

			ClearAddNewPopup()

			log.Debug("Successfully saved New Attention in memory")
		Catch ex As Exception
			log.Error("RTS.SaveNewAttnInMemory", ex)
		End Try
	End Sub

	''' <summary>
	''' clears contents of Attention Add New Modal Popup
	''' </summary>
	''' <remarks></remarks>
	Private Sub ClearAddNewPopup()
		log.Debug("Resetting Add New Attention modal popup")
		txtNewAttnName.Text = String.Empty
		txtNewAttnPhone.Text = String.Empty
		txtNewAttnPhoneExt.Text = String.Empty
		txtNewAttnFax.Text = String.Empty
	End Sub

#End Region

#Region "Delete Address Book"

	''' <summary>
	''' deletes Attention record in memory
	''' </summary>
	''' <remarks>NOTE: currently not used</remarks>
	Private Sub DeleteAttentionInMemory()
		Try
			Dim selIndex As Integer = 0

			' Index 0 is skipped because it is the item the reset methods select to mean no
			' attention.
			If ddlAddBookAttn.SelectedIndex > 0 Then
				log.Debug("Attempting to remove Address Book Attention in memory")
				' This must run before RemoveAt, because it reads SelectedItem to find the session
				' slot.
				RemoveAddBookAttentionFromMemory()

				selIndex = ddlAddBookAttn.SelectedIndex
				ddlAddBookAttn.Items.RemoveAt(selIndex)

				'Add RTS changes for Attention Name
				ResetAddBookAttentionSection()
			End If

		Catch ex As Exception
			log.Error("RTS.DeleteAttention", ex)
		End Try
	End Sub

	''' <summary>
	''' removes in memory Address Book Attention object
	''' </summary>
	''' <remarks>NOTE: currently not used</remarks>
	Private Sub RemoveAddBookAttentionFromMemory()
		Try
			log.Debug("Removing Attention from memory")
               ' The slot is set to Nothing rather than removed, so later positions and the
               ' drop-down Values that point at them stay valid. LoadAttentionIntoDropDown skips
               ' Nothing slots.
               TryCast(Session("AddBookAttnDetail"), ArrayList)(Convert.ToInt32(ddlAddBookAttn.SelectedItem.Value)) = Nothing
		Catch ex As Exception
			log.Error("RTS.RemoveAddBookAttentionFromMemory", ex)
		End Try
	End Sub

#End Region

#Region "Reset Address Book"

	''' <summary>
	''' resets all fields under Address Book section
	''' </summary>
	''' <remarks></remarks>
	Private Sub ResetAddressBook()
		Try
			log.Debug("Resetting Address Book")

			RemoveStylesOnAddBookFields()

			' The session record state is re-initialized before the attention drop-down is rebuilt
			' and the sections are cleared.
			InitializeAddBookRecordSession()

			InitializeAttnDropDown(ddlAddBookAttn)

			ResetAddBookInfo()
			'Add RTS changes for Attention Name
			ResetAddBookAttentionSection()
			ResetAddBookGlobalEmails()

			lblAddBookMsg.Text = String.Empty

			SetAddBookSaveButton(True)
			ShowAddBookDeleteButton(False)
			' An empty owner with addNew True shows the "Make This Address Private" option to
			' non-admin users and hides both controls for ADMIN.
			SetPublicPrivateCheckBox(String.Empty, True)

			txtAddBookNumber.Focus()

		Catch ex As Exception
			log.Error("RTS.ResetAddressBook", ex)
		End Try
	End Sub

	Private Sub ResetAddBookInfo()
		Try
			log.Debug("Resetting Address Book section")
			' "0" marks that no stored record is loaded.
			hdnAddBookShipToID.Value = "0"
			chkAddBookRes.Checked = False
			' The country is chosen before SetAddBookForSelectedCountry runs, because that call
			' depends on the selected country.
			SetDropDownListSelectedItemByText(ddlAddBookCountries, "US-UNITED STATES")
			SetAddBookForSelectedCountry()
			txtAddBookNumber.Text = String.Empty
			hdnAddBookNumber.Value = String.Empty
			txtAddBookName.Text = String.Empty
			txtAddBookAdd1.Text = String.Empty
			txtAddBookAdd2.Text = String.Empty
			txtAddBookAdd3.Text = String.Empty
			txtAddBookCity.Text = String.Empty
			txtAddBookState.Text = String.Empty
			txtAddBookZipCode.Text = String.Empty
			txtAddBookPhone.Text = String.Empty
			txtAddBookPhoneExt.Text = String.Empty
			txtAddBookFax.Text = String.Empty

			DisplayAddressValidationStatus(ValidationType.AddressBook, ValidationStatus.NotValidated, String.Empty)
		Catch ex As Exception
			' Failures here are logged at Debug level, unlike the other handlers, which use Error.
			log.Debug("RTS.ResetAddBookInfo", ex)
		End Try
	End Sub

	''' <summary>
	''' resets Address Book Attention section
	''' </summary>
	''' <remarks></remarks>
	Private Sub ResetAddBookAttentionSection()
		Try
			log.Debug("Resetting Address Book Attention section")
			ddlAddBookAttn.SelectedIndex = 0
               ' -1 is the hidden-field marker for no selected attention. The Integer is converted
               ' to the string "-1".
               hdnAttnIndex.Value = -1
			EnableAddBookAttnControls(False)
			txtAddBookAttnPhone.Text = String.Empty
			txtAddBookAttnPhone.Text = String.Empty
			txtAddBookAttnPhoneExt.Text = String.Empty
			txtAddBookAttnFax.Text = String.Empty
			chkEnableAttnEmail.Checked = False
               ResetAttnEmail()

		Catch ex As Exception
			log.Error("RTS.ResetAddBookAttention", ex)
		End Try
	End Sub

	''' <summary>
	''' sets Address Book Attention Email controls to original state
	''' </summary>
	''' <remarks></remarks>
	Private Sub ResetAttnEmail()
		log.Debug("Resetting Address Book Attention Email section")
		txtAddBookAttnEmail1.Text = String.Empty
		' Only the first attention email input and its event list are cleared.
		ddlAddBookAttnEmail1Event.SelectedIndex = 0
	End Sub

	''' <summary>
	''' resets Address Book Global Email section
	''' </summary>
	''' <remarks></remarks>
	Private Sub ResetAddBookGlobalEmails()
		Try
			log.Debug("Resetting Address Book Global Email section")
               chkEnableGlobalEmail.Checked = False
               txtGlobalEmail1Name.Text = String.Empty
			txtGlobalEmail1.Text = String.Empty
			ddlGlobalEmail1Event.SelectedIndex = 0
               txtGlobalEmail2Name.Text = String.Empty
               txtGlobalEmail2.Text = String.Empty
               ddlGlobalEmail2Event.SelectedIndex = 0
           Catch ex As Exception
			log.Error("RTS.ResetAddBookGlobalEmails", ex)
		End Try
	End Sub

#End Region

#Region "Load Address Book"

	''' <summary>
	''' finds address for given shipto_id
	''' </summary>
	''' <param name="shipToID">shipto_id to find</param>
	''' <returns>flag indicating record update</returns>
	''' <remarks></remarks>
	Private Function FindAddress(ByVal shipToID As Integer) As Boolean
		Dim addBook As AlvoTor.CAddressBook = Nothing

		Try
               ' Unlike the ship-number overload, this one has no Finally block and does not touch
               ' the search message or the results panel.
               addBook = New AlvoTor.CAddressBook(MGlobal._connectionFilePath)

			If addBook.FindAddressBookRecord(shipToID) Then
				LoadAddressBookRecord(addBook)

				Return True
			Else
				Return False
			End If
           Catch ex As Exception
               log.Error("RTS.FindAddress", ex)
               Throw
           End Try
       End Function

	''' <summary>
	''' finds address for given ship_number
	''' </summary>
	''' <param name="shipToNumber">ship_number to find</param>
	''' <returns>flag indicating record update</returns>
	''' <remarks></remarks>
	Private Function FindAddress(ByVal shipToNumber As String, Optional ByVal fromRTSPage As Boolean = False) As Boolean
		Dim addBook As AlvoTor.CAddressBook = Nothing

		Try
			log.Debug("Attempting to retrieve Address Book record in database by ShipToNumber: " & shipToNumber)
               addBook = New AlvoTor.CAddressBook(MGlobal._connectionFilePath)

			If addBook.FindAddressBookRecord(shipToNumber) Then
				log.Debug("Found Address Book Record")
				LoadAddressBookRecord(addBook)

				'this method is being called when destination is entered not via search
				If Not fromRTSPage Then
					'this will drive off the HAWB search.
					'need to find the instance where the address was updated
					ProcessAddressRowSelection(addBook, True)
				End If

				lblAddBookSearchMsg.Text = String.Empty
                   ' This uses its own script key, so it does not clash with the "addBookResults"
                   ' scripts registered during a search.
                   ScriptManager.RegisterStartupScript(Me, [GetType](), "hideAddBookResults", "HideCtrl('divAddBookSearchResults');", True)

				Return True
			Else
				log.Warn("Unable to find Address Book Record by ShipToNumber: " & shipToNumber)
				Return False
			End If

		Catch ex As Exception
			log.Error("RTS.FindAddress", ex)
			Throw
		Finally
			addBook = Nothing
		End Try
	End Function

	''' <summary>
	''' loads the first record found in database
	''' </summary>
	''' <remarks></remarks>
	Private Sub LoadFirstAddressBookRecord()
		Dim addBook As AlvoTor.CAddressBook = Nothing

		Try
               log.Debug("Attempting to load Top1 Address Book record on Address Book Page")
               addBook = New AlvoTor.CAddressBook(MGlobal._connectionFilePath)

			' any record will do
			If addBook.FindAddressBookRecord() Then
				log.Debug("First Address Book record found")
				LoadAddressBookRecord(addBook)
			Else
				' no address book records
				log.Debug("No Address Book Records")
				ResetAddressBook()
			End If

		Catch ex As Exception
			log.Error("RTS.LoadFirstAddressBookRecord", ex)
		End Try
	End Sub

	''' <summary>
	''' loads fields for Address Book record found
	''' </summary>
	''' <param name="addBook">Address Book record found</param>
	''' <remarks></remarks>
	Private Sub LoadAddressBookRecord(ByRef addBook As AlvoTor.CAddressBook)
		' Exceptions in this method are only logged, so FindAddress still returns True even if
		' filling the form stopped partway.
		Try
			log.Debug("Loading Address Book record on Address Book page")

			lblAddBookInvalidState.Style("display") = "none"
			lblAddBookInvalidZip.Style("display") = "none"

			RemoveStylesOnAddBookFields()

			With addBook
				'hold attention and attention email records in memory
				HoldAttnCollectionsInMemory(addBook)

				' Clears the previous record's attention fields before the new attentions are
				' loaded.
				ResetAddBookAttentionSection()
				LoadAttentionIntoDropDown(ddlAddBookAttn, addBook.AttnDetail)
				LoadGlobalEmail(addBook)

				log.Debug("Loading Address Book main info section")
				hdnAddBookShipToID.Value = .ShipTo_ID
				' Called without addNew, so non-admin users never see the public/private checkbox
				' for a loaded record.
				SetPublicPrivateCheckBox(.ShipTo_AvailableToName)
				SetDropDownListSelectedItemByText(ddlAddBookCountries, .ShipTo_Country)
				SetAddBookForSelectedCountry()
				txtAddBookNumber.Text = .ShipTo_Number
				hdnAddBookNumber.Value = .ShipTo_Number
				txtAddBookName.Text = .ShipTo_Name
				txtAddBookAdd1.Text = .ShipTo_Address1
				txtAddBookAdd2.Text = .ShipTo_Address2
				txtAddBookAdd3.Text = .ShipTo_Address3
				txtAddBookCity.Text = .ShipTo_City
				txtAddBookState.Text = .ShipTo_State
				txtAddBookZipCode.Text = .ShipTo_ZipCode
				txtAddBookPhone.Text = .ShipTo_PhoneNumber
				txtAddBookPhoneExt.Text = .ShipTo_PhoneExtension
				txtAddBookFax.Text = .ShipTo_FaxNumber
				chkAddBookRes.Checked = .ShipTo_ResidentialFlag

				' The stored validation code is cast straight to the ValidationStatus enum, so its
				' numbers must match the enum's values.
				DisplayAddressValidationStatus(ValidationType.AddressBook, CType(.Misc_AddressValidated, ValidationStatus), .Misc_AddressValidationDate)

				'Add RTS changes for Attention Name
				chkEnableAttnEmail.Checked = .Misc_AttentionEmailFlag

				'Add RTS changes for Global Emails
				chkEnableGlobalEmail.Checked = .Misc_GlobalEmailFlag

				If .ShipTo_AttentionName <> String.Empty Then
					log.Debug("Selecting Address Book record Attention")
					' The attention is matched by text against the item names loaded from element
					' 0 of each attention.
					SetDropDownListSelectedItemByText(ddlAddBookAttn, .ShipTo_AttentionName)
					LoadSelectedAddBookAttnDetail()
				Else
					log.Debug("No Attention selected for Address Book")
                       hdnAttnIndex.Value = -1
					EnableAddBookAttnControls(False)
				End If

				' Loaded records get the opposite button state from ResetAddressBook: save set
				' False and delete shown.
				SetAddBookSaveButton(False)
				ShowAddBookDeleteButton(True)
			End With

		Catch ex As Exception
			log.Error("RTS.LoadAddressBookRecord", ex)
		End Try
	End Sub

	''' <summary>
	''' sets Public/Private checkbox depending on availability to user
	''' </summary>
	''' <param name="availUser">user to display for</param>
	''' <remarks></remarks>
	Private Sub SetPublicPrivateCheckBox(ByVal availUser As String, Optional ByVal addNew As Boolean = False)
		Dim message As String

		Try
			' For ADMIN, the checkbox offers "Make This Address Public" only for records owned by
			' a specific user; "G2PUBLIC" or an empty owner hides both controls. For example,
			' owner "USER1" shows "[ Private Address For - USER1 ]".
			If Session("User") = "ADMIN" Then
				If availUser.Trim().ToUpper() <> "G2PUBLIC" And availUser.Trim() <> String.Empty Then
					chkAddBookPubPriv.Text = "Make This Address Public"
					chkAddBookPubPriv.ToolTip = "Check to make Address Book Record Public"
					chkAddBookPubPriv.Style("display") = "inline"

					message = "[ Private Address For - @User ]"
					lblPrivateAddBook.Text = message.Replace("@User", availUser)
					lblPrivateAddBook.Style("display") = "inline"
				Else
					chkAddBookPubPriv.Style("display") = "none"
					lblPrivateAddBook.Style("display") = "none"
				End If
			Else
				' Other users see the checkbox only when adding a new record. The label never
				' names the owner; it only marks the record as private.
				If addNew Then
					chkAddBookPubPriv.Text = "Make This Address Private"
					chkAddBookPubPriv.ToolTip = "Check to make Address Book Record Private"
					chkAddBookPubPriv.Style("display") = "inline"
				Else
					chkAddBookPubPriv.Style("display") = "none"
				End If

				If availUser.Trim().ToUpper() = "G2PUBLIC" Or availUser.Trim() = String.Empty Then
					lblPrivateAddBook.Style("display") = "none"
				Else
					lblPrivateAddBook.Text = "[ Private Address Book ]"
					lblPrivateAddBook.Style("display") = "inline"
				End If
			End If

		Catch ex As Exception
			log.Error("RTS.SetPublicPrivateCheckBox", ex)
		End Try
	End Sub

	''' <summary>
	''' saves Address Book record's Attention collection relationship in memory
	''' </summary>
	''' <param name="addBook">current loaded Address Book record</param>
	''' <remarks></remarks>
	Private Sub HoldAttnCollectionsInMemory(ByRef addBook As AlvoTor.CAddressBook)
		Dim tempAttn As ArrayList = Nothing
		Dim tempAttnEmail As Hashtable = Nothing
           Dim ent As DictionaryEntry

		Try
			log.Debug("Storing Address Book Record relations in memory")
			' New collection objects are built so that later Add or slot changes in the session do
			' not change addBook's own collections. The elements are added as the same references.
			tempAttn = New ArrayList()

			For i As Integer = 0 To addBook.AttnDetail.Count - 1
				tempAttn.Add(addBook.AttnDetail(i))
			Next
			Session("AddBookAttnDetail") = tempAttn

			tempAttnEmail = New Hashtable()
               ' For Each over DictionaryEntry requires AttnEmail to enumerate DictionaryEntry
               ' items, as a Hashtable does. Its keys are the attention positions.
               For Each ent In addBook.AttnEmail
				tempAttnEmail.Add(ent.Key, ent.Value)
			Next

			Session("AddBookAttnEmail") = tempAttnEmail

		Catch ex As Exception
			log.Error("RTS.HoldAttnCollectionsInMemory", ex)
		Finally
			' Only the local references are cleared; the session still holds both collections.
			tempAttnEmail = Nothing
			tempAttn = Nothing
		End Try
	End Sub

	''' <summary>
	''' loads Global Emails into Address Book page
	''' </summary>
	''' <param name="addBook">current loaded Address Book record</param>
	''' <remarks></remarks>
	Private Sub LoadGlobalEmail(ByRef addBook As AlvoTor.CAddressBook)
		Dim globalEmailCtrls As Hashtable
		Dim globalEmailEventCtrls As Hashtable
		Dim globalEmailNameCtrls As Hashtable = Nothing
		globalEmailCtrls = Nothing
		globalEmailEventCtrls = Nothing

		Try
			log.Debug("Loading Address Book Global Email section")
			' The fields are cleared first, so any slot whose entry is Nothing stays blank instead
			' of keeping the previous record's values.
			ResetAddBookGlobalEmails()
			LoadGlobalEmailCtrlsIntoHashTable(globalEmailNameCtrls, globalEmailCtrls, globalEmailEventCtrls)

			With addBook
				' Each entry holds name, address and the event list index at elements 0, 1 and 2.
				' The loop stops after i = 2, so at most slots 0 to 2 are read.
				For i As Integer = 0 To .GlobalEmail.Count - 1
					If Not .GlobalEmail(i) Is Nothing Then
						globalEmailNameCtrls(i).Text = .GlobalEmail(i)(0)
						globalEmailCtrls(i).Text = .GlobalEmail(i)(1)
						globalEmailEventCtrls(i).SelectedIndex = .GlobalEmail(i)(2)
					End If

					If i >= 2 Then
						Exit For
					End If
				Next
			End With

		Catch ex As Exception
			log.Error("RTS.LoadGlobalEmail", ex)
		Finally
			globalEmailNameCtrls = Nothing
			globalEmailCtrls = Nothing
			globalEmailEventCtrls = Nothing
		End Try
	End Sub

	''' <summary>
	''' loads Attentions into Address Book page
	''' </summary>
	''' <param name="ddl">DropDownList control binding</param>
	''' <param name="attn">Attention(s)</param>
	''' <remarks></remarks>
	Private Sub LoadAttentionIntoDropDown(ByRef ddl As DropDownList, ByRef attn As ArrayList)
		Dim newItem As ListItem = Nothing

		Try
			' The drop-down is re-initialized before attentions are added, so items from the last
			' record never remain.
			InitializeAttnDropDown(ddl)

			If attn.Count > 0 Then
				log.Debug("Loading Attention(s) names in DropDownList")
				newItem = Nothing

				For i As Integer = 0 To attn.Count - 1
					' Nothing slots are skipped, but Value keeps the list position i. For example,
					' [A, Nothing, C] gives items A with Value 0 and C with Value 2.
					If Not attn(i) Is Nothing Then
						newItem = New ListItem()
						newItem.Text = attn(i)(0)
						newItem.Value = i
						ddl.Items.Add(newItem)
					End If
				Next
			Else
				log.Debug("No Attentions available")
			End If

		Catch ex As Exception
			log.Error("RTS.LoadAttentionIntoDropDown", ex)
		End Try
	End Sub

#End Region

End Class
