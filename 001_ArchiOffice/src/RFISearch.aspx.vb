' Runs the RFI search form and hands its results to the RFI list or to the report center.
' Page_Load checks the session, registers hidden fields for client script, tags the lookup
' textboxes with table names and, on first load, restores the last search inputs from session. The
' three search buttons share one handler that calls fp_SearchRFI with NEW, REDUCE or EXTEND. NEW
' replaces the stored result set, EXTEND adds new matches to it and REDUCE removes new matches
' from it, with the previous query and table kept in session. The method then saves the form
' values and either sends a record count to the report center or transfers to the list page.
#Region "Namespace"
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
#End Region

Partial Public Class RFISearch 
    Inherits System.Web.UI.Page

#Region "Declaration"
    ''' <summary>
    ''' Page fields are rebuilt on every request, so this flag is set again in Page_Load before
    ''' fp_SearchRFI reads it in the click handler.
    ''' </summary>
    Dim bRequestFromReport As Boolean
#End Region

#Region "Page Event"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' When the stored ID differs from the current session ID, the page writes the timeout
        ' message and Response.End stops the request here.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        'Register the following hiddenfields, primarily for scripts usage
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        'Whatever class you assign to the fields, will be the tablename in javascript
        Dim tablename = "rfi_contact"
        ' Client script reads these attributes, and the HiddenField attribute pairs the contact
        ' textbox with the hidden field hdncontact_id_ft.
        txtcontact_id_ft.Attributes.Add("tablename", tablename)
        txtcontact_id_ft.Attributes.Add("tablename", tablename)
        txtcontact_id_ft.Attributes.Add("HiddenField", "hdncontact_id_ft")
        ' The project name and project number boxes share the tablename project.
        tablename = "project"
        txtproject_name_ft.Attributes.Add("tablename", tablename)
        txtproject_number_ft.Attributes.Add("tablename", tablename)

        Try
            If Not IsPostBack Then
                ' Project security is fetched once and cached in session, because fp_SearchRFI
                ' reads it on every search.
                If Session("ProjectSec") Is Nothing Then
                    'Fill security for the According to Type 
                    Session("ProjectSec") = LorleNia.Security.gf_getSecurity(LorleNia.Security.SecModules.Projects)
                End If

                'Load the page controls on intial load
                Search.gf_InitilizeControlsValues(Me, "RFISearchFindControl")
            End If 'postback teminator

            ' This runs on postbacks as well, and Load comes before button events, so the flag and
            ' the requestFrom hidden field exist when a search button is handled.
            If Search.gb_RequestFromReportCenter Then
                bRequestFromReport = True
                Dim hndfieldrequestFrom As New HiddenField
                hndfieldrequestFrom.ID = "requestFrom"
                hndfieldrequestFrom.Value = "report"
                pnlmain.Controls.Add(hndfieldrequestFrom)
            End If

        Catch ex As Exception

        End Try

    End Sub
#End Region

