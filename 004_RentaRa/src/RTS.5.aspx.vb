' Handles the three account lookups, the address book lookup and edit controls, and the address
' validation and prompt buttons on the page. Each account search binds a GridView to its
' ObjectDataSource. A single result is copied straight into the account text boxes; several
' results are shown as a list through client script. Sorting, paging and search handlers share
' per-lookup session flags, such as Acct2Sorting, Acct2Page, Acct2NewSearch and Acct2RowIndex. The
' data source Selecting and Selected events read these flags to reset a fresh search to the first
' row or to restore the stored page after a sort. Most button handlers log and then pass straight
' to page methods defined elsewhere in the class.
#Region "Imports..."

Imports EllaNex
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports AlvoTor

#End Region

Partial Public Class _Default
    Inherits System.Web.UI.Page

#Region "Lookup Button Events..."

#Region "Events - Account 2 Lookup..."

#Region "Control Events..."

#Region "ObjectDataSource..."

#Region "odsAccount2_Selected Event"

    ''' <summary>
    ''' Runs after the data source has returned its rows. It acts only when the last grid action was
    ''' a sort: it puts the grid back on the page index saved by the last PageIndexChanging. If
    ''' Acct2Page was never stored, CInt of the empty session value gives page 0. When Acct2Sorting
    ''' is False or missing, the grid keeps the page index it already has.
    ''' </summary>
    Private Sub odsAccount2_Selected(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.ObjectDataSourceStatusEventArgs) Handles odsAccount2.Selected

        'Address Book Population On Event Flow: 7

        If Session("Acct2Sorting") IsNot Nothing Then

            If CBool(Session("Acct2Sorting")) Then
                grdAcct2SearchResults.PageIndex = CInt(Session("Acct2Page"))
            End If

        End If

    End Sub

#End Region

#Region "odsAccount2_Selecting Event"

    ''' <summary>
    ''' Runs before the data source query and acts only when Acct2Sorting holds False, meaning the
    ''' last grid action was a page change rather than a sort; a missing flag skips everything.
    ''' During a new search the start row is forced to 0, so a grid left on a later page shows the
    ''' fresh results from the first row. The start row that the select will use is then kept in
    ''' Acct2RowIndex.
    ''' </summary>
    Private Sub odsAccount2_Selecting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.ObjectDataSourceSelectingEventArgs) Handles odsAccount2.Selecting

        'Address Book Population On Event Flow: 6

        If Session("Acct2Sorting") IsNot Nothing Then

            ' The session value is an Object, so this Not is late bound; a stored Boolean False
            ' makes the test pass.
            If Not Session("Acct2Sorting") Then

                If Session("Acct2NewSearch") IsNot Nothing Then

                    If CBool(Session("Acct2NewSearch")) Then
                        e.Arguments.StartRowIndex = 0
                    End If

                End If

                ' Recorded whether or not it was reset. For example, with ten rows per page and a
                ' move to page index 2, this stores 20, or 0 if a new search is in progress.
                Session("Acct2RowIndex") = e.Arguments.StartRowIndex

            End If

        End If

    End Sub

#End Region

#End Region

#End Region

#End Region

#End Region

#Region "Lookup Grid Events..."

#Region "Events - Account 2 Grid..."

#Region "Control Events..."

#Region "GridView grdAcct2SearchResults..."

#Region "grdAcct2SearchResults_Sorting Event"

    ''' <summary>
    ''' Flags the next select as a sort, so odsAccount2_Selected restores Acct2Page and
    ''' odsAccount2_Selecting leaves the start row and Acct2RowIndex alone.
    ''' </summary>
    Private Sub grdAcct2SearchResults_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles grdAcct2SearchResults.Sorting

        log.Debug("RTS Page - grdAcct2SearchResults.Sorting")

        Session("Acct2Sorting") = True

    End Sub

#End Region

#Region "grdAcct2SearchResults_PageIndexChanging Event"

    ''' <summary>
    ''' Flags the next select as a page change and records the target page, which
    ''' odsAccount2_Selected reapplies on a later sort.
    ''' </summary>
    Private Sub grdAcct2SearchResults_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grdAcct2SearchResults.PageIndexChanging

        log.Debug("RTS Page - grdAcct2SearchResults.PageIndexChanging")

        Session("Acct2Sorting") = False
        Session("Acct2Page") = e.NewPageIndex

    End Sub

#End Region

#Region "grdAcct2SearchResults_RowCommand Event"

    ''' <summary>
    ''' Only the Select command is handled. CommandArgument is read as an index into Rows, the rows
    ''' rendered for the current page, and that row is copied into the Account 2 fields by
    ''' ProcessAcct2RowSelection.
    ''' </summary>
    Private Sub grdAcct2SearchResults_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles grdAcct2SearchResults.RowCommand

        Try
            log.Debug("RTS Page - grdAcct2SearchResults.RowCommand")

            If e.CommandName = "Select" Then
                log.Debug("Selecting Account 2 record in grid")
                ' A non-numeric argument, an out-of-range index or an error rethrown by the
                ' selection method ends in the Catch, which only logs, so the page still renders.
                Dim rowIndex As Integer = Convert.ToInt32(e.CommandArgument)
                ProcessAcct2RowSelection(grdAcct2SearchResults.Rows(rowIndex))
            End If

        Catch ex As Exception
            log.Error("RTS.grdAcct2SearchResults_RowCommand", ex)
        End Try

    End Sub

