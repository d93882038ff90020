Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Public Class ContactDefaults
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Holds the id of a row just inserted by btnAddRecord_Click, as text. When that row is bound,
    ''' the grid's ItemDataBound handler replaces it with the row's ItemIndex, so the caller can
    ''' select the new row. It is a plain instance field, not ViewState, so it lasts only for the
    ''' current request and is cleared after each use.
    ''' </summary>
    Dim lsAddedRecord As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' When the stored ID does not match the current session, the expiry message is written and
        ' Response.End stops the request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        If Not IsPostBack Then

            ' The default and list-20 queries append this ViewState value to ORDER BY, so it must
            ' be set before the first bindGrid. fp_Sort replaces it later.
            Me.ViewState("orderby") = "description ASC"
            bindGrid()
        End If

        If Not IsPostBack Then
            AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Preferances, "Defaults:ContactDefaults", "")
        End If


    End Sub

    Protected Sub bindGrid()


        ' The dropdown value selects which grid is bound and shown; exactly one of the three grids
        ' is visible afterwards. lnkSave_Click and btnAddRecord_Click branch on the same values,
        ' so they always act on the grid bound here.
        If DDList.SelectedItem.Value = 18 Then
            'communication types
            Dim sql As String = "Select  pref_communication_types.[communication_type_id],  pref_communication_types.[description],  pref_communication_types.[addflag], "
            sql &= " pref_communication_types.[item_image],  pref_communication_types.system_type_id"
            ' inUse is non-null only when at least one communication row references the type.
            ' gridCommunication_ItemDataBound reads it from cell 9 to block deleting a type that
            ' is in use.
            sql &= ", communications.[communication_id] AS inUse,  pref_communication_types.sort_order FROM [pref_communication_types]"
            sql &= " LEFT JOIN (SELECT MAX(CAST([communication_id] AS Varchar(40))) AS [communication_id], communication_type_id FROM communications GROUP BY communication_type_id) communications "
            sql &= " ON pref_communication_types.communication_type_id = communications.communication_type_id "
            ' Communication types ignore the ViewState sort and are always ordered by sort_order,
            ' so the swaps in gridCommunication_ItemCommand show up as row order.
            sql &= " ORDER BY sort_order;"

            gridCommunication.DataSource = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sql)
            gridCommunication.DataBind()
            gridDefault.Visible = False
            gridCommunication.Visible = True
            gridAddress.Visible = False
            btnUpdate.Visible = False
        ElseIf DDList.SelectedItem.Value = 19 Then
            'address_types
            Dim sql1 As String = "Select [vl_values_id], [description], [addflag] FROM [value_lists_values] WHERE vl_id= " & DDList.SelectedItem.Value & " ORDER BY " & Me.ViewState("orderby") & ";"
            ' Address types are always listed by sort_order, so a swap done by
            ' gridAddress_ItemCommand is visible after rebinding.
            sql1 = "Select [vl_values_id], [description], [addflag],sort_order FROM [value_lists_values] WHERE vl_id= " & DDList.SelectedItem.Value & " ORDER BY sort_order;"
            gridAddress.DataSource = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sql1)
            gridAddress.DataBind()
            gridDefault.Visible = False
            gridCommunication.Visible = False
            gridAddress.Visible = True
            btnUpdate.Visible = False
        ElseIf DDList.SelectedItem.Value = 20 Then

            Dim sql As String = "Select [vl_values_id], [description] FROM [value_lists_values] WHERE vl_id= " & DDList.SelectedItem.Value & " ORDER BY " & Me.ViewState("orderby") & ";"
            gridDefault.DataSource = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sql)
            gridDefault.DataBind()
            gridDefault.Visible = True
            gridCommunication.Visible = False
            gridAddress.Visible = False
            ' Only list 20 shows btnUpdate, which copies this list's values into contact_checkbox
            ' for every contact.
            btnUpdate.Visible = True
        Else
            Dim sql As String = "Select [vl_values_id], [description] FROM [value_lists_values] WHERE vl_id= " & DDList.SelectedItem.Value & " ORDER BY " & Me.ViewState("orderby") & ";"
            gridDefault.DataSource = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sql)
            gridDefault.DataBind()
            gridDefault.Visible = True
            gridCommunication.Visible = False
            gridAddress.Visible = False
            btnUpdate.Visible = False
        End If
    End Sub

    Private Sub DDList_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles DDList.SelectedIndexChanged
        bindGrid()
    End Sub

    Private Sub ContactDefaults_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
    End Sub

    Private Sub gridDefault_DeleteCommand(source As System.Object, e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridDefault.DeleteCommand
        Dim vlv As New value_lists_values

        ' Cell 0 of each data row carries the row's GUID key; Guid.Parse throws if that cell holds
        ' anything else.
        vlv.Delete_value_lists_values(Guid.Parse(e.Item.Cells(0).Text))
        bindGrid()
    End Sub

    Private Sub gridDefault_ItemDataBound(sender As Object, e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridDefault.ItemDataBound
        Dim objCell As TableCell
        Dim sColumnHead As String, i As Integer

        If e.Item.ItemType = ListItemType.Header Then
            For i = 0 To (gridDefault.Columns.Count - 1)
                ' Header cells get a tooltip per column; the column index is matched to the header
                ' cell index one to one.
                sColumnHead = "Sort by " & gridDefault.Columns(i).HeaderText
                objCell = e.Item.Cells(i)
                objCell.ToolTip = sColumnHead
            Next
        End If
        If Not (e.Item.ItemType = ListItemType.Footer Or e.Item.ItemType = ListItemType.Pager Or e.Item.ItemType = ListItemType.Header Or e.Item.ItemType = ListItemType.Separator) Then
            ' List 6 descriptions are limited to numeric keystrokes on the client; SelectedIndex
            ' is checked first because SelectedValue is meaningless with nothing selected.
            If DDList.SelectedIndex <> -1 AndAlso DDList.SelectedValue = 6 Then
                CType(e.Item.FindControl("txtDescription"), TextBox).Attributes.Add("OnKeyPress", "javascript:return NumericOnly(event);")
            End If
            ' Editing marks the row through its hdnRowChanged flag, and lnkSave_Click saves only
            ' flagged rows.
            CType(e.Item.FindControl("txtDescription"), TextBox).Attributes.Add("onchange", "fpSetRowChangedState(this)")
            ' Matches the newly inserted row by its GUID in cell 0 and swaps the stored id for the
            ' row index. For example, if the new row binds as the fourth row, the field becomes
            ' "3".
            If lsAddedRecord & "" <> "" AndAlso lsAddedRecord = e.Item.Cells(0).Text Then
                lsAddedRecord = e.Item.ItemIndex
            End If
        End If
    End Sub

    Private Sub gridDefault_SortCommand(source As Object, e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridDefault.SortCommand
        fp_Sort(e)
    End Sub

    Private Sub gridCommunication_DeleteCommand(source As System.Object, e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridCommunication.DeleteCommand
        Dim ct As New pref_communication_types
        ct.Delete_pref_communication_types(Guid.Parse(e.Item.Cells(0).Text))
        bindGrid()
    End Sub

    Private Sub gridCommunication_ItemCommand(source As Object, e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridCommunication.ItemCommand
        ' A move is a two-click swap. hdnCommTypesSortOrderFirst holds "sortorder^id" of the first
        ' row, and this handler fills Second from the clicked row's sort order (cell 11) and id
        ' (cell 0). Rows are told apart by sort order, so clicking a row whose sort order equals
        ' First's cancels the move and clears both fields.
        If e.CommandName = "Moveupdown" Then
            If hdnCommTypesSortOrderSecond.Value = "" Then

                If hdnCommTypesSortOrderFirst.Value.Split("^")(0) <> e.Item.Cells(11).Text Then
                    hdnCommTypesSortOrderSecond.Value = e.Item.Cells(11).Text & "^" & e.Item.Cells(0).Text
                Else
                    hdnCommTypesSortOrderFirst.Value = ""
                    hdnCommTypesSortOrderSecond.Value = ""
                    Exit Sub
                End If

            End If

            If hdnCommTypesSortOrderSecond.Value = "" Then
                Exit Sub
            End If

            If hdnCommTypesSortOrderFirst.Value = hdnCommTypesSortOrderSecond.Value Then
                Exit Sub
            End If

            Dim strQuery As String
            ' Swaps the two sort orders: First's row gets Second's value and Second's row gets
            ' First's. For example, First "2^A" and Second "5^B" leave A at 5 and B at 2. Single
            ' quotes are doubled so the values fit inside SQL string literals.
            strQuery = "UPDATE pref_communication_types SET sort_order = '" & hdnCommTypesSortOrderSecond.Value.Split("^")(0).Replace("'", "''") & "' WHERE communication_type_id ='" + hdnCommTypesSortOrderFirst.Value.Split("^")(1).Replace("'", "''") & "'"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strQuery)

            strQuery = "UPDATE pref_communication_types SET sort_order = '" & hdnCommTypesSortOrderFirst.Value.Split("^")(0).Replace("'", "''") & "' WHERE communication_type_id = '" & hdnCommTypesSortOrderSecond.Value.Split("^")(1).Replace("'", "''") & "'"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strQuery)

            ' Both fields are cleared so the next click starts a new pair.
            hdnCommTypesSortOrderFirst.Value = ""
            hdnCommTypesSortOrderSecond.Value = ""

            bindGrid()
        End If
    End Sub

    Private Sub gridCommunication_ItemDataBound(sender As Object, e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridCommunication.ItemDataBound
        If e.Item.ItemType = ListItemType.AlternatingItem Or _
            e.Item.ItemType = ListItemType.Item Or
                e.Item.ItemType = ListItemType.SelectedItem Then

            ' The image file name comes from the enum name of the item_image value in cell 2, with
            ' "__" turned into ".". For example, blank_image__png becomes
            ' ../images/blank_image.png. A blank or &nbsp; cell maps to enum value 0.
            CType(e.Item.FindControl("imgcom"), ImageButton).ImageUrl = "../images/" & [Enum].GetName(GetType(pref_communication_types.Image_Type_Vale),
                                                           CInt(If(String.Concat(e.Item.Cells(2).Text.Replace("&nbsp;", ""), "") = "",
                                                           0, e.Item.Cells(2).Text))).Replace("__", ".")

            ' A non-blank inUse cell means communications reference this type, so the delete icon
            ' only shows an alert and cancels. Otherwise the icon asks for confirmation before
            ' posting the delete.
            If Not e.Item.Cells(9).Text.Trim = "" And Not e.Item.Cells(9).Text.Trim = "&nbsp;" Then
                CType(e.Item.FindControl("lnkDelete"), System.Web.UI.WebControls.Image).Attributes.Add("onclick", "javascript: alert('Cannot delete this communication type because it is in use.'); return false;")
            Else
                CType(e.Item.FindControl("lnkDelete"), System.Web.UI.WebControls.Image).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete this item?');")
            End If

            ' Clicking cell 5 or editing the description flags the row for lnkSave_Click.
            e.Item.Cells(5).Attributes.Add("onclick", "fpSetRowChangedState(this)")
            CType(e.Item.FindControl("txtDescription"), TextBox).Attributes.Add("onchange", "fpSetRowChangedState(this)")
            If lsAddedRecord & "" <> "" AndAlso lsAddedRecord = e.Item.Cells(0).Text Then
                lsAddedRecord = e.Item.ItemIndex
            End If
        End If
    End Sub

    Private Sub gridCommunication_SortCommand(source As Object, e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridCommunication.SortCommand
        fp_Sort(e)
    End Sub

    Private Sub gridAddress_DeleteCommand(source As System.Object, e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridAddress.DeleteCommand
        Dim vlv As New value_lists_values
        vlv.Delete_value_lists_values(Guid.Parse(e.Item.Cells(0).Text))
        bindGrid()
    End Sub

    Private Sub gridAddress_ItemCommand(source As Object, e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridAddress.ItemCommand
        ' Same two-click swap as gridCommunication_ItemCommand, but the sort order is read from
        ' cell 2 of the address grid.
        If e.CommandName = "Moveupdown" Then
            If hdnAddressTypesSortOrderSecond.Value = "" Then

                If hdnAddressTypesSortOrderFirst.Value.Split("^")(0) <> e.Item.Cells(2).Text Then
                    hdnAddressTypesSortOrderSecond.Value = e.Item.Cells(2).Text & "^" & e.Item.Cells(0).Text
                Else
                    hdnAddressTypesSortOrderFirst.Value = ""
                    hdnAddressTypesSortOrderSecond.Value = ""
                    Exit Sub
                End If

            End If

            If hdnAddressTypesSortOrderSecond.Value = "" Then
                Exit Sub
            End If

            If hdnAddressTypesSortOrderFirst.Value = hdnAddressTypesSortOrderSecond.Value Then
                Exit Sub
            End If

            Dim strQuery As String
            ' The updates are also limited to the list currently chosen in the dropdown, so only
            ' value_lists_values rows of that list are touched.
            strQuery = "UPDATE value_lists_values SET sort_order='" & hdnAddressTypesSortOrderSecond.Value.Split("^")(0).Replace("'", "''") & "' WHERE vl_id= '" & DDList.SelectedItem.Value & "' AND vl_values_id='" + hdnAddressTypesSortOrderFirst.Value.Split("^")(1).Replace("'", "''") & "'"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strQuery)

            strQuery = "UPDATE value_lists_values SET sort_order='" & hdnAddressTypesSortOrderFirst.Value.Split("^")(0).Replace("'", "''") & "' WHERE vl_id= '" & DDList.SelectedItem.Value & "' AND vl_values_id='" & hdnAddressTypesSortOrderSecond.Value.Split("^")(1).Replace("'", "''") & "'"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strQuery)

            hdnAddressTypesSortOrderFirst.Value = ""
            hdnAddressTypesSortOrderSecond.Value = ""

            bindGrid()
        End If
    End Sub

    Private Sub gridAddress_ItemDataBound(sender As Object, e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridAddress.ItemDataBound
        If (e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem) Then
            If DDList.SelectedItem.Value = 19 Then
                ' This grid is bound only for list 19, where descriptions in existing rows and in
                ' the footer are capped at 10 characters.
                CType(e.Item.FindControl("txtDescription"), TextBox).MaxLength = 10
            End If
        End If
        If (e.Item.ItemType = ListItemType.Footer) Then
            ' Stores the footer textbox's client id in ViewState under "SetFocus".
            Me.ViewState("SetFocus") = CType(e.Item.FindControl("txtFooterDescription"), TextBox).ClientID
            If DDList.SelectedItem.Value = 19 Then
                CType(e.Item.FindControl("txtFooterDescription"), TextBox).MaxLength = 10
            End If
        End If
        If (e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem) Then
            ' Cell 2, the description and the add-flag checkbox each flag the row as changed for
            ' lnkSave_Click.
            e.Item.Cells(2).Attributes.Add("onclick", "fpSetRowChangedState(this)")
            CType(e.Item.FindControl("txtDescription"), TextBox).Attributes.Add("onchange", "fpSetRowChangedState(this)")
            CType(e.Item.FindControl("chkAddFlag"), CheckBox).Attributes.Add("onclick", "fpSetRowChangedState(this)")
            If lsAddedRecord & "" <> "" AndAlso lsAddedRecord = e.Item.Cells(0).Text Then
                lsAddedRecord = e.Item.ItemIndex
            End If
        End If
    End Sub

    Private Sub gridAddress_SortCommand(source As Object, e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridAddress.SortCommand
        fp_Sort(e)
    End Sub

    ''' <summary>
    ''' Returns False for DBNull or for any value that cannot be converted to Boolean, since the
    ''' conversion failure is caught. Otherwise it returns the value coerced to Boolean, so 0 gives
    ''' False and a nonzero number gives True.
    ''' </summary>
    Public Function ff_IsNull(ByVal objParam As Object) As Boolean

        Try
            If IsDBNull(objParam) Then
                ff_IsNull = False
                Exit Function
            End If
            ff_IsNull = objParam
        Catch ex As Exception
            ff_IsNull = False
        End Try

    End Function

    Private Sub fp_Sort(ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs)

        ' Clicking the same column again flips the direction; a new column starts ascending.
        ' fs_LastSortField is unset on first load, so the first click on description gives
        ' "description ASC" again and the second gives "description DESC".
        If Me.ViewState("fs_LastSortField") = e.SortExpression Then
            'Alternate sort order
            If Me.ViewState("fs_LastSortOrder") = "ASC" Then
                Me.ViewState("orderby") = e.SortExpression & " DESC"
                Me.ViewState("fs_LastSortOrder") = "DESC"
            Else
                Me.ViewState("orderby") = e.SortExpression & " ASC"
                Me.ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            Me.ViewState("orderby") = e.SortExpression & " ASC"
            Me.ViewState("fs_LastSortField") = e.SortExpression
            Me.ViewState("fs_LastSortOrder") = "ASC"
        End If

        ' Only the list-20 and default branches of bindGrid use the new order; the communication
        ' and address grids stay in sort_order.
        bindGrid()
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles btnUpdate.Click
        Try

            'update all default contact check box per client table
            Dim objContact As New Contact
            ' For every contact, each list-20 value that the contact has no contact_checkbox row
            ' for gets a new visible row that copies the value's sort_order. Values the contact
            ' already has are left as they are.
            Dim sSQL As String = "SELECT contact_id FROM contact ORDER BY contact_id ASC"
            Dim ldObjTable As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sSQL)
            If ldObjTable.Rows.Count > 0 Then
                For i As Integer = 0 To ldObjTable.Rows.Count - 1
                    If DDList.SelectedItem.Value = 20 Then
                        sSQL = "SELECT * FROM value_lists_values VLV WHERE  VLV.vl_id = 20 and vl_values_id not in(SELECT vl_values_id FROM contact_checkbox where contact_id='" & ldObjTable.Rows(i)("contact_id").ToString() & "' );"
                    Else
                        ' Outside list 20, only values with addflag = 1 are copied. btnUpdate is
                        ' shown only for list 20, so this branch runs only if the dropdown has
                        ' changed since that render.
                        sSQL = "SELECT * FROM value_lists_values VLV WHERE  VLV.vl_id = 20 AND VLV.addflag = 1 and vl_values_id not in(SELECT vl_values_id FROM contact_checkbox where contact_id='" & ldObjTable.Rows(i)("contact_id").ToString() & "' );"

                    End If
                    Dim ldObjTable1 As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sSQL)
                    If ldObjTable1.Rows.Count > 0 Then
                        For j As Integer = 0 To ldObjTable1.Rows.Count - 1
                            ' One Contact object is reused; every field is assigned again before
                            ' each insert, and each row gets a new GUID.
                            With objContact
                                .contact_check_box_id = Guid.NewGuid
                                .contact_id = ldObjTable.Rows(i)("contact_id")
                                .is_visible = 1
                                .ol_client_id = Session("gs_ol_client")
                                .sort_order = ldObjTable1.Rows(j)("sort_order")
                                .vl_values_id = ldObjTable1.Rows(j)("vl_values_id")
                                .InsertCheckBoxDtails()
                            End With
                        Next
                    End If
                Next
            End If
            ' After the inserts, contact_checkbox rows whose value no longer exists in list 20 are
            ' removed, so checkbox rows follow list 20 both ways.
            sSQL = "Delete from contact_checkbox where vl_values_id not in(SELECT vl_values_id FROM value_lists_values VLV WHERE  VLV.vl_id = 20 );"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' pFromCode is True when btnAddRecord_Click calls this to save pending edits. In that case the
    ''' rebind is skipped because the caller rebinds after its insert.
    ''' </summary>
    Private Sub lnkSave_Click(sender As Object, e As System.EventArgs, Optional pFromCode As Boolean = False) Handles lnkSave.Click
        If DDList.SelectedItem.Value = 19 Then
            'address
            Dim vlv As New value_lists_values
            For i As Integer = 0 To gridAddress.Items.Count - 1
                ' Rows without the "RowChanged" flag set on the client are skipped, and the flag
                ' is cleared on each saved row.
                If Not CType(gridAddress.Items(i).FindControl("hdnRowChanged"), HiddenField).Value & "" = "RowChanged" Then
                    Continue For
                End If
                CType(gridAddress.Items(i).FindControl("hdnRowChanged"), HiddenField).Value = ""
                vlv.description = CType(gridAddress.Items(i).FindControl("txtDescription"), TextBox).Text
                ' CType(True, Integer) is -1 in Visual Basic, so a checked box stores 1 and an
                ' unchecked one stores 0.
                vlv.addflag = -1 * CType(CType(gridAddress.Items(i).FindControl("chkAddFlag"), CheckBox).Checked, Integer)
                vlv.Update_value_lists_values(Guid.Parse(gridAddress.Items(i).Cells(0).Text))
            Next
            'communication type
        ElseIf DDList.SelectedItem.Value = 18 Then
            Dim ct As New pref_communication_types
            Try
                For i As Integer = 0 To gridCommunication.Items.Count - 1
                    If Not CType(gridCommunication.Items(i).FindControl("hdnRowChanged"), HiddenField).Value & "" = "RowChanged" Then
                        Continue For
                    End If
                    CType(gridCommunication.Items(i).FindControl("hdnRowChanged"), HiddenField).Value = ""
                    Dim st As String = CType(gridCommunication.Items(i).FindControl("hndImageType"), HiddenField).Value
                    ' Takes the text after the last "/" and turns "." into "__" to rebuild the
                    ' enum name. For example, "../images/blank_image.png" becomes
                    ' "blank_image__png". Without a "/", LastIndexOf returns -1 and the whole
                    ' string is kept. Enum.Parse throws for a name not in Image_Type_Vale.
                    st = st.Substring(st.LastIndexOf("/") + 1, st.Length - st.LastIndexOf("/") - 1)
                    st = st.Replace(".", "__")
                    If st <> "" Then
                        ct.item_image = CType([Enum].Parse(GetType(pref_communication_types.Image_Type_Vale), st), Integer)
                    End If
                    ct.description = CType(gridCommunication.Items(i).FindControl("txtDescription"), TextBox).Text
                    ct.addflag = -1 * CType(CType(gridCommunication.Items(i).FindControl("chkAddFlag"), CheckBox).Checked, Integer)
                    ct.Update_pref_communication_types(Guid.Parse(gridCommunication.Items(i).Cells(0).Text))
                Next
            Catch ex As Exception
                Throw
            End Try
        Else
            Dim vlv As New value_lists_values
            For i As Integer = 0 To gridDefault.Items.Count - 1
                If Not CType(gridDefault.Items(i).FindControl("hdnRowChanged"), HiddenField).Value & "" = "RowChanged" Then
                    Continue For
                End If
                CType(gridDefault.Items(i).FindControl("hdnRowChanged"), HiddenField).Value = ""
                vlv.description = CType(gridDefault.Items(i).FindControl("txtDescription"), TextBox).Text
                vlv.Update_value_lists_values(Guid.Parse(gridDefault.Items(i).Cells(0).Text))
            Next
        End If

        If Not pFromCode Then
            bindGrid()
        End If

    End Sub

    Private Sub btnAddRecord_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles btnAddRecord.Click
        ' Pending edits are saved first, because the rebind below reloads the grid from the
        ' database and would drop unsaved text.
        lnkSave_Click(lnkSave, New System.EventArgs, True)

        If DDList.SelectedItem.Value = 19 Then
            Dim vlv As New value_lists_values
            vlv.vl_values_id = Guid.NewGuid
            ' The next sort order is one past the current maximum, or 1 when the query returns
            ' empty. For example, a maximum of 7 gives 8.
            Dim lsSQL As String = "SELECT max(sort_order) FROM value_lists_values WHERE ol_client_id = 1 AND vl_id='" & DDList.SelectedItem.Value & "';"
            Dim lsMaxSortOrder As String = mdlData.gf_ExecuteQueryScalar(lsSQL, HttpContext.Current.Session("cnGlobal"))
            If lsMaxSortOrder = "" Then
                vlv.sort_order = 1
            Else
                vlv.sort_order = CInt(lsMaxSortOrder) + 1
            End If
            vlv.description = ""
            vlv.addflag = 0
            vlv.ol_client_id = Session("gs_ol_client")
            vlv.vl_id = DDList.SelectedItem.Value
            vlv.Insert_value_lists_values()
            ' The new id goes into lsAddedRecord before the rebind, so gridAddress_ItemDataBound
            ' can turn it into the row index. If it stays non-numeric because no row matched, row
            ' 0 is selected instead.
            Me.lsAddedRecord = vlv.vl_values_id.ToString
            bindGrid()
            If gridAddress.Items.Count > 0 Then
                gridAddress.SelectedIndex = If(IsNumeric(Me.lsAddedRecord), Me.lsAddedRecord, 0)
                gridAddress.SelectedItem.FindControl("txtDescription").Focus()
            End If
            ' Cleared so a later bind in the same request cannot match it again.
            Me.lsAddedRecord = ""
        ElseIf DDList.SelectedItem.Value = 18 Then
            Dim ctypes As New pref_communication_types

            Dim ImageVale As String = "blank_image__png"
            ' A new communication type starts with the blank image and sort order 0, so it sorts
            ' ahead of rows with a positive sort_order.
            ctypes.item_image = CType([Enum].Parse(GetType(pref_communication_types.Image_Type_Vale), ImageVale), Integer)
            ctypes.communication_type_id = Guid.NewGuid
            ctypes.sort_order = 0
            ctypes.description = ""
            ctypes.ol_client_id = Session("gs_ol_client")
            ctypes.addflag = 0
            ctypes.Insert_pref_communication_types()
            Me.lsAddedRecord = ctypes.communication_type_id.ToString
            bindGrid()
            If gridCommunication.Items.Count > 0 Then
                gridCommunication.SelectedIndex = If(IsNumeric(Me.lsAddedRecord), Me.lsAddedRecord, 0)
                gridCommunication.SelectedItem.FindControl("txtDescription").Focus()
            End If
            Me.lsAddedRecord = ""

        Else
            Dim vlv As New value_lists_values
            vlv.vl_values_id = Guid.NewGuid

            Dim ls As String = "select max(isnull(sort_order,0)) from value_lists_values where vl_id=" & DDList.SelectedItem.Value
            ' Val of the scalar plus "" turns a null maximum into 0, so the first value in a list
            ' gets sort order 1.
            ls = Val(mdlData.gf_ExecuteQueryScalar(ls, HttpContext.Current.Session("cnGlobal")) & "")
            vlv.sort_order = CInt(ls) + 1
            vlv.description = ""
            vlv.ol_client_id = Session("gs_ol_client")
            vlv.vl_id = DDList.SelectedItem.Value
            vlv.Insert_value_lists_values()
            Me.lsAddedRecord = vlv.vl_values_id.ToString
            bindGrid()
            If gridDefault.Items.Count > 0 Then
                ' The row index set by gridDefault_ItemDataBound selects the new row and focuses
                ' its description textbox.
                gridDefault.SelectedIndex = If(IsNumeric(Me.lsAddedRecord), Me.lsAddedRecord, 0)
                gridDefault.SelectedItem.FindControl("txtDescription").Focus()
            End If
            Me.lsAddedRecord = ""
        End If
    End Sub
End Class
