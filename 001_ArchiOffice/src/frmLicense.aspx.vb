Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient

Partial Public Class frmLicense
    Inherits System.Web.UI.Page

#Region "Form Defaults"
    Protected Sub Page_Load(ByVal sender As System.Object, _
                                                ByVal e As System.EventArgs) Handles MyBase.Load
        ' Registered on every request, postbacks included, so client script can always read the
        ' product flavor and mode.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        If Not Page.IsPostBack Then


            ' The message is shown once and then cleared, so reloading the page does not repeat
            ' it; AndAlso keeps the comparison from running when the entry is missing.
            If (Not Session("ReturnedSubscriptionValidationMsg") Is Nothing) AndAlso _
                    (Session("ReturnedSubscriptionValidationMsg") <> "") Then
                Alert.Show(Session("ReturnedSubscriptionValidationMsg"))
                Session("ReturnedSubscriptionValidationMsg") = Nothing
            End If
            ' Runs before fp_GetData, whose query uses the connection held in Session("cnGlobal"),
            ' so this order must be kept.
            gp_cnGlobal(True)
            fp_ControlAttributes()
            fp_GetData()

        End If

    End Sub
#End Region

#Region "Button Click"

    ''' <summary>
    ''' Only checks and reports the key; apart from the flavor name placed in Session, nothing is
    ''' stored.
    ''' </summary>
    Protected Sub btnValidate_Click(sender As Object, e As ImageClickEventArgs) Handles btnValidate.Click


        fp_ValidateClick()


    End Sub
#End Region

#Region "Sub Procedures"
    Protected Sub fp_ValidateClick()
        Dim lvs_ValidKey As String
        lvs_ValidKey = ff_ValidateKeys(txtCompName.Text.Trim, txtLicKey.Text.Trim)

        ' Any result other than the exact string "OK" is a message meant to be shown as it is.
        If lvs_ValidKey <> "OK" Then
            lblMessage.Text = lvs_ValidKey
            lblMessage.ForeColor = System.Drawing.Color.Maroon
        Else
            ' These values are read from TimeLockRegLic after ff_ValidateKeys has run the
            ' licensing check; the label renders the <BR> tags as line breaks.
            lblMessage.Text = "License key is valid.<BR>Total Licenses = " & TimeLockRegLic.gvi_NumOfPaidUsers & "<BR> Product Type = " & TimeLockRegLic.gs_ProdFlavorFullName & "<BR> Application Mode = " & gs_ProductMode
            lblMessage.ForeColor = System.Drawing.Color.Green
            HttpContext.Current.Session("ProdFlavorFullName") = TimeLockRegLic.gs_ProdFlavorFullName

        End If

    End Sub

#End Region

