Imports System.Data.SqlClient
Imports System.Web.HttpContext
Imports System.Web.UI.WebControls

Public Class UsersSync
    Inherits System.Web.UI.Page

#Region "Page Load Actions"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A session is treated as timed out when the stored "ID" value differs from the current
        ' session identifier, which includes a session where no ID was ever stored.
        If Session("ID") <> Me.Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            ' Ending the response here stops the page, so none of the filter, grid or preference
            ' setup below runs for a timed-out session.
            Response.End()
        End If
        ' These hidden fields pass the product flavor name and product mode to the page's client
        ' script on every request, postbacks included.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)


        ' On first load, the filter controls are refilled from session keys so the grid filter
        ' persists between visits. The group list is then loaded, the default sort is set and the
        ' grid is bound.
        If Not IsPostBack Then

            ' check if Mac browser
            If Request.Browser.Platform.ToLower.StartsWith("mac") Then
                'hide outlook folder
                txtOutlookFolder.Visible = False
                lblOutLookFolder.Visible = False
                cmdOutlookButton.Visible = False

            End If

            'Add Filter Vallue to the text box
            If Session("gridUser_Filter_txtStartText") & "" <> "" Then txtStart.Text = Session("gridUser_Filter_txtStartText")

            'Add Filter Vallue to the OR AND option 
            If Session("gridUser_Filter_ddOrAnd") & "" <> "" Then ddOrAnd.SelectedValue = Session("gridUser_Filter_ddOrAnd")

            'Add Filter Vallue to the Contains text box
            If Session("gridUser_Filter_txtContains") & "" <> "" Then txtContains.Text = Session("gridUser_Filter_txtContains")

            'Add Filter Vallue to the Active Chexk box 
            If Session("gridUser_Filter_chkActive") & "" <> "" Then chkActive.Checked = Session("gridUser_Filter_chkActive")

            'Add Filter Vallue to the On Leave Check box 
            If Session("gridUser_Filter_chkOnLeave") & "" <> "" Then chkOnLeave.Checked = Session("gridUser_Filter_chkOnLeave")

            If Session("gridUser_Filter_chkOnLeave") & "" <> "" Then chkOnLeave.Checked = Session("gridUser_Filter_chkOnLeave")

            'Add Filter Vallue to the Terminated Check box
            If Session("gridUser_Filter_chkTerminated") & "" <> "" Then chkTerminated.Checked = Session("gridUser_Filter_chkTerminated")

            'Add Filter Vallue to the Group
            If Session("gridUser_Filter_ddFGroup") & "" <> "" Then If Session("gridUser_Filter_ddFGroup") <> Guid.Empty.ToString Then ddFGroup.SelectedValue = Session("gridUser_Filter_ddFGroup")

            'add value to the form filter
            If Session("gridUser_Filter_chkFilter") & "" <> "" Then chkFilter.Checked = Session("gridUser_Filter_chkFilter")

            ' The group table cached in view state by this call is read again in
            ' gridUser_ItemDataBound to fill every row's group list, so it must be loaded before
            ' fp_Refresh binds the grid.
            fp_fillGroupDropDown()
            ' This sort expression is stored in view state and passed to bindGridUser on every
            ' rebind, so the sort survives postbacks.
            ViewState("OrderBy") = "clc_user_name ASC"
            ' Binds the grid and, when it has rows, fills the sync option controls for the
            ' selected user.
            fp_Refresh()

            'State Management: Secured In Groups Text
            fp_CheckForDefaultGroup()

            ' Users without preference access cannot add users, open the linked contact, or change
            ' the sync flag and sync filter section.
            If Session("AccessPreferences") = False Then
                btnGoToContact.Visible = False
                btnNew.Visible = False
                chkUseSync.Visible = False
                divSyncFilterUsers.Visible = False
            End If
        Else
            'Since Submit happens on click of Group Name Links
            If Request.Form(postEventSourceID) = "ApplyFilter" Then
                ' The handler does not use its arguments, so Nothing is passed for both.
                chkFilter_CheckedChanged(Nothing, Nothing)
            End If
            If Request.Form(postEventSourceID) = "SELECTROW" Then
                ' "Row" makes the selection come from the hidden selected-row field instead of the
                ' grid's own selected index.
                fp_gridRowSelect("Row")
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Loads every security group once and keeps the table in view state so later postbacks can
    ''' reuse it without another query. It then binds the filter list and puts a blank first entry
    ''' whose value is the empty Guid string. Page_Load skips restoring a saved group filter that
    ''' equals that value.
    ''' </summary>
    Protected Sub fp_fillGroupDropDown()
        Dim sSQLQuery As String = _
 "SELECT [security_group_id], [name] " & _
  "FROM security_group;"

        ViewState("GroupDataTable") = gf_GetDataTable2(Current.Session("cnGlobal"), sSQLQuery)

        'load dropdown lists
        Dim Group_dt As DataTable
        Group_dt = ViewState("GroupDataTable")

        ddFGroup.DataTextField = "name"
        ddFGroup.DataValueField = "security_group_id"
        ddFGroup.DataSource = ViewState("GroupDataTable")
        ddFGroup.DataBind()
        Dim LI As New ListItem("", Guid.Empty.ToString)
        ddFGroup.Items.Insert(0, LI)
    End Sub

