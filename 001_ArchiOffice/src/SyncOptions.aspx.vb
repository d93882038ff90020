Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Linq
Imports System.IO
Imports System.Data
Imports System.Configuration
Imports System.Web
Public Class SyncOptions
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Query-string value of "Action", copied unchanged into hdnaction; stays empty when the
    ''' parameter is absent.
    ''' </summary>
    Private Action As String = ""
    Private strContext As String = ""
    Private ActionID As String = ""
    ''' <summary>
    ''' True only when the "twoWaysync" query parameter equals 1, and is sent to the client as
    ''' hdnistwoway "1" or "0".
    ''' </summary>
    Private twoWaysync As Boolean
    ''' <summary>
    ''' Ends the response at once when the session no longer matches. It then registers flavor and
    ''' mode hidden fields, and stops there for the BASIC flavor, so no sync options are loaded.
    ''' Otherwise it fills the page through the Mac or non-Mac path. Server time and user id are set
    ''' only on the first request.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Session("ID") is expected to hold the SessionID stored at login, so a mismatch or an
        ' empty session means it has expired. Response.End stops the request here, outside the Try
        ' below.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        Dim strQuery As String = ""
        ' Returns before the Try, so for the BASIC flavor the panels, checkboxes and hidden sync
        ' fields keep their markup defaults.
        If TimeLockRegLic.gs_ProdFlavorFullName.ToUpper = "BASIC" Then Return
        Try
            ' Appending "" turns a missing user-agent header into an empty string, so ToUpper
            ' cannot fail. Any agent without "MACINTOSH" takes the non-Mac path.
            Dim blnIsMACUser As Boolean = (System.Web.HttpContext.Current.Request.ServerVariables("HTTP_USER_AGENT") & "").ToUpper.Contains("MACINTOSH")
            If blnIsMACUser = False Then
                Call SetSyncOption()
            Else
                Call fp_SetOptionsMAC()
            End If
            ' On postbacks these hidden fields keep their earlier values through view state
            ' instead of being recomputed.
            If Not Page.IsPostBack Then
                hndServerTimeInfo.Value = gf_GetServerTimeZoneInfo()
                hdnLoggedUser.Value = CStr(Session("gs_user_id"))
            End If
        Catch ex As Exception
            ' Errors are only traced, so the page still renders with whatever was set before the
            ' failure.
            System.Diagnostics.Trace.TraceError(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Copies the query-string parameters into fields and hidden inputs. It then reads the user's
    ''' single user_sync_options row to tick the contacts, emails and events checkboxes and to
    ''' choose between the options panel and the message panel.
    ''' </summary>
    Private Sub SetSyncOption()
        Try
            If Not Me.Page.Request.QueryString("Action") Is Nothing Then
                Me.Action = Me.Page.Request.QueryString("Action")
            End If
            If Not Me.Page.Request.QueryString("ActionID") Is Nothing Then
                Me.ActionID = Me.Page.Request.QueryString("ActionID")
            End If
            If Not Me.Page.Request.QueryString("context") Is Nothing Then
                Me.strContext = Me.Page.Request.QueryString("context")
            End If
            If Not Me.Page.Request.QueryString("twoWaysync") Is Nothing Then
                ' Under late binding the string is converted to a number before comparing. "1" or
                ' "1.0" gives True, while a non-numeric value throws, and the Catch then skips
                ' everything below.
                Me.twoWaysync = Me.Page.Request.QueryString("twoWaysync") = 1
            End If

            ' The connection string is encrypted, prefixed with a fixed marker and URL-encoded so
            ' it can travel in a hidden field.
            hdnhdnArchiOfficeConnection.Value = Server.UrlEncode("AO_ENCRYPTED_CONNECTION_" & mdlEncryption.DoEncryptSafeMode(New SQLNative().ConnectionString))
            hdnUserId.Value = Session("gs_user_id").ToString.Trim
            hdnaction.Value = Me.Action
            hdnactionID.Value = Me.ActionID
            hdncontext.Value = Me.strContext
            ' IIf returns the Object 1 or 0, which becomes "1" or "0" when assigned to Value.
            hdnistwoway.Value = IIf(Me.twoWaysync = True, 1, 0)
            Dim strQuery As String = "SELECT [user_sync_options_id], [use_sync_flag], [sync_contacts_flag], [sync_emails_flag], [sync_events_flag]"
            strQuery &= " , [last_sync_contacts] , [last_sync_emails] , [last_sync_events]"
            strQuery &= " , [mac_email_client], [mac_contacts_client], [mac_events_client], [pc_client]"
            strQuery &= " , [outlook_folder], [email_signature_type], [email_signature]"
            ' Single quotes in the user id are doubled so the value stays inside the SQL string
            ' literal.
            strQuery &= " FROM [user_sync_options] WHERE user_id = '" & Session("gs_user_id").ToString.Trim.Replace("'", "''") & "';"
            Dim dtData As DataTable = TypeHelper.gf_GetDataTable(strQuery)
            ' A missing table, no row, or use_sync_flag other than "1" all end the same way: the
            ' message panel is shown, the checkboxes are hidden and hdnissyncenable is 0. Only the
            ' first row is read.
            If Not dtData Is Nothing AndAlso dtData.Rows.Count > 0 Then
                If dtData(0).Item("use_sync_flag").ToString = "1" Then
                    ' Each flag must render exactly as "1" to tick its box. Boxes are only ever
                    ' set to True here and never cleared.
                    If dtData(0).Item("sync_contacts_flag").ToString = "1" Then
                        chkcontacts.Checked = True
                    End If
                    If dtData(0).Item("sync_emails_flag").ToString = "1" Then
                        chkemails.Checked = True
                    End If
                    If dtData(0).Item("sync_events_flag").ToString = "1" Then
                        chkevents.Checked = True
                    End If

                    pnlsyncchkoptions.Visible = True
                    pnlsyncmsg.Visible = False
                    hdnissyncenable.Value = 1
                Else
                    pnlsyncchkoptions.Visible = False
                    pnlsyncmsg.Visible = True
                    hdnissyncenable.Value = 0
                End If
            Else
                pnlsyncchkoptions.Visible = False
                pnlsyncmsg.Visible = True
                hdnissyncenable.Value = 0
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.TraceError(ex.ToString())
        End Try
    End Sub


    ''' <summary>
    ''' Mac variant of SetSyncOption. It reads the same parameters and row, then also derives the
    ''' sync folder paths, export file paths, client-specific sync id column names, formatted
    ''' last-sync times and the sync utility's modification time for the client.
    ''' </summary>
    Private Sub fp_SetOptionsMAC()
        Try
            If Not Me.Page.Request.QueryString("Action") Is Nothing Then
                Me.Action = Me.Page.Request.QueryString("Action")
            End If
            If Not Me.Page.Request.QueryString("ActionID") Is Nothing Then
                Me.ActionID = Me.Page.Request.QueryString("ActionID")
            End If
            If Not Me.Page.Request.QueryString("context") Is Nothing Then
                Me.strContext = Me.Page.Request.QueryString("context")
            End If
            If Not Me.Page.Request.QueryString("twoWaysync") Is Nothing Then
                Me.twoWaysync = Me.Page.Request.QueryString("twoWaysync") = 1
            End If

            hdnhdnArchiOfficeConnection.Value = Server.UrlEncode("AO_ENCRYPTED_CONNECTION_" & mdlEncryption.DoEncryptSafeMode(New SQLNative().ConnectionString))
            hdnUserId.Value = Session("gs_user_id").ToString.Trim
            hdnaction.Value = Me.Action
            hdnactionID.Value = Me.ActionID
            hdncontext.Value = Me.strContext
            hdnistwoway.Value = IIf(Me.twoWaysync = True, 1, 0)

            ' Builds "mm/dd/yyyy h:mi:ss AM" text. Style 101 gives the date, and style 9 puts the
            ' hour at character 13 and AM/PM at 25. For a 3:07:09 PM time, substring 13,8 is "
            ' 3:07:09", LTRIM makes it "3:07:09", and substring 25,2 adds "PM". A NULL date yields
            ' NULL.
            Dim strQuery As String = "SELECT user_sync_options.*,CONVERT(varchar,last_sync_contacts,101) + ' ' + LTRIM(substring(convert(varchar(20), last_sync_contacts, 9), 13, 8)) + ' ' + substring(convert(varchar(30),  last_sync_contacts, 9), 25, 2)  AS LastSyncContacts, "
            strQuery &= "CONVERT(varchar,last_sync_events,101) + ' ' + LTRIM(substring(convert(varchar(20), last_sync_events, 9), 13, 8)) + ' ' + substring(convert(varchar(30),  last_sync_events, 9), 25, 2)  AS LastSyncEvents,"
            strQuery &= "CONVERT(varchar,last_sync_emails,101) + ' ' + LTRIM(substring(convert(varchar(20), last_sync_emails, 9), 13, 8)) + ' ' + substring(convert(varchar(30),  last_sync_emails, 9), 25, 2)  AS LastSyncEmails "
            strQuery &= "FROM [user_sync_options] WHERE user_id = '" & Session("gs_user_id").ToString.Trim.Replace("'", "''") & "';"
            Dim dtData As DataTable = TypeHelper.gf_GetDataTable(strQuery)
            If Not dtData Is Nothing AndAlso dtData.Rows.Count > 0 Then
                If dtData(0).Item("use_sync_flag").ToString = "1" Then
                    If dtData(0).Item("sync_contacts_flag").ToString = "1" Then
                        chkcontacts.Checked = True
                    End If
                    If dtData(0).Item("sync_emails_flag").ToString = "1" Then
                        chkemails.Checked = True
                    End If
                    If dtData(0).Item("sync_events_flag").ToString = "1" Then
                        chkevents.Checked = True
                    End If
                    pnlsyncchkoptions.Visible = True
                    pnlsyncmsg.Visible = False
                    hdnissyncenable.Value = 1
                    ' Every export file path below is built from this folder, so sync_folder must
                    ' not end with a slash, or the paths get a double slash.
                    hdnexports.Value = dtData(0).Item("sync_folder") & "" & "/Applescript/Exports/"

                    'Added new feature to Upload attachment to server through sync application
                    hdnattachments_contact.Value = dtData(0).Item("sync_folder") & "" & "/Applescript/Attachments_Contact/"
                    hdnattachments_event.Value = dtData(0).Item("sync_folder") & "" & "/Applescript/Attachments_Event/"
                    hdnattachments_email.Value = dtData(0).Item("sync_folder") & "" & "/Applescript/Attachments_Email/"
                    hdnappPath.Value = dtData(0).Item("sync_folder") & "" & "/Applescript/Application/"


                    ' The comparison is exact and case-sensitive. Any other value, including empty
                    ' or NULL, selects "sync_id_apple".
                    If dtData(0).Item("mac_contacts_client") & "" = "Entourage" Then
                        hdncontactSyncID.Value = "sync_id_entourage"
                    Else
                        hdncontactSyncID.Value = "sync_id_apple"
                    End If
                    If dtData(0).Item("mac_events_client") & "" = "Entourage" Then
                        hdneventSyncID.Value = "sync_id_entourage"
                    Else
                        hdneventSyncID.Value = "sync_id_apple"
                    End If
                    If dtData(0).Item("mac_email_client") & "" = "Entourage" Then
                        hdnmailSyncID.Value = "sync_id_entourage"
                    Else
                        hdnmailSyncID.Value = "sync_id_apple"
                    End If
                    hdnapp.Value = dtData(0).Item("sync_folder") & "" & "/Applescript/Application/Sync Manager.app"
                    ' The file names are appended directly to hdnexports, which already ends in
                    ' "/".
                    hdncontact.Value = hdnexports.Value & "AO_Contact.mer"
                    hdnevent.Value = hdnexports.Value & "AO_Event.mer"
                    hdnemail.Value = hdnexports.Value & "AO_EMail.mer"
                    hdntask.Value = hdnexports.Value & "AO_Task.mer"
                    hdnpost.Value = hdnexports.Value & "AO_Post.mer"
                    hdnnote.Value = hdnexports.Value & "AO_Note.mer"
                    hdndeleted.Value = hdnexports.Value & "AO_Deleted_Items.mer"
                    ' Appending "" turns a NULL formatted date (DBNull) into an empty string.
                    hdnLastSyncContacts.Value = dtData(0).Item("lastsynccontacts") & ""
                    hdnLastSyncEvents.Value = dtData(0).Item("lastsyncevents") & ""
                    hdnLastSyncEmails.Value = dtData(0).Item("lastsyncemails") & ""
                    hdnContactSyncApp.Value = dtData(0).Item("mac_contacts_client") & ""
                    hdnEventSyncApp.Value = dtData(0).Item("mac_events_client") & ""
                    hdnEmailSyncApp.Value = dtData(0).Item("mac_email_client") & ""
                    hdnSyncFolder.Value = dtData(0).Item("sync_folder") & ""
                    hdnFlagUploadAttachments.Value = dtData(0).Item("flag_upload_attachment_on_server") & ""

                    ' Setting Sync Utility file last modified date to sync Utility MDT field
                    Try
                        ' The path resolves relative to this page. Any exception, such as an
                        ' invalid path, leaves "NA" instead of a time.
                        hdnSyncUtilityMDT.Value = File.GetLastWriteTime(Server.MapPath("../Sync/BRINOMEX_SyncApplication.zip")).ToString("MM/dd/yyyy hh:mm:ss")
                    Catch ex As Exception
                        hdnSyncUtilityMDT.Value = "NA"
                    End Try
                    hdnAutoArchiveMails.Value = dtData(0).Item("flag_auto_sync_emails") & ""
                Else
                    pnlsyncchkoptions.Visible = False
                    pnlsyncmsg.Visible = True
                    hdnissyncenable.Value = 0
                End If
            Else
                pnlsyncchkoptions.Visible = False
                pnlsyncmsg.Visible = True
                hdnissyncenable.Value = 0
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.TraceError(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Returns the server's local zone and current time as KEY:value pairs, each followed by "|.".
    ''' Spaces in the zone name become "#", so a zone "A B" appears as "ZONEID:A#B|.". Numbers are
    ''' not zero-padded, so month 3 is "MONTH:3|.".
    ''' </summary>
    Public Shared Function gf_GetServerTimeZoneInfo() As String
        Dim curTimeZone As System.TimeZone = System.TimeZone.CurrentTimeZone
        Dim st As String = ""
        ' StandardName is used even while daylight saving time is in effect.
        st = "ZONEID:" & curTimeZone.StandardName.Replace(" ", "#") & "|."
        Dim dtNow As DateTime = DateTime.Now
        st &= "YEAR:" & dtNow.Year & "|."
        st &= "MONTH:" & dtNow.Month & "|."
        st &= "DAY:" & dtNow.Day & "|."
        st &= "HOUR:" & dtNow.Hour & "|."
        st &= "MINUTE:" & dtNow.Minute & "|."
        st &= "SECOND:" & dtNow.Second & "|."
        st &= "MILLISECOND:" & dtNow.Millisecond & "|."
        Return st
    End Function
End Class
