Option Explicit On

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Partial Public Class RegisterInfo
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' If the stored session ID no longer matches, the timeout message is written and the
        ' response ends before any control is filled.
        If Session.Item("ID") <> Me.Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            mdlGlobalProcs.gp_DisplaySessionTimeOutMessage()
            Response.Write(mdlGlobalDeclarations.gs_SessionExpireMessageRoot)
            Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        If Not IsPostBack Then
            fp_fillControls()
        End If
    End Sub
    ''' <summary>
    ''' DBNull.ToString gives an empty string, so null columns show as blank text boxes.
    ''' </summary>
    Private Sub fp_fillControls()
        Dim lsSQL As String
        Dim tbClient As DataTable

        lsSQL = "SELECT company_name, license, license_count FROM ol_client WHERE ol_client_id = '" & Session("gs_ol_client") & "';"
        tbClient = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSQL)

        If Not tbClient Is Nothing AndAlso tbClient.Rows.Count > 0 Then
            txtCompanyName.Text = tbClient.Rows.Item(0)("company_name").ToString
            txtClientLicenseCode.Text = tbClient.Rows.Item(0)("license").ToString
            txtLicenseCount.Text = tbClient.Rows.Item(0)("license_count").ToString

        End If
        ' This is registered whether or not a row was found, exposing the company name to client
        ' script. JavaScriptStringEncode keeps quotes in the name from ending the string literal.
        ClientScript.RegisterClientScriptBlock(Me.GetType(), "JAVASCRIPT", "<script type='text/javascript'>var lsCompanyName= '" & HttpUtility.JavaScriptStringEncode(txtCompanyName.Text) & "';</script>")

    End Sub
    Protected Sub cmdSave_Click(sender As Object, e As ImageClickEventArgs) Handles cmdSave.Click
        Dim lrcClient As New ol_client
        lrcClient.company_name = txtCompanyName.Text
        lrcClient.license = txtClientLicenseCode.Text
        ' A blank or whitespace-only count is stored as 0; any other text is assigned as typed and
        ' left to implicit conversion.
        lrcClient.license_count = If(txtLicenseCount.Text.Trim = "", 0, txtLicenseCount.Text)
        Dim lsPrefID As String = "SELECT id FROM ol_client WHERE ol_client_id = '" & Session("gs_ol_client") & "';"
        lsPrefID = mdlData.gf_ExecuteQueryScalar(lsPrefID, HttpContext.Current.Session("cnGlobal"))

        ' With no existing row, a new id is generated and the row inserted. productcode is set
        ' only on the update path.
        If lsPrefID = "" Then
            lrcClient.ol_client_id = Session("gs_ol_client")
            lrcClient.id = Guid.NewGuid
            lrcClient.Insert_ol_Client()
        Else
            lrcClient.productcode = TimeLockRegLic.gs_ProdCode
            lrcClient.Update_ol_Client(Guid.Parse(lsPrefID))

        End If

    End Sub
    Private Sub lnkSave_Click(sender As Object, e As EventArgs) Handles lnkSave.Click
        cmdSave_Click(Nothing, Nothing)
        ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
    End Sub

    Protected Sub btnValidateLicense_Click(sender As Object, e As EventArgs) Handles btnValidateLicense.Click
        Dim lsMsgStr As String = String.Empty
        Dim lsValidateResult As String = String.Empty
        ' ff_ValidateKeys returns either "OK" or the message to show, so any other result is
        ' displayed as is.
        lsValidateResult = ff_ValidateKeys(txtCompanyName.Text.Trim, txtClientLicenseCode.Text.Trim)
        If lsValidateResult <> "OK" Then
            lsMsgStr = lsValidateResult
        Else
            ' The global paid-user count is compared with the typed count through VB's implicit
            ' conversion, for example 5 against "5" matches. The flavor is stored in the session
            ' only when both checks pass.
            If gvi_NumOfPaidUsers <> txtLicenseCount.Text Then
                lsMsgStr = "Cannot validate License Key for the specified license count(s)"
            Else
                ' VB does not treat "\n" as an escape, so those two characters reach Alert.Show
                ' literally, while vbCr is a real carriage return.
                lsMsgStr = "License key is valid" & vbCr & "Total Licenses = " & gvi_NumOfPaidUsers & "\nProduct Type = " & gs_ProdFlavorFullName
                HttpContext.Current.Session("ProdFlavorFullName") = gs_ProdFlavorFullName

            End If
        End If

        Alert.Show(lsMsgStr)
    End Sub
    Protected Function ff_ValidateKeys(pCompanyName As String, pLicKey As String) As String
        Dim liLicenseOK As Integer = 0
        ' Both inputs are trimmed, so "  " counts as blank and returns before the licensing check
        ' is called.
        If pCompanyName.Trim = "" Or pLicKey.Trim = "" Then
            Return "Company Name and License Key cannot be blank"
        End If
        ' Fixed product identifiers go with the typed company name and key, and only a result of 0
        ' counts as a valid license; any other value gives "Invalid License Key".
        liLicenseOK = LorleNia.TimeLockRegLic.gf_CheckLicensing(Session("CnGlobal"), pCompanyName, "AO2015", "ArchiOffice2015", "2015V160", pLicKey)

        If liLicenseOK <> 0 Then
            Return "Invalid License Key"
        Else
            Return "OK"
        End If

    End Function
End Class