#Region "Filter Criteria"

    ''' <summary>
    ''' Counts the groups flagged as default and records the result in a hidden field for client
    ''' script. "True" means no default group exists (an empty or "0" count), and "False" means none
    ''' of that state is needed.
    ''' </summary>
    Sub fp_CheckForDefaultGroup()
        Dim sSQLQuery As String
        Dim sCount As String

        sSQLQuery = "SELECT COUNT(*) " & _
                    "FROM [security_group] " & _
                    "WHERE [is_default] <> 0;"

        sCount = gf_ExecuteQueryscalar(sSQLQuery, Current.Session("cnGlobal"))

        'Message state management
        If sCount = "" Or sCount = "0" Then
            hdnSecChk.Value = "True"
        Else : hdnSecChk.Value = "False" 'No need for message.
        End If
    End Sub

    ''' <summary>
    ''' Returns False for DBNull. Otherwise it returns the value converted to Boolean, and any value
    ''' that cannot be converted also gives False through the catch. For example, a DBNull gives
    ''' False, "True" gives True, and "abc" gives False.
    ''' </summary>
    Function ff_IsNull(ByVal objParam) As Boolean
        Try
            If IsDBNull(objParam) Then Return (False)
            Return (objParam)
        Catch ex As Exception
            Return (False)
        End Try
    End Function

#End Region

