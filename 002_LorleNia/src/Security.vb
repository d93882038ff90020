' Loads one user's privilege rows into session state once and answers permission questions from
' that cached table. The constructor runs the privilege query and stores the resulting DataTable
' in Session("dtSec"). It must run before gf_GetOneSecurity or gf_getSecurity in a session,
' because both only filter that session table, and it then caches a few derived answers.
' gf_GetOneSecurity gives one module/code pair as a Boolean, while gf_getSecurity returns string
' arrays whose slot meaning comes from the query's sort order and the fixed sequence of blocks
' appended per module. The enums supply the category and code strings through ToString, and
' gf_IsCreator and gf_GetReportsSecurity query the database directly on the session's connection.
Imports System.Web

Public Class Security

#Region "******************************************************* SQL *****************************************************************"

    ''' <summary>
    ''' Returns one row per privilege assigned to the user: its code, its category name and
    ''' is_allowed, with a null turned into 0. Rows are sorted by category name and then by code.
    ''' gf_getSecurity depends on this order, because it copies Select results in table order, so a
    ''' slot's meaning is its code's alphabetical rank within the category. The constructor replaces
    ''' the ##userId## token with the quote-doubled id.
    ''' </summary>
    Public Const fsGetSecuritySQL As String = "SELECT  SP.code,SPC.name, ISNULL(is_allowed, 0) as is_allowed " & _
                  " FROM user_security_privilege USP" & _
                  " INNER JOIN security_privilege SP ON  USP.security_privilege_id = SP.security_privilege_id" & _
                  " INNER JOIN  security_privilege_category SPC ON SP.security_privilege_category_id = SPC.security_privilege_category_id" & _
                  " WHERE user_id = '##userId##' ORDER BY SPC.name, SP.code ASC"

#End Region

    ''' <summary>
    ''' Member names are used through ToString as the values matched against the code column, so
    ''' renaming a member changes which row it finds. This enum and the other privilege enums list
    ''' their members alphabetically, the same order the query sorts codes in. A member's ordinal
    ''' therefore matches an array slot only when the user has a row for every code of the category.
    ''' </summary>
    Public Enum BillingPaymentPrivilege
        access_billing
        create_invoice
        create_nonapproved
        create_transaction
        delete_invoice
        delete_transaction
        edit_invoice
        edit_transaction
        print_invoice
        print_transaction
        view_invoice
        view_transaction
    End Enum
    Public Enum CalendarPrivilege
        assign_users
        delete
        delete_all
        delete_contacts
        delete_docs
        edit
        edit_all
        show
        view
        view_all
    End Enum
    Public Enum ChartPrivilege
        edit_charts
        use_charts
    End Enum
    Public Enum ContactPrivilege
        access_invoices
        access_transactions
        delete
        delete_all
        lock
    End Enum
    Public Enum DocumentsPrivilege
        delete
        link_files
        restricted
        secure
        show
    End Enum

    Public Enum DrawingPrivilege
        assign_contacts
        assign_docs
        create
        delete
        delete_all
        delete_contacts
        delete_docs
        edit
        edit_all
        show
        view
        view_all
    End Enum
    Public Enum NotePrivilege
        assign_contacts
        assign_docs
        create
        delete
        delete_all
        delete_contacts
        delete_docs
        edit
        edit_all
        show
        view
        view_all
    End Enum
    Public Enum ProjectChecklistPrivilege
        complete
        create
        delete
        edit
        edit_team
    End Enum
    ''' <summary>
    ''' gf_getSecurity(Projects) starts with every Projects row, so with all 30 codes present slot n
    ''' of that array is member n of this enum.
    ''' </summary>
    Public Enum ProjectPrivilege
        access_billing
        access_billing_budget
        access_billing_invoices
        access_billing_option
        access_billing_transaction
        access_general_quickview
        assign_users
        create
        create_folder
        create_job_code
        create_phase
        create_task
        delete
        delete_job_code
        delete_phase
        delete_task
        duplicate
        edit_details
        edit_job_code
        edit_job_code_rate
        edit_phase
        edit_project_number
        edit_task
        edit_team
        edit_team_rate
        publish
        reassign_contact
        view_charts
        view_notes
        view_rate
    End Enum
    Public Enum RFIPrivilege
        assign_contacts
        assign_docs
        create
        delete
        delete_all
        delete_contacts
        delete_docs
        edit
        edit_all
        show
        view
        view_all
    End Enum
    Public Enum ReportPrivilege
        edit
        export
        save
        share
        view_shared
    End Enum
    ''' <summary>Slots of the RFIs array of gf_getSecurity (its privileges in code order) that 001's RFI page reads.</summary>
    Public Enum SecObjects
        ''' <summary>
        ''' In RFIPrivilege's listed order, slots 0, 1, 5 and 6 hold assign_contacts, assign_docs,
        ''' delete_contacts and delete_docs. These names line up with those slots only when the user
        ''' has a row for every RFI code, since gf_getSecurity(RFIs) returns all RFI rows in code
        ''' order.
        ''' </summary>
        Contact = 0
        Document = 1
        RFIModule = 7
        DeleteContact = 5
        DeleteDocument = 6
    End Enum

    ''' <summary>The value a slot holds for a privilege that is not allowed.</summary>
    Public Enum SecPerCode
        ''' <summary>
        ''' Equals the 0 the query's ISNULL gives a missing is_allowed, so a null flag counts as no
        ''' access.
        ''' </summary>
        AllowNoAccess = 0
    End Enum

    ''' <summary>
    ''' ToString of a member is used as the category name in filters. TimeExpense, BillingPayments
    ''' and ProjectChecklists don't match their stored names and are rewritten in both lookup
    ''' functions. The rest, such as Calendar or Preferances, are used exactly as they stand.
    ''' </summary>
    Public Enum SecModules
        System
        Contacts
        Documents
        Calendar
        Notes
        Projects
        ProjectChecklists
        BillingPayments
        Reports
        TimeExpense
        RFIs
        Submittals
        Drawings
        Charts
        Preferances
        CustomReports
    End Enum
    Public Enum SubmittalPrivilege
        assign_contacts
        assign_docs
        change_status
        create
        delete
        delete_all
        delete_contacts
        delete_docs
        delete_status
        edit
        edit_all
        show
        view
        view_all
    End Enum
    Public Enum SystemPrivilege
        accounting
        preferences
        support
    End Enum
    Public Enum TimeExpensePrivilege
        change_phase_code
        delete
        delete_all
        delete_list
        edit_all
        edit_charge
        edit_cost
        edit_rate
        edit_tax
        edit_team
        mark_apply_markup
        mark_approved
        mark_billed
        mark_paid_out
        mark_reimbursable
        mark_unbilled
        no_change
        view_all
        view_hours_all
        view_values
    End Enum


