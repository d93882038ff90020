Imports System.Data
Imports System.IO
Imports System.Web
Imports System.Web.Configuration
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports AODocumentStorage

Partial Public Class ProjectGeneral
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs on every request: it rejects expired sessions, then on the first load it picks the
    ''' accrual or cash view and fills every grid and control, and on postbacks it acts on the
    ''' command name posted in the event-target field. The Finally block runs even when an error
    ''' inside the Try is swallowed, so the project id, date and currency info and panel visibility
    ''' are still set.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load

        ' This check sits before the Try, so for an expired session Response.End stops the request
        ' before the Finally block or any binding runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' Copies the session mode into a hidden field so client script can branch on it; the
        ' server code below compares the same value with "HOST".
        hdnAOMode.Value = CStr(Session("Mode"))

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        Try
            If Not Page.IsPostBack Then

                If Session("radioAccured") Is Nothing Then
                    Session("radioAccured") = 1
                End If

                ' Arriving with PanelToShow switches the quick view to the cash basis
                ' (radioAccured 0) and passes the panel name to the client. Without it the page
                ' opens on the accrual basis, and the session value is reset to match.
                If Page.Request.QueryString("PanelToShow") IsNot Nothing Then  'picked up from document list screen
                    hdnPanelToShow.Value = Page.Request.QueryString("PanelToShow")
                    Session("radioAccured") = 0
                    radioAccured.Checked = False
                    radioCash.Checked = Not radioAccured.Checked
                Else
                    Session("radioAccured") = 1
                    radioAccured.Checked = True
                    radioCash.Checked = Not radioAccured.Checked
                End If


                'fill dropdowns
                fp_fillDropDown()
                fp_fillDropDownPrefMilestones()


                fb_bindGridContact()

                'fill misc controls
                fp_FillMiscControls()

                'custom fields
                fp_FillCustomFieldGrid()

                fb_bindGridMilestone()
                fp_bindGridTeam()
                fp_bindPublications()
                fp_bindAwards()

                fp_bindGridFunctionCode()
                fp_bindGridProfileCode()

                'project Quick View
                fp_FillQuickViewData()
                fp_BindBasicQVGrid()
                fp_BindAddlQVGrid()

                If Session("Mode") = "HOST" Then
                    fp_FillProjectPhotoGrid(String.Empty)
                End If

                refresh()
                fillAjaxSessions()
                fp_project_docs()
                ' Session("ProjectSec") is read by position. A "0" at position 5 hides the quick
                ' view, at 27 the charts, and at 28 Panel1. Any other value leaves that part
                ' shown.
                If Session("ProjectSec")(5) = "0" Then
                    hdnGeneralQV.Value = "false"
                End If

                If Session("ProjectSec")(27) = "0" Then
                    hdnGeneralCharts.Value = "false"
                End If

                If Session("ProjectSec")(28) = "0" Then
                    Panel1.Visible = False
                End If

                ' Records this page view against the open project id.
                AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Projects, "ProjectGeneral", Session("pid"))
            End If

            ' On postbacks the event-target field carries a command name such as "Link", "Award"
            ' or "ProjectPhoto" rather than a control id. The event-argument field carries extra
            ' data, such as the encoded photo path for "downloadphoto".
            If Page.IsPostBack AndAlso Not IsNothing(Request.Form(postEventSourceID)) Then

                ' "Link" removes only the document records. "Both" also deletes the file on disk
                ' (see fp_DeleteDocumentFromGrid).
                If Request.Form(postEventSourceID).Trim = "Link" Or Request.Form(postEventSourceID).Trim = "Both" Then
                    ' The delete right is checked here as in gridProjectPhoto_ItemDataBound (HOST mode has no check there).
                    If Session("Mode") <> "HOST" AndAlso Session("DocSec") Is Nothing Then Session("DocSec") = LorleNia.Security.gf_getSecurity(LorleNia.Security.SecModules.Documents)
                    If Session("Mode") = "HOST" OrElse Session("DocSec")(0) <> "0" Then
                        fp_DeleteDocumentFromGrid(Request.Form(postEventSourceID).Trim)
                    End If
                Else
                    ' Compares the untrimmed value, unlike the other branches, and only HOST mode
                    ' reloads the photo grid here.
                    If (Request.Form(postEventSourceID) = "DocDeleted" AndAlso Session("Mode") = "HOST") Then
                        fp_FillProjectPhotoGrid(String.Empty)
                    ElseIf Request.Form(postEventSourceID).Trim = "downloadphoto" Then
                        ' The argument is URL-decoded and sent only if it resolves inside the
                        ' project's folder. Any other path is ignored without a message.
                        If fp_IsInProjectFolder(Server.UrlDecode(Request.Form(postEventArgumentID).Trim)) Then
                            Document.gf_DownloadFile(Response, Server.UrlDecode(Request.Form(postEventArgumentID).Trim))
                        End If
                    ElseIf Request.Form(postEventSourceID).Trim = "Award" Then
                        fp_bindAwards()
                    ElseIf Request.Form(postEventSourceID).Trim = "Publication" Then
                        fp_bindPublications()
                    ElseIf Request.Form(postEventSourceID).Trim = "ProjectPhoto" Then
                        ' With no file chosen, the "ProjectPhoto" postback does nothing.
                        If uploadPhoto.HasFile Then
                            Try
                                Dim sUploadFiles As String = Document.get_DocumentPath(CStr(Session("pid")), 0)
                                sUploadFiles += "/Project_Photos\" + Session("pid")
                                ' CreateDirectory also builds any missing parent folders.
                                Dim Exists As Boolean = IO.Directory.Exists(sUploadFiles)
                                If Not Exists Then
                                    Directory.CreateDirectory(sUploadFiles)
                                End If


                                Dim strNewFileName As String = uploadPhoto.FileName
                                ' Takes the text after the last dot, so "site.jpg" gives "jpg". A
                                ' name without a dot gives the whole name, because LastIndexOf
                                ' returns -1.
                                Dim strExtension As String = strNewFileName.Substring(strNewFileName.LastIndexOf(".") + 1)
                                sUploadFiles = sUploadFiles.Replace("/", "\")

                                'check if file already exists, is so rename the file
                                Dim p As Integer = 1
                                Dim strMessage As String = String.Empty
                                ' Counts upward until a free name is found. The retry name drops
                                ' the last five characters of the posted name: "photo.jpeg"
                                ' becomes "photo1.jpeg", then "photo2.jpeg". A posted name shorter
                                ' than five characters makes Left throw, and the empty Catch then
                                ' skips the save.
                                While File.Exists(sUploadFiles + "/" + strNewFileName)
                                    strNewFileName = Left(uploadPhoto.PostedFile.FileName, uploadPhoto.PostedFile.FileName.Length - 5) + p.ToString + "." + strExtension
                                    strMessage = "project photo with the same name already exists for this Project \n The photo has been renamed to:[" + strNewFileName + "]"
                                    p += 1
                                End While

                                'Save project photo as a document and to the file system
                                Document.gf_SaveDocument(Me, strNewFileName, sUploadFiles.Trim + "\" + strNewFileName, sUploadFiles, "File")
                                uploadPhoto.SaveAs(sUploadFiles + "/" + strNewFileName)

                                fp_FillProjectPhotoGrid(String.Empty)
                                'SHOW MESSAGE TO USER IF PHOTO ALREADY EXISTS for this project
                                If Not String.IsNullOrEmpty(strMessage) Then
                                    ' Shows the rename notice through the client-side PhotoExists
                                    ' function after the partial or full postback completes.
                                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "msg", "PhotoExists('" + strMessage + "');", True)
                                End If
                            Catch ex As Exception
                            End Try


                        End If
                    End If

                End If

            End If
            ' Reached on first loads and postbacks alike, but skipped when an earlier step in the
            ' Try throws.
            AOCulture.gf_RemoveFormat(AOCulture.Format.Percentage, txtComplete, txtDateStarted)
        Catch ex As Exception
        Finally
            ' The project id is copied only when present, so a missing pid leaves the hidden field
            ' as it was.
            If Session("pid") IsNot Nothing Then
                hdnproject_id.Value = Session("pid").ToString
            End If
            AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
            _showHidePanels()
        End Try
    End Sub

    ''' <summary>
    ''' hdnDocumentId holds a URL-encoded "documentId^filePath" pair. The document, its project link
    ''' and its contact link are removed by GUID. A value that is not a GUID, or has no "^", throws
    ''' before anything is deleted, and the empty Catch hides it. The photo grid is then rebound:
    ''' HOST mode uses an empty filter, and other modes use the id stored in
    ''' ViewState("ProectPhotoId").
    ''' </summary>
    Private Sub fp_DeleteDocumentFromGrid(ByVal DocType As String)
        Try
            Dim cls_Document As New Document
            Dim cls_document_project As New document_project
            Dim cls_document_contact As New document_contact
            Dim documentId As String = Server.UrlDecode(hdnDocumentId.Value).Split("^")(0)
            Dim docpath As String = Server.UrlDecode(hdnDocumentId.Value).Split("^")(1)
            cls_Document.Delete_document(Guid.Parse(documentId))
            cls_document_project.Delete_document_project(Guid.Parse(documentId), documentId)
            cls_document_contact.Delete_document_contact(Guid.Parse(documentId), documentId)

            If DocType = "Both" Then
                ' The file is deleted only when it exists and lies inside the project folder.
                ' Records are removed even when the file is kept.
                If File.Exists(docpath) AndAlso fp_IsInProjectFolder(docpath) Then
                    File.Delete(docpath)
                End If
            End If

            If Session("Mode") = "HOST" Then
                fp_FillProjectPhotoGrid(String.Empty)
            Else
                fp_FillProjectPhotoGrid(ViewState("ProectPhotoId"))
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>True when the file lies inside the open project's folder (where its photos are uploaded and its photo folder is picked).</summary>
    Private Function fp_IsInProjectFolder(ByVal pFilePath As String) As Boolean
        Try
            Dim strProjectPath As String = Document.get_DocumentPath(Session("pid").ToString, 0)
            ' An empty project path, or any exception such as a missing pid, gives False, so
            ' callers treat failures as "outside the folder".
            Return strProjectPath <> "" AndAlso Project_Documents.fp_IsInsideFolder(strProjectPath, pFilePath)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds two per-phase tables for the open project, using only time on job codes with
    ''' Flag_Cap=1, excluding entries whose completion_image contains "INCOMPLETE", and using only
    ''' non-draft invoices. dtTime comes from the recursive FindParent query, which walks upward
    ''' from each phase. pid keeps the starting phase, so that phase's totals are repeated at every
    ''' level of its chain. dtBasic holds one row per phase in sort order. Parent rows in dtBasic
    ''' are then overwritten with sums of leaf rows taken from dtTime, and only top-level rows are
    ''' bound.
    ''' </summary>
    Private Sub fp_BindBasicQVGrid()


        Dim sSQL As String = "WITH FindParent ([project_phase_id], [parent_id], pid) AS "
        sSQL += "( SELECT a.[project_phase_id], a.[parent_id], a.[project_phase_id] as pid "
        sSQL += "FROM project_phase a LEFT JOIN project_phase b" & vbTab & "ON a.project_phase_id=b.parent_id "
        sSQL += "UNION ALL "
        sSQL += "SELECT c.[project_phase_id], c.[parent_id], pid "
        sSQL += "FROM project_phase AS c INNER JOIN FindParent AS d ON c.[project_phase_id] = d.[parent_id] ) "
        sSQL += "SELECT * "
        ' MAX is used for per-phase values because the invoice join repeats each phase row once
        ' per line item, while SUM(I.Amount) totals those lines. Over-budget hours are 0 when the
        ' budget is 0, otherwise max(hours − budget, 0): budget 40 with 52 hours gives 12.
        ' Remaining fees use the hourly budget when Flag_hourly_fee=1, else the fixed budget,
        ' minus billed: fixed 10000 with 2500 billed gives 7500. A zero budget gives 0.
        sSQL += "FROM FindParent INNER JOIN ( SELECT P.Project_ID, P.Project_phase_id, MAX(Phase_Name) AS phase_name,Round(ISNULL(MAX([aHours]),0),0) AS TotalHours, "
        sSQL += "MAX(CONVERT(VARCHAR(36), P.parent_id)) As parent_id, MAX(ISNULL(P.node_has_children, 0)) As node_has_children, Round(ISNULL(MAX(P.budget_hours),0),0) AS BudgetedHours, "
        sSQL += "Round(CASE WHEN ISNULL(MAX(P.budget_hours),0)=0 THEN 0 ELSE  "
        sSQL += "CASE  WHEN ISnull(MAX([Hours]),0) -ISNULL(MAX(P.budget_hours),0)  <0 THEN 0 ELSE ISnull(MAX([Hours]),0) -ISNULL(MAX(P.budget_hours),0)  END END,0) AS OverBudgetedHours, "
        sSQL += "MAX(CostAmt) AS clc_qv_cost,ISNULL(SUM(I.Amount),0) AS clc_qv_billed, CASE WHEN MAX(P.Flag_hourly_fee)=1 THEN  "
        sSQL += "CASE WHEN ISNULL(MAX(budget_fees_hourly),0)=0 THEN 0 ELSE  ISNULL(MAX(budget_fees_hourly),0)-ISNULL(SUM(I.Amount),0) END ELSE "
        sSQL += "CASE WHEN  ISNULL(MAX(budget_fees_fixed),0)=0 THEN 0 ELSE ISNULL(MAX(budget_fees_fixed),0)-ISNULL(SUM(I.Amount),0) END END  AS clc_qv_remaining FROM Project_Phase P "

        sSQL += "LEFT JOIN  (SELECT phase_id, SUm(cost_rate* hours) as CostAmt,Sum(TE.hours) as hours, SUM(CASE WHEN slip_type_id = 1 THEN hours ELSE 0 END) as aHours FROM (SELECT  hours,job_code_id,phase_id,completion_image,cost_rate,slip_type_id   FROM Time_Expense WHERE Project_ID = '" & Replace(CStr(Session("pid")), "'", "''") & "') TE INNER JOIN "
        sSQL += "Project_Job_Code PJ ON PJ.Project_Job_Code_id= TE.Job_code_id WHERE PJ.Flag_Cap=1  AND UPPER(completion_image) NOT LIKE '%INCOMPLETE%' Group By phase_id ) TE ON TE.Phase_id=P.Project_Phase_ID "

        sSQL += "LEFT JOIN (Invoice_lineitems I INNER JOIN invoice Inv On I.invoice_id=Inv.invoice_id AND Isnull(Inv.flag_draft,0) =0) ON I.Project_Phase_id=P.Project_Phase_ID WHERE  P.project_id = '" & Replace(CStr(Session("pid")), "'", "''") & "' "
        sSQL += "GROUP BY P.Project_ID,P.Project_phase_id) E ON FindParent.pid= E.Project_phase_id  Where FindParent.Parent_id is not null"

        Dim dtTime As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sSQL)

        sSQL = "SELECT P.Project_ID, P.Project_phase_id, MAX(Phase_Name) AS phase_name,Round(ISNULL(MAX([Hours]),0),0) AS TotalHours, "
        sSQL += "MAX(CONVERT(VARCHAR(36), P.parent_id)) As parent_id, MAX(ISNULL(P.node_has_children, 0)) As node_has_children, "
        sSQL += "Round(ISNULL(MAX(P.budget_hours),0),0) AS BudgetedHours, Round(CASE WHEN ISNULL(MAX(P.budget_hours),0)=0 THEN 0 ELSE  CASE  WHEN ISnull(MAX([Hours]),0) -ISNULL(MAX(P.budget_hours),0)  <0 THEN 0 ELSE ISnull(MAX([Hours]),0) -ISNULL(MAX(P.budget_hours),0)  END END,0) AS OverBudgetedHours, "
        sSQL += "MAX(CostAmt) AS clc_qv_cost,ISNULL(SUM(I.Amount),0) AS clc_qv_billed, "
        sSQL += "CASE WHEN MAX(P.Flag_hourly_fee)=1 THEN  CASE WHEN ISNULL(MAX(budget_fees_hourly),0)=0 THEN 0 ELSE  ISNULL(MAX(budget_fees_hourly),0)-ISNULL(SUM(I.Amount),0) END ELSE CASE WHEN  ISNULL(MAX(budget_fees_fixed),0)=0 THEN 0 ELSE ISNULL(MAX(budget_fees_fixed),0)-ISNULL(SUM(I.Amount),0) END END  AS clc_qv_remaining "

        ' Hours here count only slip_type_id 1, while cost_rate × hours covers every slip type on
        ' the capped job codes.
        sSQL += "FROM Project_Phase P LEFT JOIN  (SELECT phase_id, SUM(cost_rate* hours) as CostAmt,Sum(CASE WHEN slip_type_id = 1 THEN [hours] ELSE 0 END) as hours FROM (SELECT phase_id,hours,cost_rate,Job_code_id,completion_image,slip_type_id  FROM Time_Expense  WHERE project_id ='" & Replace(CStr(Session("pid")), "'", "''") & "') TE "
        sSQL += "INNER JOIN Project_Job_Code PJ ON PJ.Project_Job_Code_id= TE.Job_code_id WHERE PJ.Flag_Cap=1  AND completion_image NOT LIKE '%INCOMPLETE%' Group By phase_id ) TE "
        sSQL += "ON TE.Phase_id=P.Project_Phase_ID LEFT JOIN (Invoice_lineitems I INNER JOIN invoice Inv On I.invoice_id=Inv.invoice_id AND Isnull(Inv.flag_draft,0) =0) ON I.Project_Phase_id=P.Project_Phase_ID "
        sSQL += "WHERE P.project_id = '" & Replace(CStr(Session("pid")), "'", "''") & "' GROUP BY P.Project_ID,P.Project_phase_id"
        sSQL += " ORDER BY MAX(P.sort_order)"

        dtBasic = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sSQL)

        ' Totals are taken from leaf rows only (node_has_children=0). Parent rows are excluded, so
        ' nothing is counted twice, and the loop below changing parent rows does not affect these
        ' labels.
        lf_fillBasicServices(dtBasic, True)

        Dim row() As DataRow = dtBasic.Select("node_has_children=1")

        For i As Integer = 0 To row.Length - 1
            ' Compute returns DBNull when no row matches. Appending "" turns that into an empty
            ' string, and Val("") gives 0, so a parent with no matching leaves shows zeros.
            row(i).Item("clc_qv_cost") = Val(dtTime.Compute("SUM(clc_qv_cost)", "parent_id='" + row(i).Item("project_phase_id").ToString + "' AND node_has_children=0") & "")
            row(i).Item("clc_qv_billed") = Val(dtTime.Compute("SUM(clc_qv_billed)", "parent_id='" + row(i).Item("project_phase_id").ToString + "' AND node_has_children=0") & "")
            row(i).Item("clc_qv_remaining") = Val(dtTime.Compute("SUM(clc_qv_remaining)", "parent_id='" + row(i).Item("project_phase_id").ToString + "' AND node_has_children=0") & "")
            row(i).Item("TotalHours") = Val(dtTime.Compute("SUM(TotalHours)", "parent_id='" + row(i).Item("project_phase_id").ToString + "'  AND node_has_children=0") & "")
            row(i).Item("BudgetedHours") = Val(dtTime.Compute("SUM(BudgetedHours)", "parent_id='" + row(i).Item("project_phase_id").ToString + "'  AND node_has_children=0") & "")
            ' Over-budget hours for a parent are rebuilt from the summed totals and written only
            ' when positive: 120 hours against a budget of 100 gives 20. Otherwise the value from
            ' the query stays.
            If row(i).Item("TotalHours") - row(i).Item("BudgetedHours") > 0 Then
                row(i).Item("OverBudgetedHours") = row(i).Item("TotalHours") - row(i).Item("BudgetedHours")
            End If
        Next

        ' dtBasic stays in a field, so ff_GridSource can filter it. Only rows without a parent are
        ' bound here.
        gridBasicServices.DataSource = ff_GridSource(True, "parent_id IS NULL")
        gridBasicServices.DataBind()
    End Sub

    ''' <summary>
    ''' Sums cost, billed and remaining over leaf rows. True fills the basic-services labels, and
    ''' False writes the same three sums into the other set of labels.
    ''' </summary>
    Sub lf_fillBasicServices(ByVal _tbl As DataTable, ByVal serviceType As Boolean)

        If serviceType Then
            lblBCostToDate.Text = lf_convertoDecimal(_tbl.Compute("SUM(clc_qv_cost)", "node_has_children=0"))
            lblBBilledToDate.Text = lf_convertoDecimal(_tbl.Compute("SUM(clc_qv_billed)", "node_has_children=0"))
            lblBTotalBilled.Text = lf_convertoDecimal(_tbl.Compute("SUM(clc_qv_remaining)", "node_has_children=0"))
        Else
            lblATotTotalHours.Text = lf_convertoDecimal(_tbl.Compute("SUM(clc_qv_cost)", "node_has_children=0"))
            lblATotBudHours.Text = lf_convertoDecimal(_tbl.Compute("SUM(clc_qv_billed)", "node_has_children=0"))
            lblATotOverBudHours.Text = lf_convertoDecimal(_tbl.Compute("SUM(clc_qv_remaining)", "node_has_children=0"))
        End If

    End Sub

    ''' <summary>
    ''' Compute over zero matching rows returns DBNull, whose ToString is empty, so it maps to 0.
    ''' For example, a table with no leaf rows shows 0.
    ''' </summary>
    Private Function lf_convertoDecimal(fld As Object) As Decimal
        If String.IsNullOrEmpty(fld.ToString) Then
            Return 0.0
        Else
            Return Convert.ToDecimal(fld)
        End If
    End Function

    ''' <summary>
    ''' Mirrors fp_BindBasicQVGrid over job codes with Flag_Cap=0 instead of phases. Invoice amounts
    ''' are pre-summed per job code in a subquery, so MAX(I.Amount) picks that single total even
    ''' though time rows repeat it. Here over-budget hours are 0 when no hours are logged, not when
    ''' the budget is 0, and remaining is budget_fees minus billed.
    ''' </summary>
    Private Sub fp_BindAddlQVGrid()
        Dim sSQL As String = "WITH FindParent ([project_Job_Code_id], [parent_id], pid) AS "
        sSQL += " ( SELECT a.[project_Job_Code_id], a.[parent_id], a.[project_Job_Code_id] as pid"
        sSQL += " FROM project_job_code a LEFT JOIN project_job_code b" & vbTab & "ON a.[project_Job_Code_id]=b.parent_id"
        sSQL += " UNION ALL"
        sSQL += "  SELECT c.[project_Job_Code_id], c.[parent_id], pid"
        sSQL += " FROM project_job_code AS c INNER JOIN FindParent AS d ON c.[project_Job_Code_id] = d.[parent_id] )"
        sSQL += " SELECT *"
        sSQL += " FROM FindParent   INNER JOIN (SELECT P.Project_ID,P.Project_Job_Code_ID,MAX(Job_code_Name) AS Job_Code,ROUND(ISNULL(SUM([Hours]),0),0) AS TotalHours,"
        sSQL += "  MAX(CONVERT(VARCHAR(36), P.parent_id)) As parent_id,MAX(ISNULL(P.node_has_children, 0)) As node_has_children, ROUND(ISNULL(MAX(P.budget_hours),0),0) AS BudgetedHours, "
        sSQL += " ROUND(CASE WHEN ISnull(SUM([Hours]),0)=0 THEN 0 ELSE "
        sSQL += " CASE WHEN ISnull(SUM([Hours]),0) -ISNULL(MAX(P.budget_hours),0) <0 THEN 0 ELSE ISnull(SUM([Hours]),0) -ISNULL(MAX(P.budget_hours),0)  END END,0) AS OverBudgetedHours, "
        sSQL += " SUM([Hours]*Cost_Rate) AS clc_qv_cost,ISNULL(MAX(I.Amount),0) AS clc_qv_billed, "
        sSQL += " CASE WHEN ISNULL(MAX(budget_fees),0)=0 THEN 0 Else ISNULL(MAX(budget_fees),0)-ISNULL(MAX(I.Amount),0) END AS clc_qv_remaining "
        sSQL += "  FROM Project_Job_Code P LEFT JOIN  Time_Expense TE ON TE.Job_Code_ID = P.Project_Job_Code_ID LEFT JOIN (Select Project_JobCode_ID,SUM(Amount) as Amount "
        sSQL += " FROM Invoice_lineitems  Group By Project_jobcode_id) I  ON I.Project_JobCode_ID=P.Project_Job_Code_ID  WHERE P.Flag_Cap = 0 AND "
        sSQL += "  P.project_id = '" & Replace(CStr(Session("pid")), "'", "''") & "' GROUP BY P.Project_ID, P.Project_Job_Code_ID) Q"
        sSQL += "  ON Q.project_job_code_id=FindParent.pid  WHERE FindParent.parent_id is not null"

        Dim dtAddlTime As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sSQL)

        sSQL = "SELECT P.Project_ID,P.Project_Job_Code_ID,MAX(Job_code_Name) AS Job_Code,ROUND(ISNULL(SUM([Hours]),0),0) AS TotalHours, MAX(CONVERT(VARCHAR(36), P.parent_id)) As parent_id,"
        sSQL += "MAX(ISNULL(P.node_has_children, 0)) As node_has_children, ROUND(ISNULL(MAX(P.budget_hours),0),0) AS BudgetedHours, ROUND(CASE WHEN ISnull(SUM([Hours]),0)=0 THEN 0 ELSE CASE WHEN ISnull(SUM([Hours]),0) -ISNULL(MAX(P.budget_hours),0) <0 THEN 0 ELSE ISnull(SUM([Hours]),0) -ISNULL(MAX(P.budget_hours),0)  END END,0) AS OverBudgetedHours, "
        sSQL += "SUM([Hours]*Cost_Rate) AS clc_qv_cost,ISNULL(MAX(I.Amount),0) AS clc_qv_billed, CASE WHEN ISNULL(MAX(budget_fees),0)=0 THEN 0 Else ISNULL(MAX(budget_fees),0)-ISNULL(MAX(I.Amount),0) END AS clc_qv_remaining  "
        sSQL += "FROM Project_Job_Code P LEFT JOIN  Time_Expense TE ON TE.Job_Code_ID = P.Project_Job_Code_ID LEFT JOIN "
        sSQL += "(Select Project_JobCode_ID,SUM(Amount) as Amount FROM Invoice_lineitems  Group By Project_jobcode_id) I "
        sSQL += " ON I.Project_JobCode_ID=P.Project_Job_Code_ID "
        ' Keeps slip type 1 time, plus job codes with no time at all (the left join leaves
        ' time_expense_id null), so unused job codes still appear.
        sSQL += " WHERE P.Flag_Cap = 0 AND P.project_id = '" & Replace(CStr(Session("pid")), "'", "''") & "'  AND (TE.Slip_type_ID=1  or TE.time_Expense_id is null) "
        sSQL += "GROUP BY P.Project_ID, P.Project_Job_Code_ID "

        dtAddl = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sSQL)

        ' Fills the label totals from leaf rows before the loop replaces parent values, so the
        ' parent subtotals are not added in.
        lf_fillBasicServices(dtAddl, False)

        ' Unlike the basic grid, the parent's over-budget hours are the sum of the children's
        ' values rather than recomputed from the totals: children 5 and 0 give 5, even if the
        ' summed hours stay under the summed budget.
        Dim row() As DataRow = dtAddl.Select("node_has_children=1")


        For i As Integer = 0 To row.Length - 1
            'sum the child rows and calculate parent sub total
            row(i).Item("clc_qv_cost") = Val(dtAddlTime.Compute("SUM(clc_qv_cost)", "parent_id='" + row(i).Item("project_Job_Code_id").ToString + "' AND node_has_children=0") & "")
            row(i).Item("clc_qv_billed") = Val(dtAddlTime.Compute("SUM(clc_qv_billed)", "parent_id='" + row(i).Item("project_Job_Code_id").ToString + "' AND node_has_children=0") & "")
            row(i).Item("clc_qv_remaining") = Val(dtAddlTime.Compute("SUM(clc_qv_remaining)", "parent_id='" + row(i).Item("project_Job_Code_id").ToString + "' AND node_has_children=0") & "")
            row(i).Item("TotalHours") = Val(dtAddlTime.Compute("SUM(TotalHours)", "parent_id='" + row(i).Item("project_Job_Code_id").ToString + "' AND node_has_children=0") & "")
            row(i).Item("BudgetedHours") = Val(dtAddlTime.Compute("SUM(BudgetedHours)", "parent_id='" + row(i).Item("project_Job_Code_id").ToString + "' AND node_has_children=0") & "")
            row(i).Item("OverBudgetedHours") = Val(dtAddlTime.Compute("SUM(OverBudgetedHours)", "parent_id='" + row(i).Item("project_Job_Code_id").ToString + "' AND node_has_children=0") & "")
        Next

        gridAdditionalServices.DataSource = ff_GridSource(False, "parent_id IS NULL")
        gridAdditionalServices.DataBind()
    End Sub

    ''' <summary>
    ''' Clone copies only the schema, and ImportRow copies each matching row with its values. The
    ''' caller gets a separate table, so binding a filtered subset leaves dtBasic and dtAddl whole.
    ''' A filter matching nothing returns an empty table that still has every column.
    ''' </summary>
    Private Function ff_GridSource(pIsBasic As Boolean, pFilter As String) As DataTable
        Dim dt As New DataTable
        Dim rows() As DataRow

        If pIsBasic Then
            dt = dtBasic.Clone
            rows = dtBasic.Select(pFilter)
        Else
            dt = dtAddl.Clone
            rows = dtAddl.Select(pFilter)
        End If

        For Each i As DataRow In rows
            dt.ImportRow(i)
        Next

        Return dt
    End Function

End Class
