' Provides a settings page where a user edits the entries of a chosen value list in a grid, the
' start-of-week day kept in invoice_defaults, and a report center URL setting. Page_Load first
' checks the session, then on the first request binds the grid, fills the report URL and selects
' the stored week start. The grid's sort order is kept in view state under "orderby", and
' fp_GetOrderBy checks it before bindGrid puts it into the query. Client script marks edited rows
' in a hidden field, and lnkSave_Click writes only those rows. btnAddRecord_Click saves first,
' then inserts a blank entry and uses lsAddedRecord to find the new row during ItemDataBound so it
' can be focused.
Imports System.Data.SqlClient
Imports Jayrock.Json
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Public Class SystemDefaults
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Holds the new entry's GUID text while btnAddRecord_Click rebinds the grid; ItemDataBound
    ''' replaces it with that row's item index. As a plain field it does not survive between
    ''' postbacks.
    ''' </summary>
    Private lsAddedRecord As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Kill the screen if the session is dead.
        If Session("ID") <> Session.SessionID Then
            Page.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        If Not IsPostBack Then
            ' Must be set before bindGrid, because fp_GetOrderBy reads this value to build the
            ' ORDER BY clause.
            ViewState("orderby") = "description ASC"
            bindGrid()
            fp_bindReportURL()

            Dim gSQLString As String = "SELECT start_of_week_day_number FROM invoice_defaults WHERE ol_client_id = '" & Session("gs_ol_client") & "';"
            Dim lsValue As Object

            lsValue = mdlData.gf_ExecuteQueryScalar(gSQLString, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

            ' An empty result falls back to day 1.
            If lsValue <> "" Then
                ddStartOfWeek.SelectedValue = CStr(lsValue)
            Else
                ddStartOfWeek.SelectedValue = CStr(1)
            End If

            If HttpContext.Current.Session("Mode") = "HOST" Then
                txtReportCenterURL.Visible = False
                lblReportCenter.Visible = False
            End If
        End If

        'SET THE LAST PAGE VIEW
        If Not IsPostBack Then
            'Save each user's page access.
            AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Preferances, "Defaults:SystemDefaults", "")
        End If

    End Sub

    Protected Sub bindGrid()
        Dim gSQLString As String

        ' Lists the entries of the list whose id is selected in DropDownList1. CInt throws if the
        ' selected value is not numeric.
        gSQLString = "Select [vl_values_id], [description] FROM [value_lists_values] WHERE vl_id= " & CInt(DropDownList1.SelectedItem.Value).ToString() & " ORDER BY " & fp_GetOrderBy() & ";"

        gridDefault.DataSource = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), gSQLString)
        gridDefault.DataBind()
    End Sub

    ''' <summary>
    ''' Splits the stored value at its last space and keeps it only if the direction is ASC or DESC
    ''' and the field is "description" or a grid column's sort expression. For example, "description
    ''' DESC" splits into "description" and "DESC" and is returned unchanged. "foo" has no space, so
    ''' it falls to the default.
    ''' </summary>
    Private Function fp_GetOrderBy() As String
        Dim lsOrderBy As String = CStr(ViewState("orderby") & "")
        Dim liSplit As Integer = lsOrderBy.LastIndexOf(" "c)
        If liSplit > 0 Then
            Dim lsField As String = lsOrderBy.Substring(0, liSplit)
            Dim lsDirection As String = lsOrderBy.Substring(liSplit + 1)
            If lsDirection = "ASC" OrElse lsDirection = "DESC" Then
                If lsField = "description" Then
                    Return lsOrderBy
                End If
                For Each col As DataGridColumn In gridDefault.Columns
                    If col.SortExpression <> "" AndAlso col.SortExpression = lsField Then
                        Return lsOrderBy
                    End If
                Next
            End If
        End If
        Return "description ASC"
    End Function

    Protected Sub DropDownList1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DropDownList1.SelectedIndexChanged
        ' Only these three list names change the header; any other list keeps the previous header
        ' text.
        If DropDownList1.SelectedItem.Text = "Countries" Then
            lblheader.Text = "Countries"
        ElseIf DropDownList1.SelectedItem.Text = "Phone Number Formats" Then
            lblheader.Text = "Format Mask"
        ElseIf DropDownList1.SelectedItem.Text = "States" Then
            lblheader.Text = "States/Province"
        End If
        bindGrid()
    End Sub

    Private Sub SystemDefaults_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender

    End Sub

    Private Sub gridDefault_DeleteCommand(source As Object, e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridDefault.DeleteCommand
        Dim vldefaults As New value_lists_values
        ' Cell 0 holds the entry's GUID; Guid.Parse throws if the text is not a GUID.
        vldefaults.Delete_value_lists_values(System.Guid.Parse(e.Item.Cells(0).Text))
        bindGrid()
    End Sub

    Private Sub gridDefault_ItemDataBound(sender As Object, e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridDefault.ItemDataBound
        ' Only data rows carry the description textbox; header and footer rows are skipped.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem Then
            'Tell the texboxes who their parents are, so they can update the parent.
            DirectCast(e.Item.FindControl("txtDescription"), TextBox).Attributes.Add("onchange", "fpSetRowChangedState(this)")
            ' When the bound row's key matches the just-inserted GUID, the field becomes that
            ' row's index so btnAddRecord_Click can select it.
            If lsAddedRecord & "" <> "" AndAlso lsAddedRecord = e.Item.Cells(0).Text Then
                lsAddedRecord = CStr(e.Item.ItemIndex)
            End If
        End If
    End Sub

    Private Sub gridDefault_SortCommand(source As Object, e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridDefault.SortCommand
        ' Clicking the same column again flips its direction; a new column always starts ASC. For
        ' example, clicking "description" twice gives "description ASC" and then "description
        ' DESC".
        If ViewState("fs_LastSortField") = e.SortExpression.ToString() Then
            If ViewState("fs_LastSortOrder") = "ASC" Then
                ViewState("orderby") = e.SortExpression.ToString() & " DESC"
                ViewState("fs_LastSortOrder") = "DESC"
            Else
                ViewState("orderby") = e.SortExpression.ToString() & " ASC"
                ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            ViewState("orderby") = e.SortExpression.ToString() & " ASC"
            ViewState("fs_LastSortField") = e.SortExpression.ToString()
            ViewState("fs_LastSortOrder") = "ASC"
        End If
        bindGrid()
    End Sub

    ''' <summary>
    ''' pFromCode is True when btnAddRecord_Click calls this; it skips the rebind and the success
    ''' message.
    ''' </summary>
    Private Sub lnkSave_Click(sender As Object, e As System.EventArgs, Optional pFromCode As Boolean = False) Handles lnkSave.Click
        Dim vldefaults As New value_lists_values
        Dim fols As New security_group

        Dim c As Integer
        For c = 0 To gridDefault.Items.Count - 1

            'Only save the caption IF THE ROW HAS CHANGED
            If CType(gridDefault.Items(c).FindControl("hdnRowChanged"), HiddenField).Value & "" <> "RowChanged" Then
                Continue For
            Else
                CType(gridDefault.Items(c).FindControl("hdnRowChanged"), HiddenField).Value = ""
            End If

            ' A single object is reused for every changed row, and only its description is set
            ' before each update.
            vldefaults.description = CType(gridDefault.Items(c).FindControl("txtDescription"), TextBox).Text
            vldefaults.Update_value_lists_values(System.Guid.Parse(gridDefault.Items(c).Cells(0).Text))
        Next

        Dim lldefaults As invoice_defaults
        Dim gSQLString As String
        Dim returnValue As String
        If ddStartOfWeek.SelectedItem IsNot Nothing Then
            lldefaults = New invoice_defaults
            lldefaults.start_of_week_day_number = CInt(ddStartOfWeek.SelectedValue)

            gSQLString = "SELECT invoice_defaults_id FROM invoice_defaults WHERE ol_client_id = '" & Session("gs_ol_client") & "';"
            returnValue = mdlData.gf_ExecuteQueryScalar(gSQLString, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

            ' The week start is written only when an invoice_defaults row already exists for this
            ' client; otherwise nothing is stored.
            If returnValue <> "" Then
                lldefaults.Update(System.Guid.Parse(returnValue))
            End If
        End If
        ' An empty box is not written to the settings, but the session still takes the empty text
        ' below.
        If txtReportCenterURL.Text <> "" Then
            gf_WriteSettings("", "REPORTCENTER_URL", txtReportCenterURL.Text)
        End If
        Session("ReportCenterURL") = txtReportCenterURL.Text

        If Not pFromCode Then
            bindGrid()
            ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
        End If
    End Sub

    Private Sub btnAddRecord_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles btnAddRecord.Click
        ' Pending edits are saved first, because the rebind after the insert reloads rows from the
        ' database and would drop unsaved text.
        lnkSave_Click(lnkSave, New EventArgs, True)

        Dim vldefaults As New value_lists_values
        vldefaults.vl_values_id = System.Guid.NewGuid()
        vldefaults.sort_order = 0
        vldefaults.description = ""
        vldefaults.ol_client_id = CInt(Session("gs_ol_client"))
        vldefaults.vl_id = CInt(DropDownList1.SelectedItem.Value)
        vldefaults.Insert_value_lists_values()

        lsAddedRecord = vldefaults.vl_values_id.ToString
        bindGrid()
        If gridDefault.Items.Count > 0 Then
            ' If ItemDataBound matched the new row, the field is numeric and holds its index. If
            ' it still holds the GUID, it is not numeric and the first row is selected.
            gridDefault.SelectedIndex = CInt(IIf(IsNumeric(lsAddedRecord), lsAddedRecord, 0))
            gridDefault.SelectedItem.FindControl("txtDescription").Focus()
        End If

        lsAddedRecord = ""
    End Sub

    Private Sub fp_bindReportURL()
        ' The URL is worked out only once per session; later loads reuse the session value.
        If Session("ReportCenterURL") Is Nothing Then
            Dim defaultValue = ""

            ' The default is built from the current request's scheme and host with port, plus the
            ' application's virtual path, followed by "/ReportCenter/Default.aspx". Any exception
            ' leaves the default empty.
            Try
                Dim request = HttpContext.Current.Request
                Dim appUrl = HttpRuntime.AppDomainAppVirtualPath

                ' An empty virtual path is replaced with "/" before it is joined to the host.
                If String.IsNullOrWhiteSpace(appUrl) Then
                    appUrl += "/"
                End If

                Dim baseUrl = String.Format("{0}://{1}{2}", request.Url.Scheme, request.Url.Authority, appUrl)
                defaultValue = baseUrl & "/ReportCenter/Default.aspx"
            Catch ex As Exception
            End Try

            ' The computed URL is passed only as the default value for the stored REPORTCENTER_URL
            ' setting.
            Session("ReportCenterURL") = gf_GetSettings("", "REPORTCENTER_URL", defaultValue, "String")
        End If

        txtReportCenterURL.Text = CStr(Session("ReportCenterURL"))
    End Sub

End Class
