' Implements a page for viewing and editing the company record stored in ol_client, with
' license-key checks and a home logo. On first load, Page_Load reads the phone format preferences,
' then fp_FillControls loads the row for the session's client and stores the row id in ViewState.
' lnkSave_Click later relies on that stored id: fp_CountClientById decides whether the save
' inserts or updates. btnValidate_Click checks the key through ff_ValidateKeys before comparing
' the license count.
Imports System.Data.SqlClient
Imports System.Web
Imports TimeLock2015Netx64
Imports System.Web.Services
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class Company
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' When the session's stored ID does not match the current session, the timeout message is
        ' written and Response.End stops the page, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        ' Controls are filled only on the first request, so values the user typed survive
        ' postbacks such as save or validate.
        If Not IsPostBack Then
            fp_GetFromat()
            fp_FillControls()
        End If

        If Not IsPostBack Then
            Call AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Preferances, "Company:ProjectDefaults", "")
        End If

    End Sub

    Private Sub fp_GetFromat()
        Try
            ' Both locale preferences go into hidden fields for client-side phone formatting; any
            ' exception is ignored, so the fields keep their prior values.
            phone_format.Value = pref_User_functions.gf_GetPreferenceLocaleValue("phone_number_format")
            phone_format_flag.Value = pref_User_functions.gf_GetPreferenceLocaleValue("flag_use_no_phone_format")
        Catch ex As Exception
        End Try

    End Sub


    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        Dim Client As New ol_client
        Client.company_name = txtCompanyName.Text
        Client.address1 = txtAddress1.Text
        Client.address2 = txtAddress2.Text
        Client.city = txtCity.Text
        Client.state = txtState.Text
        Client.zip = txtZip.Text
        Client.country = txtCountry.Text
        Client.phone = txtPhone.Text
        Client.email = txtEmail.Text
        Client.fax = txtFax.Text
        Client.license = txtClientLicenseCode.Text
        ' A blank or non-numeric count leaves license_count unset rather than failing the save.
        If IsNumeric(txtLicenseCount.Text) Then
            Client.license_count = CInt(txtLicenseCount.Text)
        End If

        ' The same session key selects the row in fp_FillControls, so a save writes to the record
        ' that was loaded.
        Client.ol_client_id = Session("gs_ol_client")
        Client.flag_secure_login = If(chkUseSecuredLg.Checked, 1, 0)
        Client.productcode = gs_ProdCode

        ' ViewState("id") is missing only if fp_FillControls exited early because the query
        ' returned no table; without an id the save cannot choose between insert and update, so it
        ' stops.
        If ViewState("id") Is Nothing Then
            ScriptManager.RegisterStartupScript(Page, GetType(Company), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Company details could not be loaded. Please reload the page.','MID');", True)
            Exit Sub
        End If
        ' A count of "0" means the id came from the new GUID in fp_FillControls, so the row is
        ' inserted with that id. A count of "1" means the loaded row exists and is updated.
        Dim clientID As String = fp_CountClientById(ViewState("id").ToString)
        If clientID = "0" Or clientID & "" = "" Then
            Client.id = ViewState("id")
            Client.Insert_ol_Client()
            Page.ClientScript.RegisterClientScriptBlock(GetType(Company), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Saved successfully.'); </script>")
        Else
            Client.Update_ol_Client(ViewState("id"))
            Page.ClientScript.RegisterClientScriptBlock(GetType(Company), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Updated successfully.'); </script>")
        End If

        ' Mirroring the flag into the session lets the current session see the new secure-login
        ' setting without a reload.
        Session("gs_SecuredLogin") = If(chkUseSecuredLg.Checked, 1, 0)

        ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
        hdnBufferState.Value = "0"
    End Sub

    ''' <summary>
    ''' Borrows the shared session connection, opening it only if it is closed. It closes the
    ''' connection only when this call opened it, so a caller that already holds it open keeps it
    ''' open.
    ''' </summary>
    Private Function fp_CountClientById(ByVal pId As String) As String
        Dim cn As SqlConnection = CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection)
        Dim bOpened As Boolean = False
        If cn.State <> System.Data.ConnectionState.Open Then
            cn.Open()
            bOpened = True
        End If
        Try
            Using cmd As New SqlCommand("SELECT COUNT(*) FROM ol_client WHERE id = @id;", cn)
                cmd.Parameters.AddWithValue("@id", pId)
                Return Convert.ToString(cmd.ExecuteScalar())
            End Using
        Finally
            If bOpened Then cn.Close()
        End Try
    End Function

    Private Sub fp_FillControls()

        Dim sSQLState As String
        Dim objState As DataTable
        Dim IsnullImage As Boolean

        sSQLState = "SELECT * FROM ol_client WHERE ol_client_id =" & Session("gs_ol_client") & ";"
        objState = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), sSQLState)
        If objState Is Nothing Then
            Exit Sub
        End If
        If objState.Rows.Count = 0 Then
            ' No row exists yet, so a fresh GUID becomes the id that a later save inserts.
            ViewState("id") = System.Guid.NewGuid()
        Else
            txtCompanyName.Text = objState.Rows(0).Item("company_name") & ""
            txtAddress1.Text = objState.Rows(0).Item("address1") & ""
            txtAddress2.Text = objState.Rows(0).Item("address2") & ""
            txtCity.Text = objState.Rows(0).Item("city") & ""
            txtState.Text = objState.Rows(0).Item("state") & ""
            txtZip.Text = objState.Rows(0).Item("zip") & ""
            txtCountry.Text = objState.Rows(0).Item("country") & ""
            txtPhone.Text = objState.Rows(0).Item("phone") & ""
            txtEmail.Text = objState.Rows(0).Item("email") & ""
            txtFax.Text = objState.Rows(0).Item("fax") & ""
            txtClientLicenseCode.Text = objState.Rows(0).Item("license") & ""
            txtLicenseCount.Text = objState.Rows(0).Item("license_count") & ""
            ViewState("id") = objState.Rows(0).Item("id")
            ' Only a stored value of "1" checks the box; any other value, including DBNull, which
            ' becomes an empty string, leaves it unchecked.
            chkUseSecuredLg.Checked = IIf(objState.Rows(0).Item("flag_secure_login") & "" = "1", True, False)

            IsnullImage = Microsoft.VisualBasic.IsDBNull(objState.Rows(0).Item("home_logo"))
            ' The logo is shown only when home_logo holds data; the image URL points at a display
            ' page that reads that field.
            If IsnullImage = False Then
                imgLogo.ImageAlign = ImageAlign.Middle
                imgLogo.ImageUrl = "../Preference/frmDisplayImage.aspx?pField=home_logo"
            End If
        End If
    End Sub

    Protected Sub btnValidate_Click(sender As Object, e As EventArgs) Handles btnValidate.Click
        Dim msg As String = String.Empty
        Dim sVerificationMsg As String = String.Empty
        msg = ff_ValidateKeys(txtCompanyName.Text.Trim(), txtClientLicenseCode.Text.Trim())
        If Not msg = "OK" Then
            sVerificationMsg = msg
        Else
            ' The count is checked only after the key passes. For example, an entered count of 10
            ' against gvi_NumOfPaidUsers of 10 gives the valid message, while 12 gives the count
            ' error. A blank or non-numeric count gives "Invalid data".
            If Not txtLicenseCount.Text = "" And IsNumeric(txtLicenseCount.Text) Then
                If Not gvi_NumOfPaidUsers = CDbl(txtLicenseCount.Text) Then
                    sVerificationMsg = "Cannot validate License Key for the specified license count(s)"
                Else
                    sVerificationMsg = "License key is valid " & vbNewLine _
                        & "Total Licenses = " & gvi_NumOfPaidUsers & vbNewLine _
                        & "Product Type = " & gs_ProdFlavorFullName & vbNewLine _
                        & "Application Mode = " & gs_ProductMode
                    ' After a successful check, the product flavor is saved to the session.
                    System.Web.HttpContext.Current.Session("ProdFlavorFullName") = gs_ProdFlavorFullName
                End If
            Else
                sVerificationMsg = "Invalid data"
            End If
        End If
        Alert.Show(sVerificationMsg)
    End Sub


    Protected Function ff_ValidateKeys(ByVal pCompanyName As String, ByVal pLicKey As String) As String

        Dim iReturnVal As Integer

        ' Blank or whitespace-only inputs are rejected before any license call.
        If pCompanyName.Trim() = "" Or pLicKey.Trim() = "" Then
            Return "Company Name and License Key cannot be blank"
        End If

        ' An empty product mode is handled like the first named mode; any other mode passes the
        ' second set of product identifiers.
        If gs_ProductMode.ToUpper = "ARCHIOFFICE" OrElse gs_ProductMode = "" Then

            iReturnVal = LorleNia.TimeLockRegLic.gf_CheckLicensing(CType(Session("CnGlobal"), SqlConnection), pCompanyName, "AO2015", "ArchiOffice2015", "2015V160", pLicKey)

        Else
            iReturnVal = LorleNia.TimeLockRegLic.gf_CheckLicensing(CType(Session("CnGlobal"), SqlConnection), pCompanyName, "EO2015", "EngineerOffice2015", "2015V160", pLicKey)
        End If
        ' Any nonzero result from the licensing check counts as an invalid key.
        If iReturnVal <> 0 Then
            Return "Invalid License Key"
        Else
            Return "OK"
        End If
    End Function

    Private Sub cmdAddLogo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAddLogo.Click
        Dim ErrMsg As String
        ' fp_AddLogo returns an empty string on success; any other text is shown in a browser
        ' alert.
        ErrMsg = fp_AddLogo("home_logo", myFile, imgLogo)
        If ErrMsg <> "" Then
            Page.ClientScript.RegisterStartupScript(GetType(Page), "Show Alert", "<script language=Javascript> alert('" & ErrMsg & "');</script>")
        End If


    End Sub

    Private Sub btnRemoveLogo_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnRemoveLogo.Click
        fp_RemoveLogo("home_logo", imgLogo)
    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' Both boxes call the same client-side formatter when focus leaves them, each passing its
        ' own hidden field name.
        txtFax.Attributes.Add("onblur", "javascript:fp_phoneformat(this,'hdnFax')")
        txtPhone.Attributes.Add("onblur", "javascript:fp_phoneformat(this,'hdnPhone')")
    End Sub


End Class
