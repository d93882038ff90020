' Lets a client maintain its list of custom project fields in an editable, sortable grid and apply
' those choices to each of its projects. Rows come from pref_project_custom_field, filtered by the
' session's client id. bindGrid reloads them using the sort kept in ViewState, and the delete,
' add, save and sort handlers call it afterwards. Edits are flagged per row on the page and
' written back only for flagged rows by lnkSave_Click, which the add handler also calls first.
' btnUpdate_Click then inserts or deletes project_custom_field rows so that each project matches
' each field's flag_use.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class ProjectMiscellaneous
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Carries the id of a just-inserted row into gridMisc_ItemDataBound, which replaces it with
    ''' that row's grid index; it is non-empty only while btnAddRecordMember_Click runs.
    ''' </summary>
    Private lsAddedRecord As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A session whose stored ID no longer matches the current session id is treated as
        ' expired: the timeout message is written and Response.End stops the rest of the page.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        ' The default sort is set only on the first load; later postbacks keep whatever fp_Sort
        ' stored.
        If Not IsPostBack Then
            ViewState("orderby") = "field_name ASC"
            bindGrid()
        End If

    End Sub

    Private Sub ProjectMilestones_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
    End Sub

    Private Sub gridMisc_SortCommand(ByVal source As Object, ByVal e As DataGridSortCommandEventArgs) Handles gridMisc.SortCommand

        fp_Sort(e)

    End Sub

    Private Sub gridMisc_DeleteCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridMisc.DeleteCommand

        Dim loFields As New pref_project_custom_field

        ' Cells(0) holds the row's id; Guid.Parse throws if that cell is not a GUID.
        loFields.Delete(Guid.Parse(e.Item.Cells(0).Text))

        bindGrid()

    End Sub

    Private Sub btnAddRecordMember_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnAddRecord.Click

        ' Pending edits are saved before the insert because the rebind below rebuilds the grid and
        ' would drop text typed into existing rows; passing True skips lnkSave's own rebind and
        ' message.
        lnkSave_Click(lnkSave, New System.EventArgs, True)

        Dim lo As New pref_project_custom_field

        lo.pref_project_custom_field_id = Guid.NewGuid
        lo.sort_order = 0
        lo.field_name = ""
        lo.ol_client_id = CInt(Session("gs_ol_client"))
        lo.flag_use = 1
        lo.Insert()

        lsAddedRecord = lo.pref_project_custom_field_id.ToString
        bindGrid()
        If gridMisc.Items.Count > 0 Then
            ' If ItemDataBound found the new row, lsAddedRecord now holds its index (e.g. "3"
            ' selects the fourth row); a GUID string is not numeric, so an unmatched insert falls
            ' back to row 0.
            gridMisc.SelectedIndex = If(IsNumeric(lsAddedRecord), lsAddedRecord, 0)
            gridMisc.SelectedItem.FindControl("txtfield_name").Focus()
        End If
        lsAddedRecord = ""

    End Sub

    Private Sub gridMisc_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridMisc.ItemDataBound

        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem Then
            CType(e.Item.FindControl("txtfield_name"), TextBox).Attributes.Add("onchange", "fpSetRowChangedState(this)")
            CType(e.Item.FindControl("chkflag_use"), CheckBox).Attributes.Add("onclick", "fpSetRowChangedState(this)")

            ' Compares the row's id cell with the id just inserted; on a match the variable
            ' switches to the row index, so later rows no longer match it.
            If (lsAddedRecord & "") = "" OrElse lsAddedRecord <> e.Item.Cells(0).Text Then
            Else
                lsAddedRecord = e.Item.ItemIndex()
            End If
        End If

    End Sub

    Protected Sub bindGrid()

        ' Rows are limited to the session's client, and the ORDER BY text comes only from the
        ' checked value returned by fs_OrderBy.
        gridMisc.DataSource = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), ("Select [pref_project_custom_field_id]" _
                                                                          & ", [field_name]" _
                                                                          & ", [flag_use] FROM [pref_project_custom_field] WHERE ol_client_id = " & Session("gs_ol_client") & " ORDER BY " & fs_OrderBy() & ";"))
        gridMisc.DataBind()

    End Sub

    Private Function fs_OrderBy() As String

        ' Only a value of the form "field direction" reaches the SQL, where the field is
        ' field_name or a grid column's SortExpression and the direction is ASC or DESC. For
        ' example, "field_name DESC" splits at index 10 into "field_name" and "DESC" and passes;
        ' anything else falls back to field_name ASC.
        Dim lsOrderBy As String = ViewState("orderby") & ""
        Dim liPos As Integer = lsOrderBy.LastIndexOf(" "c)
        If liPos > 0 Then
            Dim lsField As String = lsOrderBy.Substring(0, liPos)
            Dim lsDir As String = lsOrderBy.Substring(liPos + 1)
            If (lsDir = "ASC" OrElse lsDir = "DESC") AndAlso fb_IsSortField(lsField) Then
                Return lsOrderBy
            End If
        End If
        Return "field_name ASC"

    End Function

    Private Function fb_IsSortField(ByVal psField As String) As Boolean

        If psField = "field_name" Then Return True
        For Each loColumn As DataGridColumn In gridMisc.Columns
            If (loColumn.SortExpression & "") <> "" AndAlso loColumn.SortExpression = psField Then
                Return True
            End If
        Next
        Return False

    End Function

    Private Sub fp_Sort(ByVal e As DataGridSortCommandEventArgs)

        ' Clicking the same column again flips the direction; a different column, including the
        ' first click on any column, starts at ASC.
        If ViewState("fs_LastSortField") = e.SortExpression.ToString Then
            If ViewState("fs_LastSortOrder") = "ASC" Then
                ViewState("orderby") = e.SortExpression.ToString & " DESC"
                ViewState("fs_LastSortOrder") = "DESC"
            Else
                ViewState("orderby") = e.SortExpression.ToString & " ASC"
                ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            ViewState("orderby") = e.SortExpression.ToString & " ASC"
            ViewState("fs_LastSortField") = e.SortExpression.ToString
            ViewState("fs_LastSortOrder") = "ASC"
        End If

        bindGrid()

    End Sub

    Protected Sub btnUpdate_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnUpdate.Click

        Dim loProjCustomFields As New project_custom_field
        Dim dtPrefs As DataTable
        Dim sSql As String
        ' The session client's projects and fields only.
        Dim daClient As New SqlDataAdapter("SELECT project_id FROM project WHERE ol_client_id = @client ORDER BY project_id ASC;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        daClient.SelectCommand.Parameters.AddWithValue("@client", CInt(Session("gs_ol_client")))
        Dim dtProjectID As New DataTable
        daClient.Fill(dtProjectID)
        Dim rwProjectID As Integer
        ' The adapter is reused with its @client parameter still attached, so both tables cover
        ' the same client.
        daClient.SelectCommand.CommandText = "SELECT * FROM pref_project_custom_field WHERE ol_client_id = @client;"
        dtPrefs = New DataTable
        daClient.Fill(dtPrefs)

        Dim rwPrefs As Integer
        ' Nothing is done unless the client has both field preferences and projects.
        If dtPrefs.Rows.Count > 0 AndAlso dtProjectID.Rows.Count > 0 Then
            For rwPrefs = 0 To dtPrefs.Rows.Count - 1
                For rwProjectID = 0 To dtProjectID.Rows.Count - 1
                    ' One count query runs per field and project pair, e.g. 3 fields and 4
                    ' projects give 12 queries; sSql then holds the count and is compared as a
                    ' number.
                    sSql = "SELECT Count(*) FROM project_custom_field WHERE project_id = '" & dtProjectID.Rows(rwProjectID).Item("project_id").ToString & "' AND pref_project_custom_field_id = '" & dtPrefs.Rows(rwPrefs).Item("pref_project_custom_field_id").ToString & "';"
                    sSql = mdlData.gf_ExecuteQueryScalar(sSql, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                    ' Used fields missing from a project are inserted and unused fields present
                    ' are deleted; every other combination is left as it is.
                    If sSql = 0 AndAlso dtPrefs.Rows(rwPrefs).Item("flag_use").ToString = "1" Then
                        With loProjCustomFields
                            .project_id = dtProjectID.Rows(rwProjectID).Item(0)
                            .pref_project_custom_field_id = dtPrefs.Rows(rwPrefs).Item("pref_project_custom_field_id")
                            .ol_client_id = Session("gs_ol_client").ToString()
                            .sort_order = CShort(dtPrefs.Rows(rwPrefs).Item("sort_order"))
                            .Insert_project_custom_field()
                        End With
                    ElseIf sSql > 0 AndAlso dtPrefs.Rows(rwPrefs).Item("flag_use").ToString = "0" Then
                        sSql = "DELETE FROM project_custom_field WHERE project_id = '" & dtProjectID.Rows(rwProjectID).Item("project_id").ToString & "' AND pref_project_custom_field_id = '" & dtPrefs.Rows(rwPrefs).Item("pref_project_custom_field_id").ToString & "';"
                        gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sSql)
                    End If
                Next
            Next
        End If

    End Sub

    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs, Optional ByVal pFromCode As Boolean = False) Handles lnkSave.Click

        Dim i As Integer
        Dim lrfields As New pref_project_custom_field
        For i = 0 To gridMisc.Items.Count - 1
            ' Only rows whose hidden field reads RowChanged are written; the onchange and onclick
            ' handlers attached in gridMisc_ItemDataBound call fpSetRowChangedState when a row is
            ' edited.
            If CType(gridMisc.Items(i).FindControl("hdnRowChanged"), HiddenField).Value & "" <> "RowChanged" Then
                Continue For
            End If
            ' Clearing the marker keeps the row from being written again on a later save unless it
            ' changes again.
            CType(gridMisc.Items(i).FindControl("hdnRowChanged"), HiddenField).Value = ""
            lrfields.field_name = CType(gridMisc.Items(i).FindControl("txtfield_name"), TextBox).Text
            ' Checked maps to 1 and unchecked to 0.
            lrfields.flag_use = Convert.ToInt16(CType(gridMisc.Items(i).FindControl("chkflag_use"), CheckBox).Checked)
            lrfields.Update(Guid.Parse(gridMisc.Items(i).Cells(0).Text))

        Next i

        ' When called from the add handler, the rebind and the message are left to that handler,
        ' which rebinds after its insert.
        If Not pFromCode Then
            bindGrid()
            ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
        End If

    End Sub

End Class