#Region "Grid Data Bound Events"

    ''' <summary>
    ''' Delegates the grid query and binding to the shared pref_User_functions routine, passing the
    ''' current filter controls and the sort expression held in view state.
    ''' </summary>
    Protected Sub bindGridUser()
        Call pref_User_functions.bindGridUser(gridUser, chkFilter, txtStart, txtContains, ddOrAnd _
                                               , chkActive, chkOnLeave, chkTerminated, ddFGroup, False, ViewState.Item("OrderBy").ToString)
    End Sub

    Private Sub gridUser_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridUser.DeleteCommand
        ' The grid is rebound only when the shared delete routine returns 1. Any other result
        ' leaves the grid as it was.
        Select Case pref_User_functions.gridUser_DeleteCommand(e)
            Case 1
                fp_Refresh()
        End Select
    End Sub

    ''' <summary>
    ''' Column layout used here and elsewhere on the page: cell 0 holds the user id, cell 1 the
    ''' group id, cell 2 the group list, cell 3 the licensed check box, cell 9 the contact id and
    ''' cell 10 the user name.
    ''' </summary>
    Private Sub gridUser_ItemDataBound(sender As Object, e As DataGridItemEventArgs) Handles gridUser.ItemDataBound

        If e.Item.ItemType = ListItemType.Header Then
            'add tool tip to header name column
            e.Item.Cells(3).ToolTip = "License"
        End If

        If e.Item.ItemType = ListItemType.Item Or _
        e.Item.ItemType = ListItemType.AlternatingItem Or _
        e.Item.ItemType = ListItemType.SelectedItem Then

            'fill dropdown list box
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataTextField = "name"
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataValueField = "security_group_id"
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataSource = ViewState("GroupDataTable")
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataBind()
            ' The row's group id from cell 1 must be one of the loaded group ids. Otherwise the
            ' list control rejects the selected value with an exception.
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).SelectedValue = e.Item.Cells(1).Text 'security_group_id

            'Disabled dropdown list box and check box 
            'is user have access to preference pages or not
            If HttpContext.Current.Session("AccessPreferences") = False Then
                ' Without preference access the row's group and licence controls are read-only,
                ' and cells 7 and 8 are hidden.
                CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).Enabled = False
                CType(e.Item.Cells(3).FindControl("chkLicensed"), CheckBox).Enabled = False
                e.Item.Cells(7).Visible = False
                e.Item.Cells(8).Visible = False
            End If

            ' Clicking cell 4 or 5 passes the zero-based row index to the client function
            ' fp_SelRow.
            e.Item.Cells(4).Attributes.Add("onclick", "javascript:" + "fp_SelRow(" + e.Item.ItemIndex.ToString + ")")
            e.Item.Cells(5).Attributes.Add("onclick", "javascript:" + "fp_SelRow(" + e.Item.ItemIndex.ToString + ")")

            'Row changed state changes.
            e.Item.Cells(3).Attributes.Add("onclick", "javascript: fpSetRowChangedState(this);")

            CType(e.Item.Cells(6).FindControl("ddGroup"), DropDownList).Attributes.Add("onchange", "fpSetRowChangedState(this)")
        End If

    End Sub

#End Region

#Region "Grid Item selection"

    Private Sub gridUser_SelectedIndexChanged(sender As Object, e As EventArgs) Handles gridUser.SelectedIndexChanged
        fp_gridRowSelect("N")
    End Sub

    ''' <summary>
    ''' Stores the chosen row's user id and index in session, then loads that user's sync options
    ''' into the controls.
    ''' </summary>
    Private Sub fp_gridRowSelect(Optional ByVal flag As String = "N")
        'Preferences
        Dim sDummy As String()
        If flag = "Row" Then
            If hdnSelRowId.Value IsNot Nothing Then
                ' The hidden value is caret separated, with part 0 the user id and part 2 a
                ' one-based row number. For example, "u1^x^3" stores "u1" and selects index 2.
                sDummy = hdnSelRowId.Value.Split("^")
                Session.Item("gridUser_SelectedUserID") = sDummy(0)
                gridUser.SelectedIndex = Convert.ToInt32(sDummy(2)) - 1
                Session.Item("gridUser_SelectedIndex") = gridUser.SelectedIndex
            End If
        Else
            Session.Item("gridUser_SelectedIndex") = gridUser.SelectedIndex
            Session.Item("gridUser_SelectedUserID") = gridUser.SelectedItem.Cells(0).Text
        End If

        ' Reads the user id from the grid's selected item, not from the hidden field, so the
        ' SelectedIndex set above decides which user is loaded.
        fp_fillControls(gridUser.SelectedItem.Cells(0).Text)

    End Sub

    Private Sub btnDone_Click(sender As Object, e As EventArgs) Handles btnDone.Click
        Dim sValMessage As String = ""
        Dim sUser_name As String
        Dim sInitial As String
        Dim sLogin_name As String
        Dim sPW As String

        ' An empty message from validation means the caret-separated user details passed the
        ' check.
        sValMessage = pref_User_functions.gf_ValidateUser(hdnUserDetails.Value)

        If sValMessage = "" Then
            ' The hidden user details hold four caret-separated parts in this order: user name,
            ' initial, login name and password.
            sUser_name = hdnUserDetails.Value.Split("^")(0)
            sInitial = hdnUserDetails.Value.Split("^")(1)
            sLogin_name = hdnUserDetails.Value.Split("^")(2)
            sPW = hdnUserDetails.Value.Split("^")(3)

            pref_User_functions.InsertUser(sUser_name, sInitial, sLogin_name, sPW)
            fp_Refresh()
        Else
            Call Alert.Show(sValMessage)
        End If
    End Sub

#End Region

    Private Sub chkFilter_CheckedChanged(sender As Object, e As EventArgs) Handles chkFilter.CheckedChanged
        fp_Refresh()
    End Sub

    ''' <summary>
    ''' Rebinds the grid with the current filters and sort, then reloads the sync controls.
    ''' </summary>
    Protected Sub fp_Refresh()
        Call bindGridUser()

        ' fp_fillControls reads gridUser.SelectedItem, so a selected row is needed once the grid
        ' has rows. With no rows, the controls keep their previous values.
        If gridUser.Items.Count > 0 Then
            gp_gridUserRefresh(gridUser)
            fp_fillControls(gridUser.SelectedItem.Cells(0).Text)
        End If
    End Sub

    Private Sub UsersSync_PreRender(sender As Object, e As EventArgs) Handles MyBase.PreRender
        ' On the first request only, a Mac OS X user agent gets a folder picker pop-up that writes
        ' into txtScratchFolder. Any other agent has the scratch folder panel hidden, and view
        ' state keeps it hidden on later postbacks.
        If Not IsPostBack Then
            If InStr(Current.Request.ServerVariables("HTTP_USER_AGENT"), "Mac OS X") Then 'Mac then allow to select folder
                btnScratchPathMac.Attributes.Add("onClick", "javascript:" & _
            "var Nwnd= window.open('../FolderList/folderlist.aspx" & _
            "?frm=UsersSync&txtBox=txtScratchFolder&RootFolder=" & _
            "&FileType=*&SelMode=Folder&IsAbsolutePath=True" & _
            "','List_Form','status=0,top=20,left=70,toolbar=0," & _
            "width=580,height=600,scrollbars=1,resizable=1');" & _
            "Nwnd.focus();")
            Else
                pnlScratch.Visible = False
            End If
        End If
        'If at least one grid row is selected and grid has at least one row, then:
        If gridUser.SelectedIndex <> -1 AndAlso gridUser.Items.Count > 0 Then

            'If no  contact id present or contact does not exist, disable the link
            Dim sSqlQuery As String = "SELECT COUNT(*) " _
            & "FROM Contact" _
            & " WHERE Contact_ID" _
            & " ='" & Replace(gridUser.SelectedItem.Cells(9).Text, "'", "''") & "';"
            ' The contact id is in cell 9
            sSqlQuery = gf_ExecuteQueryScalar(sSqlQuery, Current.Session("cnGlobal"))

            ' The scalar result reuses the query variable. An empty result or "0" means no contact
            ' row matches the contact id in cell 9, so the button only shows an alert. Otherwise
            ' it moves the parent window to that contact's edit page.
            If sSqlQuery = "" Or sSqlQuery = "0" Then
                btnGoToContact.Attributes.Add("onclick", "javascript: alert('Contact record does not exist for this user.'); return false;")
            Else

                btnGoToContact.Attributes.Add("onclick", "javascript: parent.window.location = '../Contact/ContactEdit.aspx?Page=Contact&ContactId=" & gridUser.SelectedItem.Cells(9).Text & "'; return false;")
            End If
        End If

        'Set up a general script to post a tooltip
        cmdOutlookButton.Attributes.Add("OnClick", "javascript: alert('This is the user\'s main Outlook mailbox under which" & "\n" & gs_ProductMode & " information will be organized." & "\n" & "Examples include \'Personal Folders\' and \'Mailbox - John Doe\''); return false;")

    End Sub

