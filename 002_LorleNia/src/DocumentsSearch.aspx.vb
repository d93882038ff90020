' Runs the document search form and passes its results to the document list. Page_Load turns away
' an expired session, hands the form to Search on first load and notes a call from the report
' center, and PreRender tags the free-text fields with table names. The three search buttons all
' reach fp_SearchDocuments, which runs a new search, widens the previous result (EXTEND) or
' removes rows from it (REDUCE). The last query text and result table are kept in session so that
' the next refinement can build on them. The routine then either reports a row count to the
' calling report script or transfers to DocumentList.aspx.
Imports System.Web.UI.WebControls

Public Class DocumentsSearch
    Inherits System.Web.UI.Page
#Region " Web Form Designer Generated Code "
    ''' <summary>
    ''' Set in Page_Load when Search reports a report-center request, and read in fp_SearchDocuments
    ''' to send a record count to fp_SetRecordCount instead of transferring to the list.
    ''' </summary>
    Private bRequestFromReport As Boolean
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' When the session ID stored in session differs from the current one, the timeout message
        ' is written and Response.End stops the page, so no search code runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()  'END PROCESSING HERE
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        'checking if user has selected Document list from Reports center. If requested from Document List then dopn't populate in earch fields.
        Try
            ' Field values are set only on the first load, using the same session key that
            ' fp_SearchDocuments fills with the form's values; on a postback the posted values
            ' stand.
            If Not IsPostBack Then Search.gf_InitilizeControlsValues(Me, "DocumentSearchControl")
            ' The requestFrom hidden field is added on every load while the shared flag is set, so
            ' client script sees it after postbacks too.
            If Search.gb_RequestFromReportCenter = True Then
                bRequestFromReport = True
                Dim hdnReqFrom As New HiddenField
                hdnReqFrom.ID = "requestFrom"
                hdnReqFrom.Value = "report"
                pnlmain.Controls.Add(hdnReqFrom)
            End If

        Catch ex As Exception

        End Try

        AOCulture.gf_AddDateFormatInfo(Me)
    End Sub
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender

        ' One variable is reassigned before each group, so a box moved to another group must sit
        ' below the matching assignment.
        Dim szTablename As String = "project"
        txtproject_number_ft.Attributes.Add("tablename", szTablename)
        txtproject_name_ft.Attributes.Add("tablename", szTablename)

        szTablename = "contact"
        txtcontact_name_ft.Attributes.Add("tablename", szTablename)

        szTablename = "user_table"
        txtclc_user_name_ft.Attributes.Add("tablename", szTablename)
        txtcclc_user_name_ft.Attributes.Add("tablename", szTablename)
        txtmclc_user_name_ft.Attributes.Add("tablename", szTablename)

        szTablename = "email"
        txtemail_sent_on_ft.Attributes.Add("tablename", szTablename)
        txtemail_to_ft.Attributes.Add("tablename", szTablename)
        txtemail_from_ft.Attributes.Add("tablename", szTablename)
        txtemail_cc_ft.Attributes.Add("tablename", szTablename)
        txtemail_bcc_ft.Attributes.Add("tablename", szTablename)
        txtemail_subject_ft.Attributes.Add("tablename", szTablename)
        txtemail_text_body_ft.Attributes.Add("tablename", szTablename)

        szTablename = "email_attachment"
        txtfilename_original_ft.Attributes.Add("tablename", szTablename)

    End Sub
