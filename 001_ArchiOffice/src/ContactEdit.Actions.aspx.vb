Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.DataVisualization.Charting
Imports System.Linq
Imports LorleNia.mdlData
Partial Public Class ContactEdit
    Inherits System.Web.UI.Page

    'Inserts a blank communication row when the new button is clicked
    Private Sub fp_InsertComm()
        ' Runs only when a communication type is picked in the footer. It adds the new row to the
        ' address held in ViewState("address_id") and then reloads the grid.
        Dim communication As New ContactCommunicationDetails
        If (DirectCast(gridContactCommunication.FooterRow.FindControl("ddCommunicationFooter"), DropDownList).SelectedValue & "" <> "") Then
            communication.communication_id = System.Guid.NewGuid()
            communication.contact_id = Guid.Parse(ViewState("ContactId"))
            communication.ol_client_id = Session("gs_ol_client")
            communication.address_id = Guid.Parse(ViewState("address_id"))
            ' The new row is placed after the existing ones: a current maximum of 3 gives 4. If
            ' the scalar comes back empty, Val gives 0 and the row gets 1.
            communication.sort_order = Val(mdlData.gf_ExecuteQueryScalar("SELECT MAX(Sort_Order)  FROM Communications WHERE address_id='" & Guid.Parse(ViewState("address_id")).ToString() & "'", Session("cnGlobal")) & "") + 1
            communication.communication_type_id = Guid.Parse(DirectCast(gridContactCommunication.FooterRow.FindControl("ddCommunicationFooter"), DropDownList).SelectedValue)
            ' system_type_id is looked up in the type table cached in
            ' ViewState("CommunicationDD"). Indexing (0) assumes the selected type is present in
            ' that table.
            communication.system_type_id = Val(DirectCast(ViewState("CommunicationDD"), DataTable).Select("communication_type_id ='" & DirectCast(gridContactCommunication.FooterRow.FindControl("ddCommunicationFooter"), DropDownList).SelectedValue & "'")(0).Item("system_type_id") & "")
            communication.shuffle = 0
            communication.InsertCommunicatDetails()
            fp_FillContactCommunication()
            ' Focus returns to the footer list so the user can add another row at once.
            DirectCast(gridContactCommunication.FooterRow.FindControl("ddCommunicationFooter"), DropDownList).Focus()
        End If
    End Sub

    ''' <summary>
    ''' Creates a duplicate of the current contact
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_DuplicateContact()

        ' The guard checks Session("ContactId"), but every copy below reads the source rows by
        ' ViewState("ContactId").
        If Session("ContactId") IsNot Nothing AndAlso Session("ContactId") <> "" Then
            Dim cnt_id As Guid = Guid.NewGuid()
            'get all records with current contact id

            'update contact table
            Dim sCmdText As String = "SELECT * FROM Contact WHERE contact_id = @contact_id;"
            ' Each table is copied with the same pattern: fill with the source rows, build a
            ' SqlCommandBuilder so the adapter gets an INSERT command, add changed copies of the
            ' rows, then call Update to insert them.
            Dim da As New SqlDataAdapter(sCmdText, CStr(HttpContext.Current.Session("gs_ConnectString")))
            da.SelectCommand.Parameters.AddWithValue("@contact_id", CStr(ViewState("ContactId")) & "")
            Dim dt As New DataTable
            da.Fill(dt)
            Dim dcb As New SqlCommandBuilder(da)
            Dim drContact = dt.NewRow()
            ' dt.Rows(0) assumes the source contact exists. The copy gets a new id and the current
            ' user as creator, and drops its qblinkid, qb_id and user_id.
            drContact.ItemArray = dt.Rows(0).ItemArray
            drContact("contact_id") = cnt_id
            drContact("created_by_id") = Session("gs_user_id")
            drContact("create_date") = Date.Now
            drContact("qblinkid") = ""
            drContact("qb_id") = ""
            drContact("user_id") = DBNull.Value
            dt.Rows.Add(drContact)
            da.Update(dt)

            ' Active copies are also linked to the current user through a user_contact row.
            If drContact("clc_flag_active") = 1 Then
                sCmdText = "INSERT INTO user_contact (user_contact_id,contact_id, " &
                           "user_id,ol_client_id) VALUES (NEWID(), '" & cnt_id.ToString() & "', '" &
                           HttpContext.Current.Session("gs_user_id") & "', '" & CInt(Session("gs_ol_client")) & "')"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sCmdText)
            End If

            da = Nothing
            dcb = Nothing
            dt = Nothing
            drContact = Nothing

            sCmdText = "SELECT * FROM address WHERE contact_id = @contact_id;"
            da = New SqlDataAdapter(sCmdText, CStr(HttpContext.Current.Session("gs_ConnectString")))
            da.SelectCommand.Parameters.AddWithValue("@contact_id", CStr(ViewState("ContactId")) & "")
            dt = New DataTable
            da.Fill(dt)
            dcb = New SqlCommandBuilder(da)
            'get address list for current contact

            Dim tempDt = dt.Copy()
            ' The loop walks a copy of the table because adding rows to dt.Rows while enumerating
            ' it would throw.
            For Each dr As DataRow In tempDt.Rows

                Dim drOriginal = dt.NewRow()
                drOriginal.ItemArray = dr.ItemArray
                'change the references 
                drOriginal("address_id") = Guid.NewGuid()
                drOriginal("contact_id") = cnt_id
                drOriginal("qblinkid") = ""
                dt.Rows.Add((drOriginal))
                'copy the communications of this address to the new contact
                Dim daLocal As SqlDataAdapter = Nothing
                Dim dcbLocal As SqlCommandBuilder = Nothing
                Dim dtLocal As DataTable = Nothing
                Dim drLocal As DataRow = Nothing
                Dim drAddLocal As DataRow = Nothing
                Dim tempDtLocal As DataTable = Nothing

                Dim queryCommunications As String = "SELECT * FROM communications WHERE contact_id = @contact_id AND address_id = @address_id;"
                daLocal = New SqlDataAdapter(queryCommunications, CStr(HttpContext.Current.Session("gs_ConnectString")))
                ' Communications are selected by the source contact and source address, one
                ' address at a time.
                daLocal.SelectCommand.Parameters.AddWithValue("@contact_id", ViewState("ContactId").ToString())
                daLocal.SelectCommand.Parameters.AddWithValue("@address_id", dr("address_id").ToString())
                dtLocal = New DataTable
                daLocal.Fill(dtLocal)
                dcbLocal = New SqlCommandBuilder(daLocal)
                tempDtLocal = dtLocal.Copy()
                For Each drLocal In tempDtLocal.Rows
                    drAddLocal = dtLocal.NewRow()
                    drAddLocal.ItemArray = drLocal.ItemArray
                    'change the references 
                    drAddLocal("communication_id") = Guid.NewGuid()
                    drAddLocal("address_id") = drOriginal("address_id")
                    drAddLocal("contact_id") = cnt_id
                    drAddLocal("qblinkid") = ""
                    dtLocal.Rows.Add((drAddLocal))
                Next
                'save in Comm table
                daLocal.Update(dtLocal)

            Next

            da.Update(dt)
            da = Nothing
            dcb = Nothing
            dt = Nothing
            drContact = Nothing

            sCmdText = "SELECT * FROM contact_checkbox WHERE contact_id = @contact_id;"
            da = New SqlDataAdapter(sCmdText, CStr(HttpContext.Current.Session("gs_ConnectString")))
            da.SelectCommand.Parameters.AddWithValue("@contact_id", CStr(ViewState("ContactId")) & "")
            dt = New DataTable
            da.Fill(dt)
            dcb = New SqlCommandBuilder(da)
            tempDt = dt.Copy()
            For Each dr As DataRow In tempDt.Rows

                Dim drOriginal = dt.NewRow()
                drOriginal.ItemArray = dr.ItemArray
                'change the references 
                drOriginal("contact_check_box_id") = Guid.NewGuid()
                drOriginal("contact_id") = cnt_id
                dt.Rows.Add((drOriginal))
            Next
            da.Update(dt)
            da = Nothing
            dcb = Nothing
            dt = Nothing
            drContact = Nothing

            sCmdText = "SELECT * FROM contact_misc WHERE contact_id = @contact_id;"
            da = New SqlDataAdapter(sCmdText, CStr(HttpContext.Current.Session("gs_ConnectString")))
            da.SelectCommand.Parameters.AddWithValue("@contact_id", CStr(ViewState("ContactId")) & "")
            dt = New DataTable
            da.Fill(dt)
            dcb = New SqlCommandBuilder(da)
            tempDt = dt.Copy()
            For Each dr As DataRow In tempDt.Rows
                Dim drOriginal = dt.NewRow()
                drOriginal.ItemArray = dr.ItemArray
                'change the references 
                drOriginal("contacts_misc_id") = Guid.NewGuid()
                drOriginal("contact_id") = cnt_id

                dt.Rows.Add((drOriginal))
            Next

            da.Update(dt)

            ' When no list exists yet, it is seeded with the source id, so "A" becomes "A,B" once
            ' the copy is appended.
            If Session("ContactListIDs") Is Nothing Then
                Session("ContactListIDs") = ViewState("ContactId")
            End If
            Session("ContactListIDs") = Session("ContactListIDs").ToString() & "," & cnt_id.ToString()

            ' Braces are stripped from the Guid text, and Redirect ends this request.
            Response.Redirect("~/Contact/ContactEdit.aspx?Page=Contact&ContactId=" & cnt_id.ToString().Replace("{", "").Replace("}", ""))
        End If


    End Sub

    ''' <summary>
    ''' Saves the contact and inserts a new communication row
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnNew_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnNew.Click
        'Reset state of the update button
        ViewState("flag_DeleteMessage") = False
        ' Saving rebinds the grid, which resets the footer's type list: the type picked is put back.
        Dim commType As String = DirectCast(gridContactCommunication.FooterRow.FindControl("ddCommunicationFooter"), DropDownList).SelectedValue
        lnk_save_Click(Nothing, Nothing)
        DirectCast(gridContactCommunication.FooterRow.FindControl("ddCommunicationFooter"), DropDownList).SelectedValue = commType
        ' Inserted after the save so the new row belongs to a saved contact and address.
        fp_InsertComm()
    End Sub

    Private Sub lnknew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnknew.Click
        ' Resets the page to the first address tab before clearing the form for a new contact.
        hdnSelectedTab.Value = "#t1"
        fp_NewContact()
        fp_GetTabs()
        fp_FillContactCommunication()
        AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Contacts, "EditContact", ViewState("ContactId"))
        txtContactNameFull.Text = String.Empty
    End Sub

    ''' <summary>
    ''' Duplicates the current contact
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub lnkDuplicate_Click(sender As Object, e As EventArgs) Handles lnkDuplicate.Click
        fp_DuplicateContact()
    End Sub

    Private Sub lnkcmd_mylist_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkcmd_mylist.Click

        Response.Redirect("ContactList.aspx")

    End Sub

    ''' <summary>
    ''' Saves the contact and its current address, then the communications, then reloads the tabs
    ''' and the grid. New contacts go through fp_SaveContact; existing ones go through
    ''' fp_UpdateContact.
    ''' </summary>
    Private Sub lnk_save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnk_save.Click
        Dim bCreateTab As Boolean
        'show alert when the name is missing
        If Trim(txt_name.Text) = "" Or txt_firstname.Text = "" Then
            Alert.Show("First Name is a required field and cannot be left blank.")
        Else

            'Reset state of the update button
            ViewState("flag_DeleteMessage") = False

            If ViewState("ContactId") IsNot Nothing Then
                fp_UpdateContact()
                ' The address details are reloaded only when ViewState holds no address id. If one
                ' is still missing afterwards, the save stops before the address and
                ' communications are written.
                If IsNothing(ViewState("address_id")) = False AndAlso ViewState("address_id") & "" <> "" Then
                Else
                    fp_GetAddressDetails("#t1", False)
                End If
                If ViewState("address_id") = "" Then Exit Sub
                fp_UpdateAddressDetails(ViewState("address_id"))
                bCreateTab = False
            Else
                fp_SaveContact()
                fp_SaveAddressDetails(hdnSelectedTab.Value, True, False)
                bCreateTab = True
            End If

            ' When the contact is linked to a user account, that user's name display format is
            ' refreshed after the save.
            Dim cmdString As String = "SELECT user_id FROM contact WHERE contact_id = @contact_id"
            Dim UserNameCnt As String
            Using cnUser As New SqlConnection(CStr(HttpContext.Current.Session("gs_ConnectString")))
                Using cmdUser As New SqlCommand(cmdString, cnUser)
                    cmdUser.Parameters.AddWithValue("@contact_id", CStr(ViewState("ContactId")) & "")
                    cnUser.Open()
                    UserNameCnt = Convert.ToString(cmdUser.ExecuteScalar())
                End Using
            End Using
            If (UserNameCnt & "" <> "") Then
                pref_User_functions.gpSet_user_name_display_format(UserNameCnt)
            End If
            btnSave_Click(Nothing, Nothing)

            fp_GetTabs()
            ' For a newly created contact, the posted event argument is used as the tab when it
            ' contains "#t". Otherwise the tab stored in the hidden field is used.
            If (bCreateTab = True AndAlso Request.Form(postEventArgumentID) IsNot Nothing AndAlso Not Request.Form(postEventArgumentID) = "" AndAlso Request.Form(postEventArgumentID).ToString().Contains("#t")) Then
                fp_GetAddressDetails(Request.Form(postEventArgumentID), False)
            Else
                fp_GetAddressDetails(hdnSelectedTab.Value, False)
            End If
            fp_FillContactCommunication()

            AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Contacts, "EditContact", ViewState("ContactId"))
        End If


    End Sub

    Protected Sub btnUpdateTabDetail_Click(sender As Object, e As EventArgs) Handles btnUpdateTabDetail.Click

    End Sub

    ''' <summary>
    ''' Saves the communications of the contact
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub btnSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSave.Click
        fp_SaveComm()
        hdnBufferState.Value = "0"
        ' The flag is cleared by the save and new actions. When it is True, this shows the
        ' deletion message after the communications are saved.
        If (ViewState("flag_DeleteMessage")) Then
            ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Communication deleted successfully.','BOTTOM');", True)

        End If
    End Sub

    Private Sub lnkdelete_Click(sender As Object, e As EventArgs) Handles lnkdelete.Click
        Try
            If (String.IsNullOrEmpty(ViewState("ContactId"))) Then
                Alert.Show("Record cannot be deleted without saving")
                Exit Sub
            End If
            Dim contactId As String = ViewState("ContactId")
            ' Contact.Delete returns "" on success and a message otherwise. Only on success are
            ' the contact's addresses and communications deleted by contact id.
            Dim result As String = Contact.Delete(Guid.Parse(contactId))
            If (result = "") Then
                Dim sCmd As String = "DELETE FROM address WHERE contact_id = '" & contactId & "'"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sCmd)

                sCmd = "DELETE FROM communications WHERE contact_id = '" & contactId & "'"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sCmd)
                ViewState("ContactId") = Nothing
                AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Contacts, "List", "")
                ' When the id collection holds a single id (no "|"), a blank contact is shown.
                ' Otherwise the client script moves to the next record.
                If hdnIDcollection.Value <> "" AndAlso hdnIDcollection.Value.Split("|"c).Length = 1 Then
                    lnknew_Click(Nothing, Nothing)
                    fp_NewContact()
                    fp_GetTabs()
                Else
                    lnknew_Click(Nothing, Nothing)
                    Page.ClientScript.RegisterStartupScript(GetType(ContactEdit), "Function Call", "<script language=Javascript>  initilize();navigate('N'); </script>")
                End If

            Else
                Alert.Show(result)
            End If
        Catch ex As Exception
            Alert.Show(ex.Message)
        End Try

    End Sub
    Private Sub fp_getFormat()

        'Get contact format 
        Dim sContactFormat As String = pref_User_functions.gf_GetPreferenceLocaleValue("contact_name_display_format")
        ' Angle brackets in the stored format become braces: "<First> <Last>" becomes "{First}
        ' {Last}".
        sContactFormat = sContactFormat.Replace("<", "{").Replace(">", "}")
        hdnContactFormat.Value = sContactFormat

        'Get phone format 
        phone_format.Value = pref_User_functions.gf_GetPreferenceLocaleValue("phone_number_format")
        phone_ext.Value = pref_User_functions.gf_GetPreferenceLocaleValue("phone_number_split_extension")
        phone_format_flag.Value = pref_User_functions.gf_GetPreferenceLocaleValue("flag_use_no_phone_format")
    End Sub

    ''' <summary>
    ''' Updates the Outlook sync options of the contact
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub chkOutlook_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkOutlook.CheckedChanged
        ' Saves the Outlook option, then keeps the address sync flags consistent. Unchecking
        ' clears every flag. Checking ensures exactly one address is flagged, falling back to tab
        ' 1.
        Dim bSetFirstTab As Boolean = False
        Try
            pref_User_functions.gf_AddUpdateUserSyncOptions(Guid.Parse(Session("gs_user_id").ToString()), hdncurrentID.Value, UserSync.contact, CByte(If(chkOutlook.Checked, 1, 0)))
            Dim cmdString As String
            Dim currentId As String = Guid.Parse(hdncurrentID.Value).ToString()

            ' When the highest sync_flag is "0", no address is flagged yet, so tab 1 is marked to
            ' receive the flag.
            If (mdlData.gf_ExecuteQueryScalar("SELECT MAX(sync_flag) FROM address WHERE Contact_Id='" & currentId & "';", HttpContext.Current.Session("cnGlobal")) = "0") Then
                cmdString = "update address set sync_flag=1 where contact_id='" & currentId & "' and tab_number=1"
                bSetFirstTab = True
            End If
            If (chkOutlook.Checked = False) Then
                cmdString = "update address set sync_flag=0 where contact_id='" & currentId & "'"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), cmdString)
            Else
                cmdString = "select count(*) from address  where contact_id='" & currentId & "' and sync_flag=1"
                Dim nums = mdlData.gf_ExecuteQueryScalar(cmdString, HttpContext.Current.Session("cnGlobal"))
                If (Not IsNothing(nums) AndAlso IsNumeric(nums)) Then
                    ' For example, with 3 flagged addresses all are cleared and tab 1 is set,
                    ' leaving one. With exactly one flagged, the method exits without refreshing
                    ' chkSync.
                    If (Int32.Parse(nums) > 1) Then
                        cmdString = "update address set sync_flag=0 where contact_id='" & currentId & "'"
                        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), cmdString)
                        bSetFirstTab = True
                    ElseIf (Int32.Parse(nums) = 1) Then
                        Exit Sub
                    End If

                End If
                If bSetFirstTab Then
                    cmdString = "update address set sync_flag=1 where contact_id='" & currentId & "' and tab_number=1"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), cmdString)
                End If
            End If
            ' hdnSelectedTab looks like "#t2". Substring(2, 1) takes the single character after
            ' "#t", so only tabs 1 to 9 can be read.
            cmdString = "select sync_flag from address  where contact_id='" & currentId & "' AND tab_number=" & CInt(hdnSelectedTab.Value.Substring(2, 1)) & ";"
            ' chkSync then shows the flag of the tab currently selected.
            chkSync.Checked = mdlData.gf_ExecuteQueryScalar(cmdString, HttpContext.Current.Session("cnGlobal"))
        Catch ex As Exception

        End Try
    End Sub


End Class