#End Region

#End Region

#End Region

#End Region

#End Region

#Region "Events - Account 3 Lookup..."

#Region "Control Events..."

#Region "Events - Account 3 Grid..."

#Region "Control Events..."

#Region "GridView grdAcct3SearchResults..."

#Region "grdAcct3SearchResults_Sorting Event"

    ''' <summary>
    ''' Account 3 counterpart of the Account 2 sort handler; setting Acct3Sorting makes
    ''' odsAccount3_Selected restore Acct3Page.
    ''' </summary>
    Private Sub grdAcct3SearchResults_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles grdAcct3SearchResults.Sorting

        log.Debug("RTS Page - grdAcct3SearchResults.Sorting")

        Session("Acct3Sorting") = True

    End Sub

#End Region

#Region "grdAcct3SearchResults_PageIndexChanging Event"

    ''' <summary>
    ''' Clears Acct3Sorting and stores the target page, so the next odsAccount3_Selecting call
    ''' records the start row and may reset it for a new search.
    ''' </summary>
    Private Sub grdAcct3SearchResults_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grdAcct3SearchResults.PageIndexChanging

        log.Debug("RTS Page - grdAcct3SearchResults.PageIndexChanging")

        Session("Acct3Sorting") = False
        Session("Acct3Page") = e.NewPageIndex

    End Sub

#End Region

#Region "grdAcct3SearchResults_RowCommand Event"

    ''' <summary>
    ''' Same flow as the Account 2 grid: the command argument indexes the displayed rows, the row
    ''' goes to ProcessAcct3RowSelection, and failures are only logged.
    ''' </summary>
    Private Sub grdAcct3SearchResults_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles grdAcct3SearchResults.RowCommand

        Try
            log.Debug("RTS Page - grdAcct3SearchResults.RowCommand")

            If e.CommandName = "Select" Then
                log.Debug("Selecting Account 3 record in grid")
                Dim rowIndex As Integer = Convert.ToInt32(e.CommandArgument)
                ProcessAcct3RowSelection(grdAcct3SearchResults.Rows(rowIndex))
            End If

        Catch ex As Exception
            log.Error("RTS.grdAcct3SearchResults_RowCommand", ex)
        End Try

    End Sub

#End Region

#End Region

#End Region

#End Region

#End Region

#End Region

#Region "Lookup Object Data Events..."

#Region "Events - Account 3 Lookup..."

#Region "Control Events..."

#Region "ObjectDataSource..."

#Region "odsAccount3_Selected Event"

    ''' <summary>
    ''' Account 3 counterpart of odsAccount2_Selected, restoring the page saved in Acct3Page after a
    ''' sort.
    ''' </summary>
    Private Sub odsAccount3_Selected(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.ObjectDataSourceStatusEventArgs) Handles odsAccount3.Selected

        'Address Book Population On Event Flow: 7

        If Session("Acct3Sorting") IsNot Nothing Then

            If CBool(Session("Acct3Sorting")) Then
                grdAcct3SearchResults.PageIndex = CInt(Session("Acct3Page"))
            End If

        End If

    End Sub

#End Region

#Region "odsAccount3_Selecting Event"

    ''' <summary>
    ''' Account 3 counterpart of odsAccount2_Selecting. It works only after a page change, forces
    ''' row 0 while Acct3NewSearch is True, and saves the start row in Acct3RowIndex.
    ''' </summary>
    Private Sub odsAccount3_Selecting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.ObjectDataSourceSelectingEventArgs) Handles odsAccount3.Selecting

        'Address Book Population On Event Flow: 6

        If Session("Acct3Sorting") IsNot Nothing Then

            If Not Session("Acct3Sorting") Then

                If Session("Acct3NewSearch") IsNot Nothing Then

                    If CBool(Session("Acct3NewSearch")) Then
                        e.Arguments.StartRowIndex = 0
                    End If

                End If

                Session("Acct3RowIndex") = e.Arguments.StartRowIndex

            End If

        End If

    End Sub

