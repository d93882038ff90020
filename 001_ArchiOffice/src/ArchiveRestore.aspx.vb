Option Explicit On

Imports System.Web

Imports System.Web.UI

Imports System.Web.HttpContext


Imports System.IO.Stream

Imports System.Diagnostics

Imports System.Data.SqlClient


Imports System.Web.UI.WebControls

Partial Public Class ArchiveRestore
    Inherits Page

#Region "Web Form Designer Generated Code"

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Put user code to initialize the page here
        If Session("ID") <> Session.SessionID Then
            ' A mismatch between the stored ID and the current session ID is treated as an expired
            ' session. The timeout message is written and Response.End stops the request, so
            ' nothing below it runs.
            MaintainScrollPositionOnPostBack = False
            Call gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        '************************ Code Added to regsiter the scripts for the Error  *******************
        'register scripts
        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        ' hdnAOMode carries the session's Mode value to the client on every request, postbacks
        ' included.
        hdnAOMode.Value = CStr(Session("Mode"))
        '************************Ends Here*************************************************************

        If Not IsPostBack Then
            ' The project option is forced on for the first load, so the project grid and its
            ' filters are the initial view. The archive/restore list decides whether live or
            ' archive data fills them.
            rdProject.Checked = True
            If rdProject.Checked Then
                If RdlArcRest.SelectedValue = "Archive" Then
                    bindGridProjects()
                    fp_FillDD()
                Else
                    bindGridProjects(False)
                    fp_FillDD(False)
                End If
                grdProjects.Visible = True
                gridContacts.Visible = False
            Else
                If RdlArcRest.SelectedValue = "Archive" Then
                    bindGridContacts()
                    fp_FillDD()
                Else
                    bindGridContacts(False)
                    fp_FillDD(False)
                End If
                grdProjects.Visible = False
                gridContacts.Visible = True
            End If

            ' Builds the token that fp_BeginArchiveRestore later passes to the client script. Each
            ' of four session values (server name, initial catalog, gs_saUID, gs_saPWD) is
            ' encrypted and URL-encoded, and each is followed by a URL-encoded "|]" separator. The
            ' whole string is then URL-encoded a second time.
            Dim strToken As String = String.Empty
            strToken = HttpUtility.UrlEncode(EvvaNex.Encryption.EncryptData(CStr(Session("gs_ServerName"))), System.Text.Encoding.UTF8)
            strToken &= HttpUtility.UrlEncode("|]", System.Text.Encoding.UTF8)
            strToken &= HttpUtility.UrlEncode(EvvaNex.Encryption.EncryptData(CStr(Session("gs_InitialCatalog"))), System.Text.Encoding.UTF8)
            strToken &= HttpUtility.UrlEncode("|]", System.Text.Encoding.UTF8)
            strToken &= HttpUtility.UrlEncode(EvvaNex.Encryption.EncryptData(CStr(Session("gs_saUID"))), System.Text.Encoding.UTF8)
            strToken &= HttpUtility.UrlEncode("|]", System.Text.Encoding.UTF8)
            strToken &= HttpUtility.UrlEncode(EvvaNex.Encryption.EncryptData(CStr(Session("gs_saPWD"))), System.Text.Encoding.UTF8)
            strToken &= HttpUtility.UrlEncode("|]", System.Text.Encoding.UTF8)
            strToken = HttpUtility.UrlEncode(strToken)
            ' The hidden field keeps the token across postbacks. fp_BeginArchiveRestore reads it
            ' from here, because this block runs only on the first load.
            hdnTokenID.Value = strToken.Trim()
        Else
            ' A postback whose event source is "fp_BeginArchiveRestore" starts the operation.
            ' "refresh" rebinds the visible grid and refills the drop-downs from the database that
            ' matches the current archive/restore choice. Other sources do nothing in this block
            ' and are left to the control event handlers.
            If Request.Form(postEventSourceID).Trim() = "fp_BeginArchiveRestore" Then
                fp_BeginArchiveRestore()
            ElseIf Request.Form(postEventSourceID).Trim() = "refresh" Then
                If RdlArcRest.SelectedValue = "Archive" Then
                    If rdProject.Checked Then
                        bindGridProjects()
                    Else
                        bindGridContacts()
                    End If
                    fp_FillDD()
                Else
                    If rdProject.Checked Then
                        bindGridProjects(False)
                    Else
                        bindGridContacts(False)
                    End If
                    fp_FillDD(False)
                End If
            End If
        End If

        ' The page view is recorded once, on the first load only, not on each postback.
        If (Not IsPostBack) Then
            'Save user Page Access
            AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Preferances, "Archive and Restore:ArchiveRestore", "")

        End If
    End Sub