#End Region
    ''' <summary>
    ''' The upper-cased ClientID picks the mode, so the cases match only while each button's
    ''' ClientID is its bare id; an unmatched ID does nothing.
    ''' </summary>
    Protected Sub btnsearch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnsearch.Click, btnextend.Click, btnreduce.Click
        Dim btnTarget As Button = sender
        Select Case btnTarget.ClientID.ToUpper()
            Case "BTNSEARCH"
                Call fp_SearchDocuments("NEW")
            Case "BTNREDUCE"
                Call fp_SearchDocuments("REDUCE")
            Case "BTNEXTEND"
                Call fp_SearchDocuments("EXTEND")
        End Select

    End Sub
    Private Sub fp_SearchDocuments(ByVal pSearchType As String)
        Try
            ' String.Concat turns a missing Refined parameter into an empty string, so the dates
            ' are normalised unless Refined is exactly "true".
            If String.Concat(Request.QueryString("Refined"), "") <> "true" Then
                If txtcreate_date.Text.Trim <> "" Then
                    ' A date typed in the user's culture is converted to the system form, passed
                    ' through gf_GetMeDate, then parsed again and rewritten as MM/dd/yyyy, so the
                    ' search always receives month-first text.
                    txtcreate_date.Text = gf_GetMeDate(AOCulture.gf_ConvertToSystemDate(txtcreate_date.Text)).ToString
                    Dim parsedDate As Date = CDate(txtcreate_date.Text)
                    Dim myDateString As String
                    myDateString = parsedDate.ToString("MM/dd/yyyy")
                    txtcreate_date.Text = myDateString
                End If
                If txtmodify_date.Text.Trim <> "" Then
                    txtmodify_date.Text = gf_GetMeDate(AOCulture.gf_ConvertToSystemDate(txtmodify_date.Text))
                    Dim parsedDate As Date = CDate(txtmodify_date.Text)
                    Dim myDateString As String = parsedDate.ToString("MM/dd/yyyy")
                    txtmodify_date.Text = myDateString
                End If
            End If

            Dim contactJoin As String = ""
            ' The contact join is added only when a contact filter is filled in.
            If txtcontact_name_ft.Text <> "" Then
                contactJoin = " LEFT JOIN document_contact dc  ON dc.document_id=Document.document_id LEFT JOIN contact  ON dc.contact_id=contact.contact_id "
            End If


            Dim szPageLink As String = ""
            If Not Request.QueryString("Page") Is Nothing Then
                szPageLink = "../ListForms/DocumentList.aspx?requestFromSearch=true&Page=" & Request.QueryString("Page") & ""
            Else
                szPageLink = "../ListForms/DocumentList.aspx?requestFromSearch=true"
            End If
            Dim oSearch As New Search
            oSearch.ListOfRelation.Add("document")
            oSearch.ListOfRelation.Add("document_project")
            oSearch.ListOfRelation.Add("document_contact")
            oSearch.ListOfRelation.Add("project")
            oSearch.ListOfRelation.Add("contact")
            oSearch.ListOfRelation.Add("user_table")

            Dim szPreviousSearchResult As String = String.Empty

            Dim oSearchedDataTable As DataTable = Nothing

            ' With no stored query there is nothing to extend or reduce, so either request falls
            ' back to a new search.
            If Session("PreviousSearchQueryDoc") = Nothing Then
                pSearchType = "NEW"
            End If

            If pSearchType = "EXTEND" Then

                Dim dtFirstTable As DataTable = Nothing
                'Getting the search table from session (latest table)
                If (Session("dtPreviousSearchTableDoc") Is Nothing) Then
                    dtFirstTable = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryDoc").ToString())
                Else
                    dtFirstTable = CType(Session("dtPreviousSearchTableDoc"), DataTable)
                End If


                oSearchedDataTable = oSearch.SearchResultSet(Me, GlobalSQL.GetMainSQL(GlobalSQL.enModule.Document, False, False), "Document", GlobalSQL.GetMainSQL(GlobalSQL.enModule.Document, True, False) & contactJoin, GlobalSQL.GetMainSQL(GlobalSQL.enModule.Document, False, True), szPreviousSearchResult, "EXTEND", "")

                If (Not oSearchedDataTable Is Nothing) Then
                    Session("PreviousSearchQueryDoc") = szPreviousSearchResult
                    ' Merge appends the earlier rows and ToTable(True) keeps only rows that are
                    ' distinct across all columns: earlier rows A,B and found rows B,C give A,B,C.
                    oSearchedDataTable.Merge(dtFirstTable)
                    Session("dtPreviousSearchTableDoc") = oSearchedDataTable.DefaultView.ToTable(True)

                    Search.SearchedDataTable = CType(Session("dtPreviousSearchTableDoc"), DataTable)

                Else
                    ' If the extending search returns nothing, the earlier result is shown and
                    ' neither session value changes.
                    Search.SearchedDataTable = dtFirstTable
                End If
            ElseIf pSearchType = "REDUCE" Then
                Dim dtLastTable As DataTable = Nothing
                'Getting the search table from session (latest table)
                If (Session("dtPreviousSearchTableDoc") Is Nothing) Then
                    dtLastTable = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryDoc").ToString())
                Else
                    dtLastTable = CType(Session("dtPreviousSearchTableDoc"), DataTable)
                End If

                ' Unlike NEW and EXTEND, this call passes the fourth SQL part and the mode empty;
                ' the rows it finds are the ones to remove.
                oSearchedDataTable = oSearch.SearchResultSet(Me, GlobalSQL.GetMainSQL(GlobalSQL.enModule.Document, False, False), "Document", GlobalSQL.GetMainSQL(GlobalSQL.enModule.Document, True, False) & contactJoin, String.Empty, szPreviousSearchResult, "", "")
                If (Not oSearchedDataTable Is Nothing) Then
                    Session("PreviousSearchQueryDoc") = szPreviousSearchResult
                    Dim result As DataTable = Nothing
                    ' DataRowComparer.Default compares rows by their column values, so earlier
                    ' rows A,B,C minus found row B give A,C.
                    Dim diffQuery = dtLastTable.AsEnumerable().Except(oSearchedDataTable.AsEnumerable(), DataRowComparer.Default)
                    ' CopyToDataTable throws on an empty sequence, so an empty difference gives an
                    ' empty table with the earlier columns.
                    If (diffQuery IsNot Nothing) AndAlso (diffQuery.Count > 0) Then
                        result = diffQuery.CopyToDataTable()
                    Else
                        result = dtLastTable.Clone()
                    End If
                    ' When nothing remains, the empty table is cached and shown.
                    Session("dtPreviousSearchTableDoc") = result

                    If (Not result Is Nothing) Then
                        Search.SearchedDataTable = result
                    Else
                        Search.SearchedDataTable = dtLastTable
                    End If
                    ' Only this branch fills the result set here; the other modes only set
                    ' Search.SearchedDataTable.
                    SearchedResultSet.FillSearchedResultSet(Me, "Document", Search.SearchedDataTable)
                End If

            ElseIf pSearchType = "NEW" Then
                ' The stored query is cleared before the call and the cached table after it, so
                ' the next refinement starts from this search's query.
                Session("PreviousSearchQueryDoc") = Nothing
                oSearchedDataTable = oSearch.SearchResultSet(Me, GlobalSQL.GetMainSQL(GlobalSQL.enModule.Document, False, False), "Document", GlobalSQL.GetMainSQL(GlobalSQL.enModule.Document, True, False) & contactJoin, GlobalSQL.GetMainSQL(GlobalSQL.enModule.Document, False, True), szPreviousSearchResult, "", "")
                Session("PreviousSearchQueryDoc") = szPreviousSearchResult
                Session("dtPreviousSearchTableDoc") = Nothing
                Search.SearchedDataTable = oSearchedDataTable

            End If
            ' Saved under the key that Page_Load passes to Search on the next first load.
            Session("DocumentSearchControl") = oSearch.PageControlsWithValues

            'check request is from report object  script for child form   - window refresh 
            If bRequestFromReport Then
                Dim iRecordCount As Integer = 0
                ' After EXTEND this table also holds the merged earlier rows, and after REDUCE it
                ' holds the rows that the reducing query matched; with no table the count is 0.
                If Not IsNothing(oSearchedDataTable) Then
                    iRecordCount = oSearchedDataTable.Rows.Count
                End If
                ClientScript.RegisterStartupScript(Page.GetType(), "close", "<script>fp_SetRecordCount(" & iRecordCount & ");</script>")
                ' Clearing the shared flag keeps a later search from being treated as a
                ' report-center request.
                Search.gb_RequestFromReportCenter = False
            ElseIf Request.QueryString("AssignDocument") = "y" Then
                ' The assignment parameters are URL-encoded onto the list link. Server.Transfer
                ' keeps the browser's URL and ends the request by raising the ThreadAbortException
                ' that is caught below.
                Server.Transfer(szPageLink & "&LogPage=" & Server.UrlEncode(Request.QueryString("LogPage")) & "&cancel=" & Server.UrlEncode(Request.QueryString("cancel")) & "&_id=" & Server.UrlEncode(Request.QueryString("_id")) & "&AssignDocument=y&LogID=" & Server.UrlEncode(Request.QueryString("LogID")) & "&PName=" & Server.UrlEncode(Request.QueryString("PName")) & "") 'ADDED CANCEL ON 25-11-2011
            Else
                Server.Transfer(szPageLink)
            End If


        Catch ex As Threading.ThreadAbortException
            ' Server.Transfer ends the request this way; it is raised again after this Catch.
        Catch ex As Exception
            ' An alert, not an error page: a search on the created-by or modified-by name fails in
            ' the query, and the user keeps the form.
            Alert.Show("The search could not be run. Check the search fields and try again.")
        End Try
    End Sub
End Class