#Region "Control actions"

    ''' <summary>
    ''' Loads the first user_sync_options row for the user id into the sync controls. A user with no
    ''' row gets every control cleared instead.
    ''' </summary>
    Sub fp_fillControls(ByVal pUserID As String)
        Dim sSQLQuery As String
        Dim dt As DataTable

        lblUserName.Text = gridUser.SelectedItem.Cells(10).Text
        btnGoToContact.ToolTip = "Go to the Contact Record of " & lblUserName.Text

        sSQLQuery = "SELECT [user_sync_options_id], [use_sync_flag], [sync_contacts_flag], [sync_emails_flag], [sync_events_flag]"
        sSQLQuery = sSQLQuery & " , [last_sync_contacts] , [last_sync_emails] , [last_sync_events]"
        sSQLQuery = sSQLQuery & " , [mac_email_client], [mac_contacts_client], [mac_events_client], [pc_client]"
        sSQLQuery = sSQLQuery & " , [outlook_folder], [email_signature_type], [email_signature],[flag_upload_attachment_on_server],sync_folder" 'added Sync Folder
        ' Single quotes in the user id are doubled before it is placed in the SQL string literal.
        sSQLQuery = sSQLQuery & " , [flag_auto_sync_emails] FROM [user_sync_options] WHERE user_id = '" & Replace(pUserID, "'", "''") & "';"

        dt = gf_GetDataTable2(Current.Session("cnGlobal"), sSQLQuery)


        If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then

            txtUserSyncOptionsID.Value = dt.Rows(0)("user_sync_options_id").ToString()

            ' A DBNull flag leaves these four check boxes as they were, while the upload and
            ' archive boxes below are reset to False on DBNull.
            If Not dt.Rows(0)("use_sync_flag") Is DBNull.Value Then chkUseSync.Checked = dt.Rows(0)("use_sync_flag")
            If Not dt.Rows(0)("sync_contacts_flag") Is DBNull.Value Then chkSyncContacts.Checked = dt.Rows(0)("sync_contacts_flag")
            If Not dt.Rows(0)("sync_emails_flag") Is DBNull.Value Then chkSyncEmails.Checked = dt.Rows(0)("sync_emails_flag")
            If Not dt.Rows(0)("sync_events_flag") Is DBNull.Value Then chkSyncEvents.Checked = dt.Rows(0)("sync_events_flag")
            If Not dt.Rows(0)("flag_upload_attachment_on_server") Is DBNull.Value Then
                chkUploadAtt.Checked = dt.Rows(0)("flag_upload_attachment_on_server")
            Else
                chkUploadAtt.Checked = False
            End If
            If Not dt.Rows(0)("flag_auto_sync_emails") Is DBNull.Value Then
                chkArchive.Checked = dt.Rows(0)("flag_auto_sync_emails")
            Else
                chkArchive.Checked = False
            End If
            ' The last-sync values are also copied into hidden fields, and lnkSave_Click reads
            ' those fields to decide whether to clear the saved dates.
            txtLastSyncContacts.Text = dt.Rows(0)("last_sync_contacts") & ""
            txtLastSyncEmails.Text = dt.Rows(0)("last_sync_emails") & ""
            txtLastSyncEvents.Text = dt.Rows(0)("last_sync_events") & ""
            hdncontactsync.Value = txtLastSyncContacts.Text
            hdnemailsync.Value = txtLastSyncEmails.Text
            hdneventsync.Value = txtLastSyncEvents.Text
            ' Only "Entourage" checks the Entourage box. Any other non-null value, such as
            ' "AppleMail", checks the alternative, and DBNull checks neither.
            If dt.Rows(0)("mac_email_client") Is DBNull.Value Then
                chkEntourageEmail.Checked = False
                chkAppleMailEmail.Checked = False
            ElseIf dt.Rows(0)("mac_email_client") = "Entourage" Then
                chkEntourageEmail.Checked = True
                chkAppleMailEmail.Checked = False
            Else
                chkEntourageEmail.Checked = False
                chkAppleMailEmail.Checked = True
            End If
            If dt.Rows(0)("mac_contacts_client") Is DBNull.Value Then
                chkEntourageContacts.Checked = False
                chkAddrBookContacts.Checked = False
            ElseIf dt.Rows(0)("mac_contacts_client") = "Entourage" Then
                chkEntourageContacts.Checked = True
                chkAddrBookContacts.Checked = False
            Else
                chkEntourageContacts.Checked = False
                chkAddrBookContacts.Checked = True
            End If

            ' Unlike the email and contacts clients, a DBNull events client defaults to the iCal
            ' box being checked.
            If dt.Rows(0)("mac_events_client") Is DBNull.Value Then
                chkEntourageEvent.Checked = False
                chkiCalEvent.Checked = True
            ElseIf dt.Rows(0)("mac_events_client") = "Entourage" Then
                chkEntourageEvent.Checked = True
                chkiCalEvent.Checked = False
            Else
                chkEntourageEvent.Checked = False
                chkiCalEvent.Checked = True
            End If

            If dt.Rows(0)("pc_client") & "" = "Outlook" Then
                chkOutlook.Checked = True
            Else
                chkOutlook.Checked = False
            End If
            txtOutlookFolder.Text = dt.Rows(0)("outlook_folder") & ""

            If Not dt.Rows(0)("email_signature_type") Is DBNull.Value Then ddType.SelectedValue = dt.Rows(0)("email_signature_type")

            ' The signature is HTML-encoded for display, and lnkSave_Click decodes it before
            ' saving, so the stored text round-trips.
            txtEmailSignature.Text = Server.HtmlEncode(dt.Rows(0)("email_signature") & "")

            txtScratchFolder.Text = dt.Rows(0)("sync_folder") & ""

        Else
            ' An empty options id makes lnkSave_Click insert a new row instead of updating one.
            txtUserSyncOptionsID.Value = ""
            chkUseSync.Checked = False
            chkSyncContacts.Checked = False
            chkSyncEmails.Checked = False
            chkSyncEvents.Checked = False
            txtLastSyncContacts.Text = ""
            txtLastSyncEmails.Text = ""
            txtLastSyncEvents.Text = ""
            chkEntourageEmail.Checked = False
            chkAppleMailEmail.Checked = False
            chkEntourageContacts.Checked = False
            chkAddrBookContacts.Checked = False
            chkUploadAtt.Checked = False
            chkEntourageEvent.Checked = False
            chkiCalEvent.Checked = False
            chkOutlook.Checked = False
            txtOutlookFolder.Text = ""
            ddType.SelectedValue = ""
            txtOutlookFolder.Text = ""
            txtScratchFolder.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Saves any pending grid edits, then inserts or updates the selected user's sync options from
    ''' the controls.
    ''' </summary>
    Protected Sub lnkSave_Click(sender As Object, e As EventArgs) Handles lnkSave.Click
        Dim oSync As LorleNia.user_sync_options
        Dim sUserSyncOptionsId As String

        If gridUser.SelectedItem Is Nothing Then
            Exit Sub
        End If
        ' The hidden flag marks unsaved grid changes. It is cleared after the grid update so the
        ' same changes are not written twice.
        If CBool(hdngridUserUpdated.Value) = True Then
            pref_User_functions.gridUserUpdate(gridUser)
            hdngridUserUpdated.Value = False
        End If

        oSync = New LorleNia.user_sync_options

        ' Negating a Boolean gives 1 for a checked box and 0 for an unchecked one, the same values
        ' that the If expression produces for the upload flag.
        oSync.use_sync_flag = -chkUseSync.Checked
        oSync.sync_contacts_flag = -chkSyncContacts.Checked
        oSync.sync_emails_flag = -chkSyncEmails.Checked
        oSync.sync_events_flag = -chkSyncEvents.Checked

        ' Scratch folder
        oSync.sync_folder = txtScratchFolder.Text

        ' The last-sync property is set to Nothing only when a date was shown for it. An empty
        ' hidden field leaves the property untouched.
        If Not String.IsNullOrEmpty(hdncontactsync.Value) Then
            oSync.last_sync_contacts = Nothing
        End If
        If Not String.IsNullOrEmpty(hdnemailsync.Value) Then
            oSync.last_sync_emails = Nothing
        End If
        If Not String.IsNullOrEmpty(hdneventsync.Value) Then
            oSync.last_sync_events = Nothing
        End If

        ' An unchecked Entourage box always stores the alternate client, so every Mac client
        ' column gets a value on save.
        If chkEntourageEmail.Checked = True Then
            oSync.mac_email_client = "Entourage"
        Else
            oSync.mac_email_client = "AppleMail"
        End If

        If chkEntourageContacts.Checked = True Then
            oSync.mac_contacts_client = "Entourage"
        Else
            oSync.mac_contacts_client = "AddrBook"
        End If

        If chkEntourageEvent.Checked = True Then
            oSync.mac_events_client = "Entourage"
        Else
            oSync.mac_events_client = "iCal"
        End If

        ' pc_client is assigned only when Outlook is checked. Otherwise it keeps the new object's
        ' initial value.
        If chkOutlook.Checked = True Then
            oSync.pc_client = "Outlook"
        End If

        oSync.outlook_folder = txtOutlookFolder.Text
        oSync.email_signature_type = ddType.SelectedValue
        oSync.email_signature = Server.HtmlDecode(txtEmailSignature.Text)
        oSync.flag_upload_attachment_on_server = If(chkUploadAtt.Checked, 1, 0)
        oSync.flag_auto_sync_emails = -chkArchive.Checked

        ' Looks up the options id held in the hidden field. An empty result means no existing row,
        ' so a new row is inserted.
        sUserSyncOptionsId = mdlData.gf_ExecuteQueryScalar("SELECT user_sync_options_id FROM user_sync_options WHERE user_sync_options_id = '" & Replace(txtUserSyncOptionsID.Value, "'", "''") & "';", Current.Session("cnGlobal"))

        If sUserSyncOptionsId = "" Then
            'insert
            oSync.user_id = Guid.Parse(gridUser.SelectedItem.Cells(0).Text)
            oSync.ol_client_id = Session("gs_ol_client")
            oSync.user_sync_options_id = Guid.NewGuid
            oSync.Insert_user_sync_options()
        Else
            'update
            oSync.Update_user_sync_options(Guid.Parse(sUserSyncOptionsId))
        End If

        ' Registers a client script that shows the success message after the postback. The refresh
        ' then reloads the grid and the saved values.
        System.Web.UI.ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
        fp_Refresh()
    End Sub

#End Region

End Class