#Region "Search"
    ''' <summary>
    ''' 'this is the new button click event, other button events are intended to handle reduce, and extend search
    ''' </summary>
    Protected Sub btnsearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles btnsearch.Click, btnreduce.Click, btnextend.Click

        ' The match uses ClientID, so it only works while each button's ClientID equals its plain
        ' ID. Any other value matches no case and nothing runs.
        Dim btn As Button = DirectCast(sender, Button)
        Select Case btn.ClientID.ToUpper
            Case "BTNSEARCH"
                fp_SearchRFI("NEW")
            Case "BTNREDUCE"
                fp_SearchRFI("REDUCE")
            Case "BTNEXTEND"
                fp_SearchRFI("EXTEND")
        End Select
    End Sub
    ''' ------------------------------------------------------------------------
    ''' <summary>
    '''     Search
    ''' </summary>
    ''' <remarks>
    ''' <para>Pre-Conditions  : </para>
    ''' <para>Post-Conditions : </para>
    ''' </remarks>
    ''' ------------------------------------------------------------------------
    Private Sub fp_SearchRFI(ByVal pSearchType As String)
        Try
            ' By default the user goes to the RFI list with the current page query value carried
            ' over. The report center supplies its own URL instead.
            Dim sRedirectURL As String = "../ListForms/RFIList.aspx?requestFromSearch=true&page=" & Request.QueryString("page")
            If Search.gb_RequestFromReportCenter Then
                sRedirectURL = Search.ReportCenterURL
            End If
            Dim searchDO As New Search
            searchDO.ListOfRelation.Add("rfi_project")
            searchDO.ListOfRelation.Add("project")
            Dim sSQLQuery As String = String.Empty
            Dim dtSearchedRecords As DataTable = Nothing
            Dim sProjectSecurityPrefix As String = String.Empty
            ' When element 56 of the cached project security is "0", results are limited to RFIs
            ' created by the current user. Single quotes in the user ID are doubled so the SQL
            ' literal stays intact.
            If Session("ProjectSec")(56) = "0" Then
                sProjectSecurityPrefix = " Where Rfi.created_by_id='" & Session("gs_user_id").ToString.Replace("'", "''") & "'"
            End If
            ' With no earlier query stored, EXTEND and REDUCE fall back to a new search. Under VB
            ' string comparison an empty stored query also counts as none.
            If Session("PreviousSearchQueryRFI") = Nothing Then
                pSearchType = "NEW"
            End If
            If pSearchType = "EXTEND" Then
                Dim dtSearchedRecordsTobeExtended As DataTable = Nothing
                ' After a NEW search the cached table is cleared, so the earlier rows come from
                ' running the stored SQL again.
                If Session("dtPreviousSearchTableRFI") Is Nothing Then
                    dtSearchedRecordsTobeExtended = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryRFI").ToString)
                Else
                    dtSearchedRecordsTobeExtended = DirectCast(Session("dtPreviousSearchTableRFI"), DataTable)
                End If
                dtSearchedRecords = searchDO.SearchResultSet(Me, ElriTec.RFIList.gs_SQL, "rfi", ElriTec.RFIList.gs_JoinClaus, sProjectSecurityPrefix, sSQLQuery, "EXTEND", "")

                If Not dtSearchedRecords Is Nothing Then
                    Session("PreviousSearchQueryRFI") = sSQLQuery
                    ' Merging and then taking distinct rows removes overlap. For example, 3
                    ' earlier rows and 2 new rows with one in common leave 4 rows.
                    dtSearchedRecords.Merge(dtSearchedRecordsTobeExtended)
                    Session("dtPreviousSearchTableRFI") = dtSearchedRecords.DefaultView.ToTable(True)
                    Search.SearchedDataTable = DirectCast(Session("dtPreviousSearchTableRFI"), DataTable)
                Else
                    ' When the new search returns nothing, the earlier rows stay as the result and
                    ' the session is left as it was.
                    Search.SearchedDataTable = dtSearchedRecordsTobeExtended
                End If
            ElseIf pSearchType = "REDUCE" Then
                Dim dtSearchedRecordsTobeReduced As DataTable = Nothing
                If Session("dtPreviousSearchTableRFI") Is Nothing Then
                    dtSearchedRecordsTobeReduced = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryRFI").ToString)
                Else
                    dtSearchedRecordsTobeReduced = DirectCast(Session("dtPreviousSearchTableRFI"), DataTable)
                End If
                dtSearchedRecords = searchDO.SearchResultSet(Me, ElriTec.RFIList.gs_SQL, "rfi", ElriTec.RFIList.gs_JoinClaus, sProjectSecurityPrefix, sSQLQuery, "", "")

                If Not dtSearchedRecords Is Nothing Then
                    Session("PreviousSearchQueryRFI") = sSQLQuery
                    Dim dtDartaTableNew As DataTable = Nothing
                    ' Rows are compared by column values. If 5 earlier rows include 2 that match
                    ' the new search, 3 remain.
                    Dim query = dtSearchedRecordsTobeReduced.AsEnumerable.Except(dtSearchedRecords.AsEnumerable, DataRowComparer.Default)
                    ' CopyToDataTable throws on an empty sequence, so an empty difference gives an
                    ' empty table with the previous columns.
                    If query IsNot Nothing AndAlso query.Count > 0 Then
                        dtDartaTableNew = query.CopyToDataTable
                    Else
                        dtDartaTableNew = dtSearchedRecordsTobeReduced.Clone()
                    End If
                    Session("dtPreviousSearchTableRFI") = dtDartaTableNew
                    If Not dtDartaTableNew Is Nothing Then
                        Search.SearchedDataTable = dtDartaTableNew
                    Else
                        Search.SearchedDataTable = dtSearchedRecordsTobeReduced
                    End If
                    ' Of the three modes, only REDUCE refreshes the searched result set here.
                    SearchedResultSet.FillSearchedResultSet(Me, "rfi", Search.SearchedDataTable)

                Else
                    'Already nothing was there
                End If

            ElseIf pSearchType = "NEW" Then

                ' The table cache is cleared so that a later EXTEND or REDUCE rebuilds the earlier
                ' rows from the query stored next.
                Session("PreviousSearchQueryRFI") = Nothing
                dtSearchedRecords = searchDO.SearchResultSet(Me, ElriTec.RFIList.gs_SQL, "rfi", ElriTec.RFIList.gs_JoinClaus, sProjectSecurityPrefix, sSQLQuery, "", "")
                Session("PreviousSearchQueryRFI") = sSQLQuery
                Session("dtPreviousSearchTableRFI") = Nothing
                Search.SearchedDataTable = dtSearchedRecords

            End If
            ' These saved values are what gf_InitilizeControlsValues restores under the key
            ' RFISearchFindControl on the next first load.
            Session("RFISearchFindControl") = searchDO.PageControlsWithValues
            Session("RFISearchFindControlHidden") = searchDO.PageControlsWithHiddenFields

            If bRequestFromReport Then
                'The report center reads the record count from this script
                Dim iTmpCount As Integer = 0
                ' With no table the reported count stays 0.
                If Not IsNothing(dtSearchedRecords) Then
                    iTmpCount = dtSearchedRecords.Rows.Count
                End If
                ClientScript.RegisterStartupScript(Page.GetType(), "close", "<script>fp_SetRecordCount(" & iTmpCount & ");</script>")
                'call the function to display the counts
                Search.gb_RequestFromReportCenter = False
                Exit Sub
            Else
                'Bring the serach result into Searchresult
                Server.Transfer(sRedirectURL)
            End If
        Catch ex As Exception
            ' Server.Transfer ends the request by raising ThreadAbortException. That exception and
            ' any other pass through this rethrow unchanged.
            Throw
        End Try
    End Sub


#End Region

End Class
