Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Public Class ContactEdit
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Loads the contact and its address row with tab_number 1 into the form; only the first
    ''' returned row is read. flag_sync counts the current user's user_sync_contact rows that have
    ''' flag_for_search=1. flag_active is 1 when the LEFT JOIN finds a user_contact row for the
    ''' current user; the join still returns the contact when there is none. Any exception is shown
    ''' as a browser alert rather than raised, so the page still renders.
    ''' </summary>
    Private Sub fp_viewcontactdetails(ByVal contact_id)
        Try
            sqlnative = New SQLNative()
            Dim sql_string = String.Empty
            sql_string = "SELECT c.created_by_id, c.contact_name,c.company_name as primaryCompany,c.job_title,c.salutation,c.first_name,c.middle_initial,c.last_name,address.address1,address.address2, " _
                       + " address.city,address.state,address.country,address.zip,address.company_name as secCompany,c.contact_type,c.clc_flag_active,c.clc_flag_sync,c.flag_lock,address.directory_flag,address.billing_flag,address.sync_flag,address.mailing_flag, " _
                       + " (select COUNT(*) from user_sync_contact usc where  usc.contact_id=c.contact_id and usc.user_id='" + Session("gs_user_id").ToString() _
                       & "' and usc.flag_for_search=1) as flag_sync" _
                       + ",(CASE WHEN UC.user_id ='" + HttpContext.Current.Session("gs_user_id") + "' THEN 1  ELSE 0 END) as flag_active " _
                       & " FROM address " _
                       & " INNER JOIN contact c ON c.contact_id=address.contact_id" _
                       + " LEFT JOIN user_contact UC " _
                       + " ON c.contact_id = UC.contact_id AND uc.user_id='" & Session("gs_user_id").ToString() & "' " _
                       + " WHERE  address.contact_id ='" & Convert.ToString(contact_id).Replace("'", "''") & "' AND address.tab_number=1"
            'Contacts SP use New table Address inspire of Clc_contact table Dt:13/12/2010
            data_set = sqlnative.ExecuteSqlDataSet(sql_string)
            ' When no address row matches, nothing is assigned and every control keeps the value
            ' it already had.
            If data_set.Tables(0).Rows.Count > 0 Then

                txt_name.Text = Convert.ToString(data_set.Tables(0).Rows(0).Item("contact_name"))
                ' The full-name box repeats the value just read for contact_name.
                txtContactNameFull.Text = txt_name.Text
                txt_company.Text = Convert.ToString(data_set.Tables(0).Rows(0).Item("primaryCompany"))
                txt_title.Text = Convert.ToString(data_set.Tables(0).Rows(0).Item("job_title"))
                txt_companies.Text = Convert.ToString(data_set.Tables(0).Rows(0).Item("secCompany"))
                txt_salutation.Text = Convert.ToString(data_set.Tables(0).Rows(0).Item("salutation"))
                txt_firstname.Text = Convert.ToString(data_set.Tables(0).Rows(0).Item("first_name"))
                txt_middleintial.Text = Convert.ToString(data_set.Tables(0).Rows(0).Item("middle_initial"))
                txt_lastname.Text = Convert.ToString(data_set.Tables(0).Rows(0).Item("last_name"))
                txt_address1.Text = Convert.ToString(data_set.Tables(0).Rows(0).Item("address1"))
                txt_address2.Text = Convert.ToString(data_set.Tables(0).Rows(0).Item("address2"))
                txt_city.Text = Convert.ToString(data_set.Tables(0).Rows(0).Item("city"))
                txt_state.Text = Convert.ToString(data_set.Tables(0).Rows(0).Item("state"))
                txt_country.Text = Convert.ToString(data_set.Tables(0).Rows(0).Item("country"))
                txt_zip.Text = Convert.ToString(data_set.Tables(0).Rows(0).Item("zip"))
                txt_type.Text = Convert.ToString(data_set.Tables(0).Rows(0).Item("contact_type"))
                ' Kept in ViewState because ContactEdit_PreRender compares it with the session
                ' user to set the delete flags. It must be set before PreRender runs.
                ViewState("created_by_id") = Convert.ToString(data_set.Tables(0).Rows(0).Item("created_by_id"))
                ' Each flag is compared as text with "1". A DBNull converts to an empty string and
                ' so leaves the box unchecked, as does any other value.
                If (Convert.ToString(data_set.Tables(0).Rows(0).Item("flag_active")) = "1") Then
                    chkActive.Checked = True
                Else
                    chkActive.Checked = False
                End If
                ' flag_sync is a row count, so the box is checked only when that count's text is
                ' exactly "1".
                If (Convert.ToString(data_set.Tables(0).Rows(0).Item("flag_sync")) = "1") Then
                    chkOutlook.Checked = True
                Else
                    chkOutlook.Checked = False
                End If
                If (Convert.ToString(data_set.Tables(0).Rows(0).Item("flag_lock")) = "1") Then
                    chkLock.Checked = True
                Else
                    chkLock.Checked = False
                End If
                ' The four address flags (directory, billing, sync, mailing) each drive a check
                ' box. ContactEdit_PreRender wires those boxes to SaveContactBillingCheckbox.
                If (Convert.ToString(data_set.Tables(0).Rows(0).Item("directory_flag")) = "1") Then
                    chkDirectory.Checked = True
                    Hidden_flag_directory.Value = False
                Else
                    chkDirectory.Checked = False
                    Hidden_flag_directory.Value = False
                End If
                If (Convert.ToString(data_set.Tables(0).Rows(0).Item("billing_flag")) = "1") Then
                    chkBilling.Checked = True
                    Hidden_flag_billing.Value = True
                Else
                    chkBilling.Checked = False
                    Hidden_flag_billing.Value = False
                End If
                If (Convert.ToString(data_set.Tables(0).Rows(0).Item("sync_flag")) = "1") Then
                    chkSync.Checked = True
                    Hidden_flag_sync.Value = False
                Else
                    chkSync.Checked = False
                    Hidden_flag_sync.Value = False
                End If
                If (Convert.ToString(data_set.Tables(0).Rows(0).Item("mailing_flag")) = "1") Then
                    chkMailing.Checked = True
                    Hidden_flag_mailing.Value = False
                Else
                    chkMailing.Checked = False
                    Hidden_flag_mailing.Value = False
                End If
            End If
        Catch ex As Exception
            ' Registered under its own key, so the alert script is added once per request however
            ' often this fails.
            ScriptManager.RegisterStartupScript(Me.Page, GetType(ContactEdit), "LoadContactError", "alert('Unable to load the contact details. Please try again.');", True)
        End Try
    End Sub

    ''' <summary>
    ''' Runs after the event handlers, so ContactId and created_by_id are already in ViewState. It
    ''' wires the four address check boxes to save through client script with the contact id. It
    ''' then shows, hides or blocks the tabs and buttons from the positions of the
    ''' Session("SecContact") security array. Any exception is swallowed, so rendering goes on with
    ''' whatever was set before the failure.
    ''' </summary>
    Private Sub ContactEdit_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Try
            fp_AddAttributes()
            ' When ViewState("ContactId") is Nothing, the concatenation passes an empty string as
            ' the id.
            chkBilling.Attributes.Add("onclick", "javascript: SaveContactBillingCheckbox('chkBilling','" & ViewState("ContactId") & "');")
            chkDirectory.Attributes.Add("onclick", "javascript: SaveContactBillingCheckbox('chkDirectory','" & ViewState("ContactId") & "');")
            chkMailing.Attributes.Add("onclick", "javascript: SaveContactBillingCheckbox('chkMailing','" & ViewState("ContactId") & "');")
            chkSync.Attributes.Add("onclick", "javascript: SaveContactBillingCheckbox('chkSync','" & ViewState("ContactId") & "');")
            ' The security array is fetched only while the session holds none, so it is read once
            ' per session and reused on every later request.
            If (Session("SecContact") Is Nothing) Then Session("SecContact") = LorleNia.Security.gf_getSecurity(LorleNia.Security.SecModules.Contacts)
            ' When position 38 is not "1", both tabs are hidden outright, whatever the other
            ' positions say.
            If Session("SecContact")(38).ToString() <> "1" Then
                invoicesTab.Style.Add("display", "none")
                transactiontab.Style.Add("display", "none")
            End If
            ' The tab stays visible, but "return false" cancels the click after the message is
            ' shown.
            If Session("SecContact")(0).ToString() <> "1" Then
                invoicesTab.Attributes.Add("onclick", "javascript: ShowSecurityMessage('Access invoice', 'Contacts'); return false;")
            End If
            If Session("SecContact")(1).ToString() <> "1" Then
                transactiontab.Attributes.Add("onclick", "javascript: ShowSecurityMessage('Access transaction', 'Contacts'); return false;")
            End If
            ' Assigning a Boolean to the Value string stores "True" or "False". The save controls
            ' are only ever made visible here; otherwise they keep their markup visibility.
            If Session("SecContact")(4).ToString() = "1" Then
                hdnCanLock.Value = True
                btnSave.Visible = True
                lnk_save.Visible = True
            Else
                hdnCanLock.Value = False
            End If


            ' "And" evaluates both sides. For example, position 2 = "0" and the user is the
            ' contact's creator gives "false"; every other combination gives "true".
            If Session("SecContact")(2) = "0" And Session("gs_user_id") = ViewState("created_by_id") Then
                hdnDelContact.Value = "false"
            Else
                hdnDelContact.Value = "true"
            End If


            ' This mirrors the rule above for contacts created by someone else: "false" only when
            ' position 3 is "0" and the user is not the creator.
            If Session("SecContact")(3) = "0" And Not (Session("gs_user_id") = ViewState("created_by_id")) Then
                hdnDelConatctall.Value = "false"
            Else
                hdnDelConatctall.Value = "true"
            End If
            If fp_IsClient() Then
                ScriptManager.RegisterStartupScript(Me.Page, GetType(ContactEdit), "ShowHidePanels", "ShowInvoiceAndTransactionTabs(true)", True)
            End If
        Catch ex As Exception

        Finally

        End Try


    End Sub

    ''' <summary>
    ''' Handles only "deleterow" and "Moveupdown"; the Insert and UpdateRow branches do nothing. Any
    ''' exception, including a failed cast or Guid.Parse, ends in the alert below.
    ''' </summary>
    Private Sub gridContactCommunication_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles gridContactCommunication.RowCommand
        Try

            If e.CommandName = "Insert" Then
            ElseIf e.CommandName = "UpdateRow" Then
            End If
            ' A control inside a grid row has that GridViewRow as its NamingContainer. A command
            ' raised from outside a row fails this cast.
            Dim row As GridViewRow = CType(CType(e.CommandSource, Control).NamingContainer, GridViewRow)
            If e.CommandName = "deleterow" Then
                Dim contactComm As New ContactCommunicationDetails
                ' Cells(1) holds the communication id. "0" marks a row not yet stored, as
                ' fp_SaveComm also treats it.
                Dim strCommId As String = CType(row.Cells(1), DataControlFieldCell).Text
                If Not strCommId = "0" Then
                    contactComm.DeleteCommunicationDetail(Guid.Parse(strCommId))
                    If Not (Session("ContactId") Is Nothing) Then
                        Dim activeContactId As New Guid(Session("ContactId").ToString())
                        Contact.fg_UpdateModifyDate(activeContactId, Now)
                    End If

                    ViewState("flag_DeleteMessage") = True

                    ' The save handler is invoked directly with Nothing for both arguments.
                    ' Editing is then cancelled and the grid refilled, so the deleted row
                    ' disappears.
                    btnSave_Click(Nothing, Nothing)
                    gridContactCommunication.EditIndex = -1
                    fp_FillContactCommunication()
                    ' Re-runs the client InitialSetup script after the grid is rebuilt.
                    ScriptManager.RegisterStartupScript(Me.Page, GetType(ContactEdit), "alertme", "InitialSetup();", True)
                Else
                    ' Unsaved rows exist only in the ViewState table. Every row whose
                    ' communication_type_id matches Cells(0) is removed, so two unsaved rows of
                    ' the same type both go with a single click.
                    Dim strCommTypeId = CType(row.Cells(0), DataControlFieldCell).Text
                    Dim boundDatatable = CType(ViewState("CommunicationDetails"), DataTable)
                    Dim foundDataRow() = boundDatatable.Select("communication_type_id = '" + strCommTypeId + "'")
                    For Each delRow As DataRow In foundDataRow
                        boundDatatable.Rows.Remove(delRow)
                    Next
                    gridContactCommunication.DataSource = boundDatatable
                    gridContactCommunication.DataBind()
                End If
            ElseIf e.CommandName = "Moveupdown" Then
                ' The swap takes two picks. hdnSortOrderFirst holds "sortOrder^communicationId" of
                ' the first pick, and the clicked row supplies the second from Cells(8) and
                ' Cells(1). Picking a row with the same sort order as the first clears both, which
                ' cancels. Example: First "3^abc", then a row with sort 5 and id def gives Second
                ' "5^def".
                If hdnSortOrderSecond.Value = "" Then
                    If Not hdnSortOrderFirst.Value.Split("^"c)(0) = row.Cells(8).Text Then
                        hdnSortOrderSecond.Value = row.Cells(8).Text + "^" + row.Cells(1).Text
                    Else
                        hdnSortOrderFirst.Value = ""
                        hdnSortOrderSecond.Value = ""
                        Exit Sub
                    End If
                End If
                ' Also reached when Second was already filled before this click; that stored value
                ' is then used unchanged.
                If hdnSortOrderSecond.Value = "" Then
                    Exit Sub
                End If
                ' Identical selections do nothing and are left in place.
                If hdnSortOrderFirst.Value = hdnSortOrderSecond.Value Then
                    Exit Sub
                End If
                ' Both ids must belong to rows currently in the grid; otherwise the selection is
                ' reset and nothing is written.
                If Not fp_IsListedCommunication(hdnSortOrderFirst.Value.Split("^"c)(1)) OrElse Not fp_IsListedCommunication(hdnSortOrderSecond.Value.Split("^"c)(1)) Then
                    hdnSortOrderFirst.Value = ""
                    hdnSortOrderSecond.Value = ""
                    Exit Sub
                End If
                ' The two UPDATEs exchange the sort orders as separate statements. In the example,
                ' abc gets sort 5 and def gets 3. Single quotes are doubled in each value.
                Dim strSql As String = "UPDATE communications SET sort_order='" & hdnSortOrderSecond.Value.Split("^"c)(0).Replace("'", "''") & "' WHERE communication_id='" & hdnSortOrderFirst.Value.Split("^"c)(1).Replace("'", "''") & "' "
                mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSql)
                strSql = "UPDATE communications SET sort_order='" & hdnSortOrderFirst.Value.Split("^"c)(0).Replace("'", "''") & "' WHERE communication_id='" & hdnSortOrderSecond.Value.Split("^"c)(1).Replace("'", "''") & "' "
                mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSql)
                hdnSortOrderFirst.Value = ""
                hdnSortOrderSecond.Value = ""
                ' The selection is cleared for the next swap, and the grid is refilled so it shows
                ' the new order.
                fp_FillContactCommunication()
            End If

        Catch ex As Exception
            ScriptManager.RegisterStartupScript(Me.Page, GetType(ContactEdit), "RowCommandError", "alert('Unable to update the communication details. Please refresh and try again.');", True)
        End Try

    End Sub
    ''' <summary>
    ''' Scans only the data rows the grid currently holds, matching Cells(1) text exactly; header
    ''' and footer rows are skipped.
    ''' </summary>
    Private Function fp_IsListedCommunication(ByVal communicationId As String) As Boolean
        For Each gridRow As GridViewRow In gridContactCommunication.Rows
            If gridRow.RowType = DataControlRowType.DataRow AndAlso gridRow.Cells(1).Text = communicationId Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Binds each data row's type list and the footer's list from the same
    ''' ViewState("CommunicationDD") table, text from description and values from
    ''' communication_type_id.
    ''' </summary>
    Private Sub gridContactCommunication_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridContactCommunication.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            CType(e.Row.FindControl("ddCommunication"), DropDownList).DataTextField = "description"
            CType(e.Row.FindControl("ddCommunication"), DropDownList).DataValueField = "communication_type_id"
            CType(e.Row.FindControl("ddCommunication"), DropDownList).DataSource = ViewState("CommunicationDD")
            CType(e.Row.FindControl("ddCommunication"), DropDownList).DataBind()

            CType(e.Row.FindControl("txtDescription"), TextBox).Attributes.Add("onfocus", "javascript: clear_default_text(this);")
            CType(e.Row.FindControl("txtDescription"), TextBox).Attributes.Add("onblur", "javascript: showformat(this);")
            ' A DropDownList's Text is its selected value, which is empty only when binding
            ' produced no items. Setting SelectedValue is therefore skipped for an empty list.
            If Not CType(e.Row.FindControl("ddCommunication"), DropDownList).Text = "" Then
                CType(e.Row.FindControl("ddCommunication"), DropDownList).Attributes.Add("onchange", "ChangeImage(this);")
                CType(e.Row.FindControl("ddCommunication"), DropDownList).SelectedValue = e.Row.Cells(0).Text
            End If
            Try
                ' The hidden value, with "&nbsp;" removed, selects a member of Image_Type_Vale,
                ' and an empty value picks 0. "__" in the member name becomes ".", so a member
                ' named A__png yields ../images/A.png. Any failure is swallowed and the button
                ' keeps its current image.
                Dim strType As String = CType(e.Row.FindControl("hdnitemimage"), HiddenField).Value
                CType(e.Row.FindControl("cmd_CommType"), ImageButton).ImageUrl = "../images/" & System.Enum.GetName(GetType(pref_communication_types.Image_Type_Vale), CInt(IIf(String.Concat(strType.Replace("&nbsp;", ""), "") = "", 0, strType))).Replace("__", ".")
            Catch ex As Exception

            End Try
        End If
        If e.Row.RowType = DataControlRowType.Footer Then
            CType(e.Row.FindControl("ddCommunicationFooter"), DropDownList).DataTextField = "description"
            CType(e.Row.FindControl("ddCommunicationFooter"), DropDownList).DataValueField = "communication_type_id"
            CType(e.Row.FindControl("ddCommunicationFooter"), DropDownList).DataSource = ViewState("CommunicationDD")
            CType(e.Row.FindControl("ddCommunicationFooter"), DropDownList).DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Saves one check box of another grid as soon as it changes, and only once a contact is
    ''' loaded. Cells(0) supplies contact_check_box_id and Cells(1) vl_values_id.
    ''' </summary>
    Protected Sub chkIs_selected_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If ViewState("ContactId") IsNot Nothing Then
            Dim objContact As New Contact
            Dim chkSelected As CheckBox = DirectCast(sender, CheckBox)
            ' chkSelected.Parent is the cell and its Parent the row, so the check box must sit
            ' directly inside a grid cell.
            Dim row As GridViewRow = TryCast(chkSelected.Parent.Parent, GridViewRow)
            If row.RowType = DataControlRowType.DataRow Then
                objContact.contact_check_box_id = Guid.Parse(row.Cells(0).Text)
                objContact.contact_id = Guid.Parse(ViewState("ContactId"))
                ' is_selected is stored as 1 or 0 from the box; is_visible and sort_order are
                ' always written as 1.
                objContact.is_selected = IIf(CType(row.FindControl("chkIs_selected"), CheckBox).Checked, 1, 0)
                objContact.is_visible = 1
                objContact.ol_client_id = Session("gs_ol_client")
                objContact.sort_order = 1
                objContact.vl_values_id = Guid.Parse(row.Cells(1).Text)
                objContact.UpdateCheckBoxDtails()
            End If
        End If
        ' Registered whether or not a contact was loaded, so the client setup runs after every
        ' toggle.
        ScriptManager.RegisterStartupScript(Me.Page, GetType(ContactEdit), "alertme", "InitialSetup(true);", True)
    End Sub
    ''' <summary>
    ''' Writes each grid row that has a type chosen. Stored rows are loaded by their id. Rows marked
    ''' "0" get a new id and the address_id from ViewState. Rows whose setup throws are skipped.
    ''' sort_order becomes the row position plus one, so saving renumbers the list 1, 2, 3… in grid
    ''' order.
    ''' </summary>
    Private Sub fp_SaveComm()
        Dim objContactCom As ContactCommunicationDetails
        For Each row As GridViewRow In gridContactCommunication.Rows

            Try
                If String.Concat(CType(row.FindControl("ddCommunication"), DropDownList).SelectedValue, "") = "" Then
                    Continue For
                End If
                If String.Concat(row.Cells(1).Text, "") <> "0" Then
                    objContactCom = New ContactCommunicationDetails(Guid.Parse(row.Cells(1).Text))
                Else
                    objContactCom = New ContactCommunicationDetails()
                    objContactCom.communication_id = Guid.NewGuid()
                    objContactCom.address_id = Guid.Parse(ViewState("address_id"))
                End If
            Catch ex As Exception
                Continue For
            End Try

            objContactCom.communication_type_id = Guid.Parse(CType(row.FindControl("ddCommunication"), DropDownList).SelectedValue)
            objContactCom.contact_id = Guid.Parse(ViewState("ContactId"))
            ' When the description box still holds the selected type's own text, an empty
            ' description is stored instead.
            If CType(row.FindControl("ddCommunication"), DropDownList).SelectedItem.Text = CType(row.FindControl("txtDescription"), TextBox).Text Then
                objContactCom.description = ""
            Else
                objContactCom.description = CType(row.FindControl("txtDescription"), TextBox).Text
            End If
            objContactCom.extension = CType(row.FindControl("txtExtension"), TextBox).Text
            objContactCom.ol_client_id = Session("gs_ol_client")
            objContactCom.sort_order = row.RowIndex + 1
            objContactCom.shuffle = 0
            ' The row's system_type_id comes from the CommunicationDD row for the chosen type, so
            ' that type must be present in the table. The value is also kept in the row's hidden
            ' field.
            CType(row.FindControl("hdnSystemId"), HiddenField).Value = CType(ViewState("CommunicationDD"), DataTable).Select("communication_type_id ='" + CType(row.FindControl("ddCommunication"), DropDownList).SelectedValue + "'")(0)("system_type_id").ToString()
            If Not CType(row.FindControl("hdnSystemId"), HiddenField).Value.Trim() = "" Then
                objContactCom.system_type_id = CType(row.FindControl("hdnSystemId"), HiddenField).Value
            End If
            objContactCom.UpdateCommunicationDetails()
        Next
        ' The contact's modify date is stamped once after the loop, using the contact id from the
        ' last object built, and only when some row produced one.
        If Not objContactCom Is Nothing Then
            Contact.fg_UpdateModifyDate(objContactCom.contact_id, Now)
        End If
    End Sub

End Class