#End Region

#End Region

#End Region

#End Region

#End Region

#Region "Lookup Methods..."

#Region "Methods - Account 1 Lookup..."

    ''' <summary>
    ''' Saves the chosen search-by and match-by options to the search cookie before anything else,
    ''' so they persist even when no criteria are entered. Criteria that are blank or only
    ''' whitespace show the no-criteria message and hide the results. Otherwise the grid is bound
    ''' and its row count picks the outcome. Exceptions, including those rethrown by
    ''' ProcessAcct1RowSelection, are turned into an error message instead of propagating.
    ''' </summary>
    Private Sub ProcessFindAccount1()

        Try
            SetSearchCookieValue(SearchType.Account1, ddlAcct1SearchBy, ddlAcct1MatchBy)

            If txtFindAcct1.Text.Trim = String.Empty Then
                log.Debug("Account 1 search criteria not entered")
                DisplaySearchMessage(lblAcct1SearchMsg, SearchResults.NoCriteria, "")
                ' Every branch, including the Catch, registers its show or hide script under the
                ' same key acct1Results, so this lookup sends one show or hide script per request.
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "acct1Results", "HideCtrl('divAcct1SearchResults');", True)

            Else
                log.Debug("Attempting to search for Account 1 record(s)")

                'Set ODS
                If grdAcct1SearchResults.DataSourceID = String.Empty Then
                    log.Debug("Setting Account 1 search results grid datasource")
                    ' The data source is attached only on the first search, so the grid stays
                    ' unbound until a search is actually run.
                    grdAcct1SearchResults.DataSourceID = "odsAccount1"
                End If

                'New Search Flag
                Session("Acct1NewSearch") = True

                'Execute Search
                log.Debug("Executing Account 1 search")
                ' Acct1NewSearch is True only for the duration of this bind. The Finally block
                ' sets it back to False, so later page and sort selects are not treated as new
                ' searches.
                grdAcct1SearchResults.DataBind()

                'No Records Found
                If grdAcct1SearchResults.Rows.Count = 0 Then
                    ' Rows.Count is the number of rows rendered on the current page, not the total
                    ' number of matches, and it decides the three branches below.
                    log.Debug("No Account 1 records found")
                    DisplaySearchMessage(lblAcct1SearchMsg, SearchResults.None, "")
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "acct1Results", "HideCtrl('divAcct1SearchResults');", True)

                    'One Record Found
                ElseIf grdAcct1SearchResults.Rows.Count = 1 Then
                    ' A lone match is selected and loaded into the Account 1 fields at once,
                    ' without the result list being shown.
                    log.Debug("One Account 1 record found")
                    DisplaySearchMessage(lblAcct1SearchMsg, SearchResults.One, "")
                    ' SelectedIndex must be set first, because SelectedRow is read from it on the
                    ' next line.
                    grdAcct1SearchResults.SelectedIndex = 0
                    log.Debug("Auto-selecting Account 1 record found")
                    ProcessAcct1RowSelection(grdAcct1SearchResults.SelectedRow)

                    'Multiple Records Found
                Else
                    log.Debug("Multiple Account 1 records found")
                    DisplaySearchMessage(lblAcct1SearchMsg, SearchResults.Multiple, "")
                    ' Resetting the selection to -1 stops a row chosen in an earlier search from
                    ' staying selected in the new list.
                    grdAcct1SearchResults.SelectedIndex = -1
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "acct1Results", "ShowCtrl('divAcct1SearchResults');", True)
                End If

            End If

        Catch ex As Exception
            log.Error("RTS.ProcessFindAccount1", ex)
            DisplaySearchMessage(lblAcct1SearchMsg, SearchResults.Other, "An ERROR occurred while searching for records")
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "acct1Results", "HideCtrl('divAcct1SearchResults');", True)

        Finally
            ' Runs on every path, but it only resets a key that already exists. A blank-criteria
            ' call before any search therefore leaves Acct1NewSearch unset.
            If Not Session("Acct1NewSearch") Is Nothing Then
                Session("Acct1NewSearch") = False
            End If

        End Try

    End Sub

#End Region

#Region "Methods - Account 2 Lookup..."

    ''' <summary>
    ''' Account 2 copy of ProcessFindAccount1, using the Account 2 controls, data source and session
    ''' keys.
    ''' </summary>
    Private Sub ProcessFindAccount2()

        Try
            SetSearchCookieValue(SearchType.Account2, ddlAcct2SearchBy, ddlAcct2MatchBy)

            If txtFindAcct2.Text.Trim = String.Empty Then
                log.Debug("Account 2 search criteria not entered")
                DisplaySearchMessage(lblAcct2SearchMsg, SearchResults.NoCriteria, "")
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "acct2Results", "HideCtrl('divAcct2SearchResults');", True)

            Else
                log.Debug("Attempting to search for Account 2 record(s)")

                'Set ODS
                If grdAcct2SearchResults.DataSourceID = String.Empty Then
                    log.Debug("Setting Account 2 search results grid datasource")
                    grdAcct2SearchResults.DataSourceID = "odsAccount2"
                End If

                'New Search Flag
                Session("Acct2NewSearch") = True

                'Execute Search
                log.Debug("Executing Account 2 search")
                ' During this bind odsAccount2_Selecting sees Acct2NewSearch as True and resets
                ' the start row to 0, unless the last grid action was a sort.
                grdAcct2SearchResults.DataBind()

                'No Records Found
                If grdAcct2SearchResults.Rows.Count = 0 Then
                    log.Debug("No Account 2 records found")
                    DisplaySearchMessage(lblAcct2SearchMsg, SearchResults.None, "")
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "acct2Results", "HideCtrl('divAcct2SearchResults');", True)

                    'One Record Found
                ElseIf grdAcct2SearchResults.Rows.Count = 1 Then
                    log.Debug("One Account 2 record found")
                    DisplaySearchMessage(lblAcct2SearchMsg, SearchResults.One, "")
                    grdAcct2SearchResults.SelectedIndex = 0
                    log.Debug("Auto-selecting Account 2 record found")
                    ' ProcessAcct2RowSelection rethrows on failure, which lands in the Catch below
                    ' and shows the error message.
                    ProcessAcct2RowSelection(grdAcct2SearchResults.SelectedRow)

                    'Multiple Records Found
                Else
                    log.Debug("Multiple Account 2 records found")
                    DisplaySearchMessage(lblAcct2SearchMsg, SearchResults.Multiple, "")
                    grdAcct2SearchResults.SelectedIndex = -1
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "acct2Results", "ShowCtrl('divAcct2SearchResults');", True)
                End If

            End If

        Catch ex As Exception
            log.Error("RTS.ProcessFindAccount2", ex)
            DisplaySearchMessage(lblAcct2SearchMsg, SearchResults.Other, "An ERROR occurred while searching for records")
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "acct2Results", "HideCtrl('divAcct2SearchResults');", True)

        Finally
            If Not Session("Acct2NewSearch") Is Nothing Then
                Session("Acct2NewSearch") = False
            End If

        End Try

    End Sub

#End Region

#Region "Methods - Account 3 Lookup..."

    ''' <summary>
    ''' Account 3 copy of ProcessFindAccount1, using the Account 3 controls, data source and session
    ''' keys.
    ''' </summary>
    Private Sub ProcessFindAccount3()

        Try
            SetSearchCookieValue(SearchType.Account3, ddlAcct3SearchBy, ddlAcct3MatchBy)

            If txtFindAcct3.Text.Trim = String.Empty Then
                log.Debug("Account 3 search criteria not entered")
                DisplaySearchMessage(lblAcct3SearchMsg, SearchResults.NoCriteria, "")
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "acct3Results", "HideCtrl('divAcct3SearchResults');", True)

            Else
                log.Debug("Attempting to search for Account 3 record(s)")

                'Set ODS
                If grdAcct3SearchResults.DataSourceID = String.Empty Then
                    log.Debug("Setting Account 3 search results grid datasource")
                    grdAcct3SearchResults.DataSourceID = "odsAccount3"
                End If

                'New Search Flag
                Session("Acct3NewSearch") = True

                'Execute Search
                log.Debug("Executing Account 3 search")
                ' During this bind odsAccount3_Selecting sees Acct3NewSearch as True and starts
                ' from row 0, unless Acct3Sorting is True or unset.
                grdAcct3SearchResults.DataBind()

                'No Records Found
                If grdAcct3SearchResults.Rows.Count = 0 Then
                    log.Debug("No Account 3 records found")
                    DisplaySearchMessage(lblAcct3SearchMsg, SearchResults.None, "")
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "acct3Results", "HideCtrl('divAcct3SearchResults');", True)

                    'One Record Found
                ElseIf grdAcct3SearchResults.Rows.Count = 1 Then
                    log.Debug("One Account 3 record found")
                    DisplaySearchMessage(lblAcct3SearchMsg, SearchResults.One, "")
                    grdAcct3SearchResults.SelectedIndex = 0
                    log.Debug("Auto-selecting Account 3 record found")
                    ProcessAcct3RowSelection(grdAcct3SearchResults.SelectedRow)

                    'Multiple Records Found
                Else
                    log.Debug("Multiple Account 3 records found")
                    DisplaySearchMessage(lblAcct3SearchMsg, SearchResults.Multiple, "")
                    grdAcct3SearchResults.SelectedIndex = -1
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "acct3Results", "ShowCtrl('divAcct3SearchResults');", True)
                End If

            End If

        Catch ex As Exception
            log.Error("RTS.ProcessFindAccount3", ex)
            DisplaySearchMessage(lblAcct3SearchMsg, SearchResults.Other, "An ERROR occurred while searching for records")
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "acct3Results", "HideCtrl('divAcct3SearchResults');", True)

        Finally
            If Not Session("Acct3NewSearch") Is Nothing Then
                Session("Acct3NewSearch") = False
            End If

        End Try

    End Sub

#End Region

#Region "Methods - Select Account Grid Row..."

#Region "ProcessAcct1RowSelection"

    ''' <summary>
    ''' Copies the account number from the cell at index 1 and, when the row has a third cell, the
    ''' name from index 2; cell 0 is not read. Empty GridView cells render as &amp;nbsp;, so that
    ''' text is stripped and an empty value does not become a literal entity. The hidden field then
    ''' holds client script that hides the results, clears the search and collapses the panel. The
    ''' script uses the extender's ClientID so that $find can locate it. Errors are logged and
    ''' rethrown to the caller.
    ''' </summary>
    Private Sub ProcessAcct1RowSelection(ByVal gridViewRow As GridViewRow)

        Try
            log.Debug("Loading selected Account 1 record")

            'Store Account 1 data
            txtAcct1Number.Text = gridViewRow.Cells(1).Text.Replace("&nbsp;", String.Empty)
            ' The name column is optional: a row with only two cells leaves txtAcct1Name holding
            ' its previous text.
            If gridViewRow.Cells.Count > 2 Then
                txtAcct1Name.Text = gridViewRow.Cells(2).Text.Replace("&nbsp;", String.Empty)
            End If

            hdnAccount1.Value = "HideCtrl('divAcct1SearchResults'); ClearAcct1Search(); $find('" & CollapsiblePanelExtender1.ClientID & "').collapsePanel();"

        Catch ex As Exception
            log.Error("RTS.ProcessAcct1RowSelection", ex)
            Throw

        End Try

    End Sub

#End Region

#Region "ProcessAcct2RowSelection"

    ''' <summary>
    ''' Account 2 version of ProcessAcct1RowSelection, with the same cell layout and &amp;nbsp;
    ''' stripping. It builds its client script from CollapsiblePanelExtender2 and rethrows after
    ''' logging.
    ''' </summary>
    Private Sub ProcessAcct2RowSelection(ByVal gridViewRow As GridViewRow)

        Try
            log.Debug("Loading selected Account 2 record")

            'Store Account 2 data
            txtAcct2Number.Text = gridViewRow.Cells(1).Text.Replace("&nbsp;", String.Empty)
            If gridViewRow.Cells.Count > 2 Then
                txtAcct2Name.Text = gridViewRow.Cells(2).Text.Replace("&nbsp;", String.Empty)
            End If

            hdnAccount2.Value = "HideCtrl('divAcct2SearchResults'); ClearAcct2Search(); $find('" & CollapsiblePanelExtender2.ClientID & "').collapsePanel();"

        Catch ex As Exception
            log.Error("RTS.ProcessAcct2RowSelection", ex)
            Throw

        End Try

    End Sub

