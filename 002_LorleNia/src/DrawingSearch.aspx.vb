' Runs drawing searches and hands the results on. Page_Load checks the session, registers hidden
' fields, tags the find boxes for autocomplete, restores saved find values on first load and marks
' report-center requests. The three buttons call fp_SearchDrawing with NEW, REDUCE or EXTEND. It
' keeps the last query text and the combined result table in session, which lets later searches
' build on earlier ones. It then either transfers to the drawing list or returns a record count to
' the report center; it depends on Page_Load having set bRequestFromReport earlier in the same
' request.
Imports System.Web
Imports System.Web.HttpContext
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls

Public Class DrawingSearch
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Set only in Page_Load when the report-center flag is up. A new page instance serves each
    ''' request, so it is False otherwise.
    ''' </summary>
    Private bRequestFromReport As Boolean

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim sModuleKey As String

        ' A session whose stored ID differs from the current SessionID gets the timeout message,
        ' and Response.End stops all further processing.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            Call gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        ' AO-298 / AO-352 Register ProductFlavor & ProductMode for later use in product verification code
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        'Associate the find control with the autocompleteextender
        sModuleKey = "drawing_contact"
        txtcontact_id_ft.Attributes.Add("tablename", sModuleKey)
        txtcontact_id_ft.Attributes.Add("tablename", sModuleKey)
        ' Names the hidden field that goes with the contact find box, beside its table name.
        txtcontact_id_ft.Attributes.Add("HiddenField", "hdncontact_id_ft")
        sModuleKey = "project"
        txtproject_name_fm.Attributes.Add("tablename", sModuleKey)
        txtproject_number_fm.Attributes.Add("tablename", sModuleKey)
        txtdescription_fm.Attributes.Add("tablename", "value_lists_values")

        ' Exceptions here are swallowed, so a failed security load or restore still renders the
        ' page.
        Try
            If Not IsPostBack Then
                'Run security check once upon entry.
                If Session("ProjectSec") Is Nothing Then Session("ProjectSec") = Security.gf_getSecurity(Security.SecModules.Projects)

                ' Refills the find controls from the values that fp_SearchDrawing saved in session
                ' under the same key.
                Search.gf_InitilizeControlsValues( _
                    Me, "DrawingSearchFindControl")

            End If
            ' Runs on postbacks too, because the dynamically added hidden field is not recreated
            ' automatically.
            If Search.gb_RequestFromReportCenter = True Then
                bRequestFromReport = True
                Dim hdnRequestFrom As New HiddenField
                hdnRequestFrom.ID = "requestFrom"
                hdnRequestFrom.Value = "report"
                pnlmain.Controls.Add(hdnRequestFrom)
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

    End Sub

    ''' <summary>
    ''' Dispatches on the uppercased ClientID. If a button's ClientID changes, for example inside a
    ''' naming container, no case matches and nothing runs.
    ''' </summary>
    Protected Sub btnsearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnsearch.Click, btnreduce.Click, btnextend.Click
        Dim oButton As Button
        oButton = DirectCast(sender, Button)
        Select Case oButton.ClientID.ToUpper
            Case "BTNSEARCH"
                fp_SearchDrawing("NEW")
            Case "BTNREDUCE"
                fp_SearchDrawing("REDUCE")
            Case "BTNEXTEND"
                fp_SearchDrawing("EXTEND")
        End Select
    End Sub

    Private Sub fp_SearchDrawing(ByVal pSearchType As String)
        Try

            Dim sListURL As String
            sListURL = "../ListForms/DrawingList.aspx?requestFromSearch=true&page=" & Request.QueryString("page")
            If Search.gb_RequestFromReportCenter = True Then
                sListURL = Search.ReportCenterURL
            End If
            Dim oSearch As New Search
            oSearch.ListOfRelation.Add("project")
            oSearch.ListOfRelation.Add("drawing_Project")
            oSearch.ListOfRelation.Add("user_table")

            Dim sSQLWithoutWhereClause As String = String.Empty
            Dim dt As DataTable = Nothing
            Dim sSecurityString As String = String.Empty

            ' When character 44 of the project security string is "0", results are limited to
            ' drawings the current user created. Doubling quotes keeps the user id inside the SQL
            ' literal.
            If Session("ProjectSec")(44) = "0" Then
                sSecurityString = " Where drawing.created_by_id='" & Session("gs_user_id").ToString.Replace("'", "''") & "'"
            End If
            ' Without a stored query there is nothing to reduce or extend, so any search acts as
            ' NEW.
            If Session("PreviousSearchQueryDrawing") = Nothing Then
                pSearchType = "NEW"
            End If
            If pSearchType = "EXTEND" Then
                Dim dtPreviousSearchTable As DataTable = Nothing
                ' Uses the cached combined table if one exists; otherwise it reruns the stored
                ' query text.
                If Session("dtPreviousSearchTableDrawing") Is Nothing Then
                    dtPreviousSearchTable = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryDrawing").ToString)
                Else
                    dtPreviousSearchTable = DirectCast(Session("dtPreviousSearchTableDrawing"), DataTable)
                End If

                ' The query text stored afterwards is whatever sSQLWithoutWhereClause holds once
                ' this call returns.
                dt = oSearch.SearchResultSet(Me, GlobalSQL.GetMainSQL(GlobalSQL.enModule.Drawing, False, False), _
                                             "DRAWING", GlobalSQL.GetMainSQL(GlobalSQL.enModule.Drawing, True, False), _
                                             sSecurityString, sSQLWithoutWhereClause, "EXTEND", "")


                If Not dt Is Nothing Then

                    Session("PreviousSearchQueryDrawing") = sSQLWithoutWhereClause
                    ' The tables have no key, so Merge appends rows, and ToTable(True) drops exact
                    ' duplicates. Example: previous A,B plus new B,C becomes A,B,B,C, then A,B,C.
                    dt.Merge(dtPreviousSearchTable)
                    Session("dtPreviousSearchTableDrawing") = dt.DefaultView.ToTable(True)
                    Search.SearchedDataTable = DirectCast(Session("dtPreviousSearchTableDrawing"), DataTable)

                Else
                    ' An empty search result leaves the previous result set unchanged.
                    Search.SearchedDataTable = dtPreviousSearchTable
                End If
            ElseIf pSearchType = "REDUCE" Then

                Dim dtPreviousQuery As DataTable = Nothing

                If Session("dtPreviousSearchTableDrawing") Is Nothing Then
                    dtPreviousQuery = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryDrawing").ToString)
                Else
                    dtPreviousQuery = DirectCast(Session("dtPreviousSearchTableDrawing"), DataTable)
                End If

                dt = oSearch.SearchResultSet(Me, GlobalSQL.GetMainSQL(GlobalSQL.enModule.Drawing, False, False), _
                                           "DRAWING", GlobalSQL.GetMainSQL(GlobalSQL.enModule.Drawing, True, False), _
                                           sSecurityString, sSQLWithoutWhereClause, "", "")

                If Not dt Is Nothing Then
                    Session("PreviousSearchQueryDrawing") = sSQLWithoutWhereClause
                    Dim dtNew As DataTable = Nothing

                    ' DataRowComparer compares rows by column values, so rows matching the new
                    ' criteria are removed. Example: previous A,B,C with new match B leaves A,C.
                    Dim dv As IEnumerable(Of DataRow) = dtPreviousQuery.AsEnumerable.Except(dt.AsEnumerable(), DataRowComparer.Default)

                    If Not dv Is Nothing AndAlso dv.Count > 0 Then
                        dtNew = dv.CopyToDataTable()
                    Else
                        ' CopyToDataTable throws on an empty sequence, so Clone supplies an empty
                        ' table with the same schema.
                        dtNew = dtPreviousQuery.Clone()
                    End If
                    ' When no rows remain, an empty table with the same columns is stored and
                    ' shown.
                    Session("dtPreviousSearchTableDrawing") = dtNew
                    If Not dtNew Is Nothing Then
                        Search.SearchedDataTable = dtNew
                    Else
                        Search.SearchedDataTable = dtPreviousQuery.Clone()
                    End If
                    ' REDUCE is the only branch that fills the searched result set here.
                    SearchedResultSet.FillSearchedResultSet(Me, "DRAWING", Search.SearchedDataTable)
                End If

            ElseIf pSearchType = "NEW" Then

                Session("PreviousSearchQueryDrawing") = Nothing
                dt = oSearch.SearchResultSet(Me, GlobalSQL.GetMainSQL(GlobalSQL.enModule.Drawing, False, False), _
                                             "DRAWING", GlobalSQL.GetMainSQL(GlobalSQL.enModule.Drawing, True, False), _
                                             sSecurityString, sSQLWithoutWhereClause, "", "")

                Session("PreviousSearchQueryDrawing") = sSQLWithoutWhereClause
                ' Clearing the cache makes the next EXTEND or REDUCE start from the stored query
                ' of this search.
                Session("dtPreviousSearchTableDrawing") = Nothing

                Search.SearchedDataTable = dt
            End If
            ' Saved so the find controls can be restored when the page is next entered.
            Session("DrawingSearchFindControl") = oSearch.PageControlsWithValues
            Session("DrawingSearchFindControlHidden") = oSearch.PageControlsWithHiddenFields
            If bRequestFromReport = True Then
                Dim iRecCount As Integer = 0
                If Not IsNothing(dt) Then
                    iRecCount = dt.Rows.Count()
                End If

                ' The count comes from dt, the latest search rows. For REDUCE, those are the
                ' matched rows, not the rows that remain.
                ClientScript.RegisterStartupScript(Me.Page.GetType(), "close", "<script>fp_SetRecordCount(" & iRecCount & ");</script>")
                ' Reset so the next search goes to the list page again.
                Search.gb_RequestFromReportCenter = False
            Else
                ' Server.Transfer ends the current request, so no code after it runs.
                Server.Transfer(sListURL)
            End If
        Catch ex As Exception
            ' Rethrows the exception unchanged, which includes the request end caused by
            ' Server.Transfer.
            Throw
        End Try

    End Sub
End Class
