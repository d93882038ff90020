' Lets a user configure how billing accounts are named and exported for the current client
' organization, stored in one accounting row looked up by the session's gs_ol_client value. On
' first load the page copies that row into the sync radio buttons, the export and memo dropdowns,
' and the name format and sample boxes. fp_FillArray caches four lookup values in session and
' writes them into a client-side st array on every request. Save inserts a row when no
' accounting_id comes back for the client and otherwise updates it, while delete sends blank name
' format and sample values to an existing row. Each request first compares the session marker and
' ends the response when it does not match.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Text

Public Class BillingIntegration
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Check Session Timeout
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' Regsiter Hidden Fields
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        ' Runs on every request, including postbacks, so the st script block is registered each
        ' time the page renders.
        fp_FillArray()
        ' Controls are filled only on first load so that values a user posts back are not
        ' overwritten from the database before the click handlers read them.
        If (IsPostBack = False) Then
            txtSample.Attributes.Add("readonly", "readonly")
            fp_fillControls()
        End If

        pnlAE.Style.Add("display", "none")

        If IsPostBack = False Then AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Preferances, "Integration:BillingIntegration", "")

    End Sub

    ''' <summary>
    ''' Passes blank name format and sample values to Update_accounting for the client's existing
    ''' row, and inserts nothing when no row is found. The text boxes are cleared to match.
    ''' </summary>
    Private Sub cmdDelete_Click(sender As Object, e As ImageClickEventArgs) Handles cmdDelete.Click
        Dim lo_accounting As New accounting
        lo_accounting.account_name_format = ""
        lo_accounting.account_name_format_sample = ""

        Dim ls_sql As String

        ls_sql = "SELECT accounting_id FROM accounting WHERE ol_client_id = '" & Session("gs_ol_client") & "';"

        Dim ls_exists_accounting As String = mdlData.gf_ExecuteQueryScalar(ls_sql, HttpContext.Current.Session("cnGlobal"))
        ' An empty result means the client has no accounting row, so no update is attempted.
        If ls_exists_accounting <> "" Then lo_accounting.Update_accounting(Guid.Parse(ls_exists_accounting))

        txtAccountNameFormat.Text = ""
        txtSample.Text = ""

    End Sub


    Protected Sub cmdSave_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        Dim lo_accounting As New accounting
        lo_accounting.account_name_format = txtAccountNameFormat.Text
        lo_accounting.account_name_format_sample = txtSample.Text

        lo_accounting.use_qbooks_sync = 0
        ' CInt(True) is -1 in VB, so multiplying by -1 stores 1 when radQB is checked and 0
        ' otherwise.
        lo_accounting.use_qbooks_sync = CInt(radQB.Checked = True) * -1
        lo_accounting.export_type = ddExportType.SelectedValue
        lo_accounting.account_memo_format = ddAccountMemoFormat.SelectedValue

        Dim ls_sql As String

        ls_sql = "SELECT accounting_id FROM accounting WHERE ol_client_id = " & Session("gs_ol_client") & ";"

        Dim ls_exists_accounting As String = mdlData.gf_ExecuteQueryScalar(ls_sql, HttpContext.Current.Session("cnGlobal"))
        ' An empty scalar result means no row exists yet, so a new row is created with a fresh
        ' GUID key. Otherwise the returned id is parsed and that row is updated.
        If ls_exists_accounting = "" Then
            lo_accounting.ol_client_id = Session("gs_ol_client")
            lo_accounting.accounting_id = Guid.NewGuid
            lo_accounting.Insert_accounting()
        Else
            lo_accounting.Update_accounting(Guid.Parse(ls_exists_accounting))
        End If

        ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
    End Sub

    Private Sub lnkSave_Click(sender As Object, e As EventArgs) Handles lnkSave.Click
        ' The save handler never reads its arguments, so passing Nothing here works the same as
        ' clicking the image button.
        cmdSave_Click(Nothing, Nothing)
    End Sub

    Private Sub fp_fillControls()

        Dim ls_sql As String = "SELECT * FROM accounting WHERE ol_client_id = " & Session("gs_ol_client") & ";"

        Dim ldt_table As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), ls_sql)

        If ldt_table IsNot Nothing AndAlso ldt_table.Rows.Count > 0 Then
            ' Any stored value other than "0" selects radQB, and "0" selects radAE.
            If ldt_table.Rows(0)("use_qbooks_sync").ToString <> "0" Then
                radQB.Checked = True
                radAE.Checked = False
            Else
                radQB.Checked = False
                radAE.Checked = True
            End If

            ddExportType.SelectedValue = ldt_table.Rows(0)("export_type")
            ddAccountMemoFormat.SelectedValue = ldt_table.Rows(0)("account_memo_format")
            ' Angle brackets in the stored format are shown to the user as curly braces, so a
            ' stored "<x>" appears as "{x}".
            Me.txtAccountNameFormat.Text = ldt_table.Rows(0)("account_name_format").ToString.Replace("<", "{").Replace(">", "}")
            txtSample.Text = ldt_table.Rows(0)("account_name_format_sample").ToString.Replace("<", "{").Replace(">", "}")
        End If
    End Sub
    ''' <summary>
    ''' On first load this builds a one-column table of four rows (company name, the current user's
    ''' first name, the first non-empty project number, and a project name) and caches it in
    ''' Session("ldt_User"). Later postbacks reuse the cache instead of querying again.
    ''' </summary>
    Private Sub fp_FillArray()

        If IsPostBack = False Then
            Dim dt As New DataTable
            dt.Columns.Add("Col1", System.Type.GetType("System.String"))

            Dim ls_Sql As String
            ls_Sql = "SELECT company_name FROM ol_client "
            ls_Sql += " WHERE ol_client_id = '" & Session("gs_ol_client") & "';"
            dt.Rows.Add(mdlData.gf_ExecuteQueryScalar(ls_Sql, HttpContext.Current.Session("cnGlobal")))

            ls_Sql = "SELECT first_name FROM contact INNER JOIN [user_table]"
            ls_Sql += " ON [user_table].contact_id = contact.contact_id "
            ls_Sql += " WHERE [user_table].[user_id] = '" & Session("gs_user_id") & "' AND contact.ol_client_id = '" & Session("gs_ol_client") & "';"

            dt.Rows.Add(mdlData.gf_ExecuteQueryScalar(ls_Sql, HttpContext.Current.Session("cnGlobal")))

            ls_Sql = "SELECT Top 1 project_number FROM project "
            ls_Sql += " WHERE project_number <> '' AND ol_client_id = " & Session("gs_ol_client") & ";"
            dt.Rows.Add(mdlData.gf_ExecuteQueryScalar(ls_Sql, HttpContext.Current.Session("cnGlobal")))

            ls_Sql = "SELECT Top 1 project_name FROM project "
            ls_Sql += " WHERE ol_client_id = '" & Session("gs_ol_client") & "';"
            dt.Rows.Add(mdlData.gf_ExecuteQueryScalar(ls_Sql, HttpContext.Current.Session("cnGlobal")))

            Session("ldt_User") = dt
        End If

        Dim dtArray As DataTable = CType(Session("ldt_User"), DataTable)
        Dim str As New StringBuilder()

        str.Append("<script type='text/javascript'> " & vbCr & vbLf)
        str.Append("var st=new Array();" & vbCr & vbLf)

        If Not dtArray Is Nothing _
            AndAlso dtArray.Rows.Count > 0 Then
            ' Table row 0 becomes st[1], row 1 becomes st[2], and so on. Each value is
            ' JavaScript-string-encoded so quotes inside it cannot end the single-quoted literal.
            str.AppendFormat("st[1] = '{0}';" & vbCr & vbLf, HttpUtility.JavaScriptStringEncode(dtArray.Rows(0)(0).ToString))
            str.AppendFormat("st[2] = '{0}';" & vbCr & vbLf, HttpUtility.JavaScriptStringEncode(dtArray.Rows(1)(0).ToString))
            str.AppendFormat("st[3] = '{0}';" & vbCr & vbLf, HttpUtility.JavaScriptStringEncode(dtArray.Rows(2)(0).ToString))
            str.AppendFormat("st[4] = '{0}';" & vbCr & vbLf, HttpUtility.JavaScriptStringEncode(dtArray.Rows(3)(0).ToString))
        Else
            ' Without a cached table, all four entries are emitted as empty strings, so st[1] to
            ' st[4] are still defined in the script.
            str.AppendFormat("st[1] = '{0}';" & vbCr & vbLf, "")
            str.AppendFormat("st[2] = '{0}';" & vbCr & vbLf, "")
            str.AppendFormat("st[3] = '{0}';" & vbCr & vbLf, "")
            str.AppendFormat("st[4] = '{0}';" & vbCr & vbLf, "")
        End If
        str.Append("</script>" & vbCr & vbLf)
        ClientScript.RegisterClientScriptBlock(Me.GetType(), _
                                                "sbArray", str.ToString)

    End Sub


End Class
