Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports LorleNia.mdlData

Partial Public Class ContactEdit
    Inherits System.Web.UI.Page

#Region "Variables"

#End Region


#Region " Save Addresdetails  "

    ''' <summary>
    ''' Saves address tabs in one of two modes. When pIsNewTab is False, it inserts a fresh address
    ''' row for every tab from 1 to Session("tabcount"), then that tab's communication rows, then
    ''' the checkbox rows once. When True, it inserts one address row for a new tab. Both paths then
    ''' reload the tabs and show the selected one.
    ''' </summary>
    Protected Sub fp_SaveAddressDetails(ByVal pTab_name As String, Optional ByVal pSaveSelectedTabDetails As Boolean = False, Optional ByVal pIsNewTab As Boolean = False)

        'Regular tab way for being edited from same page itself
        Dim lobjContact As Contact
        lobjContact = New Contact()
        Dim lobjAddressdetails As ContactAddressdetails
        lobjAddressdetails = New ContactAddressdetails()
        Dim lobjdetails As ContactCommunicationDetails
        lobjdetails = New ContactCommunicationDetails()

        ' These start True and each is cleared by the first tab whose box is checked, so per save
        ' at most one address gets each flag set to 1. Example: mailing checked on tabs 2 and 3
        ' gives tab 2 a 1 and tab 3 a 0.
        Dim lblnMailFlag, lblnDirectoryFlag, lblnSyncFlag, lblnBillingFlag As Boolean
        Dim lbln_reset As Boolean
        lblnSyncFlag = True
        lblnDirectoryFlag = True
        lblnBillingFlag = True
        lblnMailFlag = True

        Dim lRow As GridViewRow
        Dim lintI As Integer
        Dim lintJ As Integer
        Dim lblnSelectedTab As Boolean

        Dim ldd As DropDownList
        ' lblnSelectedTab is True exactly when pIsNewTab is False, so it picks between re-saving
        ' all existing tabs and adding one new tab.
        If pIsNewTab = False Then
            lblnSelectedTab = True
        End If

        If lblnSelectedTab Then
            Dim ls_Temp_array_tabs As String()

            ' Tab names arrive joined by "#", and element lintI is used as the name of tab lintI +
            ' 1; the guard further down covers an array shorter than the tab count.
            ls_Temp_array_tabs = hdnTabName.Value.Split("#")
            'Saving the current tab address fields
            fp_saveaddressfields()


            ' Tabs are numbered from 1 and identified as "#t" plus that number, so a pTab_name of
            ' "#t2" matches lintI = 1. A missing tabcount converts to 0 and the loop does not run.
            For lintI = 0 To CInt(Session("tabcount")) - 1

                'Clearing the local variables before setting it with other tab id details
                If Not ("#t" & (lintI + 1)) = pTab_name Then
                    fp_ClearAddressFields()
                Else
                    fp_GetSavedAddressField()
                    ls_Temp_array_tabs(lintI) = ls_Temp_array_tabs(lintI)
                End If

                If chkMailing.Checked = True And lblnMailFlag = True Then
                    lobjAddressdetails.mailing_flag = 1
                    lblnMailFlag = False
                Else
                    lobjAddressdetails.mailing_flag = 0
                End If
                ' ContactId in ViewState must hold GUID text, or Guid.Parse throws; the contact
                ' must already have been created, as fp_SaveContact does.
                lobjAddressdetails.contact_id = Guid.Parse(CStr(Me.ViewState("ContactId")))
                lobjAddressdetails.ol_client_id = Session("gs_ol_client")
                ' When hdnTabCount is empty, every row written in this loop gets tab_number 1, not
                ' just the first.
                If hdnTabCount.Value = "" Then
                    lobjAddressdetails.tab_number = 1
                Else
                    lobjAddressdetails.tab_number = lintI + 1
                End If

                ' A new address_id is made on each pass, so this path inserts fresh rows rather
                ' than updating old ones. The communication rows below are linked to this id.
                lobjAddressdetails.address_id = Guid.NewGuid()
                lobjAddressdetails.address1 = txt_address1.Text.Trim()
                lobjAddressdetails.modify_date = Now
                If chkBilling.Checked = True And lblnBillingFlag = True Then
                    lobjAddressdetails.billing_flag = 1
                    lblnBillingFlag = False
                Else
                    lobjAddressdetails.billing_flag = 0
                End If

                lobjAddressdetails.zip = txt_zip.Text.Trim()
                lobjAddressdetails.city = txt_city.Text.Trim()

                ' When there are fewer names than tabs the row is named "undefined"; otherwise the
                ' name is cut to 15 characters, so "Main office address" is stored as "Main office
                ' add".
                If ls_Temp_array_tabs.Length <= lintI Then
                    lobjAddressdetails.tab_name = "undefined"
                Else
                    lobjAddressdetails.tab_name = Left(ls_Temp_array_tabs(lintI), 15)
                End If

                lobjAddressdetails.create_date = Now
                lobjAddressdetails.address2 = txt_address2.Text.Trim()

                If chkDirectory.Checked = True And lblnDirectoryFlag = True Then
                    lobjAddressdetails.directory_flag = 1
                    lblnDirectoryFlag = False
                Else
                    lobjAddressdetails.directory_flag = 0
                End If

                If chkSync.Checked = True And lblnSyncFlag = True Then
                    lobjAddressdetails.sync_flag = 1
                    lblnSyncFlag = False
                Else
                    lobjAddressdetails.sync_flag = 0
                End If

                lobjAddressdetails.first_name = txt_firstname.Text.Trim()
                lobjAddressdetails.last_name = txt_lastname.Text.Trim()
                lobjAddressdetails.middle_initial = txt_middleintial.Text.Trim()
                lobjAddressdetails.company_name = txt_companies.Text.Trim()

                ' gs_user_id must be GUID text in the session, or these parses throw before
                ' anything is inserted.
                lobjAddressdetails.created_by_id = Guid.Parse(CStr(Session("gs_user_id")))
                lobjAddressdetails.modified_by_id = Guid.Parse(CStr(Session("gs_user_id")))

                lobjAddressdetails.salutation = txt_salutation.Text.Trim()

                lobjAddressdetails.country = txt_country.Text.Trim()
                lobjAddressdetails.state = txt_state.Text.Trim()

                lobjAddressdetails.qblinkid = ""
                ' The same ContactAddressdetails object is reused for every tab; each pass
                ' overwrites the fields set above before inserting again.
                lobjAddressdetails.InsertAddressDetails()

                'Below For loop is used to save the communication details of each tab
                For lintJ = 0 To CType(Me.ViewState("CommunicationDetails"), DataTable).Rows.Count - 1
                    lRow = gridContactCommunication.Rows(lintJ)

                    ldd = lRow.FindControl("ddCommunication")

                    lobjdetails.communication_id = Guid.NewGuid()

                    ' Only for the tab being saved, a grid row whose id cell reads "0" takes the
                    ' newly made communication_id, so the grid shows the id that was just
                    ' inserted.
                    If lRow.Cells(1).Text.Trim() = "0" And "#t" & (lintI + 1) = pTab_name Then

                        lRow.Cells(1).Text = lobjdetails.communication_id.ToString()
                    End If


                    'Adding the communication type for insert command
                    If (CType(Me.ViewState("CommunicationDetails"), DataTable).Rows(lintJ).Item(0).ToString()) <> String.Empty Then
                        lobjdetails.communication_type_id = (CType(Me.ViewState("CommunicationDetails"), DataTable).Rows(lintJ).Item(0))

                    End If


                    lobjdetails.contact_id = Guid.Parse(CStr(Me.ViewState("ContactId")))

                    lobjdetails.description = ""

                    lobjdetails.extension = ""

                    lobjdetails.ol_client_id = Session("gs_ol_client")

                    lobjdetails.address_id = lobjAddressdetails.address_id


                    ' Sort order follows the table's zero-based row index.
                    lobjdetails.sort_order = lintJ
                    lobjdetails.shuffle = 0
                    If (CType(Me.ViewState("CommunicationDetails"), DataTable)).Rows(lintJ).Item("system_type_id").ToString() <> String.Empty Then
                        lobjdetails.system_type_id = (CType(Me.ViewState("CommunicationDetails"), DataTable)).Rows(lintJ).Item("system_type_id")
                    End If

                    lobjdetails.qblinkid = ""
                    lobjdetails.InsertCommunicatDetails()
                Next
            Next



            'Save Checkboxes
            For lintJ = 0 To gridContactCheckBoxes.Rows.Count - 1
                lobjContact.contact_check_box_id = Guid.NewGuid()
                lobjContact.contact_id = Guid.Parse(CStr(Me.ViewState("ContactId")))
                lobjContact.is_selected = IIf((CType(gridContactCheckBoxes.Rows(lintJ).FindControl("chkIs_selected"), CheckBox).Checked = True), 1, 0)
                lobjContact.is_visible = 1
                lobjContact.ol_client_id = Session("gs_ol_client")
                ' Every checkbox row is written with sort_order 1 and is_visible 1, whatever its
                ' position in the grid.
                lobjContact.sort_order = 1
                lobjContact.vl_values_id = Guid.Parse(gridContactCheckBoxes.Rows(lintJ).Cells(1).Text)
                lobjContact.InsertCheckBoxDtails()
            Next

        Else

            ' New-tab branch. lbln_reset makes the code after the If select the newly added tab.
            hdnBufferState.Value = "0"
            lbln_reset = True
            ' The form is cleared before the row is read from it, and all four flags are written
            ' as 0 for a new tab.
            fp_ClearAddressFields()
            lobjAddressdetails.mailing_flag = 0
            lobjAddressdetails.contact_id = Guid.Parse(CStr(Me.ViewState("ContactId")))
            lobjAddressdetails.ol_client_id = Session("gs_ol_client")
            If hdnTabCount.Value = "" Then
                lobjAddressdetails.tab_number = 1
            Else
                ' The new tab's number follows the stored count, so a tabcount of 2 gives tab 3.
                lobjAddressdetails.tab_number = CInt(Session("tabcount")) + 1
            End If
            lobjAddressdetails.address_id = Guid.NewGuid()
            lobjAddressdetails.address1 = txt_address1.Text.Trim()
            lobjAddressdetails.modify_date = Now
            lobjAddressdetails.billing_flag = 0
            lobjAddressdetails.directory_flag = 0
            lobjAddressdetails.zip = txt_zip.Text.Trim()
            lobjAddressdetails.city = txt_city.Text.Trim()
            ' Unlike the loop branch, the name here is pTab_name as passed, without the
            ' 15-character cut.
            lobjAddressdetails.tab_name = pTab_name.ToString()
            lobjAddressdetails.create_date = Now
            lobjAddressdetails.address2 = txt_address2.Text.Trim()
            lobjAddressdetails.sync_flag = 0
            lobjAddressdetails.first_name = txt_firstname.Text.Trim()
            lobjAddressdetails.last_name = txt_lastname.Text.Trim()
            lobjAddressdetails.middle_initial = txt_middleintial.Text.Trim()
            lobjAddressdetails.company_name = txt_companies.Text.Trim()

            lobjAddressdetails.created_by_id = Guid.Parse(CStr(Session("gs_user_id")))
            lobjAddressdetails.modified_by_id = Guid.Parse(CStr(Session("gs_user_id")))

            lobjAddressdetails.salutation = txt_salutation.Text.Trim()

            lobjAddressdetails.country = txt_country.Text.Trim()
            lobjAddressdetails.state = txt_state.Text.Trim()
            lobjAddressdetails.qblinkid = ""

            lobjAddressdetails.InsertAddressDetails()

            ' Communication rows are inserted only when the first row's column 0 is not empty.
            ' Reading Rows(0) needs the table to have at least one row.
            If Not CType(Me.ViewState("CommunicationDetails"), DataTable).Rows(0).Item(0).ToString() = "" Then

                For lintJ = 0 To CType(Me.ViewState("CommunicationDetails"), DataTable).Rows.Count - 1
                    lRow = gridContactCommunication.Rows(lintJ)

                    ldd = lRow.FindControl("ddCommunication")

                    lobjdetails.communication_id = Guid.NewGuid()
                    ' The type id comes from column 4 when both ContactId and address_id are in
                    ' ViewState, and from column 0 otherwise.
                    If Not Me.ViewState("ContactId") Is Nothing And Not Me.ViewState("address_id") Is Nothing Then
                        lobjdetails.communication_type_id = (CType(Me.ViewState("CommunicationDetails"), DataTable).Rows(lintJ).Item(4))
                    Else
                        lobjdetails.communication_type_id = (CType(Me.ViewState("CommunicationDetails"), DataTable).Rows(lintJ).Item(0))
                    End If

                    lobjdetails.contact_id = Guid.Parse(CStr(Me.ViewState("ContactId")))

                    lobjdetails.description = ""

                    lobjdetails.extension = ""

                    lobjdetails.ol_client_id = Session("gs_ol_client")

                    lobjdetails.address_id = lobjAddressdetails.address_id


                    lobjdetails.sort_order = lintJ
                    lobjdetails.shuffle = 0
                    If (CType(Me.ViewState("CommunicationDetails"), DataTable)).Rows(lintJ).Item("system_type_id").ToString() <> String.Empty Then
                        lobjdetails.system_type_id = (CType(Me.ViewState("CommunicationDetails"), DataTable)).Rows(lintJ).Item("system_type_id")
                    End If

                    lobjdetails.qblinkid = ""
                    lobjdetails.InsertCommunicatDetails()

                Next

                ' Only on this path is the new address stored as the current address_id, which
                ' fp_UpdateAddressDetails later reads back. When the first row's column 0 is
                ' empty, the previous value stays.
                Me.ViewState("address_id") = lobjAddressdetails.address_id


                'Filling the communication details in the grid view
                fp_FillContactCommunication()
            End If

        End If
        ' The hidden tab fields are emptied so that fp_GetTabs can refill them. The reset branch
        ' below reads hdnTabCount after that call.
        hdnTabName.Value = ""
        hdnTabCount.Value = ""
        fp_GetTabs()
        If lbln_reset = True Then
            ' After a new tab is added, the tab selected is "#t" plus the refreshed count, so a
            ' count of 3 selects "#t3".
            hdnSelectedTab.Value = "#t" & hdnTabCount.Value
        Else

            hdnSelectedTab.Value = hdnSelectedTab.Value

        End If

        ' Loads the selected tab's address back into the form, so the page shows saved values
        ' after both branches.
        fp_GetAddressDetails(hdnSelectedTab.Value, False)
        If pIsNewTab Then
            ' The client-side InitialSetup script is registered only after a new tab is added.
            ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "alertme", "InitialSetup();", True)
        End If

    End Sub