#End Region

#Region "Bind Data"

    ''' <summary>
    ''' Lists billing contacts for the contact grid, filtered by the bill type, project type, status
    ''' and client selections. The connection is chosen from RdlArcRest's value: Restore reads
    ''' cnGlobalArk, and any other value reads cnGlobal.
    ''' </summary>
    Protected Sub bindGridContacts(Optional ByVal isArchive As Object = True)

        Dim strSQL As String
        Dim dt As DataTable

        ' DISTINCT collapses the repeated rows produced when a contact has several addresses or
        ' projects. ISNULL makes a NULL billing_flag count as not billing. Because project is LEFT
        ' JOINed, any filter on a project column keeps only contacts with a matching project.
        strSQL = "SELECT DISTINCT C.contact_id, C.clc_contact_name_display,C.first_name, C.last_name,C.company_name FROM contact C INNER JOIN address A "
        strSQL &= "ON C.contact_id = A.contact_id LEFT JOIN project P ON C.contact_id = P.contact_id WHERE ISNULL(billing_flag, 0) = 1  "

        ' Each filter is appended only when its control has a real selection: not blank or "All"
        ' for bill type, not blank or the empty GUID for the two drop-downs filled by fp_FillDD,
        ' and not blank for status. Single quotes are doubled so the value stays inside its SQL
        ' string literal.
        If Not (rdlBillType.SelectedValue = "" OrElse rdlBillType.SelectedValue = "All") Then
            strSQL &= " AND project_type_display = '" & rdlBillType.SelectedValue.Replace("'", "''") & "'"
        End If

        If ddProjectType.SelectedValue <> "" AndAlso ddProjectType.SelectedValue <> Guid.Empty.ToString Then
            strSQL &= " AND project_type_id = '" & ddProjectType.SelectedValue.Replace("'", "''") & "'"
        End If

        If Not ddStatus.SelectedValue = "" Then
            strSQL &= " AND P.status = '" & ddStatus.SelectedValue.Replace("'", "''") & "'"
        End If

        If ddClient.SelectedValue <> "" AndAlso ddClient.SelectedValue <> Guid.Empty.ToString Then
            strSQL &= " AND C.contact_id = '" & ddClient.SelectedValue.Replace("'", "''") & "'"
        End If

        strSQL &= " ORDER BY clc_contact_name_display;"
        If RdlArcRest.SelectedValue = "Restore" Then
            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobalArk"), SqlConnection), strSQL)
        Else
            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)
        End If
        gridContacts.DataSource = dt
        gridContacts.DataBind()

    End Sub

    ''' <summary>
    ''' Lists projects with their client display name for the project grid, using the same filters
    ''' and the same connection choice as bindGridContacts. Every condition is written with a
    ''' trailing AND, and the leftover WHERE or AND is trimmed before ordering by name.
    ''' </summary>
    Protected Sub bindGridProjects(Optional ByVal isArchive As Object = True)

        Dim strSQL As String = ""
        Dim dt As DataTable

        strSQL = "SELECT project_id, project_number, project_name, status, C.clc_contact_name_display FROM project P LEFT JOIN contact C on P.contact_id = C.contact_id WHERE "

        ' In Restore mode only projects whose contact_id is absent from the contact table are
        ' listed. ISNULL maps NULL contact IDs to the empty GUID, because a NULL inside a NOT IN
        ' list makes the test unknown for every row and the query would return nothing.
        If RdlArcRest.SelectedValue = "Restore" Then
            strSQL &= "P.contact_id NOT IN (SELECT ISNULL(contact_id,'00000000-0000-0000-0000-000000000000') FROM contact) AND "
        End If

        If Not (rdlBillType.SelectedValue = "" OrElse rdlBillType.SelectedValue = "All") Then
            strSQL &= " project_type_display = '" & rdlBillType.SelectedValue.Replace("'", "''") & "' AND "
        End If

        If ddProjectType.SelectedValue <> "" AndAlso ddProjectType.SelectedValue <> Guid.Empty.ToString Then
            strSQL &= " project_type_id = '" & ddProjectType.SelectedValue.Replace("'", "''") & "' AND "
        End If

        If Not ddStatus.SelectedValue = "" Then
            strSQL &= " status = '" & ddStatus.SelectedValue.Replace("'", "''") & "' AND "
        End If

        If ddClient.SelectedValue <> "" AndAlso ddClient.SelectedValue <> Guid.Empty.ToString Then
            strSQL &= " P.contact_id = '" & ddClient.SelectedValue.Replace("'", "''") & "' AND "
        End If
        ' FOR REMOVING EXTRA WHERE IF ALL THS DDS IS ZERO

        If strSQL.Trim.EndsWith("WHERE") Then
            ' With no conditions at all the text ends in "WHERE ", which is removed. Replace
            ' removes every WHERE, but at this point the outer clause is the only one in the text.
            strSQL = strSQL.Replace("WHERE", "")
        End If

        If strSQL.Trim.EndsWith("AND") Then
            ' Drops the final AND after trimming. Example: with only status Active chosen in
            ' Archive mode, the text ends "WHERE  status = 'Active' AND ". Trimming and removing
            ' three characters leaves "... status = 'Active'", and then " ORDER BY project_name;"
            ' is appended.
            strSQL = strSQL.Trim.Remove(strSQL.Trim.Length - 3)
        End If

        strSQL &= " ORDER BY project_name;"

        If RdlArcRest.SelectedValue = "Restore" Then
            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobalArk"), SqlConnection), strSQL)
        Else
            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)
        End If

        grdProjects.DataSource = dt
        grdProjects.DataBind()

    End Sub

