' Runs the contact edit page, which loads an existing contact or starts a new one, builds its
' address tabs, and saves address changes as the user switches tabs. On the first request,
' Page_Load reads the contact id from the query string and fills the lookup lists, the tabs and
' the document iframe. On later postbacks it branches on the form field named by postEventSourceID
' to open maps, reload after a sync, or print envelopes and labels. Async postbacks pass their
' argument to fp_DoTabOperations, which switches, deletes or saves address tabs.
' ViewState("ContactId") is the shared state: it is mirrored to Session("ContactId") and feeds
' every query.
#Region "Imports"
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports AjaxControlToolkit
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.Mail.SmtpMail
Imports System.Data
Imports System.Drawing.Color
Imports System.Security.Cryptography
Imports System.Object
Imports System.Drawing
Imports System.Math
Imports System.Web.HttpServerUtility
Imports System.Web.UI.ScriptManager
Imports BQTimeLock2015Netx64

#End Region

Partial Public Class ContactEdit
    Inherits System.Web.UI.Page

#Region "Page Load"

    ''' <summary>
    ''' Checks the session on every request, sets up the page on the first load, and then runs the
    ''' postback branches. Exceptions raised after the session check go to one Catch, which shows
    ''' the message through Alert.Show.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

        'check to see if user is still logged in
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            'user is no longer logged in
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' In HOST mode the sync and Outlook checkboxes are hidden.
        hdnAOMode.Value = Session("Mode")
        If hdnAOMode.Value = "HOST" Then
            chkSync.Visible = False
            chkOutlook.Visible = False
        End If

        ' These hidden fields expose the product flavor and mode to client script.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        Try

            If Not IsPostBack Then
                fp_SetMacSetting()
                ' A missing parameter compares equal to "" in VB, so it falls through to a new
                ' contact. Only the text before the first "?" is kept, so "abc?x=1" stores "abc".
                If Request.QueryString("ContactId") <> "" Then
                    If Request.QueryString("ContactId").Contains("?") Then
                        Dim strContactId() As String
                        strContactId = Request.QueryString("ContactId").Split("?")
                        ViewState("ContactId") = strContactId(0)
                    Else
                        ViewState("ContactId") = Request.QueryString("ContactId")
                    End If
                    Session("ContactId") = ViewState("ContactId")
                    ' data_set is checked right after the load call. An id with no matching row is
                    ' treated as a new contact. When data_set has no tables at all, the Else
                    ' branch still loads the first address tab.
                    fp_viewcontactdetails(ViewState("ContactId"))
                    If data_set.Tables.Count > 0 AndAlso data_set.Tables(0).Rows.Count = 0 Then
                        fp_NewContact()
                    Else
                        fp_GetAddressDetails("#t1")
                    End If

                Else
                    fp_NewContact()
                End If


                ' A "cancel" value marks a return from a search page. The text after the first "@"
                ' is taken as the contact id, so "Contact_Log@123" reloads contact "123" and
                ' overrides the id read from ContactId.
                If Not (Request.QueryString("cancel") Is Nothing) AndAlso Request.QueryString("cancel") <> "" Then
                    fp_SelectTabOnSearchReturn()

                    If Request.QueryString("cancel").IndexOf("@") <> -1 Then
                        ViewState("ContactId") = Request.QueryString("cancel").Substring(Request.QueryString("cancel").IndexOf("@") + 1)
                        Session("ContactId") = ViewState("ContactId")

                        If Not (ViewState("ContactId") Is Nothing) AndAlso ViewState("ContactId") <> "" Then

                            fp_viewcontactdetails(ViewState("ContactId"))
                            fp_GetAddressDetails("#t1")
                        End If
                    End If
                End If
                ' These steps run on every first load, for new and existing contacts alike.
                ' hdnSelectedTab is reset to the first tab after the tabs are built.
                fp_FillEnvelopesAndLabels()
                fp_GetTabs()
                hdnSelectedTab.Value = "#t1"
                fp_GetDatForAjaxSearch()
                fp_getFormat()
                fp_FillContactCommunication()

                'Code is added to manage Project DOCS
                If TimeLockRegLic.gs_ProdFlavorFullName.ToUpper <> "BASIC" Then
                    If HttpContext.Current.Session("Mode") = "HOST" Then
                        ifContact.Attributes.Add("src", "Contact_Log.aspx")
                    Else
                        ifContact.Attributes.Add("src", "Contact_Documents.aspx")
                    End If
                End If

                'Code is added to work on Shortcut Menu
                If Not Request.QueryString("PanelToShow") Is Nothing Then
                    ' Both query values are passed through JavaScriptStringEncode before they are
                    ' placed inside the script's string literals.
                    Page.ClientScript.RegisterStartupScript(GetType(ContactEdit), "Function Call", "<script language=Javascript> openContactDetils('" & HttpUtility.JavaScriptStringEncode(Request.QueryString("PanelToShow")) & "','" & HttpUtility.JavaScriptStringEncode(Request.QueryString("InnerLink")) & "'); </script>")

                End If

                ' For a new contact the page view is recorded with a ViewState id that is still
                ' Nothing.
                AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Contacts, "EditContact", ViewState("ContactId"))
            End If

            ' This portion is used for the form post event because of the ajax update panel
            If Me.Page.IsPostBack AndAlso Not IsNothing(Request.Form(postEventSourceID)) Then

                ' The map branch needs a saved contact. Otherwise it registers an alert instead of
                ' opening a window.
                If (Request.Form(postEventSourceID).Trim = "StreetMap") Or (Request.Form(postEventSourceID).Trim = "Direction") Then
                    Dim PrimaryAddress As String()
                    PrimaryAddress = hdnTabName.Value.Split("#")
                    Dim sTabName As String
                    Dim iTabid As Integer
                    ' The tab index is the last character of hdnSelectedTab, with "0" treated as
                    ' tab 1. hdnTabName holds "#"-separated names, so "#t3" picks
                    ' PrimaryAddress(2). A non-numeric last character makes CInt throw, which the
                    ' outer Catch shows.
                    If CInt(Microsoft.VisualBasic.Right(hdnSelectedTab.Value, 1)) = 0 Then
                        iTabid = 1
                    Else
                        iTabid = Right(hdnSelectedTab.Value, 1)
                    End If
                    ' If hdnTabName has fewer "#"-separated parts than the tab index, the index is
                    ' out of range and the outer Catch shows the error.
                    sTabName = PrimaryAddress(iTabid - 1).ToString

                    If String.IsNullOrEmpty(Session("ContactId")) Then

                        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "Alert", "alert('this contact is not saved in the database');", True)


                    Else
                        Dim sURL As String
                        If Request.Form(postEventSourceID).Trim = "StreetMap" Then

                            ' Both map kinds register their script under the same key, "map", and
                            ' open the URL built for this contact and tab name.
                            sURL = gf_getMapURL(Session("ContactId"), "StreetMap", sTabName)
                            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "map", "window.open('" + sURL + "');", True)

                        Else
                            sURL = gf_getMapURL(Session("ContactId"), "Direction", sTabName)
                            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "map", "window.open('" + sURL + "');", True)
                        End If
                    End If

                Else
                    If Request.Form(postEventSourceID).Trim.ToUpper = "SYNC" Then   'in IE postEventSourceID is SYNC, FF is sync

                        'do display of the contact info again 
                        Dim temp As Guid
                        ' The reload runs only when the ViewState id parses as a Guid, so a new,
                        ' unsaved contact skips it.
                        If Guid.TryParse(ViewState("ContactId"), temp) Then

                            fp_viewcontactdetails(ViewState("ContactId"))
                            fp_GetAddressDetails(hdnSelectedTab.Value)

                            'Since after reassign, some info may have been moved with this contact taken off.
                            'So Recurring and Reminder info gotta be rebinded
                            fp_FillContactCommunication()
                            'end
                            If Not (Request.QueryString("PanelToShow") Is Nothing) Then
                                Page.ClientScript.RegisterStartupScript(GetType(ContactEdit), "Function Call", "<script language=Javascript> openContactDetils('" & HttpUtility.JavaScriptStringEncode(Request.QueryString("PanelToShow")) & "','" & HttpUtility.JavaScriptStringEncode(Request.QueryString("InnerLink")) & "'); </script>")

                            End If
                        End If

                    ElseIf (Request.Form(postEventSourceID).Trim = "imgEnvelope") Then

                        ' The kind passed in, "Envelope" or "Label", chooses which print runs.
                        fp_PrintEnvelopesAndLabels("Envelope")

                    ElseIf (Request.Form(postEventSourceID).Trim = "imgLabel") Then

                        fp_PrintEnvelopesAndLabels("Label")
                    End If

                End If
            End If

            'Getting only extra data of the Updatepanel (scriptmanager in page is set to AsynPostbackTrigger to call when server-control is clicked -of type ASP... hardwired event calls here) --> postEventArgumentID -holds the argument
            If ScriptManager_Contact.IsInAsyncPostBack Then
                ' Every async postback registers ReassignList on the client. It then hands the
                ' argument carried in postEventArgumentID to the tab dispatcher.
                ScriptManager.RegisterStartupScript(Me.Page, Me.GetType(), "", "javascript: ReassignList();", True)
                Dim sEventargument As String
                sEventargument = Request.Params(postEventArgumentID)

                Call fp_DoTabOperations(sEventargument)
            End If
            'End Getting only extra data of the Updatepanel

            fp_HasInvoicesTransactions()

            ' hdnIDcollection takes the id list saved from the contact list when there is one, and
            ' otherwise just this contact's id.
            hdncurrentID.Value = ViewState("ContactId")
            If Not Session("ContactListIDs") Is Nothing Then
                hdnIDcollection.Value = Session("ContactListIDs")

            Else
                hdnIDcollection.Value = ViewState("ContactId")

            End If

            ' The current address id is copied from the hidden field on every request, postbacks
            ' included.
            ViewState("address_id") = hdnCurrentAddressID.Value
        Catch ex As Exception
            Alert.Show(ex.Message)
        End Try
    End Sub