#End Region

#Region "UpdateAddressDetails"

    ''' <summary>
    ''' Updates the existing address row from the form. The constructor loads by pAddressid, but the
    ''' address_id written back is then taken from ViewState("address_id"), so the two must refer to
    ''' the same row.
    ''' </summary>
    Private Sub fp_UpdateAddressDetails(ByVal pAddressid As String)
        Dim lobjAddressdetails As ContactAddressdetails
        lobjAddressdetails = New ContactAddressdetails(Guid.Parse(pAddressid))
        Dim ls_Temp_array_tabs As String()
        ls_Temp_array_tabs = hdnTabName.Value.Split("#")
        lobjAddressdetails.mailing_flag = IIf(chkMailing.Checked = True, 1, 0)
        lobjAddressdetails.contact_id = Guid.Parse(CStr(Me.ViewState("ContactId")))
        lobjAddressdetails.ol_client_id = Session("gs_ol_client")
        ' The tab number is the last character of the selected tab id, so "#t3" gives 3 and a
        ' trailing "0" maps to 1. Only one digit is read, so "#t12" gives 2, and a non-digit makes
        ' CInt throw.
        If CInt(Right(hdnSelectedTab.Value, 1)) = 0 Then
            lobjAddressdetails.tab_number = 1
        Else
            lobjAddressdetails.tab_number = Right(hdnSelectedTab.Value, 1)
        End If

        lobjAddressdetails.address_id = Guid.Parse(CStr(Me.ViewState("address_id")))
        lobjAddressdetails.address1 = txt_address1.Text.Trim()
        lobjAddressdetails.modify_date = Now
        lobjAddressdetails.billing_flag = IIf(chkBilling.Checked = True, 1, 0)

        ' The hidden flag fields pass the stored flag values back to the page as True or False.
        If lobjAddressdetails.billing_flag = 1 Then
            Hidden_flag_billing.Value = True
        Else
            Hidden_flag_billing.Value = False
        End If

        If lobjAddressdetails.directory_flag = 1 Then
            Hidden_flag_directory.Value = True
        Else
            Hidden_flag_directory.Value = False
        End If

        If lobjAddressdetails.mailing_flag = 1 Then
            Hidden_flag_mailing.Value = True
        Else
            Hidden_flag_mailing.Value = False
        End If

        If lobjAddressdetails.sync_flag = 1 Then
            Hidden_flag_sync.Value = True
        Else
            Hidden_flag_sync.Value = False
        End If


        lobjAddressdetails.zip = txt_zip.Text.Trim()
        lobjAddressdetails.city = txt_city.Text.Trim()
        ' The name is taken from the "#"-split list at tab_number - 1; a list shorter than the tab
        ' number throws here.
        lobjAddressdetails.tab_name = ls_Temp_array_tabs(lobjAddressdetails.tab_number - 1).ToString()
        lobjAddressdetails.create_date = Now
        lobjAddressdetails.address2 = txt_address2.Text.Trim()
        lobjAddressdetails.directory_flag = IIf(chkDirectory.Checked = True, 1, 0)
        lobjAddressdetails.sync_flag = IIf(chkSync.Checked = True, 1, 0)
        lobjAddressdetails.first_name = txt_firstname.Text.Trim()
        lobjAddressdetails.last_name = txt_lastname.Text.Trim()
        lobjAddressdetails.middle_initial = txt_middleintial.Text.Trim()
        lobjAddressdetails.company_name = txt_companies.Text.Trim()

        lobjAddressdetails.created_by_id = Guid.Parse(CStr(Session("gs_user_id")))
        lobjAddressdetails.modified_by_id = Guid.Parse(CStr(Session("gs_user_id")))
        lobjAddressdetails.salutation = txt_salutation.Text.Trim()
        lobjAddressdetails.country = txt_country.Text.Trim()
        lobjAddressdetails.state = txt_state.Text.Trim()
        lobjAddressdetails.UpdateAddressDetails()
        ' The owning contact's modify date is updated after each address update, so the contact
        ' shows as changed.
        Contact.fg_UpdateModifyDate(lobjAddressdetails.contact_id, Now)

    End Sub
#End Region

#Region "Contact Details"

#Region "Clear Contact Information "

    ''' <summary>
    ''' Resets the form to a blank contact with Active checked. ContactId is cleared in both
    ''' ViewState and Session so that code reading it sees no current contact.
    ''' </summary>
    Private Sub fp_NewContact()

        txt_name.Text = ""
        txt_company.Text = ""
        txt_title.Text = ""
        txt_companies.Text = ""
        txt_salutation.Text = ""
        txt_firstname.Text = ""
        txt_middleintial.Text = ""
        txt_lastname.Text = ""
        txt_address1.Text = ""
        txt_address2.Text = ""
        txt_city.Text = ""
        txt_state.Text = ""
        txt_country.Text = ""
        txt_zip.Text = ""
        txt_type.Text = ""
        hdnTabName.Value = ""
        hdnTabCount.Value = ""
        chkLock.Checked = False
        chkMailing.Checked = False
        chkOutlook.Checked = False
        chkDirectory.Checked = False
        chkBilling.Checked = False
        chkSync.Checked = False
        chkActive.Checked = True

        Me.ViewState("ContactId") = Nothing
        Session("ContactId") = Nothing
        hdncurrentID.Value = ""


    End Sub
#End Region

#Region " Save Contact Information "


    ''' <summary>
    ''' Creates a new contact from the form, records its id in ViewState, Session and the hidden
    ''' fields, and then adds or removes the user_contact link.
    ''' </summary>
    Private Sub fp_SaveContact()
        Dim lobjContact As Contact
        Dim ls_add_active As String
        lobjContact = New Contact()
        lobjContact.contact_id = Guid.NewGuid()
        ' Ids accumulate in the session: the first is stored bare and later ones are appended as
        ' ,'id', giving for example a,'b','c'.
        If Not Session("ContactListIDs") Is Nothing Then
            Session("ContactListIDs") = Session("ContactListIDs") & ",'" & lobjContact.contact_id.ToString() & "'"
        Else
            Session("ContactListIDs") = lobjContact.contact_id.ToString()
        End If

        hdnIDcollection.Value = Session("ContactListIDs")

        lobjContact.contact_name = txt_name.Text.Trim()
        lobjContact.ol_client_id = Session("gs_ol_client")
        lobjContact.company_name = txt_company.Text.Trim()
        lobjContact.category = ""
        lobjContact.account_number = ""
        lobjContact.job_title = txt_title.Text.Trim()
        lobjContact.clc_primary_communication = ""

        ' First, middle and last names come from the pipe-separated hidden field, not from the
        ' name text boxes.
        fp_SetContactDetails(lobjContact)

        lobjContact.salutation = txt_salutation.Text.Trim()

        lobjContact.name_suffix = ""

        lobjContact.clc_flag_active = IIf(chkActive.Checked, 1, 0)
        lobjContact.clc_flag_sync = IIf(chkSync.Checked = True, 1, 0)
        lobjContact.flag_lock = IIf(chkLock.Checked = True, 1, 0)
        lobjContact.clc_sync_method = "Outlook"
        lobjContact.misc_comments = ""
        lobjContact.misc_keywords = ""
        lobjContact.misc_referred = ""
        lobjContact.misc_assignedto = Guid.Empty
        lobjContact.create_date = DateTime.UtcNow
        lobjContact.modify_date = DateTime.UtcNow
        lobjContact.created_by_id = Guid.Parse(CStr(Session("gs_user_id")))
        lobjContact.modified_by_id = Guid.Parse(CStr(Session("gs_user_id")))
        ' The billing colour is yellow when billing is checked and white otherwise.
        If chkBilling.Checked = True Then
            lobjContact.clc_flag_billing = "yellow"
        Else
            lobjContact.clc_flag_billing = "white"
        End If


        lobjContact.clc_account_balance = 0
        lobjContact.contact_type = txt_type.Text.Trim()

        lobjContact.old_fmp_id = Guid.NewGuid()
        lobjContact.qblinkid = ""
        lobjContact.clc_primary_communication = ""
        lobjContact.clc_retainer_balance = 0
        ' When no formatted name is supplied, the display name is first and last name joined by a
        ' space. "Ann" and "Lee" give "Ann Lee"; if both are blank, the result is a single space.
        If hdnFormatedName.Value.Trim() = "" Then
            lobjContact.clc_contact_name_display = txt_firstname.Text.Trim() + " " + txt_lastname.Text.Trim()
        Else
            lobjContact.clc_contact_name_display = hdnFormatedName.Value

        End If

        ' Create runs before ContactId is stored, and the address save methods later parse that
        ' stored id as the contact_id for new rows.
        lobjContact.Create()
        Me.ViewState("ContactId") = lobjContact.contact_id.ToString()
        Session("ContactId") = lobjContact.contact_id.ToString()

        ls_add_active = ""
        ' When the contact is active, a user_contact row links it to the current user and client;
        ' otherwise, matching rows are deleted. Both statements use the session's cnGlobal
        ' connection.
        If chkActive.Checked = True Then


            ls_add_active = "INSERT INTO user_contact (user_contact_id,contact_id, user_id,ol_client_id) VALUES (NEWID(), '" & Me.ViewState("ContactId").ToString() & "', '" & HttpContext.Current.Session("gs_user_id") & "', '" & HttpContext.Current.Session("gs_ol_client") & "')"
            gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), ls_add_active)
        Else
            ls_add_active = "DELETE FROM user_contact WHERE contact_id = '" & Me.ViewState("ContactId").ToString() & "' AND user_id = '" & HttpContext.Current.Session("gs_user_id") & "'AND ol_client_id = '" & HttpContext.Current.Session("gs_ol_client") & "'"
            gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), ls_add_active)
        End If

        hdncurrentID.Value = lobjContact.contact_id.ToString()
        ' The success message is shown through the page's gf_DisplayUpdateAddMessage script.
        Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Contact saved successfully.','BOTTOM'); </script>")

        txtContactNameFull.Text = lobjContact.clc_contact_name_display


    End Sub
#End Region

#Region " Set Contact Information "

    ''' <summary>
    ''' Splits hdnClc_Name_Display on "|" and picks a case by the number of separators. "Ann|B|Lee"
    ''' sets first "Ann", middle "B" and last "Lee". Four or more parts set only the first name, and
    ''' an empty value sets first_name to "".
    ''' </summary>
    Private Sub fp_SetContactDetails(ByRef obj As Contact)
        Dim strArray() As String = hdnClc_Name_Display.Value.Split("|")

        Select Case (strArray.Count() - 1)
            Case 0
                obj.first_name = strArray(0).Trim()
            Case 1
                obj.first_name = strArray(0).Trim()
                obj.last_name = strArray(1).Trim()
            Case 2
                obj.first_name = strArray(0).Trim()
                obj.middle_initial = strArray(1).Trim()
                obj.last_name = strArray(2).Trim()
            Case Else
                obj.first_name = strArray(0).Trim()
        End Select

    End Sub
