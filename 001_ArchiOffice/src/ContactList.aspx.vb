Imports System.Web
Imports System.Xml.XPath
Imports System.Text.RegularExpressions
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports LorleNia
Imports System.Data.SqlClient
Imports System.Data.DataView
Imports System.Globalization
Imports System.Collections.Generic
Imports System.Linq
Imports System.Web.UI.WebControls.WebControl
Imports LorleNia.mdlData
Imports TimeLock
Imports System.Security.Cryptography
Imports ArchiOffice.mdlGlobalConstants
Imports ArchiOffice.mdlGlobalDeclarations
Imports ArchiOffice.mdlGlobalProcs
Imports ArchiOffice.mdlGlobalFunctions
Imports LorleNia.Search
''' <summary>
''' Code-behind for the contact list page. It binds gridContacts either to the current user's
''' contacts or to all contacts, filters them with the Find box, and keeps each user's chosen sort
''' between visits. It also handles deleting rows and assigning a picked contact to an event, user,
''' project or log record.
''' </summary>
Public Class ContactList
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Page-level SQL buffer used only by cmdFind_Click, first for the match count and then for the
    ''' search query; fp_BindContactGrid declares its own local of the same name instead.
    ''' </summary>
    Dim ls_SQL As String = ""
    ''' <summary>
    ''' Receives the search result in cmdFind_Click, which also puts it into ViewState so that
    ''' paging and sorting can reuse it.
    ''' </summary>
    Dim dt As DataTable = Nothing
    ''' <summary>
    ''' Shared select list that ends in " FROM ", so callers append the table source. primary_com
    ''' takes the sort_order 1 communication of the contact's tab 1 address and adds " x " plus the
    ''' extension only when the trimmed extension is non-blank. For example, description 555-1234
    ''' with extension 12 gives "555-1234 x 12", and a blank extension gives "555-1234". Here
    ''' clc_flag_active is read from the contact column, unlike the per-user flag built in
    ''' fp_BindContactGrid.
    ''' </summary>
    Public Shared gs_SQL As String = "SELECT DISTINCT contact.contact_id, " & _
                            "contact.clc_flag_active, contact.clc_contact_name_display" & _
                            " as contact_name,contact.created_by_id,contact.company_name, contact.job_title, contact.contact_type, contact.clc_flag_billing," & _
                             " (SELECT TOP 1  co.description + ISNULL((CASE WHEN LTRIM(RTRIM(co.extension)) >'' THEN ' x ' + co.extension ELSE NULL END), '') " & _
                              "	FROM contact c2 INNER JOIN address a ON c2.contact_id = a.contact_id AND a.tab_number = 1 " & _
                                " INNER JOIN communications co ON a.address_id = co.address_id AND co.sort_order = 1 LEFT OUTER JOIN pref_communication_types p ON co.communication_type_id = p.communication_type_id " & _
                                 " WHERE c2.contact_id = Convert (varchar(100), contact.contact_id )) primary_com " & _
                                  " FROM "
    ''' <summary>
    ''' The session check comes first because Response.End stops the request before any grid work or
    ''' security lookup runs for an expired session.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        AOCulture.gf_SetUserPageView(Me, LorleNia.Security.SecModules.Contacts)

        ' Puts the product flavor and mode into hidden fields so the page's client script can read
        ' them.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        ' Every exception in this block is caught and ignored, so a failed lookup or bind still
        ' renders the page, with the grid left unbound.
        Try
            ' Column 9 is the per-row assign/add action. It is shown only when the page is opened
            ' in AddContact or AssignContact mode.
            If Request.QueryString("AssignContact") <> Nothing Or Request.QueryString("AddContact") <> Nothing Then
                gridContacts.Columns(9).Visible = True
            Else
                gridContacts.Columns(9).Visible = False
            End If

            ' AddContact is tested first, so it wins when both keys are present. HiddenAssign
            ' passes the chosen mode to the client.
            If Request.QueryString("AddContact") <> Nothing Then
                gridContacts.Columns(9).HeaderText = "Add"
                HiddenAssign.Value = "Add"
            ElseIf Request.QueryString("AssignContact") <> Nothing Then
                gridContacts.Columns(9).HeaderText = "Assign"
                HiddenAssign.Value = "Assign"
            End If

            If Session("ID") <> Session.SessionID Then
                Me.MaintainScrollPositionOnPostBack = False
                gp_DisplaySessionTimeOutMessage()
                Response.Write(gs_SessionExpireMessageRoot)
                Response.End()
            End If
            ' Runs only on the first request. The security array stored here is read later by
            ' position: index 2 allows deleting one's own contacts and index 3 allows deleting
            ' other users' contacts.
            If Not Page.IsPostBack Then
                'security
                Session("SecContact") = LorleNia.Security.gf_getSecurity(LorleNia.Security.SecModules.Contacts)

                ' Must run before any bind so that ViewState("OrderBy") already holds the saved or
                ' default sort.
                fp_getGridSortOrder()

                ' Only the values MyList and FindAll bind anything. Any other List value leaves
                ' the grid unbound.
                If Not Request.QueryString("List") Is Nothing Then
                    If Request.QueryString("List") = "MyList" Then
                        ViewState("ListType") = "MyList"
                        fp_BindContactGrid(, "MyList")
                    ElseIf Request.QueryString("List") = "FindAll" Then
                        ViewState("ListType") = "All"
                        fp_BindContactGrid(, "All")
                    End If
                Else
                    ' With no List key, the user's own list is shown. If it has no rows, the page
                    ' falls back to all contacts, so a new user never starts on an empty grid.
                    fp_BindContactGrid(, "MyList")
                    ViewState("ListType") = "MyList"
                    ' The late-bound ToTable call resolves on a DataView, the type
                    ' fp_BindContactGrid leaves in DataSource when OrderBy is set and the bound
                    ' source is a DataTable.
                    If gridContacts.DataSource.ToTable.Rows.Count = 0 Then
                        fp_BindContactGrid(, "All")
                        ViewState("ListType") = "All"
                    End If
                End If
                AOCulture.gf_SaveUserPageView((Me), LorleNia.Security.SecModules.Contacts, "List", "")
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Binds the grid by one of two paths. When pSearchDatatable is supplied, the stored Find
    ''' result is re-sorted in memory. Otherwise SQL is built for pListType, where "" is treated as
    ''' MyList. bForceBind matters only when the page was opened with requestFromSearch. After
    ''' either path, the total row count is sent to the client footer script.
    ''' </summary>
    Private Sub fp_BindContactGrid(Optional ByVal bForceBind As Boolean = False,
                                   Optional ByVal pListType As String = "",
                                       Optional ByVal pSearchDatatable As DataTable = Nothing)
        Dim li_TotalRecords As Single
        If Not pSearchDatatable Is Nothing Then
            Dim dv As DataView
            Dim dt As DataTable
            dt = pSearchDatatable
            If Not dt Is Nothing Then
                dv = New DataView(dt)
                ' OrderBy is used directly as the DataView sort, for example "contact_name DESC".
                If Not Me.ViewState("OrderBy") Is Nothing Then
                    dv.Sort = ViewState("OrderBy")
                End If

                gridContacts.DataSource = dv
                gridContacts.DataBind()
            End If
        Else

            Dim strSQL As String = ""
            Dim dt As New DataTable, ls_SQL As String
            ' "All" starts from contact and left-joins only the current user's user_contact row,
            ' so every contact appears once with flag 1 if it is in the user's list and 0 if not.
            ' "MyList" inner-joins instead and keeps only rows with ol_client_id 1. For example,
            ' with contacts A and B where the user has A: All gives A(1) and B(0), while MyList
            ' gives only A(1).
            Select Case pListType
                Case "All"
                    ls_SQL = "SELECT DISTINCT contact.contact_id," & _
                    "(CASE WHEN UC.user_id ='" & System.Web.HttpContext.Current.Session("gs_user_id") & "' THEN 1 " & _
                    " ELSE 0 END) as clc_flag_active, contact.clc_contact_name_display" & _
                            " as contact_name,contact.created_by_id,contact.company_name, contact.job_title, contact.contact_type, contact.clc_flag_billing ," & _
                             " (SELECT TOP 1  co.description + ISNULL((CASE WHEN LTRIM(RTRIM(co.extension)) >'' THEN ' x ' + co.extension ELSE NULL END), '') " & _
                              "	FROM contact c2 INNER JOIN address a ON c2.contact_id = a.contact_id AND a.tab_number = 1 " & _
                                " INNER JOIN communications co ON a.address_id = co.address_id AND co.sort_order = 1 LEFT OUTER JOIN pref_communication_types p ON co.communication_type_id = p.communication_type_id " & _
                                 " WHERE c2.contact_id = Convert (varchar(100), contact.contact_id )) primary_com " & _
                                  " FROM "

                    strSQL = ls_SQL & "contact " & _
                                    " LEFT JOIN " & _
                                    " user_contact UC " & _
                                    " ON contact.contact_id = UC.contact_id " & _
                                    " AND uC.user_id='" & System.Web.HttpContext.Current.Session("gs_user_id") & "'"
                Case "MyList", ""
                    ls_SQL = "SELECT DISTINCT contact.contact_id," & _
                     "(CASE WHEN UC.user_id ='" & System.Web.HttpContext.Current.Session("gs_user_id") & "' THEN 1 " & _
                     " ELSE 0 END) as clc_flag_active, contact.clc_contact_name_display" & _
                             " as contact_name,contact.created_by_id,contact.company_name, contact.job_title, contact.contact_type, contact.clc_flag_billing ," & _
                              " (SELECT TOP 1  co.description + ISNULL((CASE WHEN LTRIM(RTRIM(co.extension)) >'' THEN ' x ' + co.extension ELSE NULL END), '') " & _
                               "	FROM contact c2 INNER JOIN address a ON c2.contact_id = a.contact_id AND a.tab_number = 1 " & _
                                 " INNER JOIN communications co ON a.address_id = co.address_id AND co.sort_order = 1 LEFT OUTER JOIN pref_communication_types p ON co.communication_type_id = p.communication_type_id " & _
                                  " WHERE c2.contact_id = Convert (varchar(100), contact.contact_id )) primary_com " & _
                                   " FROM "

                    strSQL = ls_SQL & "user_contact UC " & _
                                        "INNER JOIN contact  " & _
                                        " ON contact.contact_id = UC.contact_id WHERE UC.user_id = '" & Session("gs_user_id") & "' AND UC.ol_client_id =1"
            End Select

            ' The saved sort is appended to the SQL only if fp_IsGridSortOrder accepts it. Any
            ' other OrderBy value is left out of the statement.
            If Not Me.ViewState("OrderBy") Is Nothing AndAlso fp_IsGridSortOrder(ViewState("OrderBy").ToString) Then
                strSQL = strSQL & "  Order By " & ViewState("OrderBy")
            End If
            ' Stored for gridContacts_PageIndexChanged, which re-queries with it. Any pListType
            ' other than the two cases leaves it as an empty string.
            ViewState("strSQL") = strSQL
            Dim lstr_Order As String = String.Empty
            ' Normal requests always bind from the statement. Pages reached through
            ' requestFromSearch pass an empty statement unless bForceBind is set, which only the
            ' list buttons and the delete handler pass.
            If Me.Page.Request.QueryString("requestFromSearch") Is Nothing Then
                Search.gf_BindGrid(Me, gridContacts, "contact", True, strSQL, 26)
            Else
                If bForceBind Then
                    Search.gf_BindGrid(Me, gridContacts, "contact", True, strSQL, 26)
                Else
                    Search.gf_BindGrid(Me, gridContacts, "contact", False, String.Empty, 26)
                End If
            End If
            ViewState("sSQL") = strSQL
            ' After a SQL bind, a DataTable source is wrapped in a DataView whose sort is
            ' ViewState("sortBy") followed by OrderBy. TryCast leaves any other source type
            ' unwrapped.
            If Not Me.ViewState("OrderBy") Is Nothing Then
                Dim dv As DataView
                Dim ldt_Source As DataTable
                ldt_Source = TryCast(gridContacts.DataSource, DataTable)
                If Not ldt_Source Is Nothing Then
                    dv = New DataView(ldt_Source)
                    dv.Sort = ViewState("sortBy") & " " & Me.ViewState("OrderBy").ToString
                    gridContacts.DataSource = dv
                    gridContacts.DataBind()
                End If
            End If
            ' Clearing the stored search result sends later paging and sorting back to the SQL
            ' path instead of the in-memory Find result.
            ViewState("SearchedDatatable") = Nothing
        End If
        'code to display total records at bottom of grid
        If Not gridContacts.DataSource Is Nothing Then
            If gridContacts.DataSource.ToString = "DataTable" Then
                li_TotalRecords = TryCast(gridContacts.DataSource, DataTable).Rows.Count
            Else
                li_TotalRecords = TryCast(gridContacts.DataSource, DataView).Count
            End If
            ' The count and a page size of 25 go to a client function, and only when the current
            ' page shows at least one row.
            If gridContacts.Items.Count > 0 Then
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "Tot", "gf_SetGridTotalRecords('gridContacts', " & li_TotalRecords & ", 25)", True)
            End If
        End If
        'end of code to display total records at bottom of grid
    End Sub
    ''' <summary>
    ''' On every bind, the contact_id values of the data source are saved in the session as a
    ''' comma-separated list. lnkPrintContactlist_Click later puts that list into the report filter.
    ''' </summary>
    Private Sub gridContacts_DataBinding(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridContacts.DataBinding
        TypeHelper.gf_SetSessionListID(CType(Me.gridContacts, DataGrid).DataSource, "contact_id", "ContactListIDs", ",")
    End Sub
    ''' <summary>
    ''' Cell 3 holds the contact GUID as text. The same security indexes as the row buttons are
    ''' used: index 2 when the user created the contact, index 3 when someone else did. For example,
    ''' flags "1" and "0" allow deleting only one's own contacts; any other request returns
    ''' silently. Contact.Delete returns an empty string on success, and only then are the address
    ''' and communication rows removed and the list rebound with a forced bind.
    ''' </summary>
    Private Sub gridContacts_DeleteCommand(source As Object, e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridContacts.DeleteCommand
        Dim contactId As String = e.Item.Cells(3).Text
        Dim isCreator As Boolean = LorleNia.Security.gf_IsCreator("contact", "contact_id", Guid.Parse(contactId))
        If Not ((Session("SecContact")(2).ToString = "1" And isCreator) Or (Session("SecContact")(3).ToString = "1" And Not isCreator)) Then Exit Sub
        Dim msgError As String = Contact.Delete(Guid.Parse(contactId))
        If msgError = "" Then
            'delete address and communication relating to contact
            Dim sql As String = "DELETE FROM address WHERE contact_id = @p0"
            fp_ExecuteNonQuery(sql, contactId)
            sql = "DELETE FROM communications WHERE contact_id = @p0"
            fp_ExecuteNonQuery(sql, contactId)
            'end of delete address and communication relating to contact

            fp_BindContactGrid(True, ViewState("ListType"))
            gridContacts.CurrentPageIndex = gridContacts.CurrentPageIndex
        Else
            ' The error text is encoded for a single-quoted JavaScript literal so that quotes or
            ' line breaks in the message cannot break the alert call.
            ClientScript.RegisterClientScriptBlock(Me.GetType, "alert",
               "<script language='javascript'>alert('" &
                HttpUtility.JavaScriptStringEncode(msgError) & "');</script>")
        End If
    End Sub

    ''' <summary>
    ''' For cmdAssign, the target is picked in this order: an event from pEventID, then a user from
    ''' _setTab=UserDetails, then a log record from LogID, and otherwise the current project. The
    ''' event and user paths both redirect, so the later branches run only when neither applies.
    ''' </summary>
    Private Sub gridContacts_ItemCommand(source As Object, e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridContacts.ItemCommand
        If e.CommandName = "cmdAssign" Then


            If Not Me.Page.Request.QueryString("pEventID") Is Nothing Then
                Dim ClsEach As New clsEvent_Attendees
                With ClsEach
                    ' CInt throws when pEventID is not numeric; the attendee insert needs an
                    ' integer event id.
                    .Event_id_Attendee = CInt(Request.QueryString("pEventID"))
                    .description_Attendee = ""
                    .contact_id_Attendee = e.Item.Cells(3).Text
                    ' The attendee name is read from the label's tooltip rather than its displayed
                    ' text.
                    .clc_user_name_Attendee = CType(e.Item.FindControl("lblName"), Label).ToolTip
                End With
                ' A False result is reported as a duplicate attendee. On success the browser goes
                ' back to that event's detail tab.
                If Not ClsEach.Insert_AssignProjectContactstoAsAttendee("") Then
                    Alert.Show("This contact has already been added to this event.")
                Else
                    Response.Redirect("../Cal/CalendarDetailView.aspx?SelectedTab=EventDetails&pEventID=" & Request.QueryString("pEventID") & "&Page=Calendar")
                End If
                Exit Sub
            End If

            If (Request.QueryString("_setTab") = "UserDetails") Then
                AssignContactToUser("../Preference/Preference.aspx?Page=Preference", Request.QueryString("UserId"), e.Item.Cells(3).Text)
            End If
            ' assigning contact id to notes
            If Request.QueryString("LogID") <> Nothing Then
                AssignContactToLogs(e.Item.Cells(3).Text, Request.QueryString("LogID"), Request.QueryString("PName"))
            Else
                ' When no project id is in the session, the on-demand project id is used instead.
                ' Guid.Parse then requires one of the two to hold a valid GUID.
                If (Session("pid") Is Nothing) Then
                    Session("pid") = Session("pidOnDemand")
                End If
                Add_Project_Contacts(Guid.Parse(Session("pid")), Guid.Parse(e.Item.Cells(3).Text), CType(e.Item.FindControl("lblName"), Label).Text)
            End If

        End If
    End Sub

    ''' <summary>
    ''' The PName page name chooses which link table receives the contact: note, submittal, drawing,
    ''' RFI or document. Each branch counts an existing link first, so assigning the same contact
    ''' twice inserts only one row. Document.aspx only stores the id in the session and inserts
    ''' nothing; EmailInfo.aspx does both. The return URL is then opened through
    ''' _openAssignedWindows at 1120 by 702. A PName matching no branch opens an empty URL.
    ''' </summary>
    Private Sub AssignContactToLogs(ByVal ContactId As String, LogID As String, PName As String)
        Try
            Dim StrSql As String = ""
            Dim LogCount As String = ""
            Dim ls_NoteDetail As String = ""
            If PName.Trim = "ProjectNotesDetailView.aspx" Then
                StrSql = "SELECT 	COUNT(n.note_id) FROM  note_contact n WHERE n.ol_client_id = 1 AND n.note_id = @p0 AND n.contact_id = @p1"
                Dim iLogCount As String = ""
                ' COUNT always returns a value, and the string result is compared numerically, so
                ' "0" = 0 leads to an insert.
                iLogCount = fp_ExecuteScalar(StrSql, LogID, ContactId)
                If iLogCount = 0 Then
                    Dim Nwecontact As New LorleNia.note_contact
                    Nwecontact.note_contact_id = Guid.NewGuid
                    Nwecontact.contact_id() = Guid.Parse(ContactId)
                    Nwecontact.ol_client_id() = 1
                    Nwecontact.note_id() = Guid.Parse(LogID)
                    Nwecontact.Insert_note_contact()
                End If
                ls_NoteDetail = " ../Project/ProjectNotesDetailview.aspx?noteID=" & LogID & ""
            ElseIf PName.Trim = "ProjectSubmittalDetailView.aspx" Then
                StrSql = "SELECT 	COUNT(S.submittal_id) FROM  submittal_contact S WHERE S.ol_client_id = 1 AND s.submittal_id = @p0 AND S.contact_id = @p1"
                Dim iSLogCount As String = ""
                iSLogCount = fp_ExecuteScalar(StrSql, LogID, ContactId)
                If iSLogCount = 0 Then
                    Dim Client As New LorleNia.submittal_contact
                    Client.submittal_contact_id = Guid.NewGuid
                    Client.contact_id() = Guid.Parse(ContactId)
                    Client.ol_client_id() = 1
                    Client.submittal_id() = Guid.Parse(LogID)
                    Client.Insert_submittal_contact()
                End If
                ls_NoteDetail = " ../Project/ProjectSubmittalDetailview.aspx?submittalID=" & LogID & ""
            ElseIf PName.Trim = "ProjectDrawingDetailView.aspx" Then
                StrSql = "SELECT 	COUNT(d.drawing_id) FROM  drawing_contact d WHERE d.ol_client_id = 1 AND d.drawing_id = @p0 AND d.contact_id = @p1"
                Dim iDLogCount As String = ""
                iDLogCount = fp_ExecuteScalar(StrSql, LogID, ContactId)
                If iDLogCount = 0 Then
                    Dim Client As New drawing_contact
                    Client.drawing_contact_id = Guid.NewGuid
                    Client.contact_id() = Guid.Parse(ContactId)
                    Client.ol_client_id() = 1
                    Client.drawing_id() = Guid.Parse(LogID)
                    Client.Insert_drawing_contact()
                End If
                ls_NoteDetail = " ../Project/ProjectDrawingDetailView.aspx?drawingID=" & LogID & ""

            ElseIf PName.Trim = "ProjectRFIDetailView.aspx" Then
                StrSql = "SELECT 	COUNT(r.rfi_id) FROM  rfi_contact r WHERE r.ol_client_id = 1 AND r.rfi_id = @p0 AND r.contact_id = @p1"
                Dim iRFILogCount As String = ""
                iRFILogCount = fp_ExecuteScalar(StrSql, LogID, ContactId)
                If iRFILogCount = 0 Then
                    Dim Client As New rfi_contact
                    Client.rfi_contact_id = Guid.NewGuid
                    Client.contact_id() = Guid.Parse(ContactId)
                    Client.ol_client_id() = 1
                    Client.rfi_id() = Guid.Parse(LogID)
                    Client.Insert_rfi_contact()
                End If
                ls_NoteDetail = " ../Project/ProjectRFIDetailView.aspx?RFI_ID=" & LogID & ""

            ElseIf PName.Trim = "Document.aspx" Or PName.Trim = "ProjectDocumentInfoView.aspx" Then
                If PName.Trim = "Document.aspx" Then
                    Session("ContactId") = ContactId
                    ls_NoteDetail = " ../DocumentManagement/Documents.aspx?Page=" & Request.QueryString("LogPage") & "&docId=&FromSearch=" & Request.QueryString("FromSearch")
                Else
                    StrSql = "SELECT COUNT(dc.document_id) FROM document_contact dc WHERE dc.ol_client_id = 1 AND dc.document_id = @p0 AND dc.contact_id = @p1"
                    Dim iDocLogCount As String = ""
                    iDocLogCount = fp_ExecuteScalar(StrSql, LogID, ContactId)
                    If iDocLogCount = 0 Then
                        Dim Docum As New document_contact
                        Docum.document_contact_id = Guid.NewGuid
                        Docum.contact_id() = Guid.Parse(ContactId)
                        Docum.ol_client_id() = 1
                        Docum.document_id() = Guid.Parse(LogID)
                        Docum.Insert_document_contact()
                    End If
                    ls_NoteDetail = " ../Project/ProjectDocumentInfoView.aspx?docId=" & LogID & ""
                End If
            ElseIf PName.Trim = "EmailInfo.aspx" Then
                Session("ContactId") = ContactId
                StrSql = "SELECT COUNT(dc.document_id) FROM document_contact dc WHERE dc.ol_client_id = 1 AND dc.document_id = @p0 AND dc.contact_id = @p1"
                Dim iDocLogCount As String = ""
                iDocLogCount = fp_ExecuteScalar(StrSql, LogID, ContactId)
                If iDocLogCount = 0 Then
                    Dim Docum As New document_contact
                    Docum.document_contact_id = Guid.NewGuid
                    Docum.contact_id() = Guid.Parse(ContactId)
                    Docum.ol_client_id() = 1
                    Docum.document_id() = Guid.Parse(LogID)
                    Docum.Insert_document_contact()
                End If
                ls_NoteDetail = " ../DocumentManagement/EmailInfo.aspx?id=" & LogID & ""
            End If

            ' Backslashes are turned into forward slashes before the URL is encoded into the
            ' JavaScript call's single-quoted argument.
            ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), "_go", "_openAssignedWindows('" & HttpUtility.JavaScriptStringEncode(ls_NoteDetail.Replace("\", "/")) & "',1120,702)", True)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Links a contact to a user in three ordered steps. First, any contact previously pointing to
    ''' this user is detached. Then the user's contact_id is set, and finally the chosen contact is
    ''' pointed back at the user. Clearing first matters: run last, it would also clear the link
    ''' just written. Response.Redirect ends the request, so the caller's later branches do not run.
    ''' </summary>
    Private Sub AssignContactToUser(ByVal url As String, ByVal UserId As String, ByVal contactid As String)
        Dim sSql As String
        sSql = "Update contact set user_id = NULL where user_id=@p0"
        fp_ExecuteNonQuery(sSql, UserId)

        sSql = "Update user_table set contact_id=@p0 where user_id=@p1"
        fp_ExecuteNonQuery(sSql, contactid, UserId)
        sSql = "UPDATE contact SET user_id=@p0 WHERE contact_id =@p1"
        fp_ExecuteNonQuery(sSql, UserId, contactid)
        Response.Redirect(url)
    End Sub

    Private Function fp_CreateCommand(ByVal sql As String, ByVal values() As Object) As SqlCommand
        Dim cmd As New SqlCommand(sql, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        For i As Integer = 0 To values.Length - 1
            cmd.Parameters.AddWithValue("@p" & i, If(values(i), CObj(String.Empty)))
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' Appending "" turns a null scalar result into an empty string, so callers always receive a
    ''' String.
    ''' </summary>
    Private Function fp_ExecuteScalar(ByVal sql As String, ByVal ParamArray values() As Object) As String
        Using cmd As SqlCommand = fp_CreateCommand(sql, values)
            Return cmd.ExecuteScalar() & ""
        End Using
    End Function

    Private Sub fp_ExecuteNonQuery(ByVal sql As String, ByVal ParamArray values() As Object)
        Using cmd As SqlCommand = fp_CreateCommand(sql, values)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Accepts a sort only if it equals some column's SortExpression, alone or followed by " ASC"
    ''' or " DESC", ignoring case and outer spaces. For example, a column with company_name accepts
    ''' "Company_Name desc" but rejects "company_name DESC, job_title". Plain contact_name, the
    ''' default from fp_getGridSortOrder, is accepted even without a matching column.
    ''' </summary>
    Private Function fp_IsGridSortOrder(ByVal pOrderBy As String) As Boolean
        Dim ls_Order As String = pOrderBy.Trim
        For Each col As DataGridColumn In gridContacts.Columns
            If col.SortExpression <> "" Then
                For Each ls_Suffix As String In New String() {"", " ASC", " DESC"}
                    If String.Equals(ls_Order, col.SortExpression & ls_Suffix, StringComparison.OrdinalIgnoreCase) Then Return True
                Next
            End If
        Next
        Return String.Equals(ls_Order, "contact_name", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Header cells get a "Sort by" tooltip. Data cells get their full text as a tooltip before the
    ''' shortening below runs, so truncated values stay readable on hover.
    ''' </summary>
    Private Sub gridContacts_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridContacts.ItemDataBound
        Dim tc As TableCell
        Dim strToolTip As String, intIndex As Integer
        Dim checkStatus As CheckBox
        If e.Item.ItemType = ListItemType.Header Then
            For intIndex = 0 To gridContacts.Columns.Count - 1
                If gridContacts.Columns(intIndex).HeaderText <> Nothing AndAlso gridContacts.Columns(intIndex).HeaderText.Trim <> "" Then
                    strToolTip = "Sort by " & gridContacts.Columns(intIndex).HeaderText
                    tc = e.Item.Cells(intIndex)
                    tc.ToolTip = strToolTip
                End If
            Next intIndex
        ElseIf e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            For intIndex = 0 To gridContacts.Columns.Count - 1

                If e.Item.Cells(intIndex).Text <> Nothing AndAlso _
                   e.Item.Cells(intIndex).Text.Trim <> "" AndAlso _
                   e.Item.Cells(intIndex).Text <> "&nbsp;" Then
                    e.Item.Cells(intIndex).ToolTip = e.Item.Cells(intIndex).Text
                End If
            Next intIndex
            ' Cell 4 is cut to 23 characters plus "..", for 25 in all. Cell 5 keeps 25 plus "..",
            ' and cells 6 and 7 keep 19 plus "..". For example, a 30-character value in cell 4
            ' shows its first 23 characters followed by "..".
            If e.Item.Cells(4).Text.Length > 25 Then
                e.Item.Cells(4).Text = e.Item.Cells(4).Text.Substring(0, 23) + ".."
            End If
            If e.Item.Cells(5).Text.Length > 25 Then
                e.Item.Cells(5).Text = e.Item.Cells(5).Text.Substring(0, 25) + ".."
            End If
            If e.Item.Cells(6).Text.Length > 20 Then
                e.Item.Cells(6).Text = e.Item.Cells(6).Text.Substring(0, 19) + ".."
            End If

            If e.Item.Cells(7).Text.Length > 20 Then
                e.Item.Cells(7).Text = e.Item.Cells(7).Text.Substring(0, 19) + ".."
            End If
        End If
        ' The edit button navigates on the client and returns false, so no postback happens. The
        ' delete button either asks for confirmation or shows the security message and cancels.
        ' Ownership here compares the row's hidden user id with the current user, while the
        ' server-side delete check uses gf_IsCreator.
        If Not (e.Item.ItemType = ListItemType.Footer Or e.Item.ItemType = ListItemType.Header) Then
            CType(e.Item.FindControl("cmd_editContact"), ImageButton).Attributes.Add("onclick", "window.location='../Contact/ContactEdit.aspx?Page=Contact&ContactId=" + e.Item.Cells(3).Text + "&ContactStatus=" + CType(e.Item.FindControl("chkStatus"), CheckBox).Checked.ToString() + "'; return false;")
            If (Session("SecContact")(2).ToString = "1" And Session("gs_user_id") = CType(e.Item.FindControl("hdnContactuserid"), HiddenField).Value) Or (Session("SecContact")(3).ToString = "1" And Not (Session("gs_user_id") = CType(e.Item.FindControl("hdnContactuserid"), HiddenField).Value)) Then
                CType(e.Item.FindControl("cmd_deleteContact"), ImageButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the current Contact record?');")
            Else
                CType(e.Item.FindControl("cmd_deleteContact"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete', 'Contact');return false;")
            End If
            If Not e.Item.FindControl("chkStatus") Is Nothing Then
                ' hiddenContactId is overwritten for every row, so after binding it holds the last
                ' row's id. Each checkbox script already has its own row's id written into it as a
                ' literal.
                hiddenContactId.Value = e.Item.Cells(3).Text
                checkStatus = CType(e.Item.FindControl("chkStatus"), CheckBox)
                checkStatus.Attributes.Add("onclick", "javascript: ContactActiveInactive('" + CType(e.Item.FindControl("chkStatus"), CheckBox).ClientID + "','" + hiddenContactId.Value + "');")
            End If
        End If
    End Sub
    ''' <summary>
    ''' The new page index is set before rebinding so that fp_BindContactGrid shows the requested
    ''' page. A stored Find result is re-sorted in memory rather than queried again.
    ''' </summary>
    Private Sub gridContacts_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridContacts.PageIndexChanged
        gridContacts.DataSource = mdlData.gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), ViewState("strSQL"), CShort(e.NewPageIndex), DataRowType.Anyrows, CInt(Session("MaximumRecords")), True)
        gridContacts.CurrentPageIndex = e.NewPageIndex
        If Not ViewState("SearchedDatatable") Is Nothing Then
            fp_BindContactGrid(, , ViewState("SearchedDatatable"))
        Else
            fp_BindContactGrid(, ViewState("ListType"))
        End If
    End Sub
    Private Sub lnknew_Click(sender As Object, e As EventArgs) Handles lnknew.Click
        Response.Redirect("ContactEdit.aspx?Page=Contact")
    End Sub

    ''' <summary>
    ''' The Find sort defaults to contact_name unless ViewState("sortBy") holds a field.
    ''' </summary>
    Private Sub cmdFind_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdFind.Click
        If ViewState("sortBy") Is Nothing Then
            ViewState("ContactSortField") = "contact_name"
            ViewState("ContactOrderBY") = "ORDER BY contact_name"
        Else
            ViewState("ContactSortField") = ViewState("sortBy")
            ViewState("ContactOrderBY") = "ORDER BY " & ViewState("sortBy")
        End If
        Dim cmd As SqlCommand
        Dim li_contactCount As Integer
        ' Single quotes are doubled because the text goes into N'...' literals below. A lone "["
        ' is cleared.
        txtFinder.Text = txtFinder.Text.Replace("'", "''")
        If txtFinder.Text.Trim = "[" Or txtFinder.Text.Trim = "'" Then
            txtFinder.Text = ""
        End If

        ' The term is matched with a surrounding % against contact name and type, job title, the
        ' contact and address company names, address lines, state, city, country, zip and the
        ' communication description. For example, "smi" becomes contact_name Like N'%smi%' OR ...
        ' for each of these columns.
        If Not txtFinder.Text = "" Then
            ViewState("fs_ContactWhere") = " WHERE contact_name Like N'%" & _
                                             txtFinder.Text.Trim & _
                                             "%' OR c.Company_name Like N'%" & _
                                             txtFinder.Text.Trim & _
                                             "%' OR job_title  Like N'%" & _
                                             txtFinder.Text.Trim & _
                                             "%' OR contact_type  Like N'%" & _
                                             txtFinder.Text.Trim & _
                                             "%' OR " & _
                                             " a.Company_name  Like N'%" & _
                                             txtFinder.Text.Trim & _
                                             "%' OR address1  Like N'%" & _
                                             txtFinder.Text.Trim & _
                                             "%' OR address2  Like N'%" & _
                                             txtFinder.Text.Trim & _
                                             "%' OR state  Like N'%" & _
                                             txtFinder.Text.Trim & _
                                                "%' OR city  Like N'%" & _
                                             txtFinder.Text.Trim & _
                                             "%' OR country  Like N'%" & _
                                             txtFinder.Text.Trim & _
                                             "%' OR zip   Like N'%" & _
                                             txtFinder.Text.Trim & _
                                             "%' OR Co.Description Like N'%" & _
                                             txtFinder.Text.Trim & _
                                             "%' "
        Else
            ViewState("fs_ContactWhere") = ""
        End If

        If Not (txtFinder.Text = "") Then
            ' Counts distinct matching contacts by grouping on contact_id. Blank input uses WHERE
            ' 1=2, which always counts 0, so a blank search takes the no-results branch and
            ' rebuilds the last list SQL with the chosen ORDER BY on page 0.
            ls_SQL = "SELECT Count(*) FROM (SELECT c.contact_id FROM contact c LEFT JOIN  address a ON a.contact_id=c.contact_id LEFT JOIN Communications co ON a.address_id=co.address_id " & ViewState("fs_ContactWhere") & " Group By c.Contact_id) cCount"
        Else
            ls_SQL = "SELECT Count(contact_id) FROM contact  WHERE 1=2;"
        End If
        cmd = New SqlCommand(ls_SQL, Session("cnGlobal"))
        Try
            ' Val and & "" turn a null result into 0.
            li_contactCount = CInt(Val(cmd.ExecuteScalar & ""))
            If li_contactCount = 0 Then
                cmd.Dispose()
                Page.ClientScript.RegisterClientScriptBlock(GetType(ContactList), "Alert Message", "<script language=Javascript> alert('Your search did not return any data. Please enter correct search value. To display data without any search criterion, leave the search box blank and click on Find.'); </script>")
                ViewState("fs_ContactsSQL") = ViewState("strSQL") & ViewState("ContactOrderBY") & ";"
                gridContacts.CurrentPageIndex = 0
                dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), ViewState("fs_ContactsSQL"))
                gridContacts.SelectedIndex = -1
                txtFinder.Text = ""
                Exit Sub
            End If
            gridContacts.VirtualItemCount = li_contactCount

            ' The result set reuses gs_SQL and inner-joins the distinct matching ids. Here only
            ' sort_order 1 communications are searched, while the count query searches every
            ' communication, so the two can differ; the rowCount test below covers the zero-row
            ' case.
            ls_SQL = gs_SQL & " Contact INNER JOIN (SELECT DISTINCT c.contact_id FROM Contact c LEFT JOIN address a on c.Contact_id=a.Contact_id LEFT JOIN  "
            ls_SQL += " (Select *  FROM Communications WHERE Sort_order=1) co ON co.address_id=a.address_id " & ViewState("fs_ContactWhere") & ") cfilter ON  cfilter.Contact_id=Contact.Contact_id "
            ViewState("fs_ContactsSQL") = ls_SQL & ViewState("ContactOrderBY") & ";"


            gridContacts.CurrentPageIndex = 0
            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), ViewState("fs_ContactsSQL"))
            gridContacts.DataSource = dt
            ' Keeping the DataTable in ViewState lets paging and sorting reuse the Find result
            ' without rerunning the query.
            ViewState("SearchedDatatable") = dt
            gridContacts.DataBind()
            ViewState("sSQL") = ls_SQL

            Dim rowCount As Short = CType(dt.Rows.Count, Short)
            If rowCount = 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ContactList), "Alert Message", "<script language=Javascript> alert('Your search did not return any data. Please enter correct search value. To display data without any search criterion, leave the search box blank and click on Find.'); </script>")
            End If
            gridContacts.SelectedIndex = -1

            cmd.Dispose()
            cmd = Nothing
            ' The doubled quotes are reverted so the box shows what the user typed.
            txtFinder.Text = txtFinder.Text.Replace("''", "'")
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Forces a SQL bind of the user's own contacts and records the choice for later paging,
    ''' sorting and deletes.
    ''' </summary>
    Protected Sub lnkcmd_mylist_Click(sender As Object, e As EventArgs) Handles lnkcmd_mylist.Click
        ViewState("vs_flagactive") = 1
        ViewState("ListType") = "MyList"
        fp_BindContactGrid(True, ViewState("ListType"))
    End Sub
    ''' <summary>
    ''' Forces a SQL bind of all contacts with the per-user flag, and records the choice for later
    ''' paging, sorting and deletes.
    ''' </summary>
    Protected Sub lnkfindall_Click(sender As Object, e As EventArgs) Handles lnkfindall.Click

        ViewState("vs_flagactive") = 0
        ViewState("ListType") = "All"
        fp_BindContactGrid(True, ViewState("ListType"))
    End Sub
    ''' <summary>
    ''' For each grid item, counts invoices for ViewState("ContactId") and, on a non-empty result,
    ''' sets the grid-wide ItemStyle back colour, which applies to every row.
    ''' </summary>
    Private Function setgridrowscolors()
        For ll_index As Integer = 0 To gridContacts.Items.Count - 1
            Dim InvoiceCount As String = ""
            Dim Sstr As String = ""
            Sstr = "SELECT COUNT(I.contact_id) FROM invoice I LEFT JOIN transaction_table T ON I.contact_id=T.contact_id WHERE I.contact_id='" & ViewState("ContactId") & "'"
            InvoiceCount = mdlData.gf_ExecuteQueryScalar(Sstr, HttpContext.Current.Session("cnGlobal"))
            If "" & InvoiceCount <> "" Then
                gridContacts.ItemStyle.BackColor = System.Drawing.Color.Red
            End If
        Next
    End Function
    ''' <summary>
    ''' Unless AddContact=y, the contact must have at least one address with billing_flag 1; an
    ''' empty count is read as 0. The project row must exist because Rows(0) is read for the
    ''' redirect. Exceptions are caught here and discarded, so on any failure the user stays on this
    ''' page.
    ''' </summary>
    Private Sub Add_Project_Contacts(ByVal prjid As Guid, ByVal contactid As Guid, ByVal contactname As String)
        Try
            If Not Request.QueryString("AddContact") = "y" Then
                Dim sStr As String = "select count(billing_flag)as billing_flag  from address where contact_id='" & contactid.ToString & "' and billing_flag=1;"
                Dim billing As String = mdlData.gf_ExecuteQueryScalar(sStr, HttpContext.Current.Session("cnGlobal"))
                If billing = "" Then
                    billing = "0"
                End If
                If CInt(billing) < 1 Then
                    Alert.Show("Non billing contact cannot be assigned to a project")
                    Exit Sub
                End If
            End If


            Dim ls_ProjectSql As String = "SELECT project_number,project_name FROM project WHERE project_id='" & prjid.ToString & "';"
            Dim ldt_Project As New DataTable
            ldt_Project = mdlData.gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), ls_ProjectSql)

            Dim s_id As String
            Dim s_name As String
            Dim s_num As String

            s_id = prjid.ToString()

            s_name = ldt_Project.Rows(0)("project_name")

            s_num = ldt_Project.Rows(0)("project_number")


            Dim s_Tab As String = Request.QueryString("_setTab")
            Dim l_obj_project_contact As New project_contact

            l_obj_project_contact.project_contact_id = Guid.NewGuid
            l_obj_project_contact.contact_id = contactid
            l_obj_project_contact.is_active = 1


            ' Add mode stops if the contact is already on the project. The first contact of a
            ' project becomes the default. sort_order is the project's current maximum plus one:
            ' existing orders up to 3 give 4, and no rows give 1.
            If Not Request.QueryString("AddContact") = Nothing Then

                Dim query = String.Empty
                query = "SELECT COUNT(contact_id) FROM project_contact WHERE contact_id='" & contactid.ToString & "' AND project_id='" & prjid.ToString() & "'"
                Dim prjcontactcount As String = ""
                prjcontactcount = mdlData.gf_ExecuteQueryScalar(query, HttpContext.Current.Session("cnGlobal"))
                If Convert.ToInt32(prjcontactcount) > 0 Then
                    Exit Sub
                End If

                l_obj_project_contact.ol_client_id = 1
                l_obj_project_contact.project_id = prjid

                query = "SELECT COUNT(contact_id) FROM project_contact WHERE" +
                    " project_id='" & prjid.ToString() & "'"
                Dim projectcontactcount As String = ""
                projectcontactcount = mdlData.gf_ExecuteQueryScalar(query, HttpContext.Current.Session("cnGlobal"))
                If projectcontactcount = "" Then projectcontactcount = "0"
                If Convert.ToInt32(projectcontactcount) = 0 Then
                    l_obj_project_contact.is_default = 1
                Else
                    l_obj_project_contact.is_default = 0
                End If


                ' insert sort order
                Dim ls_SortOrderSQL, ls_MaxSortOrder As String

                ls_SortOrderSQL = "SELECT max(sort_order) FROM project_contact WHERE ol_client_id = 1 AND project_id='" & prjid.ToString() & "';"
                ls_MaxSortOrder = mdlData.gf_ExecuteQueryScalar(ls_SortOrderSQL, HttpContext.Current.Session("cnGlobal"))
                If ls_MaxSortOrder = "" Then
                    l_obj_project_contact.sort_order() = 1
                Else
                    l_obj_project_contact.sort_order() = CInt(ls_MaxSortOrder) + 1
                End If


                l_obj_project_contact.Insert_project_contact()
            End If
            ' Assign mode makes the contact the project's main contact and writes its id onto the
            ' project's invoices, transaction items and transactions, with the name's quotes
            ' doubled for the literal. It then adds a non-default project_contact row at
            ' sort_order 1 if none exists.
            If Not Request.QueryString("AssignContact") = Nothing Then
                Dim l_obj_Projectless As New Project
                l_obj_Projectless.contact_id = contactid
                l_obj_Projectless.clc_contact_name = contactname
                l_obj_Projectless.Update_project(prjid, False)

                Dim sStr_inv As String
                Dim sStr_trans As String
                sStr_inv = "UPDATE invoice SET contact_id='" & contactid.ToString & "' WHERE project_id='" & prjid.ToString & "'"
                mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sStr_inv)
                sStr_trans = "UPDATE transaction_items SET contact_id='" & contactid.ToString & "' WHERE project_id='" & prjid.ToString & "'"
                mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sStr_trans)
                sStr_trans = "UPDATE transaction_table SET contact_id='" & contactid.ToString & "',clc_contact_name='" & Replace(contactname, "'", "''") & "' WHERE project_id='" & prjid.ToString & "'"
                mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sStr_trans)


                Dim query = String.Empty
                query = "SELECT COUNT(contact_id) FROM project_contact WHERE contact_id='" & contactid.ToString & "' AND project_id='" & prjid.ToString() & "'"
                Dim prjcontactcount As String = ""
                prjcontactcount = mdlData.gf_ExecuteQueryScalar(query, HttpContext.Current.Session("cnGlobal"))
                If Convert.ToInt32(prjcontactcount) > 0 Then
                    Exit Sub
                End If

                l_obj_project_contact.is_default = 0

                l_obj_project_contact.ol_client_id() = 1
                l_obj_project_contact.project_id() = prjid

                l_obj_project_contact.sort_order = 1

                l_obj_project_contact.Insert_project_contact()
            End If
            ' The project's number and name go back in the query string so the detail page opens
            ' on the calling tab.
            Response.Redirect("../Project/ProjectDetailView.aspx?pid=" & s_id & "&pnum= " & s_num & "&pname=" & s_name & "&_setTab=" & s_Tab & "&Page=Project")
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Clicking the last sorted field flips its direction, and a new field starts at DESC. The
    ''' header loop below then sets the final OrderBy from each column's stored CSS class: NoSort or
    ''' ASC becomes DESC, and DESC becomes ASC. For example, clicking an unsorted Company header
    ''' gives "company_name DESC", and clicking it again gives ASC. Column 0 is never restyled.
    ''' </summary>
    Private Sub gridContacts_SortCommand(source As Object, e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridContacts.SortCommand
        If ViewState("fs_LastSortField") = e.SortExpression Then
            If ViewState("fs_LastSortOrder") = "ASC" Then
                ViewState("OrderBy") = e.SortExpression & " DESC"
                ViewState("fs_LastSortOrder") = "DESC"
            Else
                ViewState("OrderBy") = e.SortExpression & " ASC"
                ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            ViewState("OrderBy") = e.SortExpression & " DESC"
            ViewState("fs_LastSortField") = e.SortExpression
            ViewState("fs_LastSortOrder") = "DESC"
        End If
        Dim idx As Integer
        Dim fs_CurrentSortField As String
        For idx = 1 To Me.gridContacts.Columns.Count - 1
            If gridContacts.Columns(idx).SortExpression = "" Then
                'do nothing
            ElseIf e.SortExpression = gridContacts.Columns(idx).SortExpression Then
                If gridContacts.Columns(idx).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                    gridContacts.Columns(idx).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    fs_CurrentSortField = idx & "|gridHeaderSortDESC"
                    ViewState("OrderBy") = e.SortExpression & " DESC"
                ElseIf gridContacts.Columns(idx).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                    gridContacts.Columns(idx).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    fs_CurrentSortField = idx & "|gridHeaderSortDESC"
                    ViewState("OrderBy") = e.SortExpression & " DESC"
                ElseIf gridContacts.Columns(idx).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                    gridContacts.Columns(idx).HeaderStyle.CssClass = "gridHeaderSortASC"
                    fs_CurrentSortField = idx & "|gridHeaderSortASC"
                    ViewState("OrderBy") = e.SortExpression & " ASC"
                Else
                    'shouldn't come here
                    gridContacts.Columns(idx).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            Else
                gridContacts.Columns(idx).HeaderStyle.CssClass = "gridHeaderNoSort"
            End If
        Next idx
        Dim ls_SortOrder_Name, ls_SortOrder_Value As String
        ' Saved per user as "column|cssclass|orderby", for example
        ' "4|gridHeaderSortDESC|company_name DESC". fp_getGridSortOrder reads it back by splitting
        ' on "|".
        ls_SortOrder_Name = "ContactListSortOrder|" & Session("gs_user_Id").ToString
        ls_SortOrder_Value = fs_CurrentSortField & "|" & ViewState("OrderBy")
        Call gf_WriteSettings("", ls_SortOrder_Name, ls_SortOrder_Value)
        ' The rebind follows whichever source is active, the stored Find result or the current
        ' list type, so sorting does not drop a search.
        If Not ViewState("SearchedDatatable") Is Nothing Then
            fp_BindContactGrid(, , ViewState("SearchedDatatable"))
        Else
            fp_BindContactGrid(, ViewState("ListType"))
        End If
    End Sub
    ''' <summary>
    ''' Restores the user's saved sort on first load, or contact_name when none is stored. OrderBy
    ''' is assigned before the column index is parsed, so a saved value with an empty or bad column
    ''' part still keeps its sort; the resulting exception is caught. The restored value still
    ''' passes through fp_IsGridSortOrder before it reaches SQL.
    ''' </summary>
    Private Sub fp_getGridSortOrder()
        Dim fs_SortOrder_Name, fs_SortOrder_Value As String
        Dim fi_SortColumn As Integer
        Try
            fs_SortOrder_Value = ""
            fs_SortOrder_Name = "ContactListSortOrder|" & Session("gs_user_Id")
            fs_SortOrder_Value = gf_GetSettings("", fs_SortOrder_Name, "", "String")
            If fs_SortOrder_Value = "" Then
                'Code to sort properly even if it is bound for the 1st time
                ViewState("OrderBy") = "contact_name"
                'End of Code to sort properly even if it is bound for the 1st time
            Else
                ViewState("OrderBy") = fs_SortOrder_Value.Split("|")(2)
                fi_SortColumn = fs_SortOrder_Value.Split("|")(0)
                gridContacts.Columns(fi_SortColumn).HeaderStyle.CssClass = fs_SortOrder_Value.Split("|")(1)
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub lnkPrintContactlist_Click(sender As Object, e As EventArgs) Handles lnkPrintContactlist.Click

        Try
            Dim ls_Where As String
            Dim ls_ReportName As String = "Contact List"
            Dim ls_ReportSql As String
            Dim sReportSessionName As String

            ' Limits the report to the contact ids saved by the grid's last DataBinding, meaning
            ' the rows last bound on this page.
            ls_Where = "CONID IN (" & HttpContext.Current.Session("ContactListIDs") & ")"

            sReportSessionName = "ReportDocument_" & ls_ReportName
            ' An empty return from PrintReport is treated as success. The report is then expected
            ' in the session under the ReportDocument_ name, and only if it is there is a new
            ' window opened on the viewer, with the name URL-encoded.
            If report.PrintReport(ls_ReportName, 0, ls_ReportSql, Nothing, Nothing, Nothing, False, ls_Where, "CONLAST") = String.Empty Then
                If HttpContext.Current.Session(sReportSessionName) IsNot Nothing Then
                    Me.Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "MyWin", "<script language=Javascript>window.open('../ReportCenter/ReportView.aspx?SessionName=" & Server.UrlEncode(sReportSessionName) & "','_Blank','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub

End Class