#End Region

#Region "Methods - Account 3 Lookup..."

#Region "ProcessAcct3RowSelection"

    ''' <summary>
    ''' Account 3 version of ProcessAcct1RowSelection, filling txtAcct3Number and, when there is a
    ''' third cell, txtAcct3Name. It builds hdnAccount3 from CollapsiblePanelExtender3.
    ''' </summary>
    Private Sub ProcessAcct3RowSelection(ByVal gridViewRow As GridViewRow)

        Try
            log.Debug("Loading selected Account 3 record")

            'Store Account 3 data
            txtAcct3Number.Text = gridViewRow.Cells(1).Text.Replace("&nbsp;", String.Empty)
            If gridViewRow.Cells.Count > 2 Then
                txtAcct3Name.Text = gridViewRow.Cells(2).Text.Replace("&nbsp;", String.Empty)
            End If

            hdnAccount3.Value = "HideCtrl('divAcct3SearchResults'); ClearAcct3Search(); $find('" & CollapsiblePanelExtender3.ClientID & "').collapsePanel();"

        Catch ex As Exception
            log.Error("RTS.ProcessAcct3RowSelection", ex)
            Throw

        End Try

    End Sub

#End Region

#End Region

#End Region

#Region "Methods - Set Default Search Profile Settings..."

    ''' <summary>
    ''' Pre-fills Account 1 when the user's account profile yields exactly one account. A missing
    ''' UserAcctProfile session value converts to False and only logs. CAccounts is consulted only
    ''' when the configuration shows the Account 1 section. Errors are logged but not rethrown, so
    ''' the fields keep whatever they held before.
    ''' </summary>
    Private Sub CheckForAccount1Profile()

        Dim config As CConfig = Nothing
        Dim accounts As CAccounts = Nothing
        Dim account1Num As String = String.Empty
        Dim account1Name As String = String.Empty

        Try
            'Only check for single account if User has Acct Profile
            If CBool(Session("UserAcctProfile")) Then

                log.Debug("Checking if user has one account in Acct Profile")

                'Check that Account 1 is Displayed
                config = New CConfig(_configFilePath)
                If config.DisplayAccount1Section Then

                    'Check if User has one (and only one) account in their Acct Profile
                    accounts = New CAccounts(_connectionFilePath)
                    ' When this returns True, the values left in account1Num and account1Name are
                    ' the ones written to the Account 1 text boxes.
                    If accounts.CheckForOneAccountInProfile(Session("User"), account1Num, account1Name) Then

                        'Set Account 1
                        txtAcct1Number.Text = account1Num
                        txtAcct1Name.Text = account1Name

                        'Flag only one account
                        hdnSingleAcct.Value = "1"

                        'Hide Clear Account 1 Button
                        If config.Account1Required Then
                            ' The clear control is hidden with display none only when
                            ' configuration marks Account 1 as required. When it is not required,
                            ' the single account is filled in but can still be cleared.
                            lblClearAccount1.Style.Add("display", "none")
                        End If

                        log.Debug("One Account in [" & Session("User") & "] Acct Profile")

                    End If

                End If

            Else
                log.Debug("User is not assigned to an Acct Profile")
            End If

        Catch ex As Exception
            log.Error("RTS.CheckForAccount1Profile", ex)

        Finally
            config = Nothing
            accounts = Nothing

        End Try

    End Sub