#End Region

#Region "Put User Code to Initialize the Page Here"
    ''' <summary>
    ''' Fills the label and envelope dropdowns from document templates that have a parent_id, then
    ''' preselects the client's standard template by title. The SQL replace prefixes "copy" to the
    ''' file name inside the path, so "\\srv\t\A.docx" with file name "A.docx" becomes
    ''' "\\srv\t\copyA.docx".
    ''' </summary>
    Sub fp_FillEnvelopesAndLabels()

        ' fs-5145 AOFusion - Preference: Label Template for Enrolling Client
        ' previously in page load, done once and not in post back, check shortcut menu on this page

        Dim ls_sql As String
        Dim dt As DataTable
        Dim dt_printer As DataTable
        Dim strStandardEnvelopeFile As String

        ' Only the first preferences row for the client is read, and it is reused for both
        ' dropdowns.
        ls_sql = "SELECT standard_label,standard_envelope FROM preferences_printer WHERE ol_client_id = '" & Session("gs_ol_client") & "';"
        dt_printer = New DataTable
        dt_printer = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), ls_sql)

        ls_sql = "SELECT file_title,replace(file_unc_path,file_name,'copy' + file_name) as file_unc_path " &
             "FROM pref_document_template WHERE is_label=1 AND parent_id IS NOT NULL " &
             "ORDER BY file_title;"
        dt = New DataTable
        dt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), ls_sql)
        If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then

            ddLabel.DataSource = dt
            ddLabel.DataTextField = "file_title"
            ddLabel.DataValueField = "file_unc_path"
            ddLabel.DataBind()

            ' A default is applied only when the list is bound and the preference is non-empty. A
            ' title with no matching item leaves the list's first item selected.
            If Not dt_printer Is Nothing AndAlso dt_printer.Rows.Count > 0 Then
                strStandardEnvelopeFile = dt_printer.Rows(0).Item("standard_label").ToString
                If Not strStandardEnvelopeFile = "" Then

                    ' Selects the bound item whose display text matches the preference, so its
                    ' value, the template path, matches too.
                    Dim liLabel As ListItem = ddLabel.Items.FindByText(strStandardEnvelopeFile)
                    If Not liLabel Is Nothing Then
                        ddLabel.ClearSelection()
                        liLabel.Selected = True
                    End If

                End If
            End If
        End If

        ls_sql = "SELECT file_title,replace(file_unc_path,file_name,'copy' + file_name)as file_unc_path " &
             "FROM pref_document_template WHERE is_envelope=1 AND parent_id IS NOT NULL " &
             "ORDER BY file_title;"
        ' dt is reused for the envelope query. An empty result leaves ddEnvelope unbound.
        dt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), ls_sql)
        If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then

            ddEnvelope.DataSource = dt
            ddEnvelope.DataTextField = "file_title"
            ddEnvelope.DataValueField = "file_unc_path"
            ddEnvelope.DataBind()

            If Not dt_printer Is Nothing AndAlso dt_printer.Rows.Count > 0 Then
                strStandardEnvelopeFile = dt_printer.Rows(0).Item("standard_envelope").ToString
                If Not strStandardEnvelopeFile = "" Then

                    Dim liEnvelope As ListItem = ddEnvelope.Items.FindByText(strStandardEnvelopeFile)
                    If Not liEnvelope Is Nothing Then
                        ddEnvelope.ClearSelection()
                        liEnvelope.Selected = True
                    End If

                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Maps the "cancel" value to an iframe page by substring, and the first match in the order
    ''' listed wins. If nothing matches, an empty page name is passed to openContactDetils.
    ''' </summary>
    Sub fp_SelectTabOnSearchReturn()

        Dim ls_PageName As String = ""

        If Request.QueryString("cancel").Contains("Contact_Documents") Then
            ls_PageName = "Contact_Documents.aspx"
        ElseIf Request.QueryString("cancel").Contains("Contact_Event") Then
            ls_PageName = "Contact_Event.aspx"
        ElseIf Request.QueryString("cancel").Contains("Contact_Projects") Then
            ls_PageName = "Contact_Projects.aspx"
        ElseIf Request.QueryString("cancel").Contains("Contact_Miscellaneous") Then
            ls_PageName = "Contact_Miscellaneous.aspx"
        ElseIf Request.QueryString("cancel").Contains("Contact_Invoice") Then
            ls_PageName = "Contact_Invoice.aspx"
        ElseIf Request.QueryString("cancel").Contains("Contact_Transaction") Then
            ls_PageName = "Contact_Transaction.aspx"
        ElseIf Request.QueryString("cancel").Contains("Contact_Log") Then
            Dim LogTabCancel As String()
            ls_PageName = "Contact_Log.aspx"
            ' For the log page, the text after the first "^^" is stored as the log tab. For
            ' example, "Contact_Log^^Notes" sets hdnLogTab to "Notes".
            If Request.QueryString("cancel").Contains("^^") Then
                LogTabCancel = Microsoft.VisualBasic.Split(Request.QueryString("cancel"), "^^")
                hdnLogTab.Value = LogTabCancel(1)
            End If
        End If

        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "setIframe", "javascript:openContactDetils('" + ls_PageName + "');", True)

    End Sub
    Private Sub fp_SetMacSetting()

        ' The Outlook checkbox caption comes from Contact.gf_GetMACSetting.
        chkOutlook.Text = Contact.gf_GetMACSetting()

    End Sub
    'if contact has existing noninvoiced project then  do not allow user to deactvate it.
    Private Sub fp_HasInvoicesTransactions()
        ' Sets Hidden_chkbilling by checking projects first, then invoices, then transactions. Any
        ' project gives "hasProject", which skips the other checks. With zero invoices, zero
        ' transactions give "no" and any other count gives "yes". A non-zero invoice count gives
        ' "yes", and an empty invoice result leaves the value unchanged.
        Dim strHasProject As String = ""
        ' A new contact, not saved yet, has no id and no projects, invoices or transactions.
        If Me.ViewState("ContactId") Is Nothing Then Exit Sub

        ' Single quotes in the id are doubled before it is put inside the SQL literal.
        Dim strSQL As String = "SELECT COUNT(contact_id) FROM project WHERE contact_id='" & Me.ViewState("ContactId").ToString.Replace("'", "''") & "'"
        ' Appending "" turns a Nothing result into "", so the IsNumeric test sees a string.
        strHasProject = mdlData.gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal")) & ""
        If IsNumeric(strHasProject) AndAlso CInt(strHasProject) > 0 Then
            Hidden_chkbilling.Value = "hasProject"
            Exit Sub
        End If


        strSQL = "SELECT COUNT(contact_id) FROM invoice WHERE contact_id='" & Me.ViewState("ContactId").ToString.Replace("'", "''") & "'"
        strHasProject = mdlData.gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal"))
        If strHasProject <> "" Then
            If IsNumeric(strHasProject) AndAlso CInt(strHasProject) = 0 Then
                strSQL = "SELECT COUNT(contact_id) FROM transaction_table WHERE contact_id='" & Me.ViewState("ContactId").ToString.Replace("'", "''") & "'"
                strHasProject = mdlData.gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal"))
                If CInt(strHasProject) = 0 Then
                    Hidden_chkbilling.Value = "no"
                Else
                    Hidden_chkbilling.Value = "yes"
                End If
            Else
                Hidden_chkbilling.Value = "yes"
            End If
        End If
    End Sub
    ''' <summary>
    ''' Loads four value lists into Session under the keys used by the ajax search boxes. Each list
    ''' is a single "ID" column sorted in descending order, with the row count limited by
    ''' Session("MaximumRecords").
    ''' </summary>
    Private Sub fp_GetDatForAjaxSearch()

        ls_SQL = "SELECT [description] as ID From [value_lists_values] WHERE vl_id= 8 ORDER BY description DESC;"
        Session("Contact_Salutation") = gf_GetDataTable(Session("cnGlobal"), ls_SQL, 0, DataRowType.Anyrows, Session("MaximumRecords"), True)


        ls_SQL = "SELECT [description] as ID From [value_lists_values] WHERE vl_id= 2 ORDER BY description DESC;"
        Session("Contact_Types") = gf_GetDataTable(Session("cnGlobal"), ls_SQL, 0, DataRowType.Anyrows, Session("MaximumRecords"), True)

        ls_SQL = "SELECT [description] as ID From [value_lists_values] WHERE vl_id= 10 ORDER BY description DESC;"
        Session("State") = gf_GetDataTable(Session("cnGlobal"), ls_SQL, 0, DataRowType.Anyrows, Session("MaximumRecords"), True)


        ls_SQL = "SELECT [description] as ID From [value_lists_values] WHERE vl_id= 11 ORDER BY description DESC;"
        Session("Country") = gf_GetDataTable(Session("cnGlobal"), ls_SQL, 0, DataRowType.Anyrows, Session("MaximumRecords"), True)
    End Sub
    Private Sub fp_AddAttributes()
    End Sub
    ''' <summary>
    ''' Dispatches on the async argument. "#t&lt;n&gt;" switches to address tab n, "#c&lt;n&gt;"
    ''' deletes tab n, and any other non-empty argument goes to fp_SaveAddressDetails. An empty
    ''' argument does nothing.
    ''' </summary>
    Private Sub fp_DoTabOperations(ByVal sEventArguments As String)

        Dim ls_Tabaddressid As String
        Dim ls_Communication As String

        If Not sEventArguments = "" Then
            If sEventArguments.StartsWith("#t") Then
                ' if this contact not saved, don't get addresses
                If Not (ViewState("ContactId") Is Nothing AndAlso Not ViewState("ContactId") & "" <> "") Then

                    ' When a change was confirmed, the previous tab's address is looked up by its
                    ' tab number ("#t2" gives 2), updated, and saved before the new tab loads. The
                    ' flag is then reset so the next switch does not save again.
                    If hdnConfirmTabChange.Value = "true" AndAlso Not hdnPreviousTab.Value = "" Then

                        ls_Tabaddressid = mdlData.gf_ExecuteQueryScalar("Select address_id FROM address WHERE contact_id = '" & Me.ViewState("ContactId").ToString.Replace("'", "''") &
                               "' AND tab_number=" & CInt(hdnPreviousTab.Value.Substring(2, 1)) & "", Session("cnGlobal"))

                        If Not ls_Tabaddressid = "" Then
                            fp_UpdateAddressDetails(ls_Tabaddressid)
                            btnSave_Click(Nothing, Nothing)
                        End If
                        hdnConfirmTabChange.Value = "false"
                        fp_GetAddressDetails(sEventArguments)
                    Else
                        ' With no pending change, the tab names and count are cleared before
                        ' fp_GetTabs rebuilds them.
                        fp_GetAddressDetails(sEventArguments)
                        hdnTabName.Value = ""
                        hdnTabCount.Value = ""
                        fp_GetTabs()
                    End If
                Else
                    If hdnConfirmTabChange.Value = "true" Then
                        lnk_save_Click(Nothing, Nothing)

                    End If
                End If


                ' refresh communication details
                fp_FillContactCommunication()

                ' The argument is read again from the request and stored as the selected tab.
                hdnSelectedTab.Value = Request.Params(postEventArgumentID).ToString
                ' The client-side script shows the invoice and transaction tabs only for contacts
                ' that fp_IsClient reports as clients.
                If fp_IsClient() = True Then

                    ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "ShowHidePanels", "ShowInvoiceAndTransactionTabs(true)", True)
                Else
                    ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "ShowHidePanels", "ShowInvoiceAndTransactionTabs(false)", True)
                End If

            ElseIf sEventArguments.StartsWith("#c") Then

                hdnTabName.Value = ""
                hdnTabCount.Value = ""
                Dim objAddress As New ContactAddressdetails

                Dim objcommunication As New ContactCommunicationDetails
                fp_GetAddressDetails(Request.Params(postEventArgumentID), True)

                ' The tab's address id is looked up before the delete, so the communication rows
                ' tied to that address can be removed afterwards. If the lookup returns nothing,
                ' Guid.Parse throws and Page_Load's Catch shows the message.
                ls_Communication = mdlData.gf_ExecuteQueryScalar("SELECT address_id FROM address WHERE contact_id = '" & Me.ViewState("ContactId").ToString.Replace("'", "''") &
                               "' AND tab_number=" & CInt(sEventArguments.Substring(2, 1)), Session("cnGlobal"))

                ' The last character of the argument is passed as the tab number, so "#c3" deletes
                ' tab 3.
                objAddress.DeleteAddressDetails(Guid.Parse(ViewState("ContactId")), Right(sEventArguments, 1))
                objcommunication.DeleteCommmunicationDetailsOfAddressTab(Guid.Parse(ls_Communication))

                ' After the delete, tab 1 is selected, the tabs and communication details are
                ' rebuilt, and InitialSetup runs on the client.
                fp_AfterRecordDelete()
                hdnSelectedTab.Value = "#t1"
                fp_GetTabs()
                fp_FillContactCommunication()
                ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "alertme", "InitialSetup();", True)
            Else
                ' Arguments without a "#t" or "#c" prefix are saved as address details, with the
                ' flags False and True.
                fp_SaveAddressDetails(sEventArguments, False, True)

            End If
        End If

    End Sub

#End Region


End Class
