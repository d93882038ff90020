Imports System.Net.Mail
Imports System.Web

Public Class Maintenance
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' When the session's stored ID no longer matches the current session ID, the timeout message
    ''' is written and Response.End stops the request, so the field setup below runs only for a live
    ''' session.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        ' Mode, product flavor and product mode are copied into hidden fields on every request,
        ' postbacks included, for the page's client script.
        hdnAOMode.Value = Session("Mode")
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
    End Sub
    Private Sub btnOptimize_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOptimize.Click
        ' bSuccess starts true and any failing step clears it; every step still runs, so one
        ' failure does not skip the rest.
        Dim bSuccess As Boolean = True
        Dim msg As String
        If DataRepaireUtility.gf_CheckProjectBill() Then
            msg = "1. Project Bill check successful."
        Else
            msg = "1. Project Bill check not successful."
            bSuccess = False
        End If
        If DataRepaireUtility.gf_RemoveOrphanedRecords(chkDelDocs.Checked) Then
            ' In a VB string "\n" stays the two characters backslash and n; msg passes them to
            ' Alert.Show as written.
            msg &= "\n2. Orphan record removal successful."
        Else
            msg &= "\n2. Orphan record removal not successful."
            bSuccess = False
        End If

        If DataRepaireUtility.gf_RepaireDashboardSetting() Then
            msg &= "\n3. Dashboard settings repair successful."
        Else
            msg &= "\n3. Dashboard settings repair not successful."
            bSuccess = False
        End If

        If DataRepaireUtility.gf_ResetInvoiceFullyPaid() Then
            msg &= "\n4. Invoice repair successful."
        Else
            msg &= "\n4. Invoice repair not successful."
            bSuccess = False
        End If

        If DataRepaireUtility.gf_RepairTimeEntries() Then
            msg &= "\n5. Time Entry repair successful."
        Else
            msg &= "\n5. Time Entry repair not successful."
            bSuccess = False
        End If

        If DataRepaireUtility.gf_SetDefaultInvoiceTemplates() Then
            msg &= "\n6. Default Invoice templates set successful."
        Else
            msg &= "\n6. Default Invoice templates not set successful."
            bSuccess = False
        End If
        ' Full success shows only a short message; otherwise msg lists all six steps, e.g. if only
        ' step 3 fails the user sees steps 1-2 and 4-6 as successful and step 3 as not successful.
        If bSuccess Then
            Alert.Show("Database optimized successfully")
        Else
            Alert.Show(msg)
        End If
    End Sub
    Private Sub btnRecAcct_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRecAcct.Click
        If DataRepaireUtility.gf_ReCalculateAccSumms() Then
            Alert.Show("Account summary recalculations done successfully.")
        Else
            Alert.Show("Account summary recalculations not successful.")
        End If
    End Sub

End Class
