Imports System.Web
Imports System.Web.UI
Imports BQTimeLock2015Netx64
Partial Public Class ProjectDrawingDetailView
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Page_Load starts with a session check. When the stored "ID" differs from the current session
    ''' identifier, the page writes the expiry message and ends the response, so nothing below runs.
    ''' After that, on every request including postbacks, hidden fields carry the product flavor,
    ''' the product mode and Session("Mode") to the client.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        hdnAOMode.Value = CStr(Session("Mode"))

        Try
            Session("_currwindowLog") = "pnlDrawing"
            ' The steps below run only on the first load. Postbacks rebuild the grid through the
            ' filter event handlers and rely on view state.
            If Not IsPostBack Then
                ' The project context in Session("pid"/"pnum"/"pname") survives only when Page or
                ' LogPage is "Project". Any other entry clears it, so the fallback to
                ' Session("pid") further down then gives Nothing.
                If ((Request.QueryString("Page") <> "Project") And (Request.QueryString("LogPage") <> "Project")) Then
                    Session("pid") = Nothing
                    Session("pnum") = Nothing
                    Session("pname") = Nothing
                End If
                'set security for Drawing module to session
                Session("DrawingSec") = LorleNia.Security.gf_getSecurity(LorleNia.Security.SecModules.Drawings)

                'Security when deleting drawing
                If Session("DrawingSec")(3) = 0 And Session("gs_user_id") = (Request.QueryString("createUserID") & "") Then
                    ' hdndel is "false" only when element 3 of the security array is 0 and the
                    ' current user equals createUserID. Every other combination sets "true".
                    hdndel.Value = "false"
                Else
                    hdndel.Value = "true"
                End If

                'Security when deleteing drawing in multiProject module
                If Session("DrawingSec")(4) = 0 And (Not Session("gs_user_id") = Request.QueryString("createUserID")) Then
                    ' hdndelall is "false" only when element 4 is 0 and the current user differs
                    ' from createUserID. Otherwise it is "true".
                    hdndelall.Value = "false"
                Else
                    hdndelall.Value = "true"
                End If

                ' The drawing ID is stored three ways. hdn_drawingID is the copy that
                ' _deleteDrawing reads on postback, and appending "" turns a missing parameter
                ' into an empty string.
                ViewState("DrawingID") = Request.QueryString("drawingID")
                Session("Drawing_ID") = Request.QueryString("drawingID")
                hdn_drawingID.Value = Request.QueryString("drawingID") & ""

                ' A Project_ID in the query string wins over the session project, which may just
                ' have been cleared above.
                If Request.QueryString("Project_ID") <> Nothing Then
                    ViewState("Project_ID") = Request.QueryString("Project_ID")
                Else
                    ViewState("Project_ID") = Session("pid")
                End If
                ' The combos are filled before the grid because fp_FillGridDrawing reads
                ' SelectedItem of both lists to build its filters.
                fp_fillCombo()
                fp_FillGridDrawing()
                ' The session project switches to oldProjectId only after the grid has been
                ' filled, so the grid used the earlier project value.
                If Not Request.QueryString("oldProjectId") = Nothing Then
                    Session("pid") = Request.QueryString("oldProjectId")
                    Session("new_pid") = Request.QueryString("newProjectId")
                End If

                ' LogPage values "Project" and "Contact" store the same "&cancel=" fragment. Any
                ' other value leaves Session("CancelTo") as it was.
                If Request.QueryString("LogPage") = "Project" Then
                    Session("CancelTo") = "&cancel=" & Request.QueryString("cancel")
                Else
                    If Request.QueryString("LogPage") = "Contact" Then
                        Session("CancelTo") = "&cancel=" & Request.QueryString("cancel")
                    End If
                End If

                ' The key "_func" is shared with the filter handlers, which register the same
                ' refresh call after refilling the grid.
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "_func", fp_RefreshGridScript(), True)
            End If

            AOCulture.gf_AddDateFormatInfo(Me)
        Catch ex As Exception
        End Try

        AOCulture.gf_AddDateFormatInfo(Me)
        ' Removing the RegularExpressions format here is paired with gf_ApplyFormat on the same
        ' two boxes in PreRender.
        AOCulture.gf_RemoveFormat(AOCulture.Format.RegularExpressions, txtFilterFrom, txtFilterTo)

    End Sub

    ''' <summary>
    ''' Builds one SELECT over drawing joined to drawing_project, with creator names from
    ''' user_table. It adds a condition for each active filter control and binds the result to
    ''' gridDrawing.
    ''' </summary>
    Private Sub fp_FillGridDrawing()

        Try
            Dim q_project As String
            Dim dt As DataTable
            Dim contactID As String

            q_project = ViewState("Project_ID")
            contactID = Session("ContactId")

            ' Nothing, the "&nbsp;" entity and the empty Guid all drop the project condition, so
            ' every drawing with ol_client_id 1 is listed.
            If q_project = Nothing Or q_project = "&nbsp;" Or q_project = Guid.Empty.ToString Then
                q_project = ""
            End If

            Dim sSQL As String = ""

            sSQL = "SELECT D.drawing_id, D.drawing_nr + ': ' + D.title as title, D.clc_project_number,D.clc_project_name,D.create_date,D.latest_revision, D.status_id, D.date_issued,D.comments,D.clc_project_name_full,D.status_id,ut.clc_user_name, Dp.project_id " & _
                        "FROM drawing D INNER JOIN drawing_project DP ON D.drawing_id = DP.drawing_id " & _
                        "LEFT OUTER JOIN [user_table] ut on D.created_by_id=ut.user_id " & _
                        "WHERE D.ol_client_id =1 "
            If Not q_project = "" Then
                ' Single quotes are doubled before the value is placed inside the literal. For
                ' example, ab'c becomes ab''c.
                sSQL = sSQL & "AND DP.project_id = '" & Replace(q_project, "'", "''") & "' "
            End If

            ' A filter applies only when the selected item's text is non-empty. The blank first
            ' row added by fp_fillCombo therefore means any status or any creator.
            If Not ddlfilterStatus.SelectedItem.Text = "" Then
                sSQL = sSQL & "AND D.status_id = '" & Replace(ddlfilterStatus.SelectedItem.Value, "'", "''") & "' "
            End If

            If Not ddlfilterCreatedBy.SelectedItem.Text = "" Then
                sSQL = sSQL & "AND D.created_by_id = '" & Replace(ddlfilterCreatedBy.SelectedItem.Value, "'", "''") & "' "
            End If

            ' The date range applies only when both boxes are filled; either one alone is ignored.
            ' BETWEEN includes both end dates.
            If Not txtFilterFrom.Text = "" Then
                If Not txtFilterTo.Text = "" Then
                    sSQL = sSQL & "AND	D.date_issued BETWEEN " & "'" & Replace(txtFilterFrom.Text, "'", "''") & "' AND '" & Replace(txtFilterTo.Text, "'", "''") & "' "
                End If
            End If


            sSQL &= " ORDER BY D.date_issued DESC;"

            dt = New DataTable
            Dim cnn As SqlClient.SqlConnection = System.Web.HttpContext.Current.Session("cnGlobal")
            dt = gf_GetDataTable2(cnn, sSQL)

            ' After each refill, ViewState("DrawingID") holds the first row's drawing_id, which is
            ' the newest issued. With no rows it keeps its old value, and the grid is bound to the
            ' empty table.
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    ViewState("DrawingID") = dt.Rows(0)("drawing_id")
                End If
                gridDrawing.DataSource = dt
                gridDrawing.DataBind()

            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Fills the created-by and status lists with distinct values taken from the drawings of the
    ''' current project. Each list gets a blank first row.
    ''' </summary>
    Private Sub fp_fillCombo()
        Try

            Dim dr As DataRow
            Dim dt As DataTable
            Dim q_project As String
            Dim sSQL As String

            q_project = ViewState("Project_ID")

            ' Unlike the grid, an empty Guid is kept as a project value here. An empty project
            ' adds "project_id is NULL" instead of dropping the condition.
            If q_project = Nothing Or q_project = "&nbsp;" Then
                q_project = ""
            End If

            sSQL = ""
            sSQL = "SELECT DISTINCT U.clc_user_name , D.created_by_id " + _
                    "FROM drawing D " + _
                    "INNER JOIN [user_table] U ON D.created_by_id = U.user_id " + _
                    "INNER JOIN drawing_project DP ON D.drawing_id = DP.drawing_id " + _
                    "LEFT JOIN drawing_contact DC ON D.drawing_id = DC.drawing_id " + _
                    "WHERE D.ol_client_id = 1 "

            If Not q_project = "" Then
                sSQL = sSQL & "AND DP.project_id = '" & Replace(q_project, "'", "''") & "' "
            Else
                sSQL = sSQL & "AND DP.project_id is NULL "
            End If
            sSQL = sSQL & "ORDER BY U.clc_user_name ASC;"

            dt = New DataTable
            Dim cnn As SqlClient.SqlConnection = System.Web.HttpContext.Current.Session("cnGlobal")
            dt = gf_GetDataTable2(cnn, sSQL)

            ' In the inserted blank row, column 1 (created_by_id) gets Guid.Empty and column 0
            ' gets an empty name. Its empty text is what the grid treats as no filter.
            dr = dt.NewRow
            dr.Item(1) = Guid.Empty
            dr.Item(0) = ""
            dt.Rows.InsertAt(dr, 0)

            ddlfilterCreatedBy.DataSource = dt
            ddlfilterCreatedBy.DataTextField = "clc_user_name"
            ddlfilterCreatedBy.DataValueField = "created_by_id"
            ddlfilterCreatedBy.DataBind()
            dt.Dispose()

            'status
            sSQL = "SELECT DISTINCT VLV.description,VLV.vl_values_id " + _
                    "FROM drawing D " + _
                    "INNER JOIN drawing_project DP ON D.drawing_id = DP.drawing_id " + _
                    "INNER JOIN value_lists_values VLV ON D.status_id = VLV.vl_values_id " + _
                    "WHERE D.ol_client_id = 1 "
            If Not q_project = "" Then
                sSQL = sSQL & "AND DP.project_id = '" & Replace(q_project, "'", "''") & "' "
            Else
                sSQL = sSQL & "AND DP.project_id is NULL "
            End If
            sSQL = sSQL & "ORDER BY VLV.description ASC;"
            cnn = System.Web.HttpContext.Current.Session("cnGlobal")
            dt = gf_GetDataTable2(cnn, sSQL)

            ' The status query returns description first and vl_values_id second, so the column
            ' indexes are the reverse of the creator row.
            dr = dt.NewRow
            dr.Item(0) = ""
            dr.Item(1) = Guid.Empty
            dt.Rows.InsertAt(dr, 0)


            ddlfilterStatus.Items.Add("")

            ddlfilterStatus.DataSource = dt
            ddlfilterStatus.DataTextField = "description"
            ddlfilterStatus.DataValueField = "vl_values_id"

            ddlfilterStatus.DataBind()
            dt.Dispose()

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Deletes the drawing named in hdn_drawingID, then its project links and its contact links,
    ''' then closes the window and asks the opener to refresh its Drawing view. If the ID is empty
    ''' or not a Guid, Guid.Parse throws and the catch ends the call, so nothing is deleted and the
    ''' window stays open.
    ''' </summary>
    Private Sub _deleteDrawing()
        Try
            Dim drawingObj As New drawing
            Dim DrawingProj As New drawing_project
            Dim DrawingCont As New drawing_contact
            Dim drawing_id As String

            drawing_id = hdn_drawingID.Value

            drawingObj.Delete_drawing(Guid.Parse(drawing_id))
            DrawingProj.Delete_drawing_project(Guid.Parse(drawing_id), drawing_id)
            DrawingCont.Delete_drawing_contact(Guid.Parse(drawing_id), drawing_id)


            Session("_currwindowLog") = "pnlDrawing"

            ' The try/catch in the script stops a missing opener, or one without refreshPage, from
            ' raising a script error.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "closeme", "window.close();try{window.opener.window.refreshPage('Drawing');}catch(e){}", True)


        Catch ex As Exception

        End Try

    End Sub

    Protected Sub donBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles donBtn.Click

    End Sub

    Protected Sub txtFilterTo_DataBinding(sender As Object, e As EventArgs) Handles txtFilterTo.DataBinding
        ' The grid is refilled whenever txtFilterTo is data bound, for example by a DataBind on a
        ' parent control.
        fp_FillGridDrawing()
    End Sub

    ''' <summary>
    ''' One handler serves both date boxes. A change to either one refills the grid and registers
    ''' the refresh script again.
    ''' </summary>
    Protected Sub txtFilterTo_TextChanged(sender As Object, e As EventArgs) Handles txtFilterTo.TextChanged, txtFilterFrom.TextChanged
        fp_FillGridDrawing()
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "_func", fp_RefreshGridScript(), True)
    End Sub

    Private Function fp_RefreshGridScript() As String
        ' The project ID is encoded as a JavaScript string so quotes in it cannot end the literal.
        ' A missing ID yields RefreshbottomGrid('').
        Return "RefreshbottomGrid('" & HttpUtility.JavaScriptStringEncode(Convert.ToString(ViewState("Project_ID"))) & "')"
    End Function

    Protected Sub LnkDel_Click(sender As Object, e As EventArgs) Handles LnkDel.Click
        _deleteDrawing()
    End Sub

    Protected Sub ddlfilterCreatedBy_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlfilterCreatedBy.SelectedIndexChanged
        ' Changing the creator filter refills the grid and registers the refresh script again.
        fp_FillGridDrawing()
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "_func", fp_RefreshGridScript(), True)
    End Sub

    Protected Sub ddlfilterStatus_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlfilterStatus.SelectedIndexChanged
        ' Changing the status filter refills the grid and registers the refresh script again.
        fp_FillGridDrawing()
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "_func", fp_RefreshGridScript(), True)
    End Sub

    Private Sub ProjectDrawingDetailView_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        ' hdnModule gets a query fragment built from LogPage, and FromList adds a requestFrom
        ' pointing back to DrawingList.aspx. Without either parameter the field keeps its earlier
        ' value.
        If Not Request.QueryString("FromList") Is Nothing Then
            hdnModule.Value = "?page=" & Request.QueryString("LogPage") & "&requestFrom=../ListForms/DrawingList.aspx"
        ElseIf Not Request.QueryString("LogPage") Is Nothing Then
            hdnModule.Value = "?page=" & Request.QueryString("LogPage")
        End If

        AOCulture.gf_ApplyFormat(AOCulture.Format.RegularExpressions, txtFilterFrom, txtFilterTo)
    End Sub
End Class
