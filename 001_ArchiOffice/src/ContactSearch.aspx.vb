' Runs the contact search form: it turns away requests whose stored session ID does not match the
' current one, refills the filter controls from criteria saved on an earlier search, and tags each
' filter control with the table it searches. The search, reduce and extend buttons all lead to
' fp_SearchContact, which runs a new search or combines it with the previous result kept in
' session. It saves the criteria and rows under session keys that Page_Load and later searches
' read back. It then either sends a record count to client script when the report center asked for
' the search, or transfers to the contact list with the caller's query values.
Imports System.Web
Imports System.Data.SqlClient
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO

Public Class ContactSearch
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Base list URL; later values are appended to it with "&amp;" because it already carries a
    ''' query string.
    ''' </summary>
    Dim gs_RedirectURl As Object = "../contact/ContactList.aspx?requestFromSearch=true&Page=Contact"
    ''' <summary>
    ''' Instance field, so it is False on every request until Page_Load sets it; Load runs before
    ''' the button handlers that read it.
    ''' </summary>
    Dim bRequestFromReport As Boolean
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A mismatch writes the timeout message and ends the response, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        drscreate_date_ft.Attributes.Add("tablename", "address")
        drsmodify_date_ft.Attributes.Add("tablename", "address")
        Try
            If Not IsPostBack Then
                ' Runs only on first load, refilling controls from the dictionary that
                ' fp_SearchContact saves under the same "ContactSearchFindControl" key.
                Search.gf_InitilizeControlsValues(Me, "ContactSearchFindControl")
                chkflag_for_search_ft.Text = Contact.gf_GetMACSetting()
            End If
            ' The hidden "requestFrom" field is added again on every request while the flag is
            ' set; fp_SearchContact clears the flag after a report search.
            If Search.gb_RequestFromReportCenter = True Then
                bRequestFromReport = True
                Dim hfRecordCountFromSearch As New System.Web.UI.WebControls.HiddenField
                hfRecordCountFromSearch.ID = "requestFrom"
                hfRecordCountFromSearch.Value = "report"
                pnlmain.Controls.Add(hfRecordCountFromSearch)
            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Runs after the button handlers of the same request, so these attributes reach the page as it
    ''' is rendered. Matching is set to "exect" on the salutation, project number and project name
    ''' fields.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        'Add the tablename attribute to the fields in order to search.
        Dim tablename As String
        tablename = "user_sync_contact"
        chkflag_for_search_ft.Attributes.Add("tablename", tablename)
        'address
        tablename = "address"
        txtsalutation_ft.Attributes.Add("tablename", tablename)
        txtfirst_name_ft.Attributes.Add("tablename", tablename)
        txtmiddle_initial_ft.Attributes.Add("tablename", tablename)
        txtlast_name_ft.Attributes.Add("tablename", tablename)
        txtcompany_name_ft.Attributes.Add("tablename", tablename)
        txtaddress1_ft.Attributes.Add("tablename", tablename)
        txtaddress2_ft.Attributes.Add("tablename", tablename)
        txtcity_ft.Attributes.Add("tablename", tablename)
        txtstate_ft.Attributes.Add("tablename", tablename)
        txtzip_ft.Attributes.Add("tablename", tablename)
        txtcountry_ft.Attributes.Add("tablename", tablename)
        txtsalutation_ft.Attributes.Add("MatchType", "exect")
        'Added for search flag present in address table
        chkdirectory_flag_ft.Attributes.Add("tablename", tablename)
        chkbilling_flag_ft.Attributes.Add("tablename", tablename)
        chkmailing_flag_ft.Attributes.Add("tablename", tablename)
        chksync_flag_ft.Attributes.Add("tablename", tablename)
        'communications
        tablename = "communications"
        txtcommunication_type_id_ft.Attributes.Add("tablename", tablename)
        txtdescription_ft.Attributes.Add("tablename", tablename)
        txtextension_ft.Attributes.Add("tablename", tablename)

        tablename = "contact_misc"
        txtnotes_secure_ft.Attributes.Add("tablename", tablename)

        tablename = "project"
        txtproject_type_id_fm.Attributes.Add("tablename", tablename)
        txtProject_number_fm.Attributes.Add("tablename", tablename)
        txtProject_name_fm.Attributes.Add("tablename", tablename)
        txtcontactdescription_fm.Attributes.Add("tablename", "contact_Checkbox")
        txtProject_number_fm.Attributes.Add("MatchType", "exect")
        txtProject_name_fm.Attributes.Add("MatchType", "exect")

        tablename = "user_table"
        txtclc_user_name_fm.Attributes.Add("tablename", tablename)
        modcontact_clc_user_name_fm.Attributes.Add("tablename", tablename)

    End Sub
    ''' <summary>
    ''' The handler dispatches on the upper-cased ClientID, so a button whose client ID is not one
    ''' of these three strings starts no search.
    ''' </summary>
    Protected Sub btnsearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnreduce.Click, btnextend.Click, btnsearch.Click
        Dim thisButton As Button = CType(sender, Button)
        Select Case thisButton.ClientID.ToUpper
            Case "BTNSEARCH"
                fp_SearchContact("NEW")
            Case "BTNREDUCE"
                fp_SearchContact("REDUCE")
            Case "BTNEXTEND"
                fp_SearchContact("EXTEND")
        End Select
    End Sub
    ''' <summary>
    ''' pSearchType is "NEW", "EXTEND" or "REDUCE"; the last two combine the new result with the
    ''' previous rows kept in Session("dtPreviousSearchTableContact").
    ''' </summary>
    Private Sub fp_SearchContact(ByVal pSearchType As String)
        Try
            Dim ls_DirectDBSearchText As String = ""
            ' The typed communication IDs are kept here while the textbox is swapped to the hidden
            ' field's value for the search. They are restored into the saved criteria further down
            ' and, in report mode, into the textbox.
            Dim CommTypeIDs As String = txtcommunication_type_id_ft.Text
            If Not String.IsNullOrEmpty(txtcommunication_type_id_ft.Text) Then
                txtcommunication_type_id_ft.Text = hndcomtype.Value
            End If

            Dim oSearch As New Search
            Dim qsSearchQuery As String = String.Empty
            Dim dtPreviousSearch As DataTable = Nothing
            ' With no previous query there is nothing to combine, so an extend or reduce runs as a
            ' new search.
            If Session("PreviousSearchQueryContact") = Nothing Then
                pSearchType = "NEW"
            End If
            If pSearchType = "EXTEND" Then
                Dim dtPreviousSearchData As DataTable = Nothing
                ' If no result table is cached, the previous rows are rebuilt by rerunning the
                ' stored query string.
                If Session("dtPreviousSearchTableContact") Is Nothing Then
                    dtPreviousSearchData = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryContact").ToString())
                Else
                    dtPreviousSearchData = CType(Session("dtPreviousSearchTableContact"), DataTable)
                End If

                dtPreviousSearch = oSearch.SearchResultSet(Me, ContactList.gs_SQL, "contact", String.Empty, String.Empty, qsSearchQuery, "EXTEND", "")

                If Not dtPreviousSearch Is Nothing Then
                    Session("PreviousSearchQueryContact") = qsSearchQuery
                    ' Union: previous rows are appended to the new result, then ToTable(True)
                    ' keeps one copy of rows that are equal in every column. For example, new
                    ' {A,B} and previous {B,C} give {A,B,C}.
                    dtPreviousSearch.Merge(dtPreviousSearchData)
                    Session("dtPreviousSearchTableContact") = dtPreviousSearch.DefaultView.ToTable(True)

                    Search.SearchedDataTable = CType(Session("dtPreviousSearchTableContact"), DataTable)
                Else
                    Search.SearchedDataTable = dtPreviousSearchData
                End If
            ElseIf pSearchType = "REDUCE" Then
                Dim dtPreviousSearchData As DataTable = Nothing
                If Session("dtPreviousSearchTableContact") Is Nothing Then
                    dtPreviousSearchData = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryContact").ToString())
                Else
                    dtPreviousSearchData = CType(Session("dtPreviousSearchTableContact"), DataTable)
                End If
                dtPreviousSearch = oSearch.SearchResultSet(Me, ContactList.gs_SQL, "contact", String.Empty, String.Empty, qsSearchQuery, "", "")
                If Not dtPreviousSearch Is Nothing Then
                    Session("PreviousSearchQueryContact") = qsSearchQuery
                    Dim deletedRows As IEnumerable(Of DataRow)
                    Dim dtDeleted As DataTable = Nothing
                    ' Except uses DataRowComparer, so rows are compared by column values, not by
                    ' reference. It keeps the previous rows absent from the new result: previous
                    ' {A,B,C} and new {B} leave {A,C}.
                    deletedRows = dtPreviousSearchData.AsEnumerable().Except(dtPreviousSearch.AsEnumerable(), DataRowComparer.Default)
                    ' CopyToDataTable throws on an empty sequence, so when every row matched,
                    ' an empty table with the previous columns is used instead.
                    If Not deletedRows Is Nothing AndAlso deletedRows.Count > 0 Then
                        dtDeleted = deletedRows.CopyToDataTable
                    Else
                        dtDeleted = dtPreviousSearchData.Clone()
                    End If
                    Session("dtPreviousSearchTableContact") = dtDeleted
                    If Not dtDeleted Is Nothing Then
                        Search.SearchedDataTable = dtDeleted
                    Else
                        Search.SearchedDataTable = dtPreviousSearchData
                    End If
                    ' Only this branch refreshes the searched result set here.
                    SearchedResultSet.FillSearchedResultSet(Me, "contact", Search.SearchedDataTable)
                End If
            ElseIf pSearchType = "NEW" Then
                ' The previous query is cleared before the search and replaced with the new query
                ' string afterward.
                Session("PreviousSearchQueryContact") = Nothing
                dtPreviousSearch = oSearch.SearchResultSet(Me, ContactList.gs_SQL, "contact", String.Empty, String.Empty, qsSearchQuery, "", "")
                Session("PreviousSearchQueryContact") = qsSearchQuery
                ' Clearing the cached table makes a later extend or reduce rebuild the previous
                ' rows from the new query string.
                Session("dtPreviousSearchTableContact") = Nothing
                Search.SearchedDataTable = dtPreviousSearch
            End If

            ' The saved criteria get the typed IDs back, plus the hidden value, so the next first
            ' load shows what the user entered.
            If Not (String.IsNullOrEmpty(CommTypeIDs)) Then
                If oSearch.PageControlsWithValues.Keys.Contains(txtcommunication_type_id_ft.ID) Then
                    oSearch.PageControlsWithValues(txtcommunication_type_id_ft.ID) = CommTypeIDs
                End If
                If Not oSearch.PageControlsWithValues.Keys.Contains(hndcomtype.ID) Then
                    oSearch.PageControlsWithValues.Add(hndcomtype.ID, hndcomtype.Value)
                End If
            End If
            Session("ContactSearchFindControl") = oSearch.PageControlsWithValues

            ' The count comes from dtPreviousSearch. For an extend this is the merged table before
            ' duplicates are removed; for a reduce it is the new result rather than the reduced
            ' set.
            If bRequestFromReport Then
                Dim recordCount As Integer = 0
                If Not IsNothing(dtPreviousSearch) Then
                    recordCount = dtPreviousSearch.Rows.Count
                End If
                txtcommunication_type_id_ft.Text = CommTypeIDs
                ClientScript.RegisterStartupScript(Me.Page.GetType(), "close", "<script>fp_SetRecordCount(" & recordCount & ");</script>")
                ' The flag is cleared so the next search transfers normally; Exit Sub skips every
                ' transfer below.
                Search.gb_RequestFromReportCenter = False
                Exit Sub
            End If
            ' Server.Transfer ends the current request, so the first matching condition below
            ' decides the target. The exception it raises is passed on by the rethrow at the end.
            If Request.QueryString("_setTab") = "UserDetails" Then
                Server.Transfer("../Contact/ContactList.aspx?Page=UserDetails&_setTab=UserDetails&requestFromSearch=true&AssignContact=y&UserId=" & Request.QueryString("UserId"))
            End If
            If Not Request.QueryString("pEventID") Is Nothing Then
                ' Only the first of the comma-separated event IDs is passed on.
                Server.Transfer("../Contact/ContactList.aspx?Page=Contact&_setTab=ProjectDetails&requestFromSearch=true&AssignContact=y&pEventID=" & Request.QueryString("pEventID").Split(","c)(0))
            End If

            If Request.QueryString("AssignContact") = "y" Then
                Server.Transfer(gs_RedirectURl & "&LogPage=" & Request.QueryString("LogPage") & "&_id=" & Request.QueryString("_id") & "&AssignContact=y&LogID=" & Request.QueryString("LogID") & "&PName=" & Request.QueryString("PName") & "&_setTab=" & Request.QueryString("_setTab") & "&FromSearch=" & Request.QueryString("FromSearch") & "")
            End If
            ' Reached only when no earlier transfer ran. Without AddContact it falls back to the
            ' bare list URL.
            If Request.QueryString("AddContact") = "y" Then
                Server.Transfer(gs_RedirectURl & "&LogPage=" & Request.QueryString("LogPage") & "&_id=" & Request.QueryString("_id") & "&AddContact=y&PName=" & Request.QueryString("PName") & "&_setTab=" & Request.QueryString("_setTab") & "")
            Else
                Server.Transfer(gs_RedirectURl)
			End If
		Catch ex As Exception
			Throw
		End Try
	End Sub

End Class
