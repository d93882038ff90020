#Region "Imports"

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.Data.SqlClient

#End Region

Partial Public Class ProjectOptions
    Inherits System.Web.UI.Page


    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A Session("ID") that does not match the current session ends the response after the
        ' expiry message, so none of the code below runs.
        If Session("ID") <> Session.SessionID Then
            MyBase.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)


        ' These steps run only on the first request. On postbacks the controls keep their values
        ' through view state instead.
        If Not IsPostBack Then
            If (Session("ProjectSec")(70) = "0") Then hdnoptNew.Value = "0"

            ' Users without the finalize/draft invoice permission may not print the invoice
            If (Session("ProjectSec")(77) = "0") Then hdnPrintFinalizeInvoice.Value = "0"

            ' Fill ReportTemplate Drop Down-list
            gp_FillTemplateDD(invoicetemplateLst)

            'Filling Project Phase DropDown
            lf_fillprojectPhase()

            'Filling Detail Grid
            fp_FillDetailGrid()

            ' Flooding Dropdown
            fp_FloodDD()

            'Setting Controls Values
            fp_SetCtrlVals()

            'Fill dates for fields: Cut Off Start / Cut Off End / Invoice Date
            fp_fillDates()


            ' The id is kept in ViewState because this block does not run again on postback.
            ' Single quotes in pid are doubled so that they stay inside the SQL string literal.
            ViewState("pbID") = mdlData.gf_ExecuteQueryScalar("SELECT project_bill_id from project_bill WHERE project_id = '" & Replace(CStr(Context.Session("pid")), "'", "''") & "'", Context.Session("cnGlobal"))
            ' Guid.Parse throws if pid is not a valid GUID. The result is stored as text in a
            ' hidden field.
            If Session("pid") & "" <> "" Then hdnDraftExists.Value = CStr(Invoice.HasDraftInvoice(Guid.Parse(Session("pid")).ToString(), "1"))
            hdnHelper.Value = mdlData.gf_ExecuteQueryScalar("SELECT project_type_display from project WHERE project_id = '" & Replace(CStr(Context.Session("pid")), "'", "''") & "'", Context.Session("cnGlobal"))
            ' A draft count of 0 or less hides every draft action. Mode is set to NEW only when
            ' there is no draft.
            If (Session("pid") & "" <> "") AndAlso hdnDraftExists.Value <= 0 Then
                btnactionFinalize.Visible = False
                lnkViewDraft.Visible = False
                lnkDelDraft.Visible = False
                lnkFinalizeDraft.Visible = False
                lnkFinRetDraft.Visible = False
                lnkFinDraftAndPrint.Visible = False
                lnkFinRetDraftAndPrint.Visible = False
                If Not Request.QueryString("Mode") Is Nothing AndAlso Request.QueryString("Mode").ToString() = "NEW" Then
                    hdnMode.Value = "NEW"
                End If
            Else
                ' IsNumeric is checked first so that non-numeric text is never compared with 0.
                ' The retainer finalize links need a positive available retainer.
                If IsNumeric(txtRetAvail.Text) AndAlso txtRetAvail.Text > 0 Then
                    lnkFinRetDraft.Visible = True
                    lnkFinRetDraftAndPrint.Visible = True
                Else
                    lnkFinRetDraft.Visible = False
                    lnkFinRetDraftAndPrint.Visible = False
                End If
                btnactionFinalize.Visible = True
                lnkViewDraft.Visible = True
                lnkDelDraft.Visible = True
                lnkFinalizeDraft.Visible = True
                lnkFinDraftAndPrint.Visible = True
            End If
            ' The labels take the currency symbol from the current culture.
            dollarPast.Text = "Past " + AOCulture.gf_getCurrencySymbol()
            dollarCurrent.Text = "Current " + AOCulture.gf_getCurrencySymbol()

            AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Projects, "ProjectBilling&BillingTab=OptionsBtn", Session("pid"))
        End If

        ' This runs on every request, including postbacks, because it sits outside the first-load
        ' block.
        AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
    End Sub
    ''' <summary>
    ''' Returns strText unchanged when its length is at most maxLength. Otherwise it keeps the
    ''' first maxLength - 3 characters and adds " ...", so the result is one character longer than
    ''' the limit. For example, a 12-character text with limit 10 becomes 7 characters plus " ...",
    ''' which is 11. A limit below 3 makes Substring throw, and a Nothing strText throws as well.
    ''' </summary>
    Public Function TruncateString(ByVal strText As String, ByVal maxLength As Integer) As String
        If strText.Length > maxLength Then
            Return strText.Substring(0, (maxLength - 3)) + " ..."
        Else
            Return strText
        End If
    End Function

End Class
