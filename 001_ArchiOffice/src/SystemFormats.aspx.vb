' Lets the user view and change locale formatting preferences: phone number format, currency
' culture, date and time formats, and two phone flags. On first load it checks the session, fills
' the phone and currency lists, then selects the stored values. Filling must come before
' selecting, because a value can only be selected once its item exists. Saving copies the control
' values into the shared preferences object and inserts a record when no id is stored, or updates
' it otherwise. Restoring defaults sets fixed values and then reuses the same save path.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class SystemFormats
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Created with each page instance and filled only inside cmdSave_Click, so it holds no values
    ''' carried over between requests.
    ''' </summary>
    Private obj_preferences_locale As New preferences_locale


#Region " Page Events (Load..)"
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A mismatch between the stored ID and the current session ID ends the response here, so
        ' nothing below runs for that request.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        If Not IsPostBack Then
            fp_fillPhoneNumberFormatDropdown()
            fp_fillCurrencyFormatDropdown()
            fp_SelectInDropdowns()
        End If

        If Not IsPostBack Then AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Preferances, "Formats:SystemFormats", "")
    End Sub
#End Region
#Region "FillDropdown"
    Private Sub fp_fillPhoneNumberFormatDropdown()
        ' Value and text both bind to description, so a stored phone format must equal a
        ' description exactly to be selected later.
        Dim ls_sql As String = "Select vl_values_id, description FROM value_lists_values WHERE vl_id = 21 ;"
        Dim ldt_DropDown As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), ls_sql)

        ddPhoneNumberFormat.DataSource = ldt_DropDown
        ddPhoneNumberFormat.DataValueField = "description"
        ddPhoneNumberFormat.DataTextField = "description"
        ddPhoneNumberFormat.DataBind()
    End Sub

    Private Sub fp_fillCurrencyFormatDropdown()
        Dim ldt_DropDown As New DataTable
        ldt_DropDown.Columns.Add("NameValue")
        ldt_DropDown.Columns.Add("DisplayName")
        ldt_DropDown.Columns.Add("CurrencySample")

        Dim i As Integer = 0
        Dim cultureList As CultureInfo() = CultureInfo.GetCultures(CultureTypes.AllCultures)
        For Each culture As CultureInfo In cultureList
            ' Skips the invariant culture (empty name) and names without a region part; for
            ' example "en" is skipped and "en-US" is kept.
            If culture.Name = "" Or Not culture.Name.Contains("-") Then
                GoTo Nexti
            End If
            Dim ci As New CultureInfo(culture.Name)
            ' The third column holds 1234.56 formatted as currency for that culture; for en-US
            ' this gives "$1,234.56".
            ldt_DropDown.Rows.Add(culture.Name, culture.DisplayName, (1234.56).ToString("c", ci))
Nexti:
        Next
        ' Both lists bind to the same sorted view, so row positions match and the sample list can
        ' be kept in step by index.
        ldt_DropDown.DefaultView.Sort = "DisplayName"

        ddCurrencyFormat.DataSource = ldt_DropDown
        ddCurrencyFormat.DataValueField = "NameValue"
        ddCurrencyFormat.DataTextField = "DisplayName"
        ddCurrencyFormat.DataBind()

        ddCurrencySample.DataSource = ldt_DropDown
        ddCurrencySample.DataValueField = "CurrencySample"
        ddCurrencySample.DataBind()

    End Sub