#Region "***************************************** Main Module Security Vars***********************************************"

    ''' <summary>
    ''' Every instance reloads the table and so replaces the privileges cached earlier in the
    ''' session. The derived session values are computed only after the table is stored, because
    ''' each of them reads Session("dtSec").
    ''' </summary>
    Public Sub New(ByVal userId As String)
        ' Get SecurityDataTable
        Dim sSQL As String = fsGetSecuritySQL.Replace("##userId##", Replace(userId, "'", "''"))
        ' Doubling each single quote in the user id keeps an id containing an apostrophe inside
        ' the SQL literal. The table is then stored under Session("dtSec"), which is the one
        ' shared state every other lookup reads.
        HttpContext.Current.Session("dtSec") = mdlData.gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSQL)
        ' SecAccessBilling is the access_billing flag of the Billing & Payments category, and
        ' SecAccessAccounting is the accounting flag of the System category. Both are False when
        ' the user has no such row.
        HttpContext.Current.Session("SecAccessBilling") = gf_GetOneSecurity(SecModules.BillingPayments, BillingPaymentPrivilege.access_billing.ToString)
        HttpContext.Current.Session("SecAccessAccounting") = gf_GetOneSecurity(SecModules.System, SystemPrivilege.accounting.ToString)
        ' These three cached arrays are rebuilt only when a page already stored them, so a key
        ' that was never set stays absent. The keys are used exactly as spelled, CalenderSec
        ' included.
        If HttpContext.Current.Session("SecContact") IsNot Nothing Then HttpContext.Current.Session("SecContact") = gf_getSecurity(SecModules.Contacts)
        If HttpContext.Current.Session("ProjectSec") IsNot Nothing Then HttpContext.Current.Session("ProjectSec") = gf_getSecurity(SecModules.Projects)
        If HttpContext.Current.Session("CalenderSec") IsNot Nothing Then HttpContext.Current.Session("CalenderSec") = gf_getSecurity(SecModules.Calendar)
    End Sub

    Private ContactSec As String
    Private projectSec As String
    Private systemSec As String
    Private documentSec As String
    Private calendarSec As String
    Private noteSec As String
    Private projectChecklistSec As String
    Private billPaymentsSec As String
    Private reportSec As String
    Private teSec As String
    Private rfiSec As String
    Private submittalSec As String
    Private drawingSec As String
    Private chartSec As String

    ''' <summary>
    ''' True only when a row exists for the module and code and its is_allowed is nonzero; a
    ''' missing row gives False. sCode goes into the Select filter as is, so a code containing a
    ''' single quote breaks the filter expression.
    ''' </summary>
    ''' <summary>
    ''' True when the row of sTable whose sKeyColumn holds oKey was created by the logged-in user
    ''' (its created_by_id, read on the session's connection with the key as a parameter).
    ''' </summary>
    Public Shared Function gf_IsCreator(ByVal sTable As String, ByVal sKeyColumn As String, ByVal oKey As Object) As Boolean
        ' The table and column names are joined into the command text, while the key goes in as
        ' the @p0 parameter. The session's cnGlobal serves as the command's connection and must
        ' already be open for ExecuteScalar to run.
        Using cmd As New SqlClient.SqlCommand("SELECT created_by_id FROM " & sTable & " WHERE " & sKeyColumn & " = @p0", HttpContext.Current.Session("cnGlobal"))
            cmd.Parameters.AddWithValue("@p0", oKey)
            ' ExecuteScalar reads the first column of the first row. With no row it returns
            ' Nothing, and Convert.ToString turns that, like DBNull, into an empty string. The
            ' comparison is ordinal and ignores case, so ids that differ only in letter case still
            ' match.
            Return String.Equals(Convert.ToString(cmd.ExecuteScalar()), CStr(HttpContext.Current.Session("gs_user_id")), StringComparison.OrdinalIgnoreCase)
        End Using
    End Function

    Public Shared Function gf_GetOneSecurity(ByVal sModule As SecModules, ByVal sCode As String) As Boolean
        Dim bValue As Boolean = False
        Dim sModule2 As String = sModule.ToString

        ' For example, SecModules.BillingPayments becomes "Billing & Payments", while Calendar
        ' stays "Calendar". This mapping is repeated in gf_getSecurity, so any change must be made
        ' in both places.
        If sModule2 = "TimeExpense" Then
            sModule2 = "Time & Expense"
        ElseIf sModule2 = "BillingPayments" Then
            sModule2 = "Billing & Payments"
        ElseIf sModule2 = "ProjectChecklists" Then
            sModule2 = "Project Tasks"
        End If


        ' The filter matches category name and code together. Session("dtSec") must hold the table
        ' the constructor loaded.
        Dim rows() As DataRow = HttpContext.Current.Session("dtSec").Select("name = '" + sModule2 + "' AND code = '" + sCode + "'")

        ' Only the first matching row is read, so any duplicate rows for the same module and code
        ' are ignored.
        If rows.Length > 0 Then
            ' Multiplying by -1 and assigning the result to a Boolean turns any nonzero flag into
            ' True and 0 into False. A Boolean True converts to -1, gives a product of 1 and still
            ' yields True.
            bValue = rows(0).Item("is_allowed") * -1
        End If
        Return bValue
    End Function

    ''' <summary>
    ''' Returns is_allowed values as strings whose position, not a key, tells which privilege each
    ''' one is. For Contacts and Projects the array joins blocks from several categories in a fixed
    ''' order. The counter advances only on rows found, so one missing row shifts every later slot
    ''' left by one and leaves the unused trailing slots as Nothing.
    ''' </summary>
    Public Shared Function gf_getSecurity(ByVal sModule As SecModules) As String()
        Dim sec() As String

        Dim counter As Integer = 0
        Dim d As Integer
        Dim s As String

        Dim sModule2 As String = sModule.ToString

        If sModule2 = "TimeExpense" Then
            sModule2 = "Time & Expense"
        ElseIf sModule2 = "BillingPayments" Then
            sModule2 = "Billing & Payments"
        ElseIf sModule2 = "ProjectChecklists" Then
            sModule2 = "Project Tasks"
        End If

        ' With a row for every code, the blocks fill exactly the 50 slots: 5 Contacts, 2
        ' Documents, 6 each for Notes, Drawings, Submittals and RFIs, 5 Calendar, 2 Projects and
        ' 12 Billing (5+2+24+5+2+12 = 50).
        If sModule2 = "Contacts" Then
            ReDim sec(49)
            ' A Select without a sort keeps the table's order, so each block comes out in
            ' alphabetical code order, not in the order the filter names the codes.
            Dim rows() As DataRow = HttpContext.Current.Session("dtSec").Select("name = '" + sModule2 + "'")
            If rows.Length > 0 Then
                For d = 0 To rows.Length - 1
                    sec(counter) = rows(d).Item("is_allowed")
                    counter += 1
                Next
            End If

            ' Documents - LINK
            rows = HttpContext.Current.Session("dtSec").Select("name = '" + SecModules.Documents.ToString + "' AND (code = '" + DocumentsPrivilege.delete.ToString + "' OR code = '" + DocumentsPrivilege.show.ToString + "')")
            ' Only delete and show are taken from Documents, in that order.
            If rows.Length > 0 Then
                For d = 0 To rows.Length - 1
                    sec(counter) = rows(d).Item("is_allowed")
                    counter += 1
                Next
            End If

            ' NOTE
            s = "code = '" + NotePrivilege.create.ToString + "' OR code = '" + NotePrivilege.delete.ToString + "' OR code = '" + NotePrivilege.delete_all.ToString + "' OR "
            s += "code = '" + NotePrivilege.view.ToString + "' OR code = '" + NotePrivilege.view_all.ToString + "' OR code = '" + NotePrivilege.show.ToString + "'"
            rows = HttpContext.Current.Session("dtSec").Select("name = '" + SecModules.Notes.ToString + "' AND (" + s + ")")
            ' These rows are returned as create, delete, delete_all, show, view, view_all. Show
            ' therefore lands before view even though the filter names it last.
            If rows.Length > 0 Then
                For d = 0 To rows.Length - 1
                    sec(counter) = rows(d).Item("is_allowed")
                    counter += 1
                Next
            End If

            ' Drawing
            s = "code = '" + DrawingPrivilege.create.ToString + "' OR code = '" + DrawingPrivilege.delete.ToString + "' OR code = '" + DrawingPrivilege.delete_all.ToString + "' OR "
            s += " code = '" + DrawingPrivilege.view.ToString + "' OR code = '" + DrawingPrivilege.view_all.ToString + "' OR code = '" + DrawingPrivilege.show.ToString + "'"
            rows = HttpContext.Current.Session("dtSec").Select("name = '" + SecModules.Drawings.ToString + "' AND (" + s + ")")
            ' Takes the same six codes, in the same slot order, as the Notes block.
            If rows.Length > 0 Then
                For d = 0 To rows.Length - 1
                    sec(counter) = rows(d).Item("is_allowed")
                    counter += 1
                Next
            End If

            ' Submittal
            s = "code = '" + SubmittalPrivilege.create.ToString + "' OR code = '" + SubmittalPrivilege.delete.ToString + "' OR code = '" + SubmittalPrivilege.delete_all.ToString + "' OR "
            s += "code = '" + SubmittalPrivilege.view.ToString + "' OR code = '" + SubmittalPrivilege.view_all.ToString + "' OR code = '" + SubmittalPrivilege.show.ToString + "'"
            rows = HttpContext.Current.Session("dtSec").Select("name = '" + SecModules.Submittals.ToString + "' AND (" + s + ")")
            ' Takes the same six codes, in the same slot order, as the Notes and Drawings blocks.
            If rows.Length > 0 Then
                For d = 0 To rows.Length - 1
                    sec(counter) = rows(d).Item("is_allowed")
                    counter += 1
                Next
            End If

            'RFI 
            s = "code = '" + RFIPrivilege.create.ToString + "' OR code = '" + RFIPrivilege.delete.ToString + "' OR code = '" + RFIPrivilege.delete_all.ToString + "' OR "
            s += "code = '" + RFIPrivilege.view.ToString + "' OR code = '" + RFIPrivilege.view_all.ToString + "' OR code = '" + RFIPrivilege.show.ToString + "'"
            rows = HttpContext.Current.Session("dtSec").Select("name = '" + SecModules.RFIs.ToString + "' AND (" + s + ")")
            ' Takes the same six codes as the blocks above, so RFI create through view_all fill
            ' the next six slots.
            If rows.Length > 0 Then
                For d = 0 To rows.Length - 1
                    sec(counter) = rows(d).Item("is_allowed")
                    counter += 1
                Next
            End If

            ' Calandar
            s = "code = '" + CalendarPrivilege.delete.ToString + "' OR code = '" + CalendarPrivilege.delete_all.ToString + "' OR "
            s += "code = '" + CalendarPrivilege.view.ToString + "' OR code = '" + CalendarPrivilege.view_all.ToString + "' OR code = '" + CalendarPrivilege.show.ToString + "'"
            ' Five codes without create, returned as delete, delete_all, show, view, view_all.
            rows = HttpContext.Current.Session("dtSec").Select("name = '" + SecModules.Calendar.ToString + "' AND (" + s + ")")
            If rows.Length > 0 Then
                For d = 0 To rows.Length - 1
                    sec(counter) = rows(d).Item("is_allowed")
                    counter += 1
                Next
            End If

            'project common rows
            s = "code = '" + ProjectPrivilege.create.ToString + "' OR code = '" + ProjectPrivilege.delete.ToString + "'"
            rows = HttpContext.Current.Session("dtSec").Select("name = '" + SecModules.Projects.ToString + "' AND (" + s + ")")
            ' Only create and delete of Projects are taken, each filling at most one slot.
            If rows.Length > 0 Then
                For d = 0 To rows.Length - 1
                    sec(counter) = rows(d).Item("is_allowed")
                    counter += 1
                Next
            End If

            ' Billing
            s = "code = '" + BillingPaymentPrivilege.access_billing.ToString + "' OR code = '" + BillingPaymentPrivilege.create_invoice.ToString + "' OR code = '" + BillingPaymentPrivilege.create_nonapproved.ToString + "' OR "
            s += "code = '" + BillingPaymentPrivilege.create_transaction.ToString + "' OR code = '" + BillingPaymentPrivilege.delete_invoice.ToString + "' OR code = '" + BillingPaymentPrivilege.delete_transaction.ToString + "' OR "
            s += "code = '" + BillingPaymentPrivilege.edit_invoice.ToString + "' OR code = '" + BillingPaymentPrivilege.edit_transaction.ToString + "' OR code = '" + BillingPaymentPrivilege.print_invoice.ToString + "' OR "
            s += "code = '" + BillingPaymentPrivilege.print_transaction.ToString + "' OR code = '" + BillingPaymentPrivilege.view_invoice.ToString + "' OR code = '" + BillingPaymentPrivilege.view_transaction.ToString + "'"
            ' The category is written as the literal 'Billing & Payments' because
            ' SecModules.BillingPayments.ToString would not match the stored name. All twelve
            ' billing codes are requested, and they fill the last slots of the Contacts array.
            rows = HttpContext.Current.Session("dtSec").Select("name = 'Billing & Payments' AND (" + s + ")")
            If rows.Length > 0 Then
                For d = 0 To rows.Length - 1
                    sec(counter) = rows(d).Item("is_allowed")
                    counter += 1
                Next
            End If

        ElseIf sModule2 = "Time & Expense" Then
            ' Each of the 29 slots holds code;is_allowed, so callers can find a privilege by its
            ' code instead of by position. For example, a row with code edit_rate gives
            ' "edit_rate;" followed by its flag. TimeExpensePrivilege has 20 members, which leaves
            ' spare slots as Nothing.
            ReDim sec(28)
            Dim rows() As DataRow = HttpContext.Current.Session("dtSec").Select("name = '" + sModule2 + "'")
            If rows.Length > 0 Then
                For d = 0 To rows.Length - 1
                    sec(counter) = rows(d).Item("code")
                    ' The & operator converts the flag to text before it is appended after the
                    ' separator.
                    sec(counter) += ";" & rows(d).Item("is_allowed")
                    counter += 1
                Next
            End If
        ElseIf sModule2 = "Projects" Then
            ' With a row for every code, the blocks total 102 slots: 30 Projects, 5 Documents, 6
            ' each for Notes, Drawings, Submittals and RFIs, 5 Calendar, 5 Project Tasks, 12
            ' Billing, 1 Charts and 20 Time & Expense. The remaining slots of the 111 stay
            ' Nothing.
            ReDim sec(110)
            Dim rows() As DataRow = HttpContext.Current.Session("dtSec").Select("name = '" + sModule2 + "'")
            If rows.Length > 0 Then
                For d = 0 To rows.Length - 1
                    sec(counter) = rows(d).Item("is_allowed")
                    counter += 1
                Next
            End If

            '********************************************************************************************
            ' Documents
            '********************************************************************************************
            rows = HttpContext.Current.Session("dtSec").Select("name = '" + SecModules.Documents.ToString + "'")
            ' Every Documents code is taken here, unlike the Contacts array, which takes only
            ' delete and show.
            If rows.Length > 0 Then
                For d = 0 To rows.Length - 1
                    sec(counter) = rows(d).Item("is_allowed")
                    counter += 1
                Next
            End If

            '********************************************************************************************
            ' Note
            '********************************************************************************************
            s = "code = '" + NotePrivilege.create.ToString + "' OR code = '" + NotePrivilege.delete.ToString + "' OR code = '" + NotePrivilege.delete_all.ToString + "' OR "
            s += "code = '" + NotePrivilege.view.ToString + "' OR code = '" + NotePrivilege.view_all.ToString + "' OR code = '" + NotePrivilege.show.ToString + "'"
            rows = HttpContext.Current.Session("dtSec").Select("name = '" + SecModules.Notes.ToString + "' AND (" + s + ")")
            ' Takes the same six Notes codes as the Contacts array, again in alphabetical order.
            If rows.Length > 0 Then
                For d = 0 To rows.Length - 1
                    sec(counter) = rows(d).Item("is_allowed")
                    counter += 1
                Next
            End If

            '********************************************************************************************
            ' Drawings - ALL
            '********************************************************************************************
            s = "code = '" + DrawingPrivilege.create.ToString + "' OR code = '" + DrawingPrivilege.delete.ToString + "' OR code = '" + DrawingPrivilege.delete_all.ToString + "' OR "
            s += " code = '" + DrawingPrivilege.view.ToString + "' OR code = '" + DrawingPrivilege.view_all.ToString + "' OR code = '" + DrawingPrivilege.show.ToString + "'"
            rows = HttpContext.Current.Session("dtSec").Select("name = '" + SecModules.Drawings.ToString + "' AND (" + s + ")")
            If rows.Length > 0 Then
                For d = 0 To rows.Length - 1
                    sec(counter) = rows(d).Item("is_allowed")
                    counter += 1
                Next
            End If

            '********************************************************************************************
            ' Submittal
            '********************************************************************************************
            s = "code = '" + SubmittalPrivilege.create.ToString + "' OR code = '" + SubmittalPrivilege.delete.ToString + "' OR code = '" + SubmittalPrivilege.delete_all.ToString + "' OR "
            s += "code = '" + SubmittalPrivilege.view.ToString + "' OR code = '" + SubmittalPrivilege.view_all.ToString + "' OR code = '" + SubmittalPrivilege.show.ToString + "'"
            rows = HttpContext.Current.Session("dtSec").Select("name = '" + SecModules.Submittals.ToString + "' AND (" + s + ")")
            If rows.Length > 0 Then
                For d = 0 To rows.Length - 1
                    sec(counter) = rows(d).Item("is_allowed")
                    counter += 1
                Next
            End If

            '********************************************************************************************
            ' RFI
            '********************************************************************************************
            s = "code = '" + RFIPrivilege.create.ToString + "' OR code = '" + RFIPrivilege.delete.ToString + "' OR code = '" + RFIPrivilege.delete_all.ToString + "' OR "
            s += "code = '" + RFIPrivilege.view.ToString + "' OR code = '" + RFIPrivilege.view_all.ToString + "' OR code = '" + RFIPrivilege.show.ToString + "'"
            rows = HttpContext.Current.Session("dtSec").Select("name = '" + SecModules.RFIs.ToString + "' AND (" + s + ")")
            If rows.Length > 0 Then
                For d = 0 To rows.Length - 1
                    sec(counter) = rows(d).Item("is_allowed")
                    counter += 1
                Next
            End If

            '********************************************************************************************
            ' Calendar - Delete, View
            '********************************************************************************************
            s = "code = '" + CalendarPrivilege.delete.ToString + "' OR code = '" + CalendarPrivilege.delete_all.ToString + "' OR "
            s += "code = '" + CalendarPrivilege.view.ToString + "' OR code = '" + CalendarPrivilege.view_all.ToString + "' OR code = '" + CalendarPrivilege.show.ToString + "'"
            rows = HttpContext.Current.Session("dtSec").Select("name = '" + SecModules.Calendar.ToString + "' AND (" + s + ")")
            ' Takes the same five Calendar codes as the Contacts array, without create.
            If rows.Length > 0 Then
                For d = 0 To rows.Length - 1
                    sec(counter) = rows(d).Item("is_allowed")
                    counter += 1
                Next
            End If

            '********************************************************************************************
            ' Project Tasks (project check list)
            '********************************************************************************************
            s = "code = '" + ProjectChecklistPrivilege.delete.ToString + "' OR code = '" + ProjectChecklistPrivilege.complete.ToString + "' OR "
            s += "code = '" + ProjectChecklistPrivilege.create.ToString + "' OR code = '" + ProjectChecklistPrivilege.edit.ToString + "' OR code = '" + ProjectChecklistPrivilege.edit_team.ToString + "'"
            ' The literal 'Project Tasks' is the stored name for ProjectChecklists. The rows come
            ' back as complete, create, delete, edit, edit_team in table order, even though the
            ' filter names delete first.
            rows = HttpContext.Current.Session("dtSec").Select("name = 'Project Tasks' AND (" + s + ")")
            If rows.Length > 0 Then
                For d = 0 To rows.Length - 1
                    sec(counter) = rows(d).Item("is_allowed")
                    counter += 1
                Next
            End If

            '********************************************************************************************
            ' Billing / Accounting
            '********************************************************************************************
            s = "code = '" + BillingPaymentPrivilege.access_billing.ToString + "' OR code = '" + BillingPaymentPrivilege.create_invoice.ToString + "' OR code = '" + BillingPaymentPrivilege.create_nonapproved.ToString + "' OR "
            s += "code = '" + BillingPaymentPrivilege.create_transaction.ToString + "' OR code = '" + BillingPaymentPrivilege.delete_invoice.ToString + "' OR code = '" + BillingPaymentPrivilege.delete_transaction.ToString + "' OR "
            s += "code = '" + BillingPaymentPrivilege.edit_invoice.ToString + "' OR code = '" + BillingPaymentPrivilege.edit_transaction.ToString + "' OR code = '" + BillingPaymentPrivilege.print_invoice.ToString + "' OR "
            s += "code = '" + BillingPaymentPrivilege.print_transaction.ToString + "' OR code = '" + BillingPaymentPrivilege.view_invoice.ToString + "' OR code = '" + BillingPaymentPrivilege.view_transaction.ToString + "'"
            rows = HttpContext.Current.Session("dtSec").Select("name = 'Billing & Payments' AND (" + s + ")")
            ' All twelve billing codes follow, the same set as in the Contacts array.
            If rows.Length > 0 Then
                For d = 0 To rows.Length - 1
                    sec(counter) = rows(d).Item("is_allowed")
                    counter += 1
                Next
            End If

            '********************************************************************************************
            ' Charts - Edit
            '********************************************************************************************
            s = "code = '" + ChartPrivilege.edit_charts.ToString + "'"
            ' Only edit_charts is taken, so this block fills at most one slot.
            rows = HttpContext.Current.Session("dtSec").Select("name = '" + SecModules.Charts.ToString + "' AND " + s + "")
            If rows.Length > 0 Then
                For d = 0 To rows.Length - 1
                    sec(counter) = rows(d).Item("is_allowed")
                    counter += 1
                Next
            End If

            '********************************************************************************************
            ' Time & Expense
            '********************************************************************************************
            'needed if they have 'no change' then we need this for the Grid Column
            rows = HttpContext.Current.Session("dtSec").Select("name = 'Time & Expense'")
            ' Adds plain flags without the code prefixes used by the Time & Expense branch. These
            ' are the final slots of the Projects array.
            If rows.Length > 0 Then
                For d = 0 To rows.Length - 1
                    sec(counter) = rows(d).Item("is_allowed")
                    counter += 1
                Next
            End If

        ElseIf sModule2 = "Billing & Payments" Then
            ' 13 slots hold the twelve BillingPaymentPrivilege codes in alphabetical order.
            ReDim sec(12)
            Dim rows() As DataRow = HttpContext.Current.Session("dtSec").Select("name = '" + sModule2 + "'")
            If rows.Length > 0 Then
                For d = 0 To rows.Length - 1
                    sec(counter) = rows(d).Item("is_allowed")
                    counter += 1
                Next
            End If
        ElseIf sModule2 = "Calendar" Then
            ' 10 slots, one per CalendarPrivilege member, so with every row present slot n is
            ' member n.
            ReDim sec(9)
            Dim rows() As DataRow = HttpContext.Current.Session("dtSec").Select("name = '" + sModule2 + "'")
            If rows.Length > 0 Then
                For d = 0 To rows.Length - 1
                    sec(counter) = rows(d).Item("is_allowed")
                    counter += 1
                Next
            End If
        Else
            ' Every other module, such as RFIs or Reports, gets an array sized to exactly its
            ' rows. With no rows, sec is never allocated and Nothing is returned, so callers must
            ' allow for that.
            Dim rows() As DataRow = HttpContext.Current.Session("dtSec").Select("name = '" + sModule2 + "'")
            If rows.Length > 0 Then
                ReDim sec(rows.Length - 1)
                For d = 0 To rows.Length - 1
                    sec(d) = rows(d).Item("is_allowed")
                Next
            End If
        End If
        Return sec
    End Function

    ''' <summary>
    ''' Reads per-report flags straight from the database on each call instead of from the cached
    ''' dtSec table.
    ''' </summary>
    Public Shared Function gf_GetReportsSecurity(ByVal userId As String) As String()
        Dim sec() As String
        Dim dt As DataTable
        Dim sSQL As String
        Dim d As Integer

        ' Rows are limited to ol_client_id 1 and to users present in user_table, and they are
        ' sorted by report_id, so slot n holds the user's n-th report by id. Report_id and code
        ' are selected, but only is_allowed is kept.
        sSQL = "SELECT  R.report_id, R.code, USR.is_allowed " & _
          " FROM user_security_report USR" & _
          " INNER JOIN report R ON USR.report_id = R.report_id" & _
          " INNER JOIN [user_table] U ON USR.user_id = U.user_id" & _
          " WHERE USR.user_id = '" & Replace(userId, "'", "''") & "' AND USR.ol_client_id = 1" & _
          " ORDER BY USR.report_id ASC"

        dt = mdlData.gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSQL)
        ' When no rows come back, sec is never allocated and the function returns Nothing.
        If dt.Rows.Count > 0 Then
            ReDim sec(dt.Rows.Count - 1)
            For d = 0 To dt.Rows.Count - 1
                sec(d) = dt.Rows(d).Item("is_allowed")
            Next
        End If
        Return sec
    End Function

#End Region

End Class
