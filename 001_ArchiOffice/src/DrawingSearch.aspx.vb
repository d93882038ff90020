#Region "Imports"

Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl

#End Region

''' <summary>
''' Search page for drawings. Each search runs as new, extend or reduce against the previous result,
''' which is held in Session("PreviousSearchQueryDrawing") and
''' Session("dtPreviousSearchTableDrawing").
''' </summary>
Public Class DrawingSearch : Inherits System.Web.UI.Page

#Region " Page Load "
    '''********************************************************************************************************************************************'''
    ''' <Description>
    ''' This function page loads and initiates work for the page
    ''' The function checks user rights and accordingly gives permissions and prepares the page.
    ''' In addition, it also initiates the work like setting the session objects with initial values, 
    ''' registering hidden fields and adding scripts to the controls. 
    ''' </Description>
    ''' <Input date Created="YYYY-MM-DD">	 
    '''	Date		    Reason
    '''	2010-03-15	    In House
    ''' </Input date>
    '''********************************************************************************************************************************************'''
    Dim bRequestFromReport As Boolean
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim strTableName As String
        Dim hdnField As HiddenField

        ' Response.End stops the request, so an expired session never reaches the search code
        ' below.
        If Session.Item("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        strTableName = "drawing_contact"
        'CHANGED THE TEXTBOX ID TO MATCH THE IDS IN THE XML FILES...............IMPORTANT
        'Adding an atribute to these textboxes so that in JS they can access the tablename of these fields
        txtcontact_id_ft.Attributes.Add("tablename", strTableName)
        ' These attributes are read by client script. "HiddenField" names the hidden field that
        ' holds the selected contact id.
        txtcontact_id_ft.Attributes.Add("tablename", strTableName)
        txtcontact_id_ft.Attributes.Add("HiddenField", "hdncontact_id_ft")

        strTableName = "project"
        'CHANGED THE TEXTBOX ID TO MATCH THE IDS IN THE XML FILES...............IMPORTANT
        'Adding an atribute to these textboxes so that in JS they can access the tablename of these fields
        txtproject_name_fm.Attributes.Add("tablename", strTableName)
        txtproject_number_fm.Attributes.Add("tablename", strTableName)
        txtdescription_fm.Attributes.Add("tablename", "value_lists_values")
        Try
            If Not IsPostBack Then

                'Setting the Security matrix's 
                If Session("ProjectSec") Is Nothing Then
                    ' The security matrix is loaded only once per session and reused until the
                    ' session ends.
                    Session("ProjectSec") = LorleNia.Security.gf_getSecurity(LorleNia.Security.SecModules.Projects)
                End If

                Search.gf_InitilizeControlsValues(Me, "DrawingSearchFindControl")


            End If

            ' This runs on postbacks too. bRequestFromReport is a page field that starts False on
            ' every request, and Load runs before the button click handlers that read it.
            If Search.gb_RequestFromReportCenter Then
                bRequestFromReport = True
                hdnField = New HiddenField
                hdnField.ID = "requestFrom"
                hdnField.Value = "report"
                pnlmain.Controls.Add(hdnField)
            End If

        Catch ex As Exception
            Throw
        End Try

    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender

    End Sub

#End Region

#Region "Search Button Click & Search Function"

    '''********************************************************************************************************************************************'''
    ''' <Description>
    ''' Procedure to handle the click event of the search buttons
    ''' </Description>
    ''' <Input date Created="YYYY-MM-DD">	 
    '''	Date		    Reason
    '''	2010-03-22	    In House
    ''' </Input date>
    '''********************************************************************************************************************************************'''
    Protected Sub btnsearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnsearch.Click, btnextend.Click, btnreduce.Click

        Dim btn As Button
        btn = DirectCast(sender, Button)
        ' This matches on ClientID, so it only works while ClientID equals the control ID. A
        ' button with any other ID runs no search.
        Select Case btn.ClientID.ToUpper
            Case "BTNSEARCH"

                fp_SearchDrawing("NEW")

            Case "BTNREDUCE"

                fp_SearchDrawing("REDUCE")

            Case "BTNEXTEND"

                fp_SearchDrawing("EXTEND")

        End Select

    End Sub

    '''********************************************************************************************************************************************'''
    ''' <Description>
    ''' Called by the search button click event
    ''' This function which will search the DB for a record
    ''' The function is also responsible to transfer the control based on the type of search for results
    ''' </Description>
    ''' <Input date Created="YYYY-MM-DD">	 
    '''	Date		    Reason
    '''	2010-03-23	    In House
    ''' </Input date>
    '''********************************************************************************************************************************************'''
    Private Sub fp_SearchDrawing(ByVal pSearchType As String)
        Try
            Dim searchSQL As String
            Dim lSearch As Search
            Dim strTempSearchedSQL As String
            Dim strJoinClause As String
            Dim dtResultedDataTable As DataTable
            Dim strSearchCondition As String

            ' The current "page" query value is passed on to the list page.
            searchSQL = "../ListForms/DrawingList.aspx?requestFromSearch=true&page=" & Request.QueryString("page")
            If Search.gb_RequestFromReportCenter Then
                searchSQL = Search.ReportCenterURL
            End If

            lSearch = New Search
            lSearch.ListOfRelation.Add("project")
            lSearch.ListOfRelation.Add("drawing_Project")
            lSearch.ListOfRelation.Add("user_table")

            strTempSearchedSQL = String.Empty
            dtResultedDataTable = Nothing

            strSearchCondition = String.Empty

            'if user doesnt have access to all drwaings, Only User contacted drawings will be shown

            If Session("ProjectSec")(44) = "0" Then
                strSearchCondition = " Where drawing.created_by_id='" & Session("gs_user_id").ToString.Replace("'", "''") & "'"
            End If


            ''When Session("PreviousSearchQueryDrawing") is Nothing, REDUCE, EXTEND is disabled
            ''So trap it and make it as a new search 
            If Session("PreviousSearchQueryDrawing") = Nothing Then
                pSearchType = "NEW"
            End If

            If pSearchType = "EXTEND" Then
                Dim dtPreviousResultsDataTable As DataTable = Nothing

                ' When no cached table exists (for example right after a new search), the previous
                ' result is rebuilt by running the stored query again.
                If Session("dtPreviousSearchTableDrawing") Is Nothing Then
                    dtPreviousResultsDataTable = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryDrawing").ToString)
                Else
                    dtPreviousResultsDataTable = DirectCast(Session("dtPreviousSearchTableDrawing"), DataTable)
                End If

                dtResultedDataTable = lSearch.SearchResultSet(Me, DrawingList.gs_SQL, "DRAWING", DrawingList.gs_JoinClaus, strSearchCondition, strTempSearchedSQL, "EXTEND", "")

                If Not dtResultedDataTable Is Nothing Then
                    Session("PreviousSearchQueryDrawing") = strTempSearchedSQL
                    ' Merge appends the previous rows. ToTable(True) then drops exact duplicates
                    ' across all columns. Example: 5 previous rows plus 4 new rows with 2 shared
                    ' gives 7 rows.
                    dtResultedDataTable.Merge(dtPreviousResultsDataTable)
                    'To remove the duplicated rows after merging,convert datatable.defaultview to datatable. 
                    Session("dtPreviousSearchTableDrawing") = dtResultedDataTable.DefaultView.ToTable(True)
                    'Set this search result as Searched DataTable, it is used by RememberOldvalues() concept
                    Search.SearchedDataTable = DirectCast(Session("dtPreviousSearchTableDrawing"), DataTable)
                Else
                    Search.SearchedDataTable = dtPreviousResultsDataTable

                End If

            ElseIf pSearchType = "REDUCE" Then
                Dim dtPreviousResultsDataTable As DataTable = Nothing

                If Session("dtPreviousSearchTableDrawing") Is Nothing Then
                    dtPreviousResultsDataTable = TypeHelper.gf_GetDataTable(Session("PreviousSearchQueryDrawing").ToString)
                Else
                    dtPreviousResultsDataTable = DirectCast(Session("dtPreviousSearchTableDrawing"), DataTable)
                End If

                dtResultedDataTable = lSearch.SearchResultSet(Me, DrawingList.gs_SQL, "DRAWING", DrawingList.gs_JoinClaus, strSearchCondition, strTempSearchedSQL, "", "")
                If Not dtResultedDataTable Is Nothing Then
                    Session("PreviousSearchQueryDrawing") = strTempSearchedSQL
                    'Reduce the search result with the PreviousSearch result and show the result.
                    Dim dtTempTable As DataTable = Nothing

                    ' Except compares rows by column values. It keeps the previous rows that the
                    ' new search did not return. Example: 10 previous rows and 3 matches leaves 7.
                    Dim lResults = dtPreviousResultsDataTable.AsEnumerable().Except(dtResultedDataTable.AsEnumerable(), DataRowComparer.Default)

                    ' The guard is needed because CopyToDataTable throws on an empty sequence.
                    ' When no rows remain, an empty table with the same columns is cached and
                    ' shown.
                    If lResults IsNot Nothing AndAlso lResults.Count > 0 Then
                        dtTempTable = lResults.CopyToDataTable()
                    Else
                        dtTempTable = dtPreviousResultsDataTable.Clone()
                    End If

                    Session("dtPreviousSearchTableDrawing") = dtTempTable


                    If Not dtTempTable Is Nothing Then
                        Search.SearchedDataTable = dtTempTable
                    Else
                        Search.SearchedDataTable = dtPreviousResultsDataTable
                    End If
                    'Set this search result as Searched DataTable, it is used by RememberOldvalues() concept
                    SearchedResultSet.FillSearchedResultSet(Me, "DRAWING", Search.SearchedDataTable)
                End If
            ElseIf pSearchType = "NEW" Then
                'Reset this session to nothing as this is a fresh search
                Session("PreviousSearchQueryDrawing") = Nothing
                dtResultedDataTable = lSearch.SearchResultSet(Me, DrawingList.gs_SQL, "DRAWING", DrawingList.gs_JoinClaus, strSearchCondition, strTempSearchedSQL, "", "")
                Session("PreviousSearchQueryDrawing") = strTempSearchedSQL
                ' Clearing the cached table makes the next extend or reduce reload from the stored
                ' query.
                Session("dtPreviousSearchTableDrawing") = Nothing
                'Set this search result as Searched DataTable, it is used by RememberOldvalues() concept
                Search.SearchedDataTable = dtResultedDataTable

            End If

            'Fill the hidden textbox and build class to load back the search values in find mode
            Session("DrawingSearchFindControl") = lSearch.PageControlsWithValues
            'On Page PreRender event these hidden fields and build class values will refill in the page textboxes
            Session("DrawingSearchFindControlHidden") = lSearch.PageControlsWithHiddenFields


            ' In report mode, only the record count goes back to the page. This is the row count
            ' of this run's search, not of a merged or reduced table.
            If bRequestFromReport Then

                'dtResultedDataTable is the datatable which holds the search records 
                Dim intCount As Integer = 0
                If Not IsNothing(dtResultedDataTable) Then
                    intCount = dtResultedDataTable.Rows.Count
                End If

                ClientScript.RegisterStartupScript(Me.Page.GetType, "close", "<script>fp_SetRecordCount(" & intCount & ");</script>")

                ' The flag is reset so that later searches go to the drawing list again.
                Search.gb_RequestFromReportCenter = False
            Else
                ' Server.Transfer ends the request with a ThreadAbortException. The Catch below
                ' does not stop it, because that exception is raised again after the handler.
                Server.Transfer(searchSQL)
            End If
        Catch ex As Exception
            Throw
        End Try

    End Sub
#End Region

End Class
