' Runs contact searches from a form of filter controls and keeps the results in session, so that
' later requests can extend or narrow the previous result set. Page_Load checks the session,
' restores saved control values on first load and marks requests that come from the report center.
' PreRender tags each filter control with a "tablename" attribute and, for some, a "MatchType"
' attribute. The search buttons call fp_SearchContact, which builds the new result table and saves
' the query, the table and the control values. It then either sends a record count back to the
' client script or transfers to the contact list page, passing query-string options along.
Imports System.Data
Imports System.Linq
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class ContactSearch
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The base URL already holds a query string, so the transfers below append further parameters
    ''' with "&amp;".
    ''' </summary>
    Dim gs_RedirectURl = "../contact/ContactList.aspx?requestFromSearch=true&Page=Contact"

#Region "PAGE LOAD"

    ''' <summary>
    ''' Set again on each request in Page_Load, which runs before the button click handlers. When
    ''' set, fp_SearchContact reports a record count instead of transferring.
    ''' </summary>
    Dim bRequestFromReport As Boolean
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A session whose stored ID differs from the current SessionID is treated as expired.
        ' Response.End stops the request after the message is written.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Call gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        ' The date-range controls get their table tag during Load, while every other control gets
        ' it in PreRender.
        drscreate_date_ft.Attributes.Add("tablename", "address")
        drsmodify_date_ft.Attributes.Add("tablename", "address")
        Try
            If Not IsPostBack Then
                ' Restores values saved under the same session key that fp_SearchContact writes
                ' after each search.
                Call Search.gf_InitilizeControlsValues(Me, "ContactSearchFindControl")
                chkflag_for_search_ft.Text = Contact.gf_GetMACSetting
            End If
            ' The report-center flag is shared through Search and cleared by fp_SearchContact. The
            ' hidden field is dynamic, so it is added again on every request that needs it.
            If Search.gb_RequestFromReportCenter = True Then
                bRequestFromReport = True
                Dim hndfld As New HiddenField
                hndfld.ID = "requestFrom"
                hndfld.Value = "report"
                pnlmain.Controls.Add(hndfld)
            End If
        Catch ex As Exception
            Throw
        End Try

    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Dim strTable As String
        strTable = "user_sync_contact"
        chkflag_for_search_ft.Attributes.Add("tablename", strTable)


        strTable = "address"
        txtsalutation_ft.Attributes.Add("tablename", strTable)
        txtfirst_name_ft.Attributes.Add("tablename", strTable)
        txtmiddle_initial_ft.Attributes.Add("tablename", strTable)
        txtlast_name_ft.Attributes.Add("tablename", strTable)
        txtcompany_name_ft.Attributes.Add("tablename", strTable)
        txtaddress1_ft.Attributes.Add("tablename", strTable)
        txtaddress2_ft.Attributes.Add("tablename", strTable)
        txtcity_ft.Attributes.Add("tablename", strTable)
        txtstate_ft.Attributes.Add("tablename", strTable)
        txtzip_ft.Attributes.Add("tablename", strTable)
        txtcountry_ft.Attributes.Add("tablename", strTable)
        ' "exect" is a value read elsewhere and must keep exactly this spelling.
        txtsalutation_ft.Attributes.Add("MatchType", "exect")


        chkdirectory_flag_ft.Attributes.Add("tablename", strTable)
        chkbilling_flag_ft.Attributes.Add("tablename", strTable)
        chkmailing_flag_ft.Attributes.Add("tablename", strTable)
        chksync_flag_ft.Attributes.Add("tablename", strTable)

        strTable = "communications"
        txtcommunication_type_id_ft.Attributes.Add("tablename", strTable)
        txtdescription_ft.Attributes.Add("tablename", strTable)
        txtextension_ft.Attributes.Add("tablename", strTable)

        strTable = "contact_misc"
        txtnotes_secure_ft.Attributes.Add("tablename", strTable)

        strTable = "project"
        txtproject_type_id_fm.Attributes.Add("tablename", strTable)
        txtProject_number_fm.Attributes.Add("tablename", strTable)
        txtProject_name_fm.Attributes.Add("tablename", strTable)

        txtcontactdescription_fm.Attributes.Add("tablename", "contact_Checkbox")

        txtProject_number_fm.Attributes.Add("MatchType", "exect")
        txtProject_name_fm.Attributes.Add("MatchType", "exect")

        strTable = "user_table"
        txtclc_user_name_fm.Attributes.Add("tablename", strTable)
        modcontact_clc_user_name_fm.Attributes.Add("tablename", strTable)
    End Sub