#End Region

#Region " Update Contact Information "

    ''' <summary>
    ''' Loads the existing contact by ViewState ContactId, overwrites it with the form values,
    ''' recomputes the billing colour, and saves it.
    ''' </summary>
    Private Sub fp_UpdateContact()

        Dim lobjContact As Contact
        Dim ls_add_active, ls_Phone_cnt As String

        lobjContact = New Contact(Guid.Parse(CStr(Me.ViewState("ContactId"))))
        lobjContact.contact_id = Guid.Parse(CStr(Me.ViewState("ContactId")))
        lobjContact.contact_name = txt_name.Text.Trim()
        lobjContact.ol_client_id = Session("gs_ol_client")
        lobjContact.company_name = txt_company.Text.Trim()
        lobjContact.category = ""
        lobjContact.job_title = txt_title.Text.Trim()
        lobjContact.clc_primary_communication = ""
        fp_SetContactDetails(lobjContact)
        lobjContact.salutation = txt_salutation.Text.Trim()
        lobjContact.name_suffix = ""
        Dim ls_billing_flag As String
        ' The active box drives both the flag and the user_contact insert or delete, run on each
        ' update.
        If chkActive.Checked = True Then
            lobjContact.clc_flag_active = 1
            gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), "INSERT INTO user_contact (user_contact_id,contact_id, user_id,ol_client_id) VALUES (NEWID(), '" & Me.ViewState("ContactId").ToString() & "', '" & Session("gs_user_id") & "', '" & Session("gs_ol_client") & "')")
        Else
            lobjContact.clc_flag_active = 0
            gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), "DELETE FROM user_contact WHERE contact_id = '" & Me.ViewState("ContactId").ToString() & "' AND user_id = '" & Session("gs_user_id") & "'AND ol_client_id = '" & Session("gs_ol_client") & "'")
        End If
        lobjContact.clc_flag_sync = IIf(chkSync.Checked = True, 1, 0)
        lobjContact.flag_lock = IIf(chkLock.Checked = True, 1, 0)
        ' Unlike create, the display name is always taken from hdnFormatedName, with no first and
        ' last name fallback.
        lobjContact.clc_contact_name_display = hdnFormatedName.Value
        lobjContact.clc_sync_method = "Outlook"
        lobjContact.create_date = DateTime.UtcNow
        lobjContact.modify_date = DateTime.UtcNow
        lobjContact.created_by_id = Guid.Parse(CStr(Session("gs_user_id")))
        lobjContact.modified_by_id = Guid.Parse(CStr(Session("gs_user_id")))
        ' This overwrites the value set from chkSync above, so the stored sync flag follows
        ' chkOutlook.
        If chkOutlook.Checked = True Then
            lobjContact.clc_flag_sync = 1
        Else
            lobjContact.clc_flag_sync = 0
        End If
        ls_Phone_cnt = ""

        ' Counts this contact's billing addresses: zero means "No" and any other count means
        ' "yes".
        ls_Phone_cnt = "SELECT COUNT(contact_id) FROM address WHERE billing_flag=1 AND contact_id= '" & Me.ViewState("ContactId") & "'"
        ls_Phone_cnt = mdlData.gf_ExecuteQueryScalar(ls_Phone_cnt, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

        If CInt(ls_Phone_cnt) = 0 Then
            ls_billing_flag = "No"
        Else
            ls_billing_flag = "yes"
        End If

        ls_Phone_cnt = ""
        ' The billing colour is recomputed only when this query counts zero. Otherwise it keeps
        ' the value the contact was loaded with. For example, a billing address with no invoices
        ' gives yellow.
        ls_Phone_cnt = "SELECT COUNT(I.contact_id) FROM invoice I LEFT JOIN transaction_table T ON I.contact_id=T.contact_id WHERE I.contact_id='" & Me.ViewState("ContactId") & "'"
        ls_Phone_cnt = mdlData.gf_ExecuteQueryScalar(ls_Phone_cnt, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        If CInt(ls_Phone_cnt) = 0 Then
            If ls_billing_flag = "yes" Then
                lobjContact.clc_flag_billing = "yellow"
            Else
                lobjContact.clc_flag_billing = "white"
            End If
        End If
        lobjContact.clc_account_balance = 0
        lobjContact.contact_type = txt_type.Text.Trim()

        lobjContact.old_fmp_id = Guid.NewGuid()

        lobjContact.clc_primary_communication = ""
        lobjContact.clc_retainer_balance = 0
        lobjContact.Update()

        Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Contact updated successfully.','BOTTOM'); </script>")
    End Sub
#End Region

#End Region

End Class