#Region "Functions"
    ''' <summary>
    ''' Returns "OK" or a message for the user. It checks for blanks first, then runs the licensing
    ''' check with one of two argument sets chosen by gs_ProductMode.
    ''' </summary>
    Protected Function ff_ValidateKeys(ByVal pCompanyName As String, ByVal pLicKey As String) As String
        Dim lvi_RegStatus As Integer
        If pCompanyName.Trim = "" Or pLicKey.Trim = "" Then
            Return "Company Name and License Key cannot be blank"
        End If

        Dim strRegister As String

        ' An empty mode falls into the first argument set, and ToUpper makes the name match ignore
        ' case; any other mode uses the second set.
        If gs_ProductMode.ToUpper = "ARCHIOFFICE" OrElse gs_ProductMode = "" Then
            lvi_RegStatus = TimeLockRegLic.gf_CheckLicensing(CType(Session("CnGlobal"), SqlConnection), pCompanyName, _
                                                "AO2015", "ArchiOffice2015", "2015V160", pLicKey)
        Else
            lvi_RegStatus = TimeLockRegLic.gf_CheckLicensing(CType(Session("CnGlobal"), SqlConnection), pCompanyName, _
                                                "EO2015", "EngineerOffice2015", "2015V160", pLicKey)
        End If

        If lvi_RegStatus <> 0 Then
            Return "Invalid License Key"
        End If

        strRegister = ""
        ' A failed paid-user count check does not reject the key: it only resets additional keys,
        ' and the function still returns "OK".
        If Not gf_ValidatePaidUserLicenseCount(strRegister) Then
            gp_ResetAdditionalLicenceKeys()

        End If

        Return "OK"

    End Function
    ''' <summary>
    ''' Validates again so the TimeLockRegLic values copied into Session come from this key. It then
    ''' writes ol_client, adds a default user when user_table is empty, and redirects to
    ''' Session("ReturnURL").
    ''' </summary>
    Protected Sub fp_Save()
        Dim lvs_Sql As String
        Dim lvs_ValidKey As String
        lvs_ValidKey = ff_ValidateKeys(txtCompName.Text.Trim, txtLicKey.Text.Trim)

        If lvs_ValidKey <> "OK" Then
            lblMessage.Text = lvs_ValidKey
            lblMessage.ForeColor = System.Drawing.Color.Maroon
        Else
            Session("gvi_NumOfPaidWebUsers") = TimeLockRegLic.gvi_NumOfPaidUsers
            Session("gs_ProdFlavor") = TimeLockRegLic.gs_ProdFlavor
            Session("ProdCode") = TimeLockRegLic.gs_ProdCode
            Session("gs_ProdName") = TimeLockRegLic.gs_ProdName
            'save License keys
            Dim lvs_Tstamp As String = String.Empty
            ' Converted to UTC and wrapped in quotes so it can be placed directly into the SQL
            ' text as a literal.
            lvs_Tstamp &= "'" & mdlGlobalFunctions.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            lvs_Sql = "SELECT COUNT(id) FROM ol_client;"


            ' The UPDATE has no WHERE clause, so every ol_client row gets these values; the INSERT
            ' path writes only the id, the company name and ol_client_id.
            If CInt(mdlData.gf_ExecuteQueryScalar(lvs_Sql, CType(Session("cnGlobal"), SqlConnection))) > 0 Then
                lvs_Sql = "UPDATE ol_client "
                lvs_Sql &= "SET company_name = '" & gf_CleanString(txtCompName.Text.Trim) & "',"
                lvs_Sql &= " license = '" & txtLicKey.Text.Trim.Replace("'", "''") & "',"
                lvs_Sql &= " ProductCode = '" & TimeLockRegLic.gs_ProdCode & "',"
                lvs_Sql += " license_count = " & Session("gvi_NumOfPaidWebUsers") & ";"

            Else
                lvs_Sql = "INSERT INTO ol_client (id, company_name, ol_client_id)"
                lvs_Sql &= " VALUES('" & System.Guid.NewGuid().ToString() & "' , '" & gf_CleanString(txtCompName.Text.Trim) & "', 1);"

            End If
            ' Errors from this write are ignored, so the user seeding and the redirect still run.
            Try
                gf_ExecuteQuery(CType(Session("cnGlobal"), SqlConnection), lvs_Sql)
            Catch Ex As Exception
            End Try


            lvs_Sql = "SELECT COUNT(user_id) FROM [user_table];"


            ' When users already exist, lvs_Sql still holds the count query, so the execute below
            ' runs that SELECT again instead of an insert.
            If CInt(mdlData.gf_ExecuteQueryScalar(lvs_Sql, CType(Session("cnGlobal"), SqlConnection))) > 0 Then


            Else
                lvs_Sql = "INSERT INTO user_table (user_id, initials, user_logon, user_password, is_active, is_licensed, create_date)"
                lvs_Sql &= " VALUES('" & System.Guid.NewGuid().ToString() & "', 'Mr','Admin','admin',1,1," & lvs_Tstamp & ");"

            End If
            Try
                gf_ExecuteQuery(CType(Session("cnGlobal"), SqlConnection), lvs_Sql)
            Catch Ex As Exception
            End Try


            Response.Redirect(CStr(Session("ReturnURL")))

        End If

    End Sub
    ''' <summary>
    ''' Takes only the first ol_client row; with no rows, neither Session nor the textbox changes.
    ''' Appending "" turns a DBNull into an empty string. Errors are ignored, and only the reader is
    ''' closed.
    ''' </summary>
    Protected Sub fp_GetData()
        Dim cmd As SqlCommand = Nothing
        Dim dr As SqlDataReader = Nothing

        Dim sqlString As String = "SELECT * FROM [ol_client] ;"

        Try
            cmd = New SqlCommand(sqlString, CType(Session("cnGlobal"), SqlConnection))
            dr = cmd.ExecuteReader()

            While dr.Read()
                Session("CurrentDBCompanyName") = dr("company_name") & ""
                txtCompName.Text = dr("company_name") & ""
                Exit While
            End While

        Catch ex As Exception

        Finally
            If Not dr Is Nothing Then
                If Not dr.IsClosed Then
                    dr.Close()
                End If
            End If
        End Try

    End Sub
#End Region

    Protected Sub btnSave_Click(sender As Object, e As ImageClickEventArgs) Handles btnSave.Click
        fp_Save()

    End Sub

    ''' <summary>
    ''' Both close handlers return to Session("ReturnURL") and end the current response.
    ''' </summary>
    Protected Sub cmdClose_Click(sender As Object, e As ImageClickEventArgs) Handles cmdClose.Click
        Response.Redirect(CStr(Session("ReturnURL")), True)
    End Sub

    Protected Sub lnkClose_Click(sender As Object, e As EventArgs) Handles lnkClose.Click
        Response.Redirect(CStr(Session("ReturnURL")), True)
    End Sub

    Private Sub fp_ControlAttributes()
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/License_Request.htm',false)")

        ' The label is prefixed with a custom label from Session; for example, "Firm" gives "Firm
        ' Name:".
        lblCompName.Text = Session("CompanyCustomLabel") & " Name:"
    End Sub

End Class