#End Region

#End Region

#Region "Prompt Button Events..."

#Region "RDI btnRDIResponse..."

#Region "btnRDIResponse_Click Event"

    Private Sub btnRDIResponse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRDIResponse.Click

        log.Debug("RTS Page - btnRDIResponse.Click")

        AfterRDIPrompt()

    End Sub

#End Region

#Region "Method - AfterRDIPrompt..."

    ''' <summary>
    ''' First applies the validated address held in Session("av") to the form. Then, unless the
    ''' session marks a validate-only run, it finishes the pending action: an AddressBook validation
    ''' saves the address book record, and any other type submits through SubmitRTS(True).
    ''' Exceptions are logged and swallowed.
    ''' </summary>
    Private Sub AfterRDIPrompt()

        Try
            log.Debug("User has responded to RDI prompt")
            UpdateWithValidatedAddress(Session("av"))

            If Not Session("ValidateOnly") Then

                'Save address to Address Book
                If Session("ValidationType") = ValidationType.AddressBook Then
                    SaveAddressBookRecord()

                    'Submit STC/RTS
                Else
                    SubmitRTS(True)
                End If

            End If

        Catch ex As Exception
            log.Error("RTS.AfterRDIPrompt", ex)

        End Try

    End Sub

#End Region

#End Region