#End Region

#Region "Process"

    ''' <summary>
    ''' Refuses to start when another user has a login time dated today, listing their name, Misc2
    ''' and login time and returning False. Otherwise it gathers the checked IDs from the visible
    ''' grid. It then registers a startup script calling fpBeginArchiverestore with '1' for archive
    ''' or '2' for restore, 'Project' or 'Client', the comma-separated IDs and the token from
    ''' hdnTokenID.
    ''' </summary>
    Private Function fp_BeginArchiveRestore()
        Dim strSQL As String = ""
        Dim arrIDs As String = ""
        Dim dt As DataTable
        Dim strInActiveUsers, strMsg As String
        Dim row As Object

        ' CONVERT(DATE, ...) on both sides matches any login on the current server date, whatever
        ' its time of day. The current user is excluded by gs_user_id.
        strSQL = "SELECT clc_user_name, Misc2, LoginTime FROM AOUsers AOU INNER JOIN user_table UT ON AOU.user_id = UT.user_id " &
            "WHERE CONVERT(DATE,LoginTime) = CONVERT(DATE,GETDATE()) AND AOU.user_id <> '" & Session("gs_user_id") & "'"

        dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)

        strInActiveUsers = ""

        If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then

            For Each row In dt.Rows
                ' Each user becomes one line of name, Misc2 and login time joined by commas.
                strInActiveUsers &= row("clc_user_name") & ", " & row("Misc2") & ", " & row("LoginTime") & vbLf
            Next

            strMsg = "It appears the following users are using your database." & vbCrLf & "Make sure no one else is logged in." & vbLf
            strMsg &= strInActiveUsers

            Alert.Show(strMsg)
            ' Returning here means no script is registered, so nothing is archived or restored on
            ' this request.
            Return False

        End If


        If RdlArcRest.SelectedValue = "Archive" Then
            If rdProject.Checked = True Then
                lf_GetSelectedIDs(grdProjects, arrIDs, "chkSelectProject")
                ' All four branches register under the same key "cls", so only one call is emitted
                ' per request. The IDs string is empty when no row is checked.
                System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "cls", "javascript:fpBeginArchiverestore('1', 'Project', '" & arrIDs & "', '" & hdnTokenID.Value & "');", True)
            Else
                lf_GetSelectedIDs(gridContacts, arrIDs, "chkSelectContact")
                System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "cls", "javascript:fpBeginArchiverestore('1', 'Client', '" & arrIDs & "','" & hdnTokenID.Value & "');", True)
            End If
        Else
            If rdProject.Checked = True Then
                lf_GetSelectedIDs(grdProjects, arrIDs, "chkSelectProject")

                System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "cls", "javascript:fpBeginArchiverestore('2', 'Project', '" & arrIDs & "', '" & hdnTokenID.Value & "');", True)
            Else
                lf_GetSelectedIDs(gridContacts, arrIDs, "chkSelectContact")
                System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "cls", "javascript:fpBeginArchiverestore('2', 'Client', '" & arrIDs & "', '" & hdnTokenID.Value & "');", True)
            End If

        End If
    End Function

    ''' <summary>
    ''' Appends to pIDs the cell 1 text of every grid item whose named CheckBox is checked,
    ''' comma-separated. Each item must contain a CheckBox with that ID. Example: items A, B and C
    ''' with A and C checked give "A,C,", and the trailing comma is removed to leave "A,C". With
    ''' nothing checked, pIDs is left as it was.
    ''' </summary>
    Private Function lf_GetSelectedIDs(ByVal pGrd As DataGrid, ByRef pIDs As String, ByVal pChkBoxName As String)

        For l_row As Integer = 0 To pGrd.Items.Count - 1

            If Not CType(pGrd.Items(l_row).FindControl(pChkBoxName), CheckBox).Checked Then
                Continue For
            End If
            pIDs &= pGrd.Items(l_row).Cells(1).Text & "," 'project or cleint ID
        Next

        If pIDs.EndsWith(",") Then
            pIDs = pIDs.Remove(pIDs.LastIndexOf(","), 1)
        End If
    End Function

    ''' <summary>
    ''' Keeps the two radio buttons mutually exclusive by setting the other one, then binds and
    ''' shows the matching grid.
    ''' </summary>
    Private Sub rdProject_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdProject.CheckedChanged

        Dim strSQL, strAlertMsg As String
        Dim dt As DataTable

        If rdProject.Checked = True Then
            rdClient.Checked = False
            If RdlArcRest.SelectedValue = "Archive" Then
                bindGridProjects()
            Else
                ' Before switching to projects in Restore mode, the archive is checked for
                ' projects whose contact is missing. If there are none, the choice reverts to
                ' clients and the handler exits without rebinding, so the grid stays as it was.
                strSQL = "SELECT Project_ID FROM Project WHERE contact_id NOT IN (SELECT ISNULL(contact_id, '00000000-0000-0000-0000-000000000000') FROM contact) ;"
                strAlertMsg = "There are no projects available to restore."
                dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobalArk"), SqlConnection), strSQL)
                If dt Is Nothing OrElse dt.Rows.Count = 0 Then
                    Alert.Show(strAlertMsg)
                    rdClient.Checked = True
                    rdProject.Checked = False
                    Exit Sub
                End If
                bindGridProjects(False)
            End If
            grdProjects.Visible = True
            gridContacts.Visible = False

        Else
            ' Unchecking projects checks clients and shows the contact grid instead.
            rdClient.Checked = True
            If RdlArcRest.SelectedValue = "Archive" Then
                bindGridContacts()
            Else
                bindGridContacts(False)
            End If
            grdProjects.Visible = False
            gridContacts.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Mirrors rdProject_CheckedChanged for the client option. Unchecking it switches back to the
    ''' project grid.
    ''' </summary>
    Private Sub rdClient_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdClient.CheckedChanged

        If rdClient.Checked = True Then
            rdProject.Checked = False

            If RdlArcRest.SelectedValue = "Archive" Then
                bindGridContacts()
            Else
                bindGridContacts(False)
            End If

            grdProjects.Visible = False
            gridContacts.Visible = True

        Else
            rdProject.Checked = True
            ' bindGridProjects reads RdlArcRest itself to choose the live or archive connection.
            bindGridProjects()
            grdProjects.Visible = True
            gridContacts.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Fills the project type and client drop-downs from the archive connection when isArchive is
    ''' False and from the live one otherwise, then fills the fixed status list. A blank row whose
    ''' value is Guid.Empty is inserted at the top of both database lists, and the bind methods
    ''' treat that value as no filter.
    ''' </summary>
    Private Sub fp_FillDD(Optional ByVal isArchive As Object = True)
        Dim strSql As String = ""
        Dim dt As New DataTable
        Dim row As DataRow
        strSql = "SELECT vl_values_id,description FROM value_lists_values WHERE vl_id=3 ORDER BY  description ASC"
        If isArchive = False Then
            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobalArk"), SqlConnection), strSql)
        Else
            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSql)
        End If
        row = dt.NewRow
        row.Item(0) = Guid.Empty
        row.Item(1) = ""
        dt.Rows.InsertAt(row, 0)
        ddProjectType.DataTextField = "description"
        ddProjectType.DataValueField = "vl_values_id"
        ddProjectType.DataSource = dt
        ddProjectType.DataBind()

        ' Only contacts with billing_flag = 1 and a joined address are offered, with one row per
        ' matching address.
        strSql = "SELECT C.contact_id, clc_contact_name_display  FROM contact C INNER JOIN address A ON C.contact_id = A.contact_id WHERE billing_flag = 1 ORDER BY clc_contact_name_display ASC"
        If isArchive = False Then
            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobalArk"), SqlConnection), strSql)
        Else
            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSql)
        End If
        row = dt.NewRow
        row.Item(0) = Guid.Empty
        row.Item(1) = ""
        dt.Rows.InsertAt(row, 0)

        ddClient.DataTextField = "clc_contact_name_display"
        ddClient.DataValueField = "contact_id"
        ddClient.DataSource = dt
        ddClient.DataBind()

        ' The first entry is blank so that no status filter is the default. Leaving DataTextField
        ' and DataValueField empty binds each string as both the text and the value of its item.
        Dim statuslist() As String = {"", "Active", "Inactive", "Cancelled", "Completed", "Awarded", "Awarded to Competitor", "Open", "Template"}
        ddStatus.Items.Clear()
        ddStatus.DataSource = statuslist
        ddStatus.DataTextField = ""
        ddStatus.DataValueField = ""
        ddStatus.DataBind()

    End Sub

    ''' <summary>
    ''' Handles all four filter controls. Any change rebinds only the visible grid with the current
    ''' filters, and the drop-downs themselves are not refilled.
    ''' </summary>
    Private Sub ddProjectType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddProjectType.SelectedIndexChanged, ddClient.SelectedIndexChanged, ddStatus.SelectedIndexChanged, rdlBillType.SelectedIndexChanged
        If rdProject.Checked Then
            If RdlArcRest.SelectedValue = "Archive" Then
                bindGridProjects()
            Else
                bindGridProjects(False)
            End If
        Else
            If RdlArcRest.SelectedValue = "Archive" Then
                bindGridContacts()
            Else
                bindGridContacts(False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Switching to Restore first calls gp_cnGlobalArk(True), then checks the archive for anything
    ''' to restore under the selected option. If the query returns no rows, an alert is shown and
    ''' the list goes back to its first item. The grid is then rebound from whichever source that
    ''' leaves selected.
    ''' </summary>
    Private Sub RdlArcRest_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RdlArcRest.SelectedIndexChanged
        Dim dt As DataTable
        Dim strSQL, strAlertMsg As String

        If RdlArcRest.SelectedValue = "Restore" Then
            Call gp_cnGlobalArk(True)
            strSQL = ""
            strAlertMsg = ""
            If rdProject.Checked Then

                strSQL = "SELECT Project_ID FROM Project WHERE contact_id NOT IN (SELECT contact_id FROM contact) ;"
                strAlertMsg = "There are no projects available to restore."
            ElseIf rdClient.Checked Then

                strSQL = "SELECT * FROM contact;"
                strAlertMsg = "There are no contacts available to restore."
            End If
            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobalArk"), SqlConnection), strSQL)
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then
                Alert.Show(strAlertMsg)
                ' Because the selection is reset before the rebind below, the rebind uses the
                ' first item's value instead of Restore.
                RdlArcRest.SelectedIndex = 0

            End If

        End If

        If rdProject.Checked Then
            If RdlArcRest.SelectedValue = "Archive" Then
                bindGridProjects()
            Else
                bindGridProjects(False)
            End If
        Else
            If RdlArcRest.SelectedValue = "Archive" Then
                bindGridContacts()
            Else
                bindGridContacts(False)
            End If
        End If

    End Sub

#End Region


    ''' <summary>
    ''' Rebinds fresh data, toggles the direction kept in ViewState, then rebinds through a sorted
    ''' DataView. Example: the first click sorts ascending and the next descending. The sSortDir key
    ''' is shared with the contact grid, so a click on one grid flips the direction the other will
    ''' use next.
    ''' </summary>
    Private Sub grdProjects_SortCommand(source As Object, e As DataGridSortCommandEventArgs) Handles grdProjects.SortCommand
        bindGridProjects()

        If ViewState("sSortDir") IsNot Nothing AndAlso ViewState("sSortDir").ToString() = "Asc" Then
            ViewState("sSortDir") = "Desc"
        Else
            ViewState("sSortDir") = "Asc"
        End If

        ' TryCast gives Nothing if the data source is not a DataTable, and then the unsorted bind
        ' above stays.
        Dim dt As DataTable = TryCast(grdProjects.DataSource, DataTable)

        If dt IsNot Nothing Then
            'Sort The Data Base On User Click
            Dim dv As New DataView(dt)
            dv.Sort = e.SortExpression & " " & ViewState("sSortDir").ToString()
            grdProjects.DataSource = dv
            grdProjects.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Applies the same toggle as grdProjects_SortCommand to the contact grid. e.SortExpression
    ''' must name a column of the returned table for DataView.Sort to accept it.
    ''' </summary>
    Private Sub gridContacts_SortCommand(source As Object, e As DataGridSortCommandEventArgs) Handles gridContacts.SortCommand
        bindGridContacts()

        If ViewState("sSortDir") IsNot Nothing AndAlso ViewState("sSortDir").ToString() = "Asc" Then
            ViewState("sSortDir") = "Desc"
        Else
            ViewState("sSortDir") = "Asc"
        End If
        Dim dt As DataTable = TryCast(gridContacts.DataSource, DataTable)

        If dt IsNot Nothing Then
            'Sort The Data Base On User Click
            Dim dv As New DataView(dt)
            dv.Sort = e.SortExpression & " " & ViewState("sSortDir").ToString()
            gridContacts.DataSource = dv
            gridContacts.DataBind()
        End If
    End Sub
End Class
