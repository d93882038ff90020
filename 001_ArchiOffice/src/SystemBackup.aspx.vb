' Runs a page for viewing and editing one client's backup schedule, either a single daily hour or
' an hourly window with a frequency and a set of weekdays. On the first request the load handler
' checks the session, fills the hour and frequency lists, and only then loads the saved row, so
' the saved values can be selected among the bound items. Saving builds an ol_client object from
' the controls and inserts or updates the row, depending on whether one already exists for the
' session's client id. The Chr(254)-joined weekday string written on save is the same string the
' loader searches for day names.
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class SystemBackup
    Inherits System.Web.UI.Page

    Private Sub SystemBackup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'See if Session variable exists, if not direct to Login
        'It should be identical to the Session variable from Default.aspx
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' The panels are set again on every request, because the radio state after a postback
        ' decides which schedule block is shown.
        If optDaily.Checked Then
            pnlDaily.Style.Add("display", "block")
            pnlHourly.Style.Add("display", "none")
        Else
            pnlDaily.Style.Add("display", "none")
            pnlHourly.Style.Add("display", "block")
            pnlHourly.Style.Add("top", "216px")
        End If

        'Populate the time dropdowns
        If Not IsPostBack Then
            ' On the first request the hourly panel starts hidden, and fp_fillControls then sets
            ' both panels from the saved backup type.
            pnlHourly.Style.Add("display", "none")
            fp_fillBackUpHourDropdowns()
            fp_fillFrequencyDropdown()
            fp_fillControls()
        End If

    End Sub

    Private Sub fp_fillControls()
        Dim strSQL As String
        Dim dt As DataTable

        ' Single quotes in the session client id are doubled so the value stays inside the SQL
        ' string literal.
        strSQL = "Select * FROM ol_client WHERE ol_client_id = '" & Replace(CStr(Session("gs_ol_client")), "'", "''") & "';"
        dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)
        ' With no row for this client, every control keeps its default value.
        If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
            txtServerOS.Text = dt.Rows(0).Item("backup_server").ToString
            txtBackupPath.Text = dt.Rows(0).Item("backup_path").ToString

            ' Only "1" counts as daily; any other stored value, including an empty one, loads the
            ' hourly settings.
            If dt.Rows(0).Item("backup_type").ToString = "1" Then
                optDaily.Checked = True
                ' This needs the hour list bound first, which the load handler does before calling
                ' this method.
                ddBackupHour.SelectedValue = dt.Rows(0).Item("backup_daily_hour").ToString
                pnlDaily.Style.Add("display", "block")
                pnlHourly.Style.Add("display", "none")
            Else
                optHourly.Checked = True
                pnlDaily.Style.Add("display", "none")
                pnlHourly.Style.Add("display", "block")
                pnlHourly.Style.Add("top", "216px")

                ddBetweenA.SelectedValue = dt.Rows(0).Item("backup_hourly_start_hour").ToString
                ddBetweenB.SelectedValue = dt.Rows(0).Item("backup_hourly_end_hour").ToString
                ddFrequency.SelectedValue = dt.Rows(0).Item("backup_hourly_frequency").ToString


                ' The stored string holds day names joined by Chr(254), as written by
                ' cmdSave_Click, so a substring test finds each day. Boxes are only ever checked
                ' here, never cleared.
                Dim WeekDays As String = dt.Rows(0).Item("backup_hourly_weekdays").ToString
                If WeekDays.Contains("Monday") = True Then chkMonday.Checked = True
                If WeekDays.Contains("Tuesday") = True Then chkTuesday.Checked = True
                If WeekDays.Contains("Wednesday") = True Then chkWednesday.Checked = True
                If WeekDays.Contains("Thursday") = True Then chkThursday.Checked = True
                If WeekDays.Contains("Friday") = True Then chkFriday.Checked = True
                If WeekDays.Contains("Saturday") = True Then chkSaturday.Checked = True
                If WeekDays.Contains("Sunday") = True Then chkSunday.Checked = True
            End If
        End If
    End Sub

    Private Sub fp_fillBackUpHourDropdowns()
        ' One table of hours 0 to 23 is bound to all three hour lists, so the value and the text
        ' of each item are the same number.
        Dim dt As DataTable = New DataTable()
        dt.Columns.Add("Hour")
        dt.Rows.Add(0)
        dt.Rows.Add(1)
        dt.Rows.Add(2)
        dt.Rows.Add(3)
        dt.Rows.Add(4)
        dt.Rows.Add(5)
        dt.Rows.Add(6)
        dt.Rows.Add(7)
        dt.Rows.Add(8)
        dt.Rows.Add(9)
        dt.Rows.Add(10)
        dt.Rows.Add(11)
        dt.Rows.Add(12)
        dt.Rows.Add(13)
        dt.Rows.Add(14)
        dt.Rows.Add(15)
        dt.Rows.Add(16)
        dt.Rows.Add(17)
        dt.Rows.Add(18)
        dt.Rows.Add(19)
        dt.Rows.Add(20)
        dt.Rows.Add(21)
        dt.Rows.Add(22)
        dt.Rows.Add(23)

        ddBackupHour.DataSource = dt
        ddBackupHour.DataValueField = "Hour"
        ddBackupHour.DataTextField = "Hour"
        ddBackupHour.DataBind()

        ddBetweenA.DataSource = dt
        ddBetweenA.DataValueField = "Hour"
        ddBetweenA.DataTextField = "Hour"
        ddBetweenA.DataBind()

        ddBetweenB.DataSource = dt
        ddBetweenB.DataValueField = "Hour"
        ddBetweenB.DataTextField = "Hour"
        ddBetweenB.DataBind()
    End Sub

    Private Sub fp_fillFrequencyDropdown()
        ' Gives frequency choices 1 to 24, with the same number used as value and text.
        Dim dt As DataTable = New DataTable()
        dt.Columns.Add("Frequency")
        dt.Rows.Add(1)
        dt.Rows.Add(2)
        dt.Rows.Add(3)
        dt.Rows.Add(4)
        dt.Rows.Add(5)
        dt.Rows.Add(6)
        dt.Rows.Add(7)
        dt.Rows.Add(8)
        dt.Rows.Add(9)
        dt.Rows.Add(10)
        dt.Rows.Add(11)
        dt.Rows.Add(12)
        dt.Rows.Add(13)
        dt.Rows.Add(14)
        dt.Rows.Add(15)
        dt.Rows.Add(16)
        dt.Rows.Add(17)
        dt.Rows.Add(18)
        dt.Rows.Add(19)
        dt.Rows.Add(20)
        dt.Rows.Add(21)
        dt.Rows.Add(22)
        dt.Rows.Add(23)
        dt.Rows.Add(24)
        ddFrequency.DataSource = dt
        ddFrequency.DataValueField = "Frequency"
        ddFrequency.DataTextField = "Frequency"
        ddFrequency.DataBind()
    End Sub
    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        Dim ol_client As ol_client = New ol_client
        Dim strWeekDays As String
        Dim strResult As String

        ol_client.backup_server = txtServerOS.Text
        ol_client.backup_path = txtBackupPath.Text
        ' Daily mode stores type 1 and only the daily hour; the hourly fields on the new object
        ' are left unassigned.
        If optDaily.Checked = True Then
            ol_client.backup_type = 1
            ol_client.backup_daily_hour = ddBackupHour.SelectedValue
        Else
            strWeekDays = ""
            ' Each checked day is added with a trailing Chr(254), in the order Monday to Sunday.
            If chkMonday.Checked = True Then strWeekDays = "Monday" + Chr(254)
            If chkTuesday.Checked = True Then strWeekDays = strWeekDays + "Tuesday" + Chr(254)
            If chkWednesday.Checked = True Then strWeekDays = strWeekDays + "Wednesday" + Chr(254)
            If chkThursday.Checked = True Then strWeekDays = strWeekDays + "Thursday" + Chr(254)
            If chkFriday.Checked = True Then strWeekDays = strWeekDays + "Friday" + Chr(254)
            If chkSaturday.Checked = True Then strWeekDays = strWeekDays + "Saturday" + Chr(254)
            If chkSunday.Checked = True Then strWeekDays = strWeekDays + "Sunday" + Chr(254)
            ' The last separator is removed, so Monday and Friday give "Monday", Chr(254),
            ' "Friday". With no day checked the string stays empty.
            If strWeekDays.Length > 0 Then strWeekDays = strWeekDays.Substring(0, strWeekDays.Length - 1)

            ol_client.backup_type = 2
            ol_client.backup_hourly_start_hour = ddBetweenA.SelectedValue
            ol_client.backup_hourly_end_hour = ddBetweenB.SelectedValue
            ol_client.backup_hourly_frequency = ddFrequency.SelectedValue
            ol_client.backup_hourly_weekdays = strWeekDays
        End If
        strResult = "SELECT id FROM ol_client WHERE ol_client_id = '" & Replace(CStr(Session("gs_ol_client")), "'", "''") & "';"
        ' The query returns the row's id as text, or an empty string when this client has no row
        ' yet.
        strResult = mdlData.gf_ExecuteQueryScalar(strResult, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        If strResult = "" Then
            ol_client.ol_client_id = Session("gs_ol_client")
            ' A new row gets a fresh Guid together with the session's client id.
            ol_client.id = System.Guid.NewGuid
            ol_client.Insert_ol_Client()
        Else
            'Save record
            ol_client.Update_ol_Client(System.Guid.Parse(strResult))
        End If
    End Sub

    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        ' cmdSave_Click does not use its arguments, so passing Nothing is enough to run the same
        ' save.
        cmdSave_Click(Nothing, Nothing)
        ' The message script is registered only after the save returns; if the save throws, no
        ' message is shown.
        ScriptManager.RegisterStartupScript(Me.Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
    End Sub

End Class