#End Region

#Region "Address Book Edit..."

#Region "Controls"

#Region "Child Controls Bound to Countries"

#Region "ddlAddBookCountries - ddlAddBookCountries_SelectedIndexChanged..."

    ''' <summary>
    ''' Each change of country on postback is passed to SetAddBookForSelectedCountry.
    ''' </summary>
    Private Sub ddlAddBookCountries_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlAddBookCountries.SelectedIndexChanged

        SetAddBookForSelectedCountry()

    End Sub

#End Region

#End Region

#Region "Child Controls Number"

#Region "btnValidateAddBookNum - Validate Link Number"

    Private Sub btnValidateAddBookNum_Click(sender As Object, e As System.EventArgs) Handles btnValidateAddBookNum.Click

        log.Debug("Edit Address Book - btnValidateAddBookNum.Click")
        CheckShipToNumber(txtAddBookNumber, txtAddBookName, True)

    End Sub

#End Region

#End Region

#Region "Child Controls Attention"

#Region "btnAddAttn_Click"

    ''' <summary>
    ''' The modal popup is shown before focus is set on the attention name box; any failure is only
    ''' logged.
    ''' </summary>
    Private Sub btnAddAttn_Click(sender As Object, e As EventArgs) Handles btnAddAttn.Click

        Try

            log.Debug("RTS Page - btnAddAttn.Click")

            'Show the modal popup
            log.Debug("Displaying Address Book Add New Attention modal popup")
            mpeAddBookNewAttn.Show()

            'Set focus on the name
            log.Debug("Set focus on Attention Name textbox")
            txtNewAttnName.Focus()

        Catch ex As Exception
            log.Error("RTS.btnAddAttn_Click", ex)

        End Try


    End Sub

#End Region

#Region "btnDelete_Click"

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click

        log.Debug("RTS Page - btnDelete.Click")
        DeleteAddBookRecord()

    End Sub

#End Region

#Region "btnCancelAddBook_Click"

    Private Sub btnCancelAddBook_Click(sender As Object, e As EventArgs) Handles btnCancelAddBook.Click

        log.Debug("RTS Page - btnCancelAddBook.Click")
        CancelAddBookRecord()

    End Sub

#End Region

#Region "btnSaveAddBook_Click"

    Private Sub btnSaveAddBook_Click(sender As Object, e As EventArgs) Handles btnSaveAddBook.Click

        log.Debug("RTS Page - btnSaveAddBook.Click")
        ProcessAddressSave()

    End Sub

#End Region

#Region "btnClear_Click"

    Private Sub btnClear_Click(sender As Object, e As EventArgs) Handles btnClear.Click

        log.Debug("RTS Page - btnClear.Click")
        ResetAddressBook()

    End Sub

#End Region

#Region "btnAddNewAddBook_Click"

    ''' <summary>
    ''' Add New and Clear both call ResetAddressBook, so a new entry starts from the same state that
    ''' Clear produces.
    ''' </summary>
    Private Sub btnAddNewAddBook_Click(sender As Object, e As EventArgs) Handles btnAddNewAddBook.Click

        log.Debug("RTS Page - btnAddNewAddBook.Click")
        ResetAddressBook()

    End Sub

#End Region

#Region "ddlAddBookAttn_SelectedIndexChanged"

    Private Sub ddlAddBookAttn_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles ddlAddBookAttn.SelectedIndexChanged

        log.Debug("RTS Page - ddlAddBookAttn.SelectedIndexChanged")
        LoadSelectedAddBookAttnDetail()

    End Sub

#End Region

#Region "btnDelAttn_Click"

    Private Sub btnDelAttn_Click(sender As Object, e As EventArgs) Handles btnDelAttn.Click

        log.Debug("RTS Page - btnDelAttn.Click")
        DeleteAttentionInMemory()

    End Sub

#End Region

#Region "btnSaveNewAttn_ServerClick"

    ''' <summary>
    ''' The new attention is passed to SaveNewAttnInMemory, while the matching cancel button below
    ''' only clears the popup through ClearAddNewPopup.
    ''' </summary>
    Private Sub btnSaveNewAttn_ServerClick(sender As Object, e As EventArgs) Handles btnSaveNewAttn.ServerClick

        log.Debug("RTS Page - btnSaveNewAttn.ServerClick")
        SaveNewAttnInMemory()

    End Sub

#End Region

#Region "btnCancelNewAttn_ServerClick"

    Private Sub btnCancelNewAttn_ServerClick(sender As Object, e As EventArgs) Handles btnCancelNewAttn.ServerClick

        log.Debug("RTS Page - btnCancelNewAttn.ServerClick")
        ClearAddNewPopup()

    End Sub

#End Region

#End Region

#End Region

#End Region

#Region "Address Book Lookup..."

#Region "Controls"

#Region "btnAddBookSearch"

    Private Sub btnAddBookSearch_Click(sender As Object, e As EventArgs) Handles btnAddBookSearch.Click

        log.Debug("RTS Page - btnAddBookSearch.Click")
        ProcessFindAddressBook()

    End Sub

#End Region

#Region "odsAddBook..."

    ''' <summary>
    ''' Address book counterpart of odsAccount2_Selected: after a sort it moves the grid back to the
    ''' page saved in AddBookPage.
    ''' </summary>
    Private Sub odsAddBook_Selected(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.ObjectDataSourceStatusEventArgs) Handles odsAddBook.Selected

        'Address Book Population On Event Flow: 7

        If Session("AddBookSorting") IsNot Nothing Then

            If CBool(Session("AddBookSorting")) Then
                grdAddBookSearchResults.PageIndex = CInt(Session("AddBookPage"))
            End If

        End If

    End Sub

    ''' <summary>
    ''' Sets AddressSearch to AddressBook on every select, before the sort flag is checked. The rest
    ''' mirrors odsAccount2_Selecting with the AddBook keys: it resets to row 0 for a new search
    ''' after a page change and saves the start row in AddBookRowIndex.
    ''' </summary>
    Private Sub odsAddBook_Selecting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.ObjectDataSourceSelectingEventArgs) Handles odsAddBook.Selecting

        'Address Book Population On Event Flow: 6

        Session("AddressSearch") = "AddressBook"

        If Session("AddBookSorting") IsNot Nothing Then

            If Not Session("AddBookSorting") Then

                If Session("AddBookNewSearch") IsNot Nothing Then

                    If CBool(Session("AddBookNewSearch")) Then
                        e.Arguments.StartRowIndex = 0
                    End If

                End If

                Session("AddBookRowIndex") = e.Arguments.StartRowIndex

            End If

        End If

    End Sub