#End Region

#Region " SEARCH CODE "

    ''' <summary>
    ''' Dispatch compares the upper-cased ClientID with the button IDs. A ClientID that carries a
    ''' container prefix matches no case, and then no search runs.
    ''' </summary>
    Protected Sub btnsearch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnsearch.Click, btnextend.Click, btnreduce.Click
        Dim btnsender As Button = DirectCast(sender, Button)
        Select Case btnsender.ClientID.ToUpper
            Case "BTNSEARCH"
                Call fp_SearchContact("NEW")
            Case "BTNREDUCE"
                Call fp_SearchContact("REDUCE")
            Case "BTNEXTEND"
                Call fp_SearchContact("EXTEND")
        End Select
    End Sub

    ''' <summary>
    ''' "NEW" replaces the stored results. "EXTEND" unions new matches with them. "REDUCE" removes
    ''' new matches from them. Extend and reduce fall back to NEW when no previous query is stored.
    ''' </summary>
    Private Sub fp_SearchContact(ByVal pSearchType As String)
        Try
            Dim strkeyVal As String = ""
            ' The visible communication-type text is kept here while the textbox temporarily holds
            ' the hidden field's value for the search. The text is put back into the saved control
            ' values, and into the textbox only on the report path.
            Dim strcommType As String = txtcommunication_type_id_ft.Text
            If Not String.IsNullOrEmpty(txtcommunication_type_id_ft.Text) Then
                txtcommunication_type_id_ft.Text = hndcomtype.Value
            End If
            Dim objSearch As New Search()

            Dim lstrQuery As String = String.Empty
            Dim dtSearchTable As DataTable = Nothing
            ' In Visual Basic an empty string also equals Nothing, so an empty stored query also
            ' forces a new search.
            If Session("PreviousSearchQueryContact") = Nothing Then
                pSearchType = "NEW"
            End If

            If pSearchType = "EXTEND" Then 'Add result set with privious result set

                Dim dtPreviousSearchTable As DataTable = Nothing
                ' Uses the cached table when present, otherwise re-runs the stored query to
                ' rebuild the previous results.
                If Session("dtPreviousSearchTableContact") Is Nothing Then
                    dtPreviousSearchTable = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryContact").ToString())
                Else
                    dtPreviousSearchTable = DirectCast(Session("dtPreviousSearchTableContact"), DataTable)
                End If

                ' lstrQuery is saved afterwards as the previous query for the next extend or
                ' reduce.
                dtSearchTable = objSearch.SearchResultSet(Me, GlobalSQL.GetMainSQL(GlobalSQL.enModule.Contact, False, False), "contact", String.Empty, String.Empty, lstrQuery, "EXTEND", "")

                If Not dtSearchTable Is Nothing Then
                    Session("PreviousSearchQueryContact") = lstrQuery
                    ' Merge appends the previous rows to the new ones, and ToTable(True) keeps
                    ' distinct rows. For example, previous {A,B} plus new {B,C} merges to A,B,B,C
                    ' and stores A,B,C.
                    dtSearchTable.Merge(dtPreviousSearchTable)
                    Session("dtPreviousSearchTableContact") = dtSearchTable.DefaultView.ToTable(True)
                    Search.SearchedDataTable = DirectCast(Session("dtPreviousSearchTableContact"), DataTable)
                Else
                    ' When the search returns nothing, the previous results stay in place.
                    Search.SearchedDataTable = dtPreviousSearchTable
                End If
            ElseIf pSearchType = "REDUCE" Then

                Dim dtPreviousSearchTable As DataTable = Nothing

                If Session("dtPreviousSearchTableContact") Is Nothing Then
                    dtPreviousSearchTable = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryContact").ToString())
                Else
                    dtPreviousSearchTable = DirectCast(Session("dtPreviousSearchTableContact"), DataTable)
                End If

                dtSearchTable = objSearch.SearchResultSet(Me, GlobalSQL.GetMainSQL(GlobalSQL.enModule.Contact, False, False), "contact", String.Empty, String.Empty, lstrQuery, "", "")


                If Not dtSearchTable Is Nothing Then
                    Session("PreviousSearchQueryContact") = lstrQuery
                    Dim dtSearchdata As DataTable = Nothing
                    ' DataRowComparer compares rows by column values, so rows matching the new
                    ' criteria are removed. For example, previous {A,B,C} and new {B} give {A,C}.
                    Dim duResult = dtPreviousSearchTable.AsEnumerable().Except(dtSearchTable.AsEnumerable(), DataRowComparer.Default)

                    ' CopyToDataTable throws on an empty sequence, so it is only called when at
                    ' least one row remains.
                    If Not duResult Is Nothing AndAlso duResult.Count > 0 Then
                        dtSearchdata = duResult.CopyToDataTable
                    Else
                        ' When every row is removed, an empty table with the previous columns is
                        ' stored and shown.
                        dtSearchdata = dtPreviousSearchTable.Clone()
                    End If

                    Session("dtPreviousSearchTableContact") = dtSearchdata
                    If Not dtSearchdata Is Nothing Then
                        Search.SearchedDataTable = dtSearchdata
                    Else
                        Search.SearchedDataTable = dtPreviousSearchTable
                    End If
                    SearchedResultSet.FillSearchedResultSet(Me, "contact", Search.SearchedDataTable)
                End If


            ElseIf pSearchType = "NEW" Then
                ' Clears the previous query first, so a search that throws leaves no stale query
                ' behind.
                Session("PreviousSearchQueryContact") = Nothing
                dtSearchTable = objSearch.SearchResultSet(Me, GlobalSQL.GetMainSQL(GlobalSQL.enModule.Contact, False, False), "contact", String.Empty, String.Empty, lstrQuery, "", "")
                Session("PreviousSearchQueryContact") = lstrQuery
                ' Drops the cached table, so a later extend or reduce rebuilds it from this query.
                Session("dtPreviousSearchTableContact") = Nothing
                Search.SearchedDataTable = dtSearchTable
            End If

            ' The saved values keep the visible communication-type text and the hidden id, so both
            ' can be restored on the next first load.
            If Not String.IsNullOrEmpty(strcommType) Then
                If objSearch.PageControlsWithValues.Keys.Contains(txtcommunication_type_id_ft.ID) Then
                    objSearch.PageControlsWithValues(txtcommunication_type_id_ft.ID) = strcommType
                End If
                If Not objSearch.PageControlsWithValues.Keys.Contains(hndcomtype.ID) Then
                    objSearch.PageControlsWithValues.Add(hndcomtype.ID, hndcomtype.Value)
                End If
            End If
            Session("ContactSearchFindControl") = objSearch.PageControlsWithValues


            ' The report center gets only a row count taken from dtSearchTable, or 0 when no table
            ' was returned. Clearing the flag stops later requests from being treated as report
            ' requests.
            If bRequestFromReport = True Then
                Dim lreccount As Integer = 0
                If Not IsNothing(dtSearchTable) Then
                    lreccount = dtSearchTable.Rows.Count
                End If
                txtcommunication_type_id_ft.Text = strcommType
                ClientScript.RegisterStartupScript(Page.GetType, "close", "<script>fp_SetRecordCount(" & lreccount & ");</script>")
                Search.gb_RequestFromReportCenter = False
                Exit Sub
            End If

            ' Server.Transfer ends the current request, so the first matching condition below
            ' decides the target page.
            If Request.QueryString("_setTab") = "UserDetails" Then
                Server.Transfer("../Contact/Contactlist.aspx?Page=UserDetails&_setTab=UserDetails&requestFromSearch=true&AssignContact=y&UserId=" & Request.QueryString("UserId") & "")
            End If

            If Not Request.QueryString("pEventID") Is Nothing Then
                ' Only the first id of a comma-separated pEventID list is passed on.
                Server.Transfer("../Contact/ContactList.aspx?Page=Contact&_setTab=ProjectDetails&requestFromSearch=true&AssignContact=y&pEventID=" & Request.QueryString("pEventID").Split(","c)(0) & "")
            End If
            If Request.QueryString("AssignContact") = "y" Then
                Server.Transfer(gs_RedirectURl & "&LogPage=" & Request.QueryString("LogPage") & "&_id=" & Request.QueryString("_id") & "&AssignContact=y&LogID=" & Request.QueryString("LogID") & "&PName=" & Request.QueryString("PName") & "&_setTab=" & Request.QueryString("_setTab") & "")
            End If
            If Request.QueryString("AddContact") = "y" Then
                Server.Transfer(gs_RedirectURl & "&LogPage=" & Request.QueryString("LogPage") & "&_id=" & Request.QueryString("_id") & "&AddContact=y&PName=" & Request.QueryString("PName") & "&_setTab=" & Request.QueryString("_setTab") & "")
            Else
                Server.Transfer(gs_RedirectURl)
            End If

        Catch ex As Exception
            Throw
        End Try

    End Sub
#End Region



End Class
