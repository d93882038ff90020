Imports System.Data.SqlClient
Imports javascriptUtil

Partial Public Class BillingDefaults
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A session whose stored ID differs from the current SessionID is treated as expired: the
        ' timeout message is written and Response.End stops the request, so no later step of the
        ' page runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        ' The hidden fields are registered on every request, postbacks included, so each rendered
        ' page carries the product flavor and mode for client script.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        'Check if the form is being loaded first time.
        If Not IsPostBack Then
            ' Dropdowns are filled before the controls so that fp_fillControls can set
            ' SelectedValue on lists that already hold their items; on postbacks neither runs,
            ' leaving the posted values in place.
            fp_fillDropdowns()
            fp_fillControls()

        End If
        'Check if the form is being loaded first time.
        If Not IsPostBack Then
            ' The page view is recorded only on first load, not on each postback.
            AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Preferances, "Defaults:BillingDefaults", "")
        End If

    End Sub
    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        ' The form values are gathered into one invoice_defaults object, then a lookup on the
        ' session's client decides whether that object is inserted as a new row or used to update
        ' the existing one.
        Dim m_clsInvoiceDefaults As New invoice_defaults
        m_clsInvoiceDefaults.invoice_number = txtInvNo.Text
        m_clsInvoiceDefaults.payment_terms_days = Guid.Parse(ddPaymentTerms.SelectedItem.Value)
        ' CInt of a Boolean gives -1 for True and 0 for False, so Math.Abs turns a checked box
        ' into 1 and an unchecked one into 0.
        m_clsInvoiceDefaults.slips_require_approval = Math.Abs(CInt(chkSlipRequire.Checked))
        m_clsInvoiceDefaults.flag_show_header_footer = Math.Abs(CInt(chkShowBillingHeaderFooter.Checked))
        ' Balance due is stored as 0 when project balance is chosen and 1 otherwise, the same
        ' mapping fp_fillControls reads back.
        If optShowProjectBalance.Checked Then m_clsInvoiceDefaults.invoice_balance_due = 0 Else m_clsInvoiceDefaults.invoice_balance_due = 1
        ' Blank or non-numeric input leaves the property unset and resets the text box to 0
        ' instead.
        If txtTimerRound.Text <> "" And IsNumeric(txtTimerRound.Text) Then _
            m_clsInvoiceDefaults.timer_round_to_minutes = CInt(txtTimerRound.Text) Else txtTimerRound.Text = 0
        If txtExpenseMarkup.Text <> "" And IsNumeric(txtExpenseMarkup.Text) Then _
            m_clsInvoiceDefaults.expense_markup = CDbl(txtExpenseMarkup.Text) Else txtExpenseMarkup.Text = 0
        m_clsInvoiceDefaults.expense_markup_use_percent = ddExpenseMarkup.SelectedItem.Value
        If txtBillingEfficiency.Text <> "" And IsNumeric(txtBillingEfficiency.Text) Then _
            m_clsInvoiceDefaults.billing_eff_target_prcnt = CDbl(txtBillingEfficiency.Text) Else txtBillingEfficiency.Text = 0
        m_clsInvoiceDefaults.billing_period_timespan = ddBillingPeriod.SelectedItem.Value
        If Not ddInvoiceTemplate.SelectedItem Is Nothing AndAlso String.Concat(ddInvoiceTemplate.SelectedItem.Value, "") <> "" Then m_clsInvoiceDefaults.invoice_report = Guid.Parse(ddInvoiceTemplate.SelectedItem.Value)
        ' Output preference is 0 for PDF, 1 for RTF and 2 when neither is checked; fp_fillControls
        ' maps any value other than 0 or 1 back to the viewer option.
        If optPDF.Checked = True Then m_clsInvoiceDefaults.pref_invoice_output = 0 Else If optRTF.Checked = True Then m_clsInvoiceDefaults.pref_invoice_output = 1 Else m_clsInvoiceDefaults.pref_invoice_output = 2
        m_clsInvoiceDefaults.invoices_path_mac = txtInvoicePathMAC.Text
        m_clsInvoiceDefaults.invoices_path_pc = txtInvoicePathPC.Text
        Dim sSql As String
        sSql = "SELECT invoice_defaults_id FROM invoice_defaults " & "WHERE ol_client_id = '" & Session("gs_ol_client") & "';"
        Dim rid As String
        rid = mdlData.gf_ExecuteQueryScalar(sSql, CType(Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        ' An empty scalar result means the client has no defaults row yet, so one is created with
        ' the session client and a fresh GUID; otherwise the returned id is parsed and that row is
        ' updated.
        If rid = "" Then
            m_clsInvoiceDefaults.ol_client_id = Session("gs_ol_client")
            m_clsInvoiceDefaults.invoice_defaults_id = Guid.NewGuid
            m_clsInvoiceDefaults.Insert()
        Else
            m_clsInvoiceDefaults.Update(Guid.Parse(rid))
        End If

        ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
    End Sub

    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        ' The link reuses the image-button handler, passing Nothing for sender and arguments,
        ' which cmdSave_Click never reads.
        cmdSave_Click(Nothing, Nothing)
    End Sub

    Sub fp_fillControls()
        Dim sSql As String
        Dim dt_invoice_defaults As DataTable
        ' The client's defaults row, if any, is copied column by column into the controls; when
        ' there is no row every control keeps its initial state. Appending "" turns DBNull into an
        ' empty string.
        sSql = "SELECT * FROM invoice_defaults WHERE ol_client_id = '" & Session("gs_ol_client") & "';"
        dt_invoice_defaults = gf_GetDataTable2(CType(Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), sSql)
        If Not dt_invoice_defaults Is Nothing AndAlso dt_invoice_defaults.Rows.Count > 0 Then
            txtInvNo.Text = dt_invoice_defaults.Rows(0).Item("invoice_number") & ""
            ddPaymentTerms.SelectedValue = dt_invoice_defaults.Rows(0).Item("payment_terms_days").ToString
            ' slips_require_approval falls back to False on DBNull, while flag_show_header_footer
            ' on the next line is assigned without that check.
            chkSlipRequire.Checked = IIf(IsDBNull(dt_invoice_defaults.Rows(0).Item("slips_require_approval")), False, dt_invoice_defaults.Rows(0).Item("slips_require_approval"))
            chkShowBillingHeaderFooter.Checked = dt_invoice_defaults.Rows(0).Item("flag_show_header_footer")
            If dt_invoice_defaults.Rows(0).Item("invoice_balance_due") = 0 Then
                optShowProjectBalance.Checked = True
                optShowInvoiceTotal.Checked = False
            Else
                optShowProjectBalance.Checked = False
                optShowInvoiceTotal.Checked = True
            End If
            txtTimerRound.Text = dt_invoice_defaults.Rows(0).Item("timer_round_to_minutes") & ""
            txtExpenseMarkup.Text = dt_invoice_defaults.Rows(0).Item("expense_markup") & ""
            ddExpenseMarkup.SelectedValue = dt_invoice_defaults.Rows(0).Item("expense_markup_use_percent") & ""
            txtBillingEfficiency.Text = dt_invoice_defaults.Rows(0).Item("billing_eff_target_prcnt") & ""
            ddBillingPeriod.SelectedValue = dt_invoice_defaults.Rows(0).Item("billing_period_timespan") & ""
            ' The template is selected only when the stored value is non-empty, so a null column
            ' leaves the list's own default selection.
            If dt_invoice_defaults.Rows(0).Item("invoice_report").ToString <> "" Then
                ddInvoiceTemplate.SelectedValue = dt_invoice_defaults.Rows(0).Item("invoice_report").ToString
            End If
            If dt_invoice_defaults.Rows(0).Item("pref_invoice_output") & "" = "0" Then
                optPDF.Checked = True
                optRTF.Checked = False
                optViewer.Checked = False
            ElseIf dt_invoice_defaults.Rows(0).Item("pref_invoice_output") & "" = "1" Then
                optPDF.Checked = False
                optRTF.Checked = True
                optViewer.Checked = False
            Else
                optPDF.Checked = False
                optRTF.Checked = False
                optViewer.Checked = True
            End If
            txtInvoicePathPC.Text = dt_invoice_defaults.Rows(0).Item("invoices_path_pc") & ""
            txtInvoicePathMAC.Text = dt_invoice_defaults.Rows(0).Item("invoices_path_mac") & ""
        End If
    End Sub

    Sub fp_fillDropdowns()
        Dim strSQL As String
        Dim dtPayments As DataTable
        ' Payment terms come from value list 6, limited to numeric descriptions and sorted by
        ' numeric value, so 10, 30, 100 appear in that order rather than the text order 10, 100,
        ' 30.
        strSQL = "SELECT vl_values_id, description FROM value_lists_values WHERE " & _
                 " ISNUMERIC(description)=1 and vl_id = 6 order by cast( description as float )"
        dtPayments = gf_GetDataTable2(CType(Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)
        ddPaymentTerms.DataSource = dtPayments
        ddPaymentTerms.DataValueField = "vl_values_id"
        ddPaymentTerms.DataTextField = "description"
        ddPaymentTerms.DataBind()

        gp_FillTemplateDD(ddInvoiceTemplate)
    End Sub


    Private Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
        Dim strPathPC As String = String.Empty
        ' In HOST mode the link is left without a click handler; otherwise the admin page path in
        ' the session has its startup page name swapped for the other-settings page with its query
        ' string.
        If Web.HttpContext.Current.Session("Mode") = "HOST" Then
            Exit Sub
        Else
            strPathPC = Web.HttpContext.Current.Session("strAdminPage").ToString.Replace("frmStartupOptions.aspx", "frmOtherSettings.aspx?Mode=SavePrefInvoicePaths&DataProviderType=SQL")
        End If
        ' The Admin page needs the settings folder, as DocumentsPaths passes it.
        Dim strSettingPath As String = (Web.HttpContext.Current.Server.MapPath(Web.HttpContext.Current.Request.ApplicationPath) & "/Setting/").Replace("\", "/")
        ' The settings folder is the mapped application root plus /Setting/ with backslashes made
        ' forward, e.g. C:\site becomes C:/site/Setting/; it is appended to the admin URL and
        ' opened in a sized pop-up window on click.
        ImgPC.Attributes.Add("onclick", "javascript:OpenCustomizedPage('" & strPathPC & "&sfromPage=Preferences&SettingPath=" & strSettingPath & "','frmOtherSettings','status=1,top=20,left=70,toolbar=0,width=850,height=650,scrollbars=1,resizable=1');")
    End Sub
End Class