#End Region

#Region "Grid"

    ''' <summary>
    ''' Unlike the account grids, this handler does not log. It clears AddBookSorting and stores the
    ''' target page for odsAddBook_Selected.
    ''' </summary>
    Private Sub grdAddBookSearchResults_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grdAddBookSearchResults.PageIndexChanging

        Session("AddBookSorting") = False
        Session("AddBookPage") = e.NewPageIndex

    End Sub

    ''' <summary>
    ''' The command argument indexes the rows on the displayed page, and that row is passed to
    ''' ProcessAddressBookRowSelection. A bad index or any failure is logged and not rethrown.
    ''' </summary>
    Private Sub grdAddBookSearchResults_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles grdAddBookSearchResults.RowCommand

        Try
            log.Debug("RTS Page - grdAddBookSearchResults.RowCommand")

            If e.CommandName = "Select" Then

                log.Debug("Selecting Address Book record in grid")

                Dim rowIndex As Integer = Convert.ToInt32(e.CommandArgument)
                ProcessAddressBookRowSelection(grdAddBookSearchResults.Rows(rowIndex))

            End If

        Catch ex As Exception
            log.Error("RTS.grdAddBookSearchResults_RowCommand", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Flags the next address book select as a sort, so odsAddBook_Selected restores AddBookPage
    ''' and odsAddBook_Selecting keeps the start row.
    ''' </summary>
    Private Sub grdAddBookSearchResults_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles grdAddBookSearchResults.Sorting

        log.Debug("RTS Page - grdAddBookSearchResults.Sorting")

        Session("AddBookSorting") = True

    End Sub

#End Region

#End Region

#End Region

#Region "Address Validation..."

#Region "btnAcceptDirty Click..."

#Region "btnAcceptDirty_Click Event"

    Protected Sub btnAcceptDirty_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAcceptDirty.Click

        log.Debug("RTS Page - btnAcceptDirty.Click")

        ProcessDirtyAccept()

    End Sub

#End Region

#End Region

#Region "btnAcceptClean Click..."

#Region "btnAcceptClean_Click Event"

    Private Sub btnAcceptClean_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAcceptClean.Click

        log.Debug("RTS Page - btnAcceptClean.Click")

        ProcessCleanAccept()

    End Sub

#End Region

#End Region

#Region "btnValidate Click..."

#Region "btnValidate_Click Event"

    ''' <summary>
    ''' Starts validation with ValidationType.AddressBook and True. AddressBook is the type that
    ''' AfterRDIPrompt checks in session to save an address book record rather than call SubmitRTS.
    ''' </summary>
    Private Sub btnValidate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnValidate.Click

        log.Debug("RTS Page - btnValidate.Click")

        ProcessAddressValidation(ValidationType.AddressBook, True)

    End Sub

#End Region

#End Region

#End Region

End Class
