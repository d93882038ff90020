' Runs the document search form: it checks the session, restores the form's earlier values, tags
' the text boxes with their table names and turns a button click into a search. Each search is a
' new search, an extend (the union with the previous result) or a reduce (the previous result
' minus the new matches). Two session keys carry the previous query and result table between
' requests. The result then goes to the document list page, or, for a report-center request, only
' the row count goes back to client script.
#Region " Option Statements "

Option Explicit On

#End Region

#Region " Imports "

Imports System.Web.UI
Imports System.Web.UI.WebControls

#End Region

Partial Public Class DocumentsSearch
    Inherits System.Web.UI.Page

#Region " Private Consts & Vars "

    ''' <summary>
    ''' Set again on every request by Page_Load and read later in the same request by
    ''' fp_SearchDocuments, so it is False unless the report-center flag was seen on this request.
    ''' </summary>
    Private bRequestFromReport As Boolean

#End Region

#Region " Page Events "

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        'Check valid Session.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        'fetch & pass prod flavor
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)

        'fetch & pass device-mode (iPad-vs-Desktop)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        Try

            ' On the first load, the form is filled from the control values that
            ' fp_SearchDocuments stored under "DocumentSearchControl", so the last search's
            ' criteria reappear.
            If Not IsPostBack Then 'Reset the related place holders
                Search.gf_InitilizeControlsValues(Me, "DocumentSearchControl")
            End If

            ' The hidden "requestFrom" field tells the client that this is a report request, and
            ' the flag makes the search send back a count instead of transferring to the list
            ' page.
            If Search.gb_RequestFromReportCenter Then
                bRequestFromReport = True
                Dim hdnRequestFrom As New HiddenField
                hdnRequestFrom.ID = "requestFrom"
                hdnRequestFrom.Value = "report"
                pnlmain.Controls.Add(hdnRequestFrom)
            End If

        Catch ex As Exception
        End Try
        ' This sits outside the Try, so the date format info is still added when a step above
        ' throws.
        AOCulture.gf_AddDateFormatInfo(Me)
    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        'Sets attibutes for autocomplete 
        Dim strTableName As String

        'Project
        strTableName = "project"
        ' Each text box gets a "tablename" HTML attribute naming the table its autocomplete values
        ' come from, grouped here by table.
        txtproject_number_ft.Attributes.Add("tablename", strTableName)
        txtproject_name_ft.Attributes.Add("tablename", strTableName)

        'Contact
        strTableName = "contact"
        txtcontact_name_ft.Attributes.Add("tablename", strTableName)

        'User
        strTableName = "user_table"
        txtclc_user_name_ft.Attributes.Add("tablename", strTableName)
        txtcclc_user_name_ft.Attributes.Add("tablename", strTableName)
        txtmclc_user_name_ft.Attributes.Add("tablename", strTableName)

        'Email
        strTableName = "email"
        txtemail_sent_on_ft.Attributes.Add("tablename", strTableName)
        txtemail_to_ft.Attributes.Add("tablename", strTableName)
        txtemail_from_ft.Attributes.Add("tablename", strTableName)
        txtemail_cc_ft.Attributes.Add("tablename", strTableName)
        txtemail_bcc_ft.Attributes.Add("tablename", strTableName)
        txtemail_subject_ft.Attributes.Add("tablename", strTableName)
        txtemail_text_body_ft.Attributes.Add("tablename", strTableName)

        'Email Attachment
        strTableName = "email_attachment"
        txtfilename_original_ft.Attributes.Add("tablename", strTableName)

    End Sub

    Protected Sub btnsearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnsearch.Click, btnreduce.Click, btnextend.Click
        Dim btnSender As Button = DirectCast(sender, Button)
        ' One handler serves all three buttons. Only an exact match on the upper-cased ClientID
        ' runs a search, and any other value does nothing.
        Select Case btnSender.ClientID.ToUpper()
            Case "BTNSEARCH"
                fp_SearchDocuments("NEW")
            Case "BTNREDUCE"
                fp_SearchDocuments("REDUCE")
            Case "BTNEXTEND"
                fp_SearchDocuments("EXTEND")
        End Select

    End Sub

    Private Sub fp_SearchDocuments(ByVal pSearchType As String)
        Try
            ' Dates are normalized unless the query string has Refined=true. Each date goes
            ' through the culture-to-system conversion and gf_GetMeDate, is parsed again and is
            ' rewritten as MM/dd/yyyy with a zero-padded month and day.
            If String.Concat(Request.QueryString("Refined"), "") <> "true" Then
                If txtcreate_date.Text.Trim <> "" Then
                    txtcreate_date.Text = gf_GetMeDate(CType(AOCulture.gf_ConvertToSystemDate(txtcreate_date.Text), String))
                    Dim dt As Date = CType(txtcreate_date.Text, Date)
                    txtcreate_date.Text = dt.ToString("MM/dd/yyyy")
                End If

                If txtmodify_date.Text.Trim <> "" Then
                    txtmodify_date.Text = gf_GetMeDate(CType(AOCulture.gf_ConvertToSystemDate(txtmodify_date.Text), String))
                    Dim dt As Date = CType(txtmodify_date.Text, Date)
                    txtmodify_date.Text = dt.ToString("MM/dd/yyyy")
                End If
            End If
            Dim strJoinClaus As String = ""

            ' The contact join is added only when a contact filter is filled in.
            If txtcontact_name_ft.Text <> "" Then
                strJoinClaus = " LEFT JOIN document_contact dc  ON dc.document_id=Document.document_id " & _
                                    "LEFT JOIN contact  ON dc.contact_id=contact.contact_id "

            End If
            Dim strTargetURL As String = ""
            If Not Request.QueryString("Page") Is Nothing Then
                ' Keeps the list page's Page parameter, so the transfer returns to the same page
                ' of the list.
                strTargetURL = "../ListForms/DocumentList.aspx?requestFromSearch=true&" & "Page=" & Request.QueryString("Page") & ""
            Else
                strTargetURL = "../ListForms/DocumentList.aspx?requestFromSearch=true"
            End If

            Dim Search As New Search

            ' The relations named here are the tables that the Search object is given for this
            ' document search.
            Search.ListOfRelation.Add("document")
            Search.ListOfRelation.Add("document_project")
            Search.ListOfRelation.Add("document_contact")
            Search.ListOfRelation.Add("project")
            Search.ListOfRelation.Add("contact")
            Search.ListOfRelation.Add("user_table")

            ' Empty before each search. Whatever it holds after SearchResultSet is stored as
            ' PreviousSearchQueryDoc and used to rebuild the previous result when no table is
            ' cached.
            Dim strSearchValues As String = String.Empty
            Dim dtSearchedTable As DataTable = Nothing

            ' An extend or reduce with no previous query is run as a new search.
            If Session("PreviousSearchQueryDoc") = Nothing Then
                pSearchType = "NEW"
            End If
            If pSearchType = "EXTEND" Then 'This will check for the Extended record
                Dim dtPreviousTable As DataTable = Nothing

                ' The cached table is used when present. Otherwise the previous result is rebuilt
                ' from the stored query text.
                If Session("dtPreviousSearchTableDoc") Is Nothing Then
                    dtPreviousTable = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryDoc").ToString())
                Else
                    dtPreviousTable = CType(Session("dtPreviousSearchTableDoc"), DataTable)
                End If


                dtSearchedTable = Search.SearchResultSet(Me, DocumentList.gs_SQL, "Document", DocumentList.gs_JoinClaus + strJoinClaus, DocumentList.gs_WhereClaus, strSearchValues, "EXTEND", "")
                If (Not dtSearchedTable Is Nothing) Then
                    Session("PreviousSearchQueryDoc") = strSearchValues
                    ' Merge adds the previous rows to the new result, and ToTable(True) keeps only
                    ' distinct rows. For example, previous rows A and B with new matches B and C
                    ' give A, B and C.
                    dtSearchedTable.Merge(dtPreviousTable)
                    Session("dtPreviousSearchTableDoc") = dtSearchedTable.DefaultView.ToTable(True)
                    Search.SearchedDataTable = CType(Session("dtPreviousSearchTableDoc"), DataTable)
                Else
                    ' When the search returns no table, the previous result is shown unchanged and
                    ' the session stays as it was.
                    Search.SearchedDataTable = dtPreviousTable
                End If

            ElseIf pSearchType = "REDUCE" Then 'This will return Reduced Table 
                Dim dtPreviousTable As DataTable = Nothing

                If Session("dtPreviousSearchTableDoc") Is Nothing Then
                    dtPreviousTable = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryDoc").ToString())
                Else
                    dtPreviousTable = CType(Session("dtPreviousSearchTableDoc"), DataTable)
                End If
                ' The base where clause is not passed for a reduce, unlike in the new and extend
                ' calls.
                dtSearchedTable = Search.SearchResultSet(Me, DocumentList.gs_SQL, "Document", DocumentList.gs_JoinClaus + strJoinClaus, String.Empty, strSearchValues, "", "")
                If (Not dtSearchedTable Is Nothing) Then
                    Session("PreviousSearchQueryDoc") = strSearchValues
                    Dim dtReducedTable As DataTable = Nothing
                    'Below code will check if the Reduced table has record or not
                    Dim ReducedObj As IEnumerable(Of DataRow)
                    ' Except with DataRowComparer compares rows by column values and keeps the
                    ' previous rows not found in the new match. For example, previous A, B and C
                    ' with matches B give A and C.
                    ReducedObj = dtPreviousTable.AsEnumerable().Except(dtSearchedTable.AsEnumerable(), DataRowComparer.Default)

                    If (ReducedObj IsNot Nothing AndAlso ReducedObj.Count > 0) Then
                        ' CopyToDataTable runs only when rows remain, so an empty reduce goes
                        ' through Clone instead.
                        dtReducedTable = ReducedObj.CopyToDataTable
                    Else
                        dtReducedTable = dtPreviousTable.Clone()
                    End If

                    ' When every row is removed, an empty table with the same columns is stored
                    ' and shown.
                    Session("dtPreviousSearchTableDoc") = dtReducedTable
                    If (Not dtReducedTable Is Nothing) Then
                        Search.SearchedDataTable = dtReducedTable
                    Else
                        Search.SearchedDataTable = dtPreviousTable
                    End If

                    ' Only the reduce branch calls FillSearchedResultSet with the result. When the
                    ' reduce search returns no table, nothing in this branch changes.
                    SearchedResultSet.FillSearchedResultSet(Me, "Document", Search.SearchedDataTable)
                End If
            ElseIf pSearchType = "NEW" Then
                ' The previous query is cleared before the search and the cached table after it. A
                ' later extend or reduce then rebuilds from the new query rather than from an old
                ' table.
                Session("PreviousSearchQueryDoc") = Nothing
                dtSearchedTable = Search.SearchResultSet(Me, DocumentList.gs_SQL, "Document", DocumentList.gs_JoinClaus + strJoinClaus, DocumentList.gs_WhereClaus, strSearchValues, "", "")
                Session("PreviousSearchQueryDoc") = strSearchValues
                Session("dtPreviousSearchTableDoc") = Nothing
                Search.SearchedDataTable = dtSearchedTable
            End If

            ' Stores the form's values for Page_Load to restore on the next first load.
            Session("DocumentSearchControl") = Search.PageControlsWithValues

            If bRequestFromReport Then
                Dim reportingCount As Integer = 0
                If Not IsNothing(dtSearchedTable) Then
                    ' The count comes from this request's search result and not from the merged or
                    ' reduced table. It is 0 when the search returned no table.
                    reportingCount = dtSearchedTable.Rows.Count
                End If
                ClientScript.RegisterStartupScript(Me.Page.GetType(), "close", "<script>fp_SetRecordCount(" & reportingCount & ");</script>")
                ' The report flag is cleared so a later search from this form is not treated as a
                ' report request.
                Search.gb_RequestFromReportCenter = False
            ElseIf Request.QueryString("AssignDocument") = "y" Then
                ' In assign mode, the caller's query parameters are URL-encoded and passed on to
                ' the list page with AssignDocument=y.
                Server.Transfer(strTargetURL & "&LogPage=" & Server.UrlEncode(Request.QueryString("LogPage")) & "&cancel=" & Server.UrlEncode(Request.QueryString("cancel")) & "&_id=" & Server.UrlEncode(Request.QueryString("_id")) & "&AssignDocument=" & "y" & "&LogID=" & Server.UrlEncode(Request.QueryString("LogID")) & "&PName=" & Server.UrlEncode(Request.QueryString("PName")) & "")
            Else
                Server.Transfer(strTargetURL)
            End If
        Catch ex As Threading.ThreadAbortException
            ' Server.Transfer ends the request this way; it is raised again after this Catch.
        Catch ex As Exception
            ' An alert, not an error page: a search on the created-by or modified-by name fails in
            ' the query, and the user keeps the form.
            Alert.Show("The search could not be run. Check the search fields and try again.")
        End Try
    End Sub

#End Region

End Class
