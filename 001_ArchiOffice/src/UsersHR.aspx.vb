Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class UsersHR
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim groupID As Guid     'This variable is used to validate dropdown box value.

        'Code to validate session.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False

            'Code to display messsage "Your Online Session has expired...".
            gp_DisplaySessionTimeOutMessage()

            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        'Get Current Date from server.
        hdnCurrentDate.Value = Format(Date.Now, "dd/MM/yyyy")

        'Code to select the grid row when Page refresh event is fired on Grid.
        'ie. Select a row, click on header, choose column, click Ok.
        If Request.Form(postEventSourceID) = "SELECTROW" Then
            fp_gridRowSelect("Row")
        End If

        'Code to validate session.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False

            'Code to display messsage "Your Online Session has expired...".
            gp_DisplaySessionTimeOutMessage()

            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        'Code to add the Global varaiable to client side.
        gp_AddGlobalClientVar(Me.Page)

        If Not IsPostBack Then

            'Code to set the filter values from session.
            If Session("gridUser_Filter_txtStartText") & "" <> "" Then
                txtStart.Text = Session("gridUser_Filter_txtStartText")
            End If

            If Session("gridUser_Filter_ddOrAnd") & "" <> "" Then
                ddOrAnd.SelectedValue = Session("gridUser_Filter_ddOrAnd")
            End If

            If Session("gridUser_Filter_txtContains") & "" <> "" Then
                txtContains.Text = Session("gridUser_Filter_txtContains")
            End If

            If Session("gridUser_Filter_chkActive") & "" <> "" Then
                chkActive.Checked = Session("gridUser_Filter_chkActive")
            End If

            If Session("gridUser_Filter_chkOnLeave") & "" <> "" Then
                chkOnLeave.Checked = Session("gridUser_Filter_chkOnLeave")
            End If

            If Session("gridUser_Filter_chkOnLeave") & "" <> "" Then
                chkOnLeave.Checked = Session("gridUser_Filter_chkOnLeave")
            End If

            If Session("gridUser_Filter_chkTerminated") & "" <> "" Then
                chkTerminated.Checked = Session("gridUser_Filter_chkTerminated")
            End If

            groupID = Guid.Empty
            If Session("gridUser_Filter_ddFGroup") & "" <> "" AndAlso Session("gridUser_Filter_ddFGroup") <> groupID.ToString Then
                ddFGroup.SelectedValue = Session("gridUser_Filter_ddFGroup")
            End If

            If Session("gridUser_Filter_chkFilter") & "" <> "" Then
                chkFilter.Checked = Session("gridUser_Filter_chkFilter")
            End If

            'Code to fill value of Security group dropdown.
            fp_fillGroupDropDown()

            'Code to set viewstate sort order.
            ViewState("OrderBy") = "clc_user_name ASC"

            'Code to bind user grid.
            fp_Refresh()

            'To show message record if no suitable security group exists, that is default value is not equal to false.
            fp_CheckForDefaultGroup()

            If Session("AccessPreferences") = False Then
                btnGoToContact.Visible = False
                btnNew.Visible = False
                divHRUsers.Visible = False
                cmdShowLogonPanel.Visible = False
                lbLogon.Visible = False
                txtNumber.Enabled = False
                txtSSN.Enabled = False
                txtSDate.Enabled = False
                txtAge.Enabled = False
                ddStatus.Enabled = False
                txtEDate.Style.Add("display", "none")
                lblEDate.Style.Add("display", "none")
                lblBio.Style.Add("display", "none")
                txtBio.Style.Add("display", "none")
                lblComments.Style.Add("display", "none")
                txtComments.Style.Add("display", "none")
            End If
        Else
            'IN CASE OF MAKE ONLINE OR OFFLINE USER.

            'Code to implement filter.
            If Request.Form(postEventSourceID) = "ApplyFilter" Then
                chkFilter_CheckedChanged(Nothing, Nothing)
            End If

            'Under Host mode, make user online.
            If Request.Form(postEventSourceID) = "MakeOnlineUser" Then
                fp_MakeOnlineUser()
            End If
        End If

        'Code to pass the user details parameter when user clicks on synchronize button under host mode.
        If HttpContext.Current.Session("Mode") = "HOST" Then
            JS.RegisterHiddenField("IsOwner", HttpContext.Current.Session("IsOwner"))
        End If

        AOCulture.gf_AddDateFormatInfo(Me)
        AOCulture.gf_RemoveFormat(AOCulture.Format.Date, txtSDate, txtEDate, txtBDate)

        If Not IsPostBack Then
            'Code to save user view.
            AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Preferances, "HR:UsersHR", "")
        End If
    End Sub 'End Page_Load.

    Public Sub fp_calculateAge()
        Dim bDate As Date

        If IsDate(txtBDate.Text) Then
            bDate = txtBDate.Text
        End If

        txtAge.Text = Math.Floor(Date.Today.Subtract(bDate).TotalDays / 365.25).ToString
    End Sub

    'Purpose: This procedure is used to fill value of Security group dropdown.

    Protected Sub fp_fillGroupDropDown()
        Dim lc_Sql As String                'This variable is used to form SQL query.
        Dim dt_dataTable As DataTable       'This variable is used to store group data returned from database.
        Dim li_listItem As ListItem
        Dim groupID As Guid
        ' Code for Security List.
        lc_Sql = "SELECT [security_group_id], [name] FROM security_group;"

        ' Call the gf_GetDataTable2 function in the mdlData Module returns 0 if no Data exists or > 0 if Data exists.
        ViewState("GroupDataTable") = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), lc_Sql)

        dt_dataTable = ViewState("GroupDataTable")

        ddFGroup.DataTextField = "name"
        ddFGroup.DataValueField = "security_group_id"
        ddFGroup.DataSource = ViewState("GroupDataTable")
        ddFGroup.DataBind()

        groupID = Guid.Empty
        li_listItem = New ListItem("", groupID.ToString)
        ddFGroup.Items.Insert(0, li_listItem)

        ddSecurityGroupPnl.DataTextField = "name"
        ddSecurityGroupPnl.DataValueField = "security_group_id"
        ddSecurityGroupPnl.DataSource = ViewState("GroupDataTable")
        ddSecurityGroupPnl.DataBind()
    End Sub 'End fp_fillGroupDropDown.

    'PURPOSE : Check if there is value in security_group table fot is_default column.
    Public Sub fp_CheckForDefaultGroup()
        '------------------------------------------------------------------------------------
        'CHECK FOR SECURITY GROUP EXIST OR NOT.
        '------------------------------------------------------------------------------------
        Dim lc_Sql As String                'This variable is used to form SQL query.
        Dim lc_SqlResult As String          'This variable is used to store sql result.

        lc_Sql = "SELECT COUNT(*) FROM [security_group] WHERE [is_default] <> 0;"

        'Call the gf_ExecuteScalar function in the mdlData Module returns 0 if no Data exists or > 0 if Data exists.
        lc_SqlResult = mdlData.gf_ExecuteQueryScalar(lc_Sql, HttpContext.Current.Session("cnGlobal"))

        If lc_SqlResult = "" Or lc_SqlResult = "0" Then
            hdnSecChk.Value = True
        Else
            hdnSecChk.Value = False
        End If
    End Sub 'End fp_CheckForDefaultGroup.

    'Purpose: Returns False if a variable is DBNull or cannot be converted; else returns its value as Boolean.

    Public Function ff_IsNull(ByVal objParam As Object) As Boolean

        Try

            If IsDBNull(objParam) Then
                Return (False)
            Else
                Return (objParam)
            End If

        Catch ex As Exception
            Return False
        End Try

    End Function

    'Purpose : Fill User HR grid data.

    Protected Sub bindGridUser()

        pref_User_functions.bindGridUser(gridUser, chkFilter, txtStart, txtContains, ddOrAnd, chkActive, chkOnLeave, chkTerminated, ddFGroup, False, ViewState("OrderBy").ToString)

    End Sub 'End bindGridUser.

    'Purpose : Delete command of user HR grid.

    Private Sub gridUser_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridUser.DeleteCommand
        If pref_User_functions.gridUser_DeleteCommand(e) = 1 Then
            fp_Refresh()
        End If

    End Sub 'End gridUser_deleteCommand.

    'Purpose : This procedure is used to populate items of different dropdowns present in grid.

    Private Sub gridUser_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles gridUser.ItemDataBound

        '-------------------------------------------------------------------------------------------------------
        ' Code for User Grid Table.
        '-------------------------------------------------------------------------------------------------------
        If e.Item.ItemType = ListItemType.Header Then

            'Code to display tooltip of column Photo as licence.
            e.Item.Cells(3).ToolTip = "License"
        End If

        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem _
        Or e.Item.ItemType = ListItemType.SelectedItem Then

            'Code to populate name of Security Group.
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataTextField = "name"

            'Code to populate ID of Security Group.
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataValueField = "security_group_id"

            'Code to set datasource to Security Group dropdown.
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataSource = ViewState("GroupDataTable")

            'Code to bind data to dropdown.
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataBind()     'Binds Data

            'Code to populate value in Security Group dropdown.
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).SelectedValue = e.Item.Cells(1).Text

            If HttpContext.Current.Session("AccessPreferences") = False Then

                CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).Enabled = False
                CType(e.Item.Cells(3).FindControl("chkLicensed"), CheckBox).Enabled = False
                e.Item.Cells(7).Visible = False
                e.Item.Cells(8).Visible = False
            End If

            e.Item.Cells(4).Attributes.Add("onclick", "javascript:fp_SelRow(" & e.Item.ItemIndex.ToString & ")")

            e.Item.Cells(5).Attributes.Add("onclick", "javascript:fp_SelRow(" & e.Item.ItemIndex.ToString & ")")

            'Code to call the function when check box is clicked.
            e.Item.Cells(3).Attributes.Add("onclick", "javascript: fpSetRowChangedState(this);")

            'Code to call the function on selected index change of dropdown.
            CType(e.Item.Cells(6).FindControl("ddGroup"), DropDownList).Attributes.Add("onchange", "fpSetRowChangedState(this)") 'To set dropdown controls as edited(dirty).

        End If
    End Sub 'End gridUser_ItemDataBound.

    'Purpose : To set rows state as selected or de-selected.

    Private Sub gridUser_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridUser.SelectedIndexChanged

        fp_gridRowSelect()

    End Sub 'End gridUser_SelectedIndexChanged.

    'Purpose : To Select data rowwise.

    Private Sub fp_gridRowSelect(Optional ByVal flag As String = "N")
        Dim lc_Array() As String        'This variable is used to store User ID and Selected index.

        'to get the User ID and row index from the Value property of a hidden field
        If flag = "Row" Then
            If Not hdnSelRowId.Value Is Nothing Then
                lc_Array = hdnSelRowId.Value.Split("^")
                Session("gridUser_SelectedUserID") = lc_Array(0)  ' Value
                gridUser.SelectedIndex = Convert.ToInt32(lc_Array(2)) - 1 ' Grid Index - 1
                Session("gridUser_SelectedIndex") = gridUser.SelectedIndex
            End If
        Else
            'Save selected index and selected UserID to session variables.
            Session("gridUser_SelectedIndex") = gridUser.SelectedIndex
            Session("gridUser_SelectedUserID") = gridUser.SelectedItem.Cells(0).Text
        End If

        'Code to populate the controls in the user preference tab on selection of row in grid.
        fp_fillControls(gridUser.SelectedItem.Cells(0).Text) ' UserID

        If Session("Mode") = "HOST" Then
            fp_fillOnlineControls(gridUser.SelectedItem.Cells(0).Text)
        End If

    End Sub 'End fp_gridRowSelect.

    'Purpose : To populate the controls in the user preference tab.
    'Controls : pUserID used to fetch User ID.

    Public Sub fp_fillControls(ByVal pUserID As String)

        Dim lc_StrSql As String                 'This variable is used to form SQL query.
        Dim lc_strSqlUser As String             'This variable is used to form SQL query.
        Dim li_PwdLen As Integer                'This variable is used to store total number of password characters.
        Dim li_CntLoop As Integer               'This variable is used to store loop counter.       
        Dim lc_StrPwd As String                 'This variable is used to store password.
        Dim actDt As DataTable                  'This variable is used to store data tables.
        Dim hrDt As DataTable

        lblUserName.Text = gridUser.SelectedItem.Cells(10).Text
        txtUserNamePnl.Text = gridUser.SelectedItem.Cells(10).Text
        btnGoToContact.ToolTip = "Go to the Contact Record of " & lblUserName.Text

        lc_StrSql = "SELECT user_hr_id, [employee_number], [start_date], [termination_date], [ssn], [birth_date], " &
                    "[bio], [comments], picture_image FROM user_hr WHERE user_id = '" & Replace(pUserID, "'", "''") & "';"

        ' Call the gf_GetDataTable2 function in the mdlData Module returns 0 if no Data exists or > 0 if Data exists.
        hrDt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), lc_StrSql)

        If hrDt Is Nothing OrElse hrDt.Rows.Count <= 0 Then
            txtUserHRID.Value = ""
            txtNumber.Text = ""
            txtSDate.Text = ""
            txtEDate.Text = ""
            txtSSN.Text = ""
            ddStatus.Text = gridUser.SelectedItem.Cells(5).Text
            txtBDate.Text = ""
            txtAge.Text = ""
            txtBio.Text = ""
            txtComments.Text = ""
            imgPicture.ImageUrl = ""
        Else
            txtUserHRID.Value = hrDt.Rows(0).Item("user_hr_id").ToString
            txtNumber.Text = hrDt.Rows(0).Item("employee_number") & ""
            txtSDate.Text = hrDt.Rows(0).Item("start_date") & ""
            txtEDate.Text = hrDt.Rows(0).Item("termination_date") & ""
            txtSSN.Text = hrDt.Rows(0).Item("ssn") & ""
            ddStatus.SelectedValue = gridUser.SelectedItem.Cells(5).Text
            txtBDate.Text = hrDt.Rows(0).Item("birth_date") & ""

            If IsDate(hrDt.Rows(0).Item("birth_date")) Then
                If (CDate(hrDt.Rows(0).Item("birth_date")).Year < Now.Year AndAlso CDate(hrDt.Rows(0).Item("birth_date")).Month > Now.Month) _
                    OrElse (CDate(hrDt.Rows(0).Item("birth_date")).Month = Now.Month And CDate(hrDt.Rows(0).Item("birth_date")).Day > Now.Day) Then
                    ' Birthday not yet reached this year.
                    txtAge.Text = DateDiff(DateInterval.Year, CDate(hrDt.Rows(0).Item("birth_date")), DateAdd(DateInterval.Year, -1, Now))
                Else
                    txtAge.Text = DateDiff(DateInterval.Year, CDate(hrDt.Rows(0).Item("birth_date")), Now)
                End If
            Else
                txtAge.Text = ""
            End If

            txtBio.Text = hrDt.Rows(0).Item("bio") & ""
            txtComments.Text = hrDt.Rows(0).Item("comments") & ""
            imgPicture.ImageUrl = hrDt.Rows(0).Item("picture_image").ToString
            If gridUser.SelectedItem.Cells(12).Text.Trim <> "" And gridUser.SelectedItem.Cells(12).Text.Trim <> "&nbsp;" Then
                hdnIsLinked.Value = True
            Else
                hdnIsLinked.Value = False
            End If
        End If

        ' Code to fill user account fields.
        lc_strSqlUser = "SELECT user_logon, initials, user_password, security_group_id FROM user_table WHERE user_id = '" & Replace(pUserID, "'", "''") & "';"

        'Call the gf_GetDataTable2 function in the mdlData Module returns 0 if no Data exists or > 0 if Data exists (11-02-2008).
        actDt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), lc_strSqlUser)

        If actDt Is Nothing OrElse actDt.Rows.Count <= 0 Then
            'USER PREFERENCES TAB.
            txtLogonPnl.Text = ""
            txtInitialsPnl.Text = ""
            txtPasswordPnl.Text = ""
            ddSecurityGroupPnl.SelectedValue = Nothing
            'End of code.
        Else
            'USER PREFERENCES TAB.
            txtLogonPnl.Text = actDt.Rows(0).Item("user_logon") & ""
            txtInitialsPnl.Text = actDt.Rows(0).Item("initials") & ""

            'Code to fill mask characters in password field.
            lc_StrPwd = ""

            'Code to fill mask characters in the password text box till the length of the password string.
            If actDt.Rows(0).Item("user_password") & "" <> "" Then
                li_PwdLen = actDt.Rows(0).Item("user_password").ToString.Length

                For li_CntLoop = 0 To li_PwdLen - 1
                    lc_StrPwd = lc_StrPwd & Chr(254)
                Next

                txtPasswordPnl.Attributes.Add("value", lc_StrPwd)
            Else
                txtPasswordPnl.Attributes.Add("value", Chr(254))
            End If

            'Code to populate security group value in dropdown.
            Try
                If IsDBNull(actDt.Rows(0).Item("security_group_id")) Then
                    lc_StrSql = "SELECT security_group_id FROM security_group WHERE is_default<>0"

                    'Call the gf_GetDataTable2 function in the mdlData Module returns 0 if no Data exists or > 0 if Data exists (11-02-2008).
                    lc_StrSql = mdlData.gf_ExecuteQueryScalar(lc_StrSql, HttpContext.Current.Session("cnGlobal"))


                    If lc_StrSql <> "" Then
                        ddSecurityGroupPnl.SelectedValue = lc_StrSql
                    End If
                Else
                    ddSecurityGroupPnl.SelectedValue = actDt.Rows(0).Item("security_group_id").ToString
                End If
            Catch ex As Exception
                Alert.Show(ex.Message)
            End Try
        End If

    End Sub 'End fp_fillControls.

    Private Sub btnDone_Click(sender As Object, e As EventArgs) Handles btnDone.Click
        Dim lc_Result = pref_User_functions.gf_ValidateUser(hdnUserDetails.Value)

        If lc_Result = "" Then
            pref_User_functions.InsertUser(hdnUserDetails.Value.Split("^")(0), hdnUserDetails.Value.Split("^")(1), hdnUserDetails.Value.Split("^")(2), hdnUserDetails.Value.Split("^")(3))
            fp_Refresh()
        Else
            Alert.Show(lc_Result)
        End If
    End Sub

    Private Sub chkFilter_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFilter.CheckedChanged
        fp_Refresh()
    End Sub

    Protected Sub fp_Refresh()
        bindGridUser()
        If gridUser.Items.Count > 0 Then
            gp_gridUserRefresh(gridUser)   ' select current row, load controls
            fp_fillControls(gridUser.SelectedItem.Cells(0).Text) ' UserID

            If Session("Mode") = "HOST" Then
                fp_fillOnlineControls(gridUser.SelectedItem.Cells(0).Text)
            End If
        End If
    End Sub

    Private Sub UsersHR_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
        AOCulture.gf_ApplyFormat(AOCulture.Format.Date, txtSDate, txtEDate, txtBDate)

        If gridUser.SelectedIndex <> -1 AndAlso gridUser.Items.Count > 0 Then
            Dim lc_Sql = "SELECT COUNT(*) FROM Contact WHERE Contact_ID ='" & Replace(gridUser.SelectedItem.Cells(9).Text, "'", "''") & "';"
            lc_Sql = mdlData.gf_ExecuteQueryScalar(lc_Sql, HttpContext.Current.Session("cnGlobal"))
            If lc_Sql = "" Or lc_Sql = "0" Then
                btnGoToContact.Attributes.Add("onclick", "javascript: alert('Contact record does not exist for this user.'); return false;")
            Else
                btnGoToContact.Attributes.Add("onclick", "javascript: parent.window.location = '../Contact/ContactEdit.aspx?Page=Contact&ContactId=" _
                                              & gridUser.SelectedItem.Cells(9).Text & "'; return false;")
            End If
        End If
    End Sub

    Protected Sub cmdSave_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        'This variable is used to form SQL query.
        Dim lc_Sql As String
        Dim lc_Result As String
        '-------------------------------------------------------------------------------------------------------
        '   Code to Update User HR table.
        '-------------------------------------------------------------------------------------------------------
        If gridUser.SelectedItem Is Nothing Then
            Return
        Else
            If CBool(hdngridUserUpdated.Value) Then
                pref_User_functions.gridUserUpdate(gridUser)
                hdngridUserUpdated.Value = False
            End If

            Dim lo_UserHR As New user_hr
            lo_UserHR.employee_number = txtNumber.Text
            If IsDate(txtSDate.Text) Then
                lo_UserHR.start_date = CDate(txtSDate.Text)
            End If
            If IsDate(txtEDate.Text) Then
                lo_UserHR.termination_date = CDate(txtEDate.Text)
            End If
            lo_UserHR.ssn = txtSSN.Text
            If IsDate(txtBDate.Text) Then
                lo_UserHR.birth_date = CDate(txtBDate.Text)
            End If
            lo_UserHR.bio = txtBio.Text
            lo_UserHR.comments = txtComments.Text

            ' See if we need to INSERT or UPDATE.
            lc_Sql = "SELECT user_hr_id FROM user_hr WHERE user_hr_id = '" & Replace(txtUserHRID.Value, "'", "''") & "';"
            lc_Sql = mdlData.gf_ExecuteQueryScalar(lc_Sql, HttpContext.Current.Session("cnGlobal"))

            If lc_Sql = "" Then
                'INSERT.
                lo_UserHR.user_id = Guid.Parse(gridUser.SelectedItem.Cells(0).Text)
                lo_UserHR.ol_client_id = Session("gs_ol_client")
                lo_UserHR.user_hr_id = Guid.NewGuid
                lo_UserHR.Insert_user_hr()
            Else
                'UPDATE.
                lo_UserHR.Update_user_hr(Guid.Parse(lc_Sql))
            End If
            'If status has been changed then update the status field of user table as well.
            If gridUser.SelectedItem.Cells(5).Text <> ddStatus.Text Then
                If (ddStatus.Text = "Active") OrElse (pref_User_functions.gf_IsLastAdministratorAccount(gridUser.SelectedItem.Cells(0).Text) = 0) Then
                    Dim userObj As users

                    userObj = New users
                    userObj.status = ddStatus.Text
                    userObj.Update_users(Guid.Parse(gridUser.SelectedItem.Cells(0).Text))

                    gridUser.SelectedItem.Cells(5).Text = ddStatus.Text
                Else
                    ddStatus.Text = "Active"

                    lc_Result = "This user account is the last Administrator account."
                    lc_Result = lc_Result & "\nStatus of this user cannot be changed."
                    lc_Result = lc_Result & "\nYou need at least one Administrator account."

                    Alert.Show(lc_Result)
                End If
            End If

            fp_fillControls(gridUser.SelectedItem.Cells(0).Text) ' UserID

            'Code added to display alert message.
            ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message",
                                                "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');",
                                                True)
            'End of code.
        End If
    End Sub 'End cmdSave_Click.

    Private Sub lnkSave_Click(sender As Object, e As EventArgs) Handles lnkSave.Click
        cmdSave_Click(Nothing, Nothing)

        'Code added to display alert message.
        ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message",
                                                "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');",
                                                True)
        'End of code.
    End Sub

    Private Sub btnOKPnl_Click(sender As Object, e As EventArgs) Handles btnOKPnl.Click
        Dim userObj As users = New users
        Dim lc_Result As String

        userObj.user_logon = txtLogonPnl.Text
        userObj.initials = txtInitialsPnl.Text

        If Not txtPasswordPnl.Text.Contains(Chr(254)) Then
            userObj.user_password = txtPasswordPnl.Text
        End If

        If (gridUser.SelectedItem.Cells(1).Text <> "00000001-0000-0000-0000-000000000000" _
            Or ddSecurityGroupPnl.SelectedItem.Value = "00000001-0000-0000-0000-000000000000") _
            OrElse pref_User_functions.gf_IsLastAdministratorAccount(gridUser.SelectedItem.Cells(0).Text) = 0 Then

            userObj.security_group_id = Guid.Parse(ddSecurityGroupPnl.SelectedValue)
            CType(gridUser.SelectedItem.FindControl("ddGroup"), DropDownList).SelectedValue = ddSecurityGroupPnl.SelectedItem.Value
        Else
            lc_Result = "This user account is the last Administrator account."
            lc_Result &= "\nWorkgroup of this user cannot be changed."
            lc_Result &= "\nYou need at least one Administrator account."

            Alert.Show(lc_Result)
        End If

        userObj.Update_users(Guid.Parse(gridUser.SelectedItem.Cells(0).Text))
    End Sub

    Private Sub cmdAddPicture_Click(sender As Object, e As EventArgs) Handles cmdAddPicture.Click
        Document.gf_Create_Directory(Server.MapPath("~/AOPhotos/User_Photos"))

        Dim lc_FilePath As String = gp_AddPicture(fuPicture, gridUser.SelectedItem.Cells(0).Text, "~\AOPhotos\User_Photos")

        imgPicture.ImageUrl = lc_FilePath

        Dim lo_UserHR As New user_hr

        lo_UserHR.picture_image = lc_FilePath

        ' See if we need to INSERT or UPDATE.
        Dim lc_Sql As String = "SELECT user_hr_id FROM user_hr WHERE user_hr_id = '" & Replace(txtUserHRID.Value, "'", "''") & "';"
        lc_Sql = mdlData.gf_ExecuteQueryScalar(lc_Sql, HttpContext.Current.Session("cnGlobal"))

        If lc_Sql = "" Then
            'INSERT.
            lo_UserHR.user_id = Guid.Parse(gridUser.SelectedItem.Cells(0).Text)
            lo_UserHR.ol_client_id = Session("gs_ol_client")
            lo_UserHR.user_hr_id = Guid.NewGuid
            lo_UserHR.Insert_user_hr()
        Else
            'UPDATE.
            lo_UserHR.Update_user_hr(Guid.Parse(lc_Sql))
        End If 'End of Insert or Update

    End Sub

    Private Sub cmdDeletePhoto_Click(sender As Object, e As ImageClickEventArgs) Handles cmdDeletePhoto.Click
        Try

            gp_DeletePicture(imgPicture)

            Dim lo_UserHR As New user_hr

            lo_UserHR.picture_image = DBNull.Value.ToString

            ' UPDATE.
            lo_UserHR.Update_user_hr(Guid.Parse(txtUserHRID.Value))
        Catch ex As Exception

        End Try
    End Sub

    'Purpose : To Make user online in Host mode.

    Private Sub fp_MakeOnlineUser()
        Dim lc_Result As String     'This variable is used to store the result of make online user function.

        lc_Result = pref_User_functions.gf_MakeOnlineUser(hdnUserDetailsOnline.Value.Split("^")(0), hdnUserDetailsOnline.Value.Split("^")(1), hdnUserDetailsOnline.Value.Split("^")(2), hdnUserDetailsOnline.Value.Split("^")(3), Session("gridUser_SelectedUserID"))
        Alert.Show(lc_Result)     'Displays the result of Make Online User function.

        'Code to bind User grid.
        bindGridUser()

    End Sub 'End fp_MakeOnlineUser.

    'Purpose : To populate the controls in the user preference tab when under Host mode.
    'Controls : pUserID used to fetch Contact ID.

    Private Sub fp_fillOnlineControls(ByVal pUserID As String)
        Dim lc_StrSql As String                 'This variable is used to form SQL query.
        Dim lc_Result As String                 'This variable is used to store SQL result.
        Dim hrDt As DataTable                   'This variable is used to store data tables.

        'Code to get contact id of current user.
        lc_StrSql = "SELECT contact_id FROM user_table WHERE user_id = '" & Replace(pUserID, "'", "''") & "';"
        lc_Result = ""

        'Call the gf_ExecuteScalar function in the mdlData Module returns 0 if no Data exists or > 0 if Data exists.
        lc_Result = mdlData.gf_ExecuteQueryScalar(lc_StrSql, HttpContext.Current.Session("cnGlobal"))

        'Condition added to check contact id exist or not.
        If lc_Result = "" Then
            GoTo lb_exit
        End If

        'Code to fill personal email address of contact.
        lc_StrSql = "SELECT A.first_name AS firstName, A.last_name AS lastName, description FROM contact C " &
                    "INNER JOIN address A ON C.contact_id = A.contact_id  INNER JOIN communications COM ON A.address_id = COM.address_id " &
                    "WHERE tab_number = 1 AND C.contact_id='" & Replace(lc_Result, "'", "''") & "' AND communication_type_id = '00000002-0000-0000-0000-000000000000';"

        'Call the gf_GetDataTable2 function in the mdlData Module returns 0 if no Data exists or > 0 if Data exists (11-02-2008).
        hrDt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), lc_StrSql)

        If hrDt Is Nothing OrElse hrDt.Rows.Count <= 0 Then
            'Code to avoid error if no data is feteched from database.
        Else
            'POPULATING CONTROLS.
            txtFirstName.Text = hrDt.Rows(0).Item("firstName").ToString
            txtLastName.Text = hrDt.Rows(0).Item("lastName").ToString
            txtEmail.Text = hrDt.Rows(0).Item("description").ToString
        End If

lb_exit:
    End Sub 'End fp_fillOnlineControls.

End Class 'End UsersHR.