#End Region
#Region "SelectDropdown"
    Private Sub fp_SelectInDropdowns()

        Dim ldt_preferences_locale As DataTable = pref_User_functions.gf_GetPreferenceLocaleDataTable
        If Not ldt_preferences_locale Is Nothing AndAlso ldt_preferences_locale.Rows.Count > 0 Then
            ddPhoneNumberFormat.SelectedValue = ldt_preferences_locale.Rows(0).Item("phone_number_format").ToString
            ' Converts underscores to hyphens, so a stored "en_US" matches the list value "en-US".
            ddCurrencyFormat.SelectedValue = ldt_preferences_locale.Rows(0).Item("currency_locale").ToString.Replace("_", "-")

            ddDateFormat.SelectedValue = ldt_preferences_locale.Rows(0).Item("date_format").ToString
            ddTimeFormat.SelectedValue = ldt_preferences_locale.Rows(0).Item("time_format").ToString
            ' An empty stored value becomes 0 (unchecked); any other value is converted to Boolean
            ' for the checkbox.
            chkSplitExtension.Checked = If(ldt_preferences_locale.Rows(0).Item("phone_number_split_extension").ToString = "", 0, ldt_preferences_locale.Rows(0).Item("phone_number_split_extension"))
            chkUnformatted.Checked = If(ldt_preferences_locale.Rows(0).Item("flag_use_no_phone_format").ToString = "", 0, ldt_preferences_locale.Rows(0).Item("flag_use_no_phone_format"))
        End If

        ' Runs even when no stored row exists, keeping the sample aligned with whatever currency
        ' item is currently selected.
        ddCurrencySample.SelectedIndex = ddCurrencyFormat.SelectedIndex
        lblSampleCurrencyFormat.Text = ddCurrencySample.SelectedValue
    End Sub
#End Region
#Region "save and update"
    Protected Sub cmdSave_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        obj_preferences_locale.phone_number_format = ddPhoneNumberFormat.SelectedItem.Value
        obj_preferences_locale.currency_locale = ddCurrencyFormat.SelectedItem.Value

        obj_preferences_locale.date_format = ddDateFormat.SelectedItem.Value
        obj_preferences_locale.time_format = ddTimeFormat.SelectedItem.Value

        obj_preferences_locale.phone_number_split_extension = If(chkSplitExtension.Checked, 1, 0)
        obj_preferences_locale.flag_use_no_phone_format = If(chkUnformatted.Checked, 1, 0)

        ' An empty id means no preferences are stored yet, so a new record is inserted with a new
        ' Guid and the client id from the session.
        Dim preferences_locale_id As String = pref_User_functions.gf_GetPreferenceLocaleValue("preferences_locale_id")
        If preferences_locale_id = "" Then 'insert
            obj_preferences_locale.ol_client_id = CType(Session("gs_ol_client"), Integer)
            obj_preferences_locale.preferences_locale_id = Guid.NewGuid
            obj_preferences_locale.Insert_preferences_locale()

        Else 'update

            obj_preferences_locale.Update_preferences_locale(Guid.Parse(preferences_locale_id))

        End If
        ' Reloads the stored preferences into the controls so they show what was just saved.
        fp_SelectInDropdowns()
        AOCulture.gf_Reset()
    End Sub

    Private Sub lnkSave_Click(sender As Object, e As EventArgs) Handles lnkSave.Click
        ' Passes Nothing for both arguments; cmdSave_Click never reads them.
        cmdSave_Click(Nothing, Nothing)
        ScriptManager.RegisterStartupScript(Me.Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
        hdnBufferState.Value = "0"
    End Sub


    Protected Sub btnrestoreDefault_Click(sender As Object, e As EventArgs) Handles btnrestoreDefault.Click
        Try

            ' Clears the current selection first, so the list does not end up with two selected
            ' items.
            ddCurrencyFormat.SelectedIndex = -1
            ' FindByValue returns Nothing when the value is missing; setting Selected on it then
            ' throws, which sends control to the Catch block.
            ddCurrencyFormat.Items.FindByValue("en-US").Selected = True

            ddDateFormat.SelectedIndex = -1
            ddDateFormat.Items.FindByValue("MM/dd/yyyy").Selected = True

            ' The time format is not reset and keeps its current selection.
            ddPhoneNumberFormat.SelectedValue = "(###) ###-####"
            chkUnformatted.Checked = False
            chkSplitExtension.Checked = True
            cmdSave_Click(Nothing, Nothing)
            ScriptManager.RegisterStartupScript(Me.Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
            hdnBufferState.Value = "0"
        Catch ex As Exception
            ' After any failure while applying defaults, the controls are saved with whatever
            ' values they hold at that point, and the same success message is shown.
            cmdSave_Click(Nothing, Nothing)
            ScriptManager.RegisterStartupScript(Me.Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
            hdnBufferState.Value = "0"
        End Try
    End Sub
#End Region
End Class
