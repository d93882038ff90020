' Shows and saves the current client's print preferences: standard paper, label and envelope, plus
' an inline report print flag kept as a user setting. On first load the label and envelope lists
' are filled from document templates, the client's preferences_printer row picks the selected
' entries, and the flag is read from settings. Saving finds that row by client ID and inserts or
' updates it, then writes the flag. The link button runs the same save and then shows a
' confirmation. Session supplies the shared connection ('cnGlobal') and the client ID
' ('gs_ol_client') used by every query.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient
Imports System.Web.UI.DataVisualization.Charting

Public Class SystemPrintSetUp
    Inherits System.Web.UI.Page
#Region " Web Form Designer Generated Code "


#End Region

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim lsSection As String
        Dim lsSetting As String

        ' When the stored session ID no longer matches the live one, the expiry message is written
        ' and the response ends, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        'Set Header
        hdnAOMode.Value = CStr(Session("Mode"))
        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        ' Both lists must be bound before fp_SelectInDropdowns, which can only select values
        ' already present. Postbacks skip this so the user's choices survive.
        If Not (IsPostBack) Then
            fp_FillStandardLabelDropdown()
            fp_FillStandardEnvelopDropdown()
            'load data
            fp_SelectInDropdowns()
            lsSection = "Preferences"
            lsSetting = "PrintInlineReport"
            ' The stored value is the CInt of the checkbox, so -1 reads back as True and 0 (also
            ' the default) as False.
            chkReportPrint.Checked = CBool(gf_GetSettings(lsSection, lsSetting, 0, "String"))
        End If
        If Not (IsPostBack) Then
            AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Preferances, "Print:SystemPrintSetUp", "")
        End If
    End Sub
    Private Sub fp_SelectInDropdowns()
        Dim cnAO As SqlClient.SqlConnection
        cnAO = HttpContext.Current.Session.Item("cnGlobal")
        ' OL data
        Dim dt As DataTable = gf_GetDataTable2(cnAO, "SELECT * FROM preferences_printer WHERE ol_client_id = '" & Replace(CStr(Session.Item("gs_ol_client")), "'", "''") & "';")
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            ' A stored value that is no longer in its list is skipped, and that dropdown keeps
            ' its first item.
            If ddStandardPaper.Items.FindByValue(dt.Rows(0).Item("standard_paper").ToString) IsNot Nothing Then
                ddStandardPaper.SelectedValue = dt.Rows(0).Item("standard_paper").ToString
            End If
            If ddStandardLabel.Items.FindByValue(dt.Rows(0).Item("standard_label").ToString) IsNot Nothing Then
                ddStandardLabel.SelectedValue = dt.Rows(0).Item("standard_label").ToString
            End If
            If ddStandardEnvelope.Items.FindByValue(dt.Rows(0).Item("standard_envelope").ToString) IsNot Nothing Then
                ddStandardEnvelope.SelectedValue = dt.Rows(0).Item("standard_envelope").ToString
            End If
        End If
    End Sub
    Private Sub fp_FillStandardLabelDropdown()
        Dim lsSelect As String
        Dim lgParentID As Guid = Guid.Empty
        lsSelect = "SELECT pref_document_template.pref_document_template_id, pref_document_template.file_title"
        lsSelect = lsSelect & " FROM pref_document_template, pref_document_template as parent_doc "
        lsSelect = lsSelect & " WHERE (pref_document_template.pref_document_type_id Is Not NULL)"
        ' Only templates whose parent is a system folder titled 'Labels' are listed. The title
        ' serves as both value and text, so the saved column holds the title itself.
        lsSelect = lsSelect & " AND pref_document_template.parent_id = parent_doc.pref_document_template_id AND parent_doc.is_system_folder =1 AND parent_doc.file_title = 'Labels' ;"
        ddStandardLabel.DataValueField = "file_title"
        ddStandardLabel.DataTextField = "file_title"
        ddStandardLabel.DataSource = gf_GetDataTable2(HttpContext.Current.Session.Item("cnGlobal"), lsSelect)
        ddStandardLabel.DataBind()

    End Sub
    Private Sub fp_FillStandardEnvelopDropdown()
        Dim lsSelect As String
        Dim lgParentID As Guid = Guid.Empty
        lsSelect = "SELECT pref_document_template.pref_document_template_id, pref_document_template.file_title"
        lsSelect = lsSelect & " FROM pref_document_template, pref_document_template as parent_doc "
        lsSelect = lsSelect & " WHERE (pref_document_template.pref_document_type_id Is Not NULL)"
        ' Same query as the label list, but for the system folder titled 'Envelopes'.
        lsSelect = lsSelect & " AND pref_document_template.parent_id = parent_doc.pref_document_template_id AND parent_doc.is_system_folder =1 AND parent_doc.file_title = 'Envelopes' ;"
        ddStandardEnvelope.DataValueField = "file_title"
        ddStandardEnvelope.DataTextField = "file_title"
        ddStandardEnvelope.DataSource = gf_GetDataTable2(HttpContext.Current.Session.Item("cnGlobal"), lsSelect)
        ddStandardEnvelope.DataBind()
    End Sub

    Protected Sub cmdSave_Click(sender As Object, e As ImageClickEventArgs) Handles cmdSave.Click
        Dim myPrinterPreference As New preferences_printer
        Dim lsSQL As String
        Dim lsID As String

        ' Any failing step below raises its error, so the steps after it do not run and the
        ' caller does not go on to report success. An empty label or envelope list (no such
        ' templates) leaves that column as it is.
        On Error GoTo 0

        myPrinterPreference.standard_paper = ddStandardPaper.SelectedItem.Text
        ' Saving Text matches the stored value because these lists use file_title for both value
        ' and text.
        If ddStandardLabel.SelectedItem IsNot Nothing Then myPrinterPreference.standard_label = ddStandardLabel.SelectedItem.Text
        If ddStandardEnvelope.SelectedItem IsNot Nothing Then myPrinterPreference.standard_envelope = ddStandardEnvelope.SelectedItem.Text

        lsSQL = "SELECT preferences_printer_id FROM preferences_printer WHERE ol_client_id = '" & Replace(CStr(Session.Item("gs_ol_client")), "'", "''") & "';"
        lsID = mdlData.gf_ExecuteQueryScalar(lsSQL, HttpContext.Current.Session.Item("cnGlobal"))
        ' An empty scalar means the client has no row yet, so one is inserted under a new GUID.
        ' Otherwise the existing row is updated by its parsed ID.
        If (lsID = "") Then
            'You need to do an insert.
            myPrinterPreference.ol_client_id = Session.Item("gs_ol_client")
            myPrinterPreference.preferences_printer_id = Guid.NewGuid
            myPrinterPreference.Insert_preferences_printer()
        Else
            'You need to do an update based on ID.
            myPrinterPreference.Update_preferences_printer(Guid.Parse(lsID))
        End If
        ' CInt(True) is -1, which is the value Page_Load's CBool turns back into a checked box.
        gf_WriteSettings("Preferences", "PrintInlineReport", CInt(chkReportPrint.Checked))

    End Sub

    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        ' Both arguments are passed as Nothing, which cmdSave_Click never reads. An error there
        ' stops this handler before the success message is registered.
        cmdSave_Click(Nothing, Nothing)
        ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
        hdnBufferState.Value = "0"
    End Sub
End Class
