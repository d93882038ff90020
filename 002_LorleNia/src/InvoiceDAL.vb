' Reads and writes invoice rows in SQL Server for a web application: parameterised SELECTs fill
' named DataTables with project invoice lists, drafts, outstanding balances, billing summaries and
' history, and an INSERT and an UPDATE persist an Invoice object. The query, insert and update
' functions take the caller's connection and transaction, build a fresh command into the shared
' per-thread field and bind the transaction, so committing and closing stay with the caller. The
' reflective update runs lf_BuildUpdateQuery, then lf_AddInvoiceParameters, which asks
' lf_SetPrmSQlTypeAndValue for each type and value. Deletion and phase recalculation instead use
' the session's connection and SQL text with quoted values.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.HtmlControls
Imports System.Web.HttpServerUtility
Imports System.Net.Mail
Imports System.Data.SqlClient

''' <summary>
''' Groups invoice data access as Shared functions called through the class name. Apart from the
''' per-thread command field, no state is kept between calls: each function rebuilds its command
''' text and parameters from its arguments.
''' </summary>
Public Class InvoiceDAL

    ''' <summary>
    ''' Every method assigns a new command from its own connection here before use, and the last
    ''' command built stays in this field between calls. The field is per thread, so two requests
    ''' running at the same time each keep their own command.
    ''' </summary>
    <ThreadStatic()> Private Shared _cmd As SqlClient.SqlCommand

#Region "Constructors"

    ''' <summary>
    ''' Because the constructor is private and empty, no code outside the class can create an
    ''' instance, and no instance would hold anything if one were made.
    ''' </summary>
    Private Sub New()
    End Sub

#End Region

#Region "Select Queries"

    ''' <summary>
    ''' Lists the non-draft invoices of one project and client whose invoice_date lies in the
    ''' inclusive date range, one row per invoice. A row qualifies only when flag_draft is NULL or
    ''' 0. COALESCE turns missing amounts into 0, so CAP, NOCAP, EXP, ADJUST, INTEREST, TAX and
    ''' TOTAL are never NULL. EXP adds expense_amount and expense_markup_amount, so an expense of 80
    ''' with a markup of 8 shows 88. FLAG is flag_fully_paid cast to bit with NULL read as 0. 'Lock
    ''' Icon' is '1' for invoices flagged as exported and NULL otherwise.
    ''' </summary>
    Public Shared Function gf_GetInvoicesByProjectID(ByVal projectId As Guid, ByVal olclientID As Integer, ByVal invoiceFromDate As Date, ByVal invoiceToDate As Date, ByVal _con As System.Data.SqlClient.SqlConnection, ByVal _trn As SqlTransaction) As DataTable

        ' Replaces whatever command this thread built in its previous call. Nothing from that
        ' command is reused, so its text and parameters cannot carry into this query.
        _cmd = _con.CreateCommand

        With _cmd
            'Parameters:
            '@project_id uniqueidentifier
            '@ol_client_id int

            .CommandText = "SELECT I.invoice_id, CAST(COALESCE (flag_fully_paid, 0) AS bit) AS FLAG, I.invoice_date, " _
                        & "I.invoice_number, I.invoice_method,  COALESCE(I.cap_amount,0) AS CAP, COALESCE(I.no_cap_amount,0) AS NOCAP, COALESCE(I.expense_amount,0) + COALESCE(I.expense_markup_amount,0) AS EXP, COALESCE(I.clc_total_adjustment,0) AS ADJUST, " _
                        & "COALESCE(I.interest,0) AS INTEREST, COALESCE(I.clc_total_tax,0) AS TAX, COALESCE(I.invoice_amount,0) AS TOTAL, CASE " _
                        & "	        WHEN I.flag_accounting_export = 1 THEN '1' END AS 'Lock Icon' " _
                        & " FROM 		invoice I" _
                        & " WHERE " _
                        & " I.project_id = @project_id AND " _
                        & " I.ol_client_id = @ol_client_id AND " _
                        & " (I.flag_draft IS NULL OR I.flag_draft = 0)  AND" _
                        & "	I.invoice_date BETWEEN @fromdate AND @todate"
            .CommandType = CommandType.Text
            ' The command must carry the caller's transaction. When the connection has a pending
            ' local transaction, SqlClient refuses to run a command whose Transaction is not that
            ' transaction. Pass Nothing only when no transaction is open on the connection.
            .Transaction = _trn

            .Parameters.Clear()

            .Parameters.Add(New SqlClient.SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = projectId
            .Parameters.Add(New SqlClient.SqlParameter("@ol_client_id", SqlDbType.Int)).Value = olclientID
            ' @fromdate is sent as SQL date, so any time part of invoiceFromDate is dropped.
            ' @todate is sent as datetime and keeps its time. BETWEEN includes both ends, so a
            ' toDate at midnight admits invoice_date values only up to that exact instant.
            .Parameters.Add(New SqlClient.SqlParameter("@fromdate", SqlDbType.Date)).Value = invoiceFromDate
            .Parameters.Add(New SqlClient.SqlParameter("@todate", SqlDbType.DateTime)).Value = invoiceToDate
        End With

        Dim _dt As New DataTable("project invoices")
        Dim _da As New SqlClient.SqlDataAdapter(_cmd)
        ' Fill opens the connection when it is closed and closes it again afterwards, but leaves
        ' an already open connection open. A SQL error propagates to the caller as an exception
        ' and no table is returned.
        _da.Fill(_dt)

        Return _dt

    End Function

    ''' <summary>
    ''' Returns every invoice column for one invoice, together with the columns of the matching
    ''' value_lists_values row. TermDays is that row's description, looked up through payment_terms.
    ''' The LEFT JOIN keeps the invoice when payment_terms is NULL or matches no list value, and
    ''' TermDays is then NULL. Because SELECT * spans two tables, a column name present in both
    ''' reaches the DataTable a second time, and the adapter renames the later copy with a numeric
    ''' suffix.
    ''' </summary>
    Public Shared Function gf_GetInvoiceDetail(ByVal _invoiceid As Guid, ByVal _con As System.Data.SqlClient.SqlConnection, ByVal _trn As SqlTransaction) As DataTable
        _cmd = _con.CreateCommand

        With _cmd
            'Parameters:
            '@invoice_id uniqueidentifier

            .CommandText = "SELECT *, description As TermDays " _
                        & " FROM invoice I LEFT JOIN value_lists_values VLV ON I.payment_terms = VLV.vl_values_id " _
                        & " WHERE " _
                        & " I.invoice_id=@invoice_id "
            .CommandType = CommandType.Text
            .Transaction = _trn

            .Parameters.Clear()

            .Parameters.Add(New SqlClient.SqlParameter("@invoice_id", SqlDbType.UniqueIdentifier)).Value = _invoiceid

        End With

        Dim _dt As New DataTable("Invoices_Detail")
        Dim _da As New SqlClient.SqlDataAdapter(_cmd)
        ' An unknown ID gives an empty table rather than an error, so a caller reading Rows(0)
        ' must first check Rows.Count.
        _da.Fill(_dt)

        Return _dt
    End Function

    ''' <summary>
    ''' Counts a contact's invoices that are not fully paid, treating a NULL flag_fully_paid as
    ''' unpaid. Any non-zero result means at least one open invoice exists. Unlike the Fill-based
    ''' queries, this one runs through ExecuteScalar, which does not open the connection, so the
    ''' caller must pass one that is already open.
    ''' </summary>
    Public Shared Function gf_CheckForUnpaidInvoicesForContact(ByVal contact_id As Guid, ByVal _con As System.Data.SqlClient.SqlConnection, ByVal _trn As SqlTransaction) As Int16
        Dim returnValue As Int16
        _cmd = _con.CreateCommand

        With _cmd
            'Parameters:
            '@contact_id uniqueidentifier
            .CommandText = "SELECT count( i.invoice_id ) " _
                        & "	FROM  invoice i" _
                        & "	WHERE  i.contact_id = @contact_id AND " _
                        & " (i.flag_fully_paid IS NULL OR i.flag_fully_paid = 0) "
            .CommandType = CommandType.Text
            .Transaction = _trn

            .Parameters.Clear()


            .Parameters.Add(New SqlClient.SqlParameter("@contact_id", SqlDbType.UniqueIdentifier)).Value = contact_id


        End With
        ' COUNT comes back as an Integer inside an Object and is turned into text for TryParse. A
        ' count above the Int16 range, such as 40000, makes TryParse fail and set returnValue to
        ' 0, so the method then reports no unpaid invoices.
        Int16.TryParse(_cmd.ExecuteScalar(), returnValue)
        Return returnValue
    End Function

    ''' <summary>
    ''' Fetches every invoice whose invoice_id appears in a comma-separated string. Each ID may be
    ''' wrapped in single quotes and surrounded by spaces. Each ID becomes its own numbered
    ''' parameter, so only generated placeholder names ever enter the SQL text. The result has one
    ''' row per matching invoice. Duplicate IDs in the input still return each invoice only once,
    ''' because IN tests membership.
    ''' </summary>
    Public Shared Function gf_GetInvoicesDetailbyIDs(ByVal ids As String, ByVal _con As System.Data.SqlClient.SqlConnection, ByVal _trn As SqlTransaction) As DataTable

        _cmd = _con.CreateCommand

        Dim _idParams As New List(Of String)
        Dim _idValues As New List(Of String)
        ' When ids is Nothing or empty, no placeholders are made and the IN list is left empty.
        ' SQL Server rejects that text as a syntax error when Fill runs, so callers need at least
        ' one ID.
        If Not String.IsNullOrEmpty(ids) Then
            For Each _id As String In ids.Split(","c)
                ' The name is built from the count before the Add, so names run @id0, @id1, @id2
                ' and so on. This matches the zero-based index the parameter loop uses to pair
                ' names with values.
                _idParams.Add("@id" & _idParams.Count)
                ' Spaces are trimmed first and quotes second. The input " 'x1' " becomes "'x1'"
                ' and then x1. Spaces inside the quotes survive, because the quote trim runs last.
                _idValues.Add(_id.Trim().Trim("'"c))
            Next
        End If

        With _cmd
            .CommandText = "SELECT * " _
                        & " FROM 		invoice I" _
                        & " WHERE " _
                        & " I.invoice_id in( " + String.Join(", ", _idParams) + " )"
            .CommandType = CommandType.Text
            .Transaction = _trn

            .Parameters.Clear()
            ' _idParams and _idValues were filled in the same loop, so index _i pairs each
            ' placeholder with the value it was made for.
            For _i As Integer = 0 To _idParams.Count - 1
                ' The values are sent as nvarchar. SQL Server converts them to uniqueidentifier to
                ' compare them with invoice_id, so a piece that is not a valid GUID makes the
                ' whole query fail with a conversion error rather than simply not matching.
                .Parameters.Add(New SqlClient.SqlParameter(_idParams(_i), SqlDbType.NVarChar)).Value = _idValues(_i)
            Next
        End With

        Dim _dt As New DataTable("Invoices_Detail")
        Dim _da As New SqlClient.SqlDataAdapter(_cmd)
        _da.Fill(_dt)

        Return _dt

    End Function

    ''' <summary>
    ''' Lists a project's invoices that still have money owed, for one client, oldest created first.
    ''' An invoice qualifies only when invoice_remaining rounded to 2 places is above 0 and
    ''' flag_fully_paid is NULL or 0. A remaining balance of 0.004 rounds to 0.00 and is left out.
    ''' The project number and name come from the joined project row as clc_project_number and
    ''' clc_project_name. invoice.project_id is qualified because both tables have that column.
    ''' </summary>
    Public Shared Function gf_GetInvoicesByProjectID(ByVal projectId As Guid, ByVal olclientID As Integer, ByVal _con As System.Data.SqlClient.SqlConnection, ByVal _trn As SqlTransaction, Optional ByVal pIncludeDrafts As Boolean = False) As DataTable

        _cmd = _con.CreateCommand

        With _cmd
            'Parameters:
            '@project_id uniqueidentifier
            '@ol_client_id int

            .CommandText = "SELECT invoice_number, invoice_date, invoice_amount," _
                        & " p.project_number as clc_project_number,p.project_name as clc_project_name,invoice_method, invoice_paid, invoice_remaining,payment_received, invoice_id, invoice.project_id" _
                        & " FROM invoice inner join project p on p.project_id=invoice.project_id" _
                        & " WHERE " _
                        & " invoice.project_id = @project_id AND " _
                        & " invoice.ol_client_id = @ol_client_id AND " _
                        & " ROUND(invoice_remaining,2)  > 0 AND (flag_fully_paid IS NULL OR flag_fully_paid = 0)"
            ' By default only finalized invoices are kept. Passing pIncludeDrafts as True drops
            ' that test. Both branches append ORDER BY, because it must come after the last WHERE
            ' condition.
            If pIncludeDrafts = False Then
                _cmd.CommandText += " AND flag_finalized = 1 order by invoice.create_date  "
            Else
                _cmd.CommandText += "  order by invoice.create_date  "
            End If

            .CommandType = CommandType.Text
            .Transaction = _trn

            .Parameters.Clear()

            .Parameters.Add(New SqlClient.SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = projectId
            .Parameters.Add(New SqlClient.SqlParameter("@ol_client_id", SqlDbType.Int)).Value = olclientID

        End With

        Dim _dbDT As New DataTable("project invoices")
        Dim _da As New SqlClient.SqlDataAdapter(_cmd)
        _da.Fill(_dbDT)

        Return _dbDT

    End Function

    ''' <summary>
    ''' Lists draft invoices (flag_draft = 1) dated within the range, newest first. The optional
    ''' filters for contact, invoice method, principle, project leader and project are each added
    ''' only when the caller supplies a value. The LEFT JOINs keep drafts that have no project or
    ''' contact, with NULL names. FLAG is flag_selected_invoice with NULL read as 0. PID repeats the
    ''' project ID from the project row, so it is NULL when that row is missing.
    ''' </summary>
    Public Shared Function gf_GetDraftInvoices(ByVal _projectID As Guid?, ByVal _fromdate As Date, ByVal _todate As Date,
                                    ByVal clientid As Guid?, ByVal _principlaid As Guid?, ByVal _invmethod As String,
                                    ByVal _con As System.Data.SqlClient.SqlConnection, ByVal _trn As SqlTransaction, ByVal _leaderID As Guid?) As DataTable
        _cmd = _con.CreateCommand
        With _cmd

            ' ol_client_id is fixed at 1 in the SQL text here, unlike the project overloads, which
            ' take the client ID as a parameter.
            .CommandText = "SELECT P.project_id as PID,  I.invoice_id, I.invoice_date, I.invoice_number, I.invoice_method, " _
                        & "    P.project_number, P.project_name, C.contact_name, I.invoice_amount, " _
                        & "	COALESCE(I.flag_selected_invoice,0) AS FLAG, C.contact_id, " _
                        & " I.alt_invoice_number    FROM " _
                        & " invoice I " _
                        & " LEFT JOIN project P  " _
                        & " ON I.project_id = P.project_id " _
                        & " LEFT JOIN contact C  " _
                        & " ON I.contact_id = C.contact_id    " _
                        & " WHERE " _
                        & " I.ol_client_id = 1 AND  " _
                        & " I.flag_draft = 1 AND" _
                        & "	I.invoice_date BETWEEN @frmDate AND @toDate"
            .CommandType = CommandType.Text
            .Transaction = _trn

            .Parameters.Clear()
            '@frmDate Date
            '@toDate Date
            .Parameters.Add(New SqlClient.SqlParameter("@frmDate", SqlDbType.DateTime)).Value = _fromdate
            .Parameters.Add(New SqlClient.SqlParameter("@toDate", SqlDbType.DateTime)).Value = _todate

            ' Each optional filter appends its AND clause and adds its parameter in the same step.
            ' The placeholder in the text and the parameter name must stay identical, or execution
            ' fails with an undeclared or unsupplied parameter.
            If clientid.HasValue Then
                ''@contact_id uniqueidentifier
                _cmd.CommandText = _cmd.CommandText + " AND	I.contact_id = @contact_id"
                .Parameters.Add(New SqlClient.SqlParameter("@contact_id", SqlDbType.UniqueIdentifier)).Value = clientid.Value
            End If

            ' Nothing and an empty string both mean "any invoice method".
            If Not String.IsNullOrEmpty(_invmethod) Then
                ''@invoice_method varchar
                _cmd.CommandText = _cmd.CommandText + " AND	I.invoice_method = @invoice_method"
                .Parameters.Add(New SqlClient.SqlParameter("@invoice_method", SqlDbType.VarChar)).Value = _invmethod
            End If

            If _principlaid.HasValue Then
                '@principle_id uniqueidentifier
                _cmd.CommandText = _cmd.CommandText + " AND	I.principle_id = @principle_id"
                .Parameters.Add(New SqlClient.SqlParameter("@principle_id", SqlDbType.UniqueIdentifier)).Value = _principlaid.Value
            End If

            ' This clause tests a column of the LEFT JOINed project table, so when a leader is
            ' given, drafts without a matching project row fail the test and drop out.
            If _leaderID.HasValue Then
                _cmd.CommandText = _cmd.CommandText + " AND	P.project_leader_id = @leader_id"
                .Parameters.Add(New SqlClient.SqlParameter("@leader_id", SqlDbType.UniqueIdentifier)).Value = _leaderID.Value
            End If

            If _projectID.HasValue Then
                '@project_id uniqueidentifier
                _cmd.CommandText = _cmd.CommandText + " AND	I.project_id = @project_id"
                .Parameters.Add(New SqlClient.SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = _projectID.Value
            End If

        End With


        ' ORDER BY is appended only after every optional AND clause, because SQL requires it to
        ' follow the WHERE clause.
        _cmd.CommandText = _cmd.CommandText + " ORDER BY I.invoice_date DESC  "

        Dim _dbDT As New DataTable("Drafts invoices")
        Dim _da As New SqlClient.SqlDataAdapter(_cmd)
        _da.Fill(_dbDT)

        Return _dbDT

    End Function

    ''' <summary>
    ''' Lists finalized invoices of client 1 that are not fully paid, have a positive invoice_amount
    ''' and are dated within the range, newest first. The contact, invoice method, principle,
    ''' project and aging filters are each optional. Each row carries its age in days and the
    ''' amounts billed, paid and remaining, for receivables views.
    ''' </summary>
    Public Shared Function gf_GetBillingOutstandings(ByVal _projectID As Guid?, ByVal _fromdate As Date, ByVal _todate As Date,
                                        ByVal clientid As Guid?, ByVal _principlaid As Guid?, ByVal _invmethod As String,
                                        ByVal _aging As Int16, ByVal _con As System.Data.SqlClient.SqlConnection, ByVal _trn As SqlTransaction) As DataTable

        _cmd = _con.CreateCommand
        With _cmd

            ' PAID takes invoice_paid only when it is positive. Zero, negative and NULL all fall
            ' to 0, because NULL fails both WHEN tests and reaches ELSE. REMAINING subtracts that
            ' PAID from the invoice amount. An invoice of 500 with invoice_paid 120 gives PAID 120
            ' and REMAINING 380; with invoice_paid -15 it gives PAID 0 and REMAINING 500. DAYSDUE
            ' counts day boundaries from invoice_date to the database server's current date, not
            ' the web server's.
            .CommandText = "SELECT I.project_id as PID, " _
                        & " I.invoice_id, I.invoice_date,I.contact_id, I.invoice_number, I.invoice_method, " _
                        & " P.project_number, P.project_name, C.contact_name, " _
                        & "DATEDIFF(DAY,i.invoice_date, GETDATE()) AS DAYSDUE, " _
                        & " I.invoice_amount AS 'AMT', " _
                        & " CASE " _
                        & "WHEN I.invoice_paid > 0 THEN I.invoice_paid " _
                        & "WHEN I.invoice_paid = -0 THEN 0 " _
                        & "ELSE 0 " _
                        & "END AS 'PAID', " _
                        & " (I.invoice_amount - (case " _
                        & "WHEN I.invoice_paid > 0 THEN I.invoice_paid " _
                        & "WHEN I.invoice_paid = -0 THEN 0 " _
                        & "ELSE 0 " _
                        & "END)) AS 'REMAINING', " _
                        & " I.flag_fully_paid, I.clc_leader_name, I.created_by_id" _
                        & " FROM " _
                        & " invoice I " _
                        & " LEFT OUTER JOIN project P " _
                        & " ON" _
                        & " I.project_id = P.project_id " _
                        & " LEFT OUTER JOIN contact C " _
                        & " ON" _
                        & " I.contact_id = C.contact_id " _
                        & " WHERE " _
                        & " I.ol_client_id = 1 AND " _
                        & " I.flag_finalized = 1 AND (I.flag_fully_paid IS NULL OR I.flag_fully_paid = 0)  AND I.invoice_amount > 0 AND I.invoice_date BETWEEN @frmDate AND @toDate"
            .CommandType = CommandType.Text
            .Transaction = _trn

            .Parameters.Clear()
            '@frmDate Date
            '@toDate Date
            .Parameters.Add(New SqlClient.SqlParameter("@frmDate", SqlDbType.DateTime)).Value = _fromdate
            .Parameters.Add(New SqlClient.SqlParameter("@toDate", SqlDbType.DateTime)).Value = _todate

            ' The contact filter tests the joined contact table rather than the invoice. An
            ' invoice whose contact row does not exist is therefore dropped whenever a contact is
            ' given.
            If clientid.HasValue Then
                ''@contact_id uniqueidentifier
                _cmd.CommandText = _cmd.CommandText + " AND	c.contact_id = @contact_id"
                .Parameters.Add(New SqlClient.SqlParameter("@contact_id", SqlDbType.UniqueIdentifier)).Value = clientid.Value
            End If

            If Not String.IsNullOrEmpty(_invmethod) Then
                ''@invoice_method varchar
                _cmd.CommandText = _cmd.CommandText + " AND	I.invoice_method = @invoice_method"
                .Parameters.Add(New SqlClient.SqlParameter("@invoice_method", SqlDbType.VarChar)).Value = _invmethod
            End If

            If _principlaid.HasValue Then
                '@principle_id uniqueidentifier
                _cmd.CommandText = _cmd.CommandText + " AND	I.principle_id = @principle_id"
                .Parameters.Add(New SqlClient.SqlParameter("@principle_id", SqlDbType.UniqueIdentifier)).Value = _principlaid.Value
            End If
            ' Like the contact filter, this one tests the joined project row, so invoices without
            ' a matching project drop out when a project is given.
            If _projectID.HasValue Then
                '@project_id uniqueidentifier
                _cmd.CommandText = _cmd.CommandText + " AND	P.project_id = @project_id"
                .Parameters.Add(New SqlClient.SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = _projectID.Value
            End If

            ' Aging buckets by DATEDIFF in days: 1 keeps invoices up to 30 days old, 2 keeps 31 to
            ' 60, 3 keeps 61 to 90, and 4 keeps those over 90. Zero, and any value outside 1 to 4,
            ' adds no filter. An invoice 45 days old lands only in bucket 2. DATEDIFF counts
            ' midnights crossed, so an invoice from late yesterday is already 1 day old. An
            ' invoice dated in the future has a negative age and passes bucket 1.
            If Not _aging = 0 Then

                'DATEDIFF(DAY, i.invoice_date, GETDATE()) AS DaysDue
                Select Case _aging
                    Case 1
                        _cmd.CommandText = _cmd.CommandText + "	AND	(DATEDIFF(DAY,i.invoice_date, GETDATE()) <= 30) "
                    Case 2
                        _cmd.CommandText = _cmd.CommandText + "	AND	(DATEDIFF(DAY,i.invoice_date, GETDATE()) > 30 AND DATEDIFF(DAY,i.invoice_date, GETDATE()) <= 60) "
                    Case 3
                        _cmd.CommandText = _cmd.CommandText + " AND (DATEDIFF(DAY,i.invoice_date, GETDATE()) > 60 AND DATEDIFF(DAY,i.invoice_date, GETDATE()) <= 90) "
                    Case 4
                        _cmd.CommandText = _cmd.CommandText + "	AND (DATEDIFF(DAY,i.invoice_date, GETDATE()) > 90) "
                End Select

            End If

        End With

        ' Appended after every optional filter, so the ORDER BY always ends the statement.
        _cmd.CommandText = _cmd.CommandText + " ORDER BY I.invoice_date DESC  "

        Dim _dbDT As New DataTable("Project Outstanding")
        Dim _da As New SqlClient.SqlDataAdapter(_cmd)
        _da.Fill(_dbDT)

        Return _dbDT

    End Function

    ''' <summary>
    ''' Builds one billing summary row per project whose project_type_display is 'Billable', ordered
    ''' by contact name. The row carries the status, the contact, principle and leader IDs as text,
    ''' invoice totals, payments, balance and counts of slips. Every aggregate source is a derived
    ''' table keyed by project_id and joined with LEFT JOIN. A project with no invoices or slips
    ''' therefore still appears, with NULL counts and a BAL of 0. flag_show_retainer is the constant
    ''' 0 for every row.
    ''' </summary>
    Public Shared Function gf_GetBillingProjects(ByVal _status As String, ByVal _sliptype As Int16,
                                                ByVal _fromdate As Date?, ByVal _todate As Date?,
                                                ByVal clientid As Guid?, ByVal _principlaid As Guid?,
                                                ByVal _invmethod As String, ByVal _con As System.Data.SqlClient.SqlConnection,
                                                ByVal _trn As SqlTransaction) As DataTable
        ' The GROUP BY lists only p.project_id, so every other column is wrapped in MAX. The last
        ' LEFT JOIN adds one row per invoice of the project. MAX keeps each per-project value
        ' single, and flag_draft becomes 1 when any invoice of the project has flag_draft 1.
        _cmd = _con.CreateCommand
        ' final4 is worked out per project. final1 finds the latest non-draft invoice_date and the
        ' largest amount among the invoices on that date, which becomes LASTINVAMNT. final3 adds
        ' the total of all non-draft invoice amounts (TINV). The joined tt rows sum payment,
        ' retainer-payment, credit and refund items into ptd, leaving out retainer refunds. An
        ' item counts only when it is tied to an invoice or is itself a refund, and refund items
        ' are negated.
        With _cmd
            ' OP separately sums items tied to no invoice that are payments, credits or of type
            ' 'Overpayment'. TPAID is ptd plus OP. BAL is total invoiced minus TPAID, rounded to 2
            ' places. With 1000 invoiced, 600 paid against invoices and 100 unapplied, TPAID is
            ' 700 and BAL is 300.
            _cmd.CommandText = "select " _
                                & "0 As flag_show_retainer, " _
                                & "MAX(ISNULL(flag_draft,0)) As flag_draft, " _
                                & "MAX(p.status) As status, p.project_id as p_id, " _
                                & " max(convert(varchar(37),p.contact_id))as contact_id, " _
                                & "max(convert(varchar(37),p.principle_id))as principle_id, " _
                                & "max(convert(varchar(37),p.project_leader_id)) as project_leader_id, " _
                                & "MAX(ISNULL(c.contact_name, ''))as Client_name," _
                                & "max(p.project_number)as project_number, " _
                                & "max(te_date.max_slip_date)as max_slip_date," _
                                & "max(te_date.min_slip_date)as min_slip_date," _
                                & "max(th.holdcount)as hold," _
                                & " MAX(tub.unbilledcount)as Unbilled," _
                                & "MAX(teu.unapprovedcount)as UnApproved," _
                                & " MAX(tinc.incompletecount) as incomplete," _
                                & "MAX(c.contact_name)as Contact_Name, " _
                                & "max(p.project_name)as project_name, " _
                                & "ROUND(MAX(ISNULL(final4.inv_amt, 0)) - (MAX(ISNULL(final4.ptd,0))+ MAX(ISNULL(OP, 0))), 2) BAL, " _
                                & "MAX(ISNULL(OP, 0)) + MAX(ISNULL(final4.ptd,0)) as TPAID," _
                                & "MAX(final4.lstinv_amt)as LASTINVAMNT, " _
                                & "MAX(final4.inv_amt)as TINV," _
                                & "MAX(PB.invoice_method)as invoice_method," _
                                & "MAX(final4.inv_date)as LASTINVDATE," _
                                & " CONVERT(VARCHAR(40), p.project_id) As PROJID " _
                                & " from project p" _
                                & " left join (select( max(final3.inv_amt)-SUM(tt.amount)) as bd, final3.project_id,SUM(tt.amount)as ptd,MAX(final3.inv_amt)as inv_amt, MAX(final3.inv_date)as inv_date,MAX(final3.inv_mthd)as inv_mtd,MAX(final3.lstinv_amt)as lstinv_amt from (select SUM(i3.invoice_amount)as inv_amt,max(final1.LastInvoice_Amount)as lstinv_amt, max(final1.invoice_method)as inv_mthd,max(final1.last_invoice_date)as inv_date, i3.project_id as project_id from invoice i3 inner join (Select MAX(I1.Invoice_Amount)  as LastInvoice_Amount,  I1.Project_ID,mAX(i2.Invoice_Date)AS last_invoice_date ,min(i1.invoice_method) as invoice_method, isnull(MAX(I1.flag_draft),0) as flag_Draft From (Select * from invoice where isnull(flag_draft,0)<>1) I1  INNER JOIN (Select MAX(I.Invoice_Date)  as Invoice_Date ,Project_ID, isnull(MAX(flag_draft),0) as flag_Draft from  (Select * from invoice where isnull(flag_draft,0)<>1) I Group By Project_ID)I2 ON I1.Invoice_Date=I2.Invoice_Date AND I1.Project_ID=I2.Project_ID  group by i1.project_id)as final1 on final1.project_id=i3.project_id where isnull(i3.flag_draft,0)<>1  group by i3.project_id)final3 left join (select TI.amount * CASE WHEN TI.flag_refund = 1 THEN -1 ELSE 1 END As amount, TI.project_id from transaction_items TI INNER JOIN transaction_table TT ON TT.trans_id = TI.trans_id WHERE  (ISNULL(TI.flag_retainer_refund,0) = 0 ) AND (TT.flag_payment = 1 OR TT.flag_payment_from_retainer=1 OR TT.flag_credit=1 OR TT.flag_refund = 1) AND (TI.invoice_id IS NOT NULL OR TI.flag_refund = 1)) tt on final3.project_id=tt.project_id  group by final3.project_id  )final4 on final4.project_id=p.project_id" _
                                & " LEFT join contact c on c.contact_id=p.contact_id  " _
                                & " left join (select COUNT(*)as unapprovedcount,p.project_id from project p inner join time_expense t on p.project_id=t.project_id where (t.completion_image <> '../AO_Images/slip_approved.png' AND t.completion_image <> '../AO_Images/slip_billed.png') and p.flag_slip_approval=1 group by p.project_id)teu on teu.project_id= p.project_id " _
                                & "left join (select COUNT(*)as incompletecount,t.project_id from time_expense t where t.completion_image like'%/slip_incomplete.png' group by t.project_id)tinc on tinc.project_id=p.project_id " _
                                & "left join (select COUNT(*)as unbilledcount,t.project_id from time_expense t where t.completion_image <>'../AO_Images/slip_billed.png' group by t.project_id)tub on tub.project_id=p.project_id " _
                                & "left join (select COUNT(*)as holdcount,t.project_id from time_expense t where t.charge_status_id = -1 group by t.project_id)th on th.project_id=p.project_id " _
                                & "left join (select max(slip_date)as max_slip_date,min(slip_date)as min_slip_date,t.project_id from time_expense t  group by t.project_id)te_date on te_date.project_id=p.project_id " _
                                & "LEFT JOIN (select SUM(ISNULL(TI.amount,0)) As OP, TI.project_id " _
                                                & "from transaction_items TI " _
                                                & "WHERE ISNULL(ti.flag_retainer_refund, 0) = 0  and (TI.flag_payment = 1 OR flag_credit =1 OR trans_type = 'Overpayment') AND TI.invoice_id is NULL GROUP BY ti.project_id) OPTbl ON optbl.project_id = P.project_id " _
                                & "LEFT JOIN (SELECT invoice_method, project_id " _
                                                & "FROM project_bill PB) PB ON PB.project_id = P.project_id " _
                                & "LEFT JOIN (SELECT ISNULL(flag_draft,0) AS flag_draft, project_id " _
                                                & "FROM invoice) I ON p.project_id = I.project_id " _
                                & "WHERE p.project_type_display = 'Billable' " _
                                & "group by p.project_id order by MAX(c.contact_name) ASC "
            ' The slip columns count time_expense rows by their completion_image path. UnApproved
            ' counts slips neither approved nor billed, on projects with flag_slip_approval set.
            ' incomplete counts images ending in slip_incomplete.png, Unbilled counts slips not
            ' billed, and hold counts charge_status_id -1. min_slip_date and max_slip_date span
            ' all of the project's slips.
            .CommandType = CommandType.Text
            .Transaction = _trn
        End With

        Dim _dbDT As New DataTable("billing projects")
        Dim _da As New SqlClient.SqlDataAdapter(_cmd)
        _da.Fill(_dbDT)

        Return _dbDT

    End Function

    ''' <summary>
    ''' Returns all columns of the invoice row with this ID and nothing joined. The table is empty
    ''' when the ID is unknown. Use gf_GetInvoiceDetail when the payment term text (TermDays) is
    ''' also needed.
    ''' </summary>
    Public Shared Function gf_GetInvoicesByID(ByVal _invoiceID As Guid, ByVal _con As System.Data.SqlClient.SqlConnection, ByVal _trn As SqlTransaction) As DataTable
        _cmd = _con.CreateCommand
        With _cmd
            'Parameters:
            '@invoice_id uniqueidentifier
            .CommandText = "SELECT 	* from invoice where invoice_id=@invoice_id"
            .CommandType = CommandType.Text
            .Transaction = _trn

            .Parameters.Clear()

            .Parameters.Add(New SqlClient.SqlParameter("@invoice_id", SqlDbType.UniqueIdentifier)).Value = _invoiceID

        End With

        Dim _dt As New DataTable("invoice Detail")
        Dim _da As New SqlClient.SqlDataAdapter(_cmd)
        _da.Fill(_dt)

        Return _dt
    End Function

    ''' <summary>
    ''' Totals a project's non-draft invoices for one client over the date range, using the same
    ''' money columns as the dated gf_GetInvoicesByProjectID list. The one difference is Tax, which
    ''' adds tax_amount1 and tax_amount2 instead of reading clc_total_tax. Balance subtracts the sum
    ''' of every transaction_items amount linked by invoice_id, of any type. An invoice of 1000 with
    ''' items of 300 and 200 adds 500. The subquery groups per invoice first, so an invoice with
    ''' several items is counted once. As an aggregate without GROUP BY, the query returns exactly
    ''' one row, and its sums are NULL when no invoice matches.
    ''' </summary>
    Public Shared Function gf_GetProjectInvoicesTotalDetail(ByVal projectId As Guid, ByVal olclientID As Integer, ByVal fromDate As DateTime, ByVal toDate As DateTime, ByVal _con As System.Data.SqlClient.SqlConnection, ByVal _trn As SqlTransaction) As DataTable

        _cmd = _con.CreateCommand

        With _cmd
            'Parameters:
            '@project_id uniqueidentifier
            '@ol_client_id int

            .CommandText = "SELECT  SUM(COALESCE(I.cap_amount,0)) as Cap, " _
                         & "SUM(COALESCE(I.no_cap_amount,0)) as noCap, " _
                         & "SUM(COALESCE(I.expense_amount,0))  + SUM(COALESCE(I.expense_markup_amount,0)) as expenseAmount, " _
                         & "SUM(COALESCE(I.clc_total_adjustment,0)) as Adjustment, " _
                         & " SUM(COALESCE(I.interest,0)) as Intrest, " _
                         & "SUM(COALESCE(I.tax_amount1,0) + COALESCE(I.tax_amount2,0)) as Tax, " _
                         & "SUM(COALESCE(I.invoice_amount,0)) as total, " _
                         & " SUM(COALESCE(I.invoice_amount,0) - COALESCE(Payments,0)) As Balance" _
                        & " FROM  invoice I LEFT JOIN (SELECT invoice_id, SUM(ISNULL(amount, 0)) AS Payments FROM transaction_items GROUP BY invoice_id) T ON I.invoice_id = T.invoice_id " _
                        & " WHERE " _
                        & " I.project_id = @project_id AND " _
                        & " I.ol_client_id = @ol_client_id AND " _
                        & " I.invoice_date >= @fromDate AND " _
                        & " I.invoice_date <= @toDate AND " _
                        & " (I.flag_draft IS NULL OR I.flag_draft = 0)"

            .CommandType = CommandType.Text
            .Transaction = _trn

            .Parameters.Clear()

            .Parameters.Add(New SqlClient.SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = projectId
            .Parameters.Add(New SqlClient.SqlParameter("@ol_client_id", SqlDbType.Int)).Value = olclientID

            ' A Date argument of Nothing arrives as DateTime.MinValue, which lies below the range
            ' SQL datetime can store. The lower bound is therefore moved to a hundred years before
            ' now. fromDate is ByVal, so the caller's variable is untouched.
            If fromDate = Nothing Then
                fromDate = DateTime.Now.AddYears(-100)
            End If

            ' DateTime.MaxValue likewise lies beyond the datetime range and becomes a hundred
            ' years ahead. Any other value is sent unchanged.
            If toDate = DateTime.MaxValue Then
                toDate = DateTime.Now.AddYears(100)
            End If
            ' These parameters are added after both checks so that they carry the adjusted bounds.
            ' The >= and <= tests make both ends inclusive.
            .Parameters.Add(New SqlClient.SqlParameter("@fromDate", SqlDbType.DateTime)).Value = fromDate
            .Parameters.Add(New SqlClient.SqlParameter("@toDate", SqlDbType.DateTime)).Value = toDate

        End With

        Dim _dbDT As New DataTable("project invoices_total")
        Dim _da As New SqlClient.SqlDataAdapter(_cmd)
        _da.Fill(_dbDT)

        Return _dbDT

    End Function

#End Region

#Region "Insert Queries"

    ''' <summary>
    ''' Inserts one invoice row from an Invoice object and returns the row count from
    ''' ExecuteNonQuery. That count is 1 after a plain successful insert. invoice_id is sent exactly
    ''' as given, so the caller supplies the key, and a duplicate key surfaces as a SqlException.
    ''' ExecuteNonQuery needs the connection already open.
    ''' </summary>
    Public Shared Function gf_CreateNewInvoice(ByVal newInvoice As Invoice, ByVal _con As System.Data.SqlClient.SqlConnection, ByVal _trn As SqlTransaction) As Int32
        _cmd = _con.CreateCommand
        With _cmd
            ' The column list and the VALUES list are matched by position, so adding, removing or
            ' reordering a column means the same change in both lists and a matching parameter
            ' below.
            .CommandText = "INSERT INTO invoice(invoice_id, project_id, contact_id, ol_client_id, create_date, " _
                        & "modify_date, account_balance, flag_accounting_export, adjust_credit_payments, " _
                        & "adjust_payments_received, adjust_refund_amount, adjust_total_charges, cap_amount, credit_payment, " _
                        & "expense_amount, expense_markup_amount, expense_tax_percent, flag_finalized, flag_fully_paid, " _
                        & "interest, invoice_amount, invoice_date, invoice_filename, invoice_number, " _
                        & "invoice_system_message, no_cap_amount, " _
                        & " retainer_payment_from, payment_received, payment_terms, retainer_payment_to, previous_balance, " _
                        & "refund_amount, remit_date, retainer_balance, retainer_refund, tax_amount1, " _
                        & "tax_amount2, terms, user_id, adjust_previous_balance, invoice_paid, " _
                        & " invoice_remaining, principle_id, project_number, time_amount, service_tax_percent, " _
                        & "created_by_id, modified_by_id, clc_contact_name, clc_leader_name, clc_principle_name, " _
                        & "clc_project_number, clc_project_name, invoice_method, " _
                        & " clc_project_name_full, clc_total_adjustment, clc_total_tax, flag_draft, clc_balance_due, " _
                        & "cutoff_date, clc_last_invoice_date, clc_last_invoice_amount, clc_due_date, clc_days_past_due, " _
                        & "flag_selected_invoice, clc_total_adjustments, qb_id, billoptexpmarkuptype, billoptexpmarkupvalue, qblinkid, clc_outstanding, invoice_title, alt_invoice_number) " _
                        & " VALUES ( @invoice_id, @project_id, @contact_id, @ol_client_id, @create_date, " _
                        & "@modify_date, @account_balance, @flag_accounting_export, @adjust_credit_payments, " _
                        & "@adjust_payments_received, @adjust_refund_amount, @adjust_total_charges, @cap_amount, @credit_payment, " _
                        & "@expense_amount, @expense_markup_amount, @expense_tax_percent, @flag_finalized, @flag_fully_paid, " _
                        & "@interest, @invoice_amount, @invoice_date, @invoice_filename, @invoice_number, " _
                        & "@invoice_system_message, @no_cap_amount, " _
                        & " @retainer_payment_from, @payment_received, @payment_terms, @retainer_payment_to, @previous_balance, " _
                        & "@refund_amount, @remit_date, @retainer_balance, @retainer_refund, @tax_amount1, " _
                        & "@tax_amount2, @terms, @user_id, @adjust_previous_balance, @invoice_paid, " _
                        & " @invoice_remaining, @principle_id, @project_number, @time_amount, @service_tax_percent, " _
                        & "@created_by_id, @modified_by_id, @clc_contact_name, @clc_leader_name, @clc_principle_name, " _
                        & "@clc_project_number, @clc_project_name, @invoice_method, " _
                        & " @clc_project_name_full, @clc_total_adjustment, @clc_total_tax, @flag_draft, @clc_balance_due, " _
                        & "@cutoff_date, @clc_last_invoice_date, @clc_last_invoice_amount, @clc_due_date, @clc_days_past_due, " _
                        & "@flag_selected_invoice, @clc_total_adjustments, @qb_id, @billoptexpmarkuptype, @billoptexpmarkupvalue, @qblinkid, @clc_outstanding, @invoice_title, @alt_invoice_number)"

            .CommandType = CommandType.Text
            .Transaction = _trn

            .Parameters.Clear()

            .Parameters.Add(New SqlClient.SqlParameter("@invoice_id", SqlDbType.UniqueIdentifier)).Value = newInvoice.invoice_id
            ' For each nullable property, IIf yields the value when one is present and
            ' DBNull.Value otherwise, so an unset property is stored as SQL NULL rather than a
            ' default such as 0. IIf evaluates both branches before choosing, which is harmless
            ' here because neither branch has side effects.
            .Parameters.Add(New SqlClient.SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = IIf(newInvoice.project_id.HasValue, newInvoice.project_id, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@contact_id", SqlDbType.UniqueIdentifier)).Value = IIf(newInvoice.contact_id.HasValue, newInvoice.contact_id, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@ol_client_id", SqlDbType.Int)).Value = IIf(newInvoice.ol_client_id.HasValue, newInvoice.ol_client_id, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@create_date", SqlDbType.DateTime)).Value = IIf(newInvoice.create_date.HasValue, newInvoice.create_date, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@modify_date", SqlDbType.DateTime)).Value = IIf(newInvoice.modify_date.HasValue, newInvoice.modify_date, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@account_balance", SqlDbType.Decimal)).Value = IIf(newInvoice.account_balance.HasValue, newInvoice.account_balance, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@flag_accounting_export", SqlDbType.Int)).Value = IIf(newInvoice.flag_accounting_export.HasValue, newInvoice.flag_accounting_export, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@adjust_credit_payments", SqlDbType.Decimal)).Value = IIf(newInvoice.adjust_credit_payments.HasValue, newInvoice.adjust_credit_payments, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@adjust_payments_received", SqlDbType.Decimal)).Value = IIf(newInvoice.adjust_credit_payments.HasValue, newInvoice.adjust_credit_payments, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@adjust_refund_amount", SqlDbType.Decimal)).Value = IIf(newInvoice.adjust_refund_amount.HasValue, newInvoice.adjust_refund_amount, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@adjust_total_charges", SqlDbType.Decimal)).Value = IIf(newInvoice.adjust_total_charges.HasValue, newInvoice.adjust_total_charges, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@cap_amount", SqlDbType.Decimal)).Value = IIf(newInvoice.cap_amount.HasValue, newInvoice.cap_amount, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@credit_payment", SqlDbType.Decimal)).Value = IIf(newInvoice.credit_payment.HasValue, newInvoice.credit_payment, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@expense_amount", SqlDbType.Decimal)).Value = IIf(newInvoice.expense_amount.HasValue, newInvoice.expense_amount, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@expense_markup_amount", SqlDbType.Decimal)).Value = IIf(newInvoice.expense_markup_amount.HasValue, newInvoice.expense_markup_amount, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@expense_tax_percent", SqlDbType.Decimal)).Value = IIf(newInvoice.expense_tax_percent.HasValue, newInvoice.expense_tax_percent, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@flag_finalized", SqlDbType.Int)).Value = IIf(newInvoice.flag_finalized.HasValue, newInvoice.flag_finalized, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@flag_fully_paid", SqlDbType.Int)).Value = IIf(newInvoice.flag_fully_paid.HasValue, newInvoice.flag_fully_paid, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@interest", SqlDbType.Decimal)).Value = IIf(newInvoice.interest.HasValue, newInvoice.interest, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@invoice_amount", SqlDbType.Decimal)).Value = IIf(newInvoice.invoice_amount.HasValue, newInvoice.invoice_amount, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@invoice_date", SqlDbType.DateTime)).Value = IIf(newInvoice.invoice_date.HasValue, newInvoice.invoice_date, DBNull.Value)
            ' For strings the test is reversed: Nothing and the empty string both become
            ' DBNull.Value, so an empty text is never stored as ''.
            .Parameters.Add(New SqlClient.SqlParameter("@invoice_filename", SqlDbType.NVarChar)).Value = IIf(String.IsNullOrEmpty(newInvoice.invoice_filename), DBNull.Value, newInvoice.invoice_filename)
            .Parameters.Add(New SqlClient.SqlParameter("@invoice_number", SqlDbType.NVarChar)).Value = IIf(String.IsNullOrEmpty(newInvoice.invoice_number), DBNull.Value, newInvoice.invoice_number)
            .Parameters.Add(New SqlClient.SqlParameter("@invoice_system_message", SqlDbType.NVarChar)).Value = IIf(String.IsNullOrEmpty(newInvoice.invoice_system_message), DBNull.Value, newInvoice.invoice_system_message)
            .Parameters.Add(New SqlClient.SqlParameter("@no_cap_amount", SqlDbType.Decimal)).Value = IIf(newInvoice.no_cap_amount.HasValue, newInvoice.no_cap_amount, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@retainer_payment_from", SqlDbType.Decimal)).Value = IIf(newInvoice.retainer_payment_from.HasValue, newInvoice.retainer_payment_from, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@payment_received", SqlDbType.Decimal)).Value = IIf(newInvoice.payment_received.HasValue, newInvoice.payment_received, DBNull.Value)
            ' payment_terms holds the key that gf_GetInvoiceDetail joins to
            ' value_lists_values.vl_values_id to read TermDays.
            .Parameters.Add(New SqlClient.SqlParameter("@payment_terms", SqlDbType.UniqueIdentifier)).Value = IIf(newInvoice.payment_terms.HasValue, newInvoice.payment_terms, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@retainer_payment_to", SqlDbType.Decimal)).Value = IIf(newInvoice.retainer_payment_to.HasValue, newInvoice.retainer_payment_to, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@previous_balance", SqlDbType.Decimal)).Value = IIf(newInvoice.previous_balance.HasValue, newInvoice.previous_balance, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@refund_amount", SqlDbType.Decimal)).Value = IIf(newInvoice.refund_amount.HasValue, newInvoice.refund_amount, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@remit_date", SqlDbType.DateTime)).Value = IIf(newInvoice.remit_date.HasValue, newInvoice.remit_date, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@retainer_balance", SqlDbType.Decimal)).Value = IIf(newInvoice.retainer_balance.HasValue, newInvoice.retainer_balance, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@retainer_refund", SqlDbType.Decimal)).Value = IIf(newInvoice.retainer_refund.HasValue, newInvoice.retainer_refund, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@tax_amount1", SqlDbType.Decimal)).Value = IIf(newInvoice.tax_amount1.HasValue, newInvoice.tax_amount1, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@tax_amount2", SqlDbType.Decimal)).Value = IIf(newInvoice.tax_amount2.HasValue, newInvoice.tax_amount2, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@terms", SqlDbType.UniqueIdentifier)).Value = IIf(newInvoice.terms.HasValue, newInvoice.terms, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@user_id", SqlDbType.UniqueIdentifier)).Value = IIf(newInvoice.user_id.HasValue, newInvoice.user_id, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@adjust_previous_balance", SqlDbType.Decimal)).Value = IIf(newInvoice.adjust_previous_balance.HasValue, newInvoice.adjust_previous_balance, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@invoice_paid", SqlDbType.Decimal)).Value = IIf(newInvoice.invoice_paid.HasValue, newInvoice.invoice_paid, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@invoice_remaining", SqlDbType.Decimal)).Value = IIf(newInvoice.invoice_remaining.HasValue, newInvoice.invoice_remaining, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@project_number", SqlDbType.NVarChar)).Value = IIf(String.IsNullOrEmpty(newInvoice.project_number), DBNull.Value, newInvoice.project_number)
            .Parameters.Add(New SqlClient.SqlParameter("@principle_id", SqlDbType.UniqueIdentifier)).Value = IIf(newInvoice.principle_id.HasValue, newInvoice.principle_id, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@time_amount", SqlDbType.Decimal)).Value = IIf(newInvoice.time_amount.HasValue, newInvoice.time_amount, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@service_tax_percent", SqlDbType.Decimal)).Value = IIf(newInvoice.service_tax_percent.HasValue, newInvoice.service_tax_percent, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@created_by_id", SqlDbType.UniqueIdentifier)).Value = IIf(newInvoice.created_by_id.HasValue, newInvoice.created_by_id, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@modified_by_id", SqlDbType.UniqueIdentifier)).Value = IIf(newInvoice.modified_by_id.HasValue, newInvoice.modified_by_id, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@clc_contact_name", SqlDbType.NVarChar)).Value = IIf(String.IsNullOrEmpty(newInvoice.clc_contact_name), DBNull.Value, newInvoice.clc_contact_name)
            .Parameters.Add(New SqlClient.SqlParameter("@clc_leader_name", SqlDbType.NVarChar)).Value = IIf(String.IsNullOrEmpty(newInvoice.clc_leader_name), DBNull.Value, newInvoice.clc_leader_name)
            .Parameters.Add(New SqlClient.SqlParameter("@clc_principle_name", SqlDbType.NVarChar)).Value = IIf(String.IsNullOrEmpty(newInvoice.clc_principle_name), DBNull.Value, newInvoice.clc_principle_name)
            .Parameters.Add(New SqlClient.SqlParameter("@clc_project_number", SqlDbType.NVarChar)).Value = IIf(String.IsNullOrEmpty(newInvoice.clc_project_number), DBNull.Value, newInvoice.clc_project_number)
            .Parameters.Add(New SqlClient.SqlParameter("@clc_project_name", SqlDbType.NVarChar)).Value = IIf(String.IsNullOrEmpty(newInvoice.clc_project_name), DBNull.Value, newInvoice.clc_project_name)
            .Parameters.Add(New SqlClient.SqlParameter("@invoice_method", SqlDbType.VarChar)).Value = IIf(String.IsNullOrEmpty(newInvoice.invoice_method), DBNull.Value, newInvoice.invoice_method)
            .Parameters.Add(New SqlClient.SqlParameter("@clc_project_name_full", SqlDbType.NVarChar)).Value = IIf(String.IsNullOrEmpty(newInvoice.clc_project_name_full), DBNull.Value, newInvoice.clc_project_name_full)
            .Parameters.Add(New SqlClient.SqlParameter("@clc_total_adjustment", SqlDbType.Decimal)).Value = IIf(newInvoice.clc_total_adjustment.HasValue, newInvoice.clc_total_adjustment, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@clc_total_tax", SqlDbType.Decimal)).Value = IIf(newInvoice.clc_total_tax.HasValue, newInvoice.clc_total_tax, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@flag_draft", SqlDbType.Int)).Value = IIf(newInvoice.flag_draft.HasValue, newInvoice.flag_draft, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@clc_balance_due", SqlDbType.Decimal)).Value = IIf(newInvoice.clc_balance_due.HasValue, newInvoice.clc_balance_due, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@cutoff_date", SqlDbType.DateTime)).Value = IIf(newInvoice.cutoff_date.HasValue, newInvoice.cutoff_date, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@clc_last_invoice_date", SqlDbType.DateTime)).Value = IIf(newInvoice.clc_last_invoice_date.HasValue, newInvoice.clc_last_invoice_date, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@clc_last_invoice_amount", SqlDbType.Decimal)).Value = IIf(newInvoice.clc_last_invoice_amount.HasValue, newInvoice.clc_last_invoice_amount, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@clc_due_date", SqlDbType.DateTime)).Value = IIf(newInvoice.clc_due_date.HasValue, newInvoice.clc_due_date, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@clc_days_past_due", SqlDbType.Int)).Value = IIf(newInvoice.clc_days_past_due.HasValue, newInvoice.clc_days_past_due, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@flag_selected_invoice", SqlDbType.Int)).Value = IIf(newInvoice.flag_selected_invoice.HasValue, newInvoice.flag_selected_invoice, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@clc_total_adjustments", SqlDbType.Decimal)).Value = IIf(newInvoice.clc_total_adjustments.HasValue, newInvoice.clc_total_adjustments, DBNull.Value)
            ' If() evaluates only the branch it picks. CObj gives both branches the type Object,
            ' so DBNull.Value and the string can share one expression.
            .Parameters.Add(New SqlClient.SqlParameter("@qb_id", SqlDbType.NVarChar)).Value = If((String.IsNullOrEmpty(newInvoice.qb_id)), DBNull.Value, CObj(newInvoice.qb_id))
            .Parameters.Add(New SqlClient.SqlParameter("@billoptexpmarkuptype", SqlDbType.NVarChar)).Value = If((String.IsNullOrEmpty(newInvoice.billoptexpmarkuptype)), DBNull.Value, CObj(newInvoice.billoptexpmarkuptype))
            .Parameters.Add(New SqlClient.SqlParameter("@billoptexpmarkupvalue", SqlDbType.NVarChar)).Value = IIf(newInvoice.billoptexpmarkupvalue.HasValue, newInvoice.billoptexpmarkupvalue, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@qblinkid", SqlDbType.NVarChar)).Value = If((String.IsNullOrEmpty(newInvoice.qblinkid)), DBNull.Value, CObj(newInvoice.qblinkid))
            .Parameters.Add(New SqlClient.SqlParameter("@clc_outstanding", SqlDbType.Decimal)).Value = IIf(newInvoice.clc_outstanding.HasValue, newInvoice.clc_outstanding, DBNull.Value)
            .Parameters.Add(New SqlClient.SqlParameter("@invoice_title", SqlDbType.NVarChar)).Value = If((String.IsNullOrEmpty(newInvoice.invoice_title)), DBNull.Value, CObj(newInvoice.invoice_title))
            .Parameters.Add(New SqlClient.SqlParameter("@alt_invoice_number", SqlDbType.NVarChar)).Value = If((String.IsNullOrEmpty(newInvoice.alt_invoice_number)), DBNull.Value, CObj(newInvoice.alt_invoice_number))
        End With

        ' Any SQL failure, such as a constraint violation, is thrown here. The caller's
        ' transaction decides whether earlier work in it is rolled back.
        Return _cmd.ExecuteNonQuery()
    End Function

#End Region

#Region "Update Queries"

    ''' <summary>
    ''' Updates one invoice row, matched by invoice_id, in one of two ways. With no updatefields,
    ''' the SET list is built by reflection from every property of _inv that holds a non-empty
    ''' value. Otherwise the update command is built from the field list the caller names. The
    ''' result is the row count, which is 0 when no invoice has that invoice_id.
    ''' </summary>
    Public Shared Function gf_UpdateInvoice(ByVal _inv As Invoice, ByVal _con As System.Data.SqlClient.SqlConnection, ByVal _trn As SqlTransaction, Optional ByVal updatefields As String = "") As Int32
        _cmd = _con.CreateCommand

        ' Command type and transaction are set before the branch, so whichever path fills in the
        ' text and parameters runs inside the caller's transaction.
        _cmd.Parameters.Clear()
        _cmd.CommandType = CommandType.Text
        _cmd.Transaction = _trn


        If updatefields = "" Then
            ' lf_BuildUpdateQuery writes the command text and returns the comma list of the fields
            ' it included. Handing that list on keeps the parameters one-to-one with the
            ' placeholders.
            Dim _flds As String = lf_BuildUpdateQuery(_cmd, _inv)
            ' The WHERE clause needs @invoice_id. It is bound only if invoice_id passed the
            ' non-empty test in lf_BuildUpdateQuery; without it, execution fails with an
            ' unsupplied parameter.
            lf_AddInvoiceParameters(_cmd, _inv, _flds)
        Else
            ' In this branch, the command text and parameters come from
            ' TypeHelper.gf_InitilizeUpdateCommand. It is given the table name, the caller's field
            ' list, invoice_id as the key column and the invoice object. The reflective builder is
            ' not used.
            TypeHelper.gf_InitilizeUpdateCommand(_cmd, "invoice", updatefields, "invoice_id", _inv)
        End If
        ' ExecuteNonQuery does not open the connection, so both paths need it already open.
        Return _cmd.ExecuteNonQuery()
    End Function

    Public Shared Function lf_BuildUpdateQuery(ByRef _cmd As SqlClient.SqlCommand, ByVal _inv As Invoice) As String
        Dim objType As Type = _inv.GetType()
        Dim _strarray As String = "invoice_id, project_id, contact_id, ol_client_id, create_date, " _
                    & "modify_date, account_balance, flag_accounting_export, adjust_credit_payments, " _
                    & "adjust_payments_received, adjust_refund_amount, adjust_total_charges, cap_amount, credit_payment, " _
                    & "expense_amount, expense_markup_amount, expense_tax_percent, flag_finalized, flag_fully_paid, " _
                    & "interest, invoice_amount, invoice_date, invoice_filename, invoice_number, " _
                    & "invoice_system_message, no_cap_amount, " _
                    & " retainer_payment_from, payment_received, payment_terms, retainer_payment_to, previous_balance, " _
                    & "refund_amount, remit_date, retainer_balance, retainer_refund, tax_amount1, " _
                    & "tax_amount2, terms, user_id, adjust_previous_balance, invoice_paid, " _
                    & " invoice_remaining, principle_id, project_number, time_amount, service_tax_percent, " _
                    & "created_by_id, modified_by_id, clc_contact_name, clc_leader_name, clc_principle_name, " _
                    & "clc_project_number, clc_project_name, invoice_method, " _
                    & " clc_project_name_full, clc_total_adjustment, clc_total_tax, flag_draft, clc_balance_due, " _
                    & "cutoff_date, clc_last_invoice_date, clc_last_invoice_amount, clc_due_date, clc_days_past_due, " _
                    & "flag_selected_invoice, clc_total_adjustments, qb_id, billoptexpmarkuptype, billoptexpmarkupvalue, qblinkid, clc_outstanding,invoice_title"
        ' Splitting on commas leaves the leading spaces of the list in each name, which is why
        ' every use below trims it.
        Dim _arrayitems As String() = _strarray.Split(New [Char]() {","c})

        Dim sb As New System.Text.StringBuilder("Update invoice set ")
        Dim sbFields As New System.Text.StringBuilder("")
        Dim separator As String = ", "
        Dim val As Object

        Dim _indx As Int32 = 0
        For Each _item As String In _arrayitems
            _indx = _indx + 1

            ' GetProperty matches the name exactly. A listed column with no property of the same
            ' name is skipped silently, so a new column needs both a list entry and a matching
            ' Invoice property.
            Dim _pr As System.Reflection.PropertyInfo = objType.GetProperty(_item.Trim())
            If _pr IsNot Nothing Then

                ' get property value
                val = _pr.GetValue(_inv, Nothing)

                ' Nothing, whether from a nullable without a value or a null string, and any value
                ' whose ToString is empty are left out of the SET clause. This path therefore
                ' cannot set a column to NULL or to an empty string. A non-nullable number such as
                ' 0 still passes, because "0" is not empty.
                If val Is Nothing OrElse String.IsNullOrEmpty(val.ToString()) Then Continue For

                sb.Append((_item.Trim() + ("=@" + (_item.Trim() + " ,"))))

                sbFields.Append(_item.Trim + ",")
            End If
        Next

        ' The start index Length - 1 limits the replacement to the final character, turning the
        ' trailing comma into a space. If no property qualified, sb ends in a space and keeps no
        ' comma, and the SET list is left empty.
        sb.Replace(",", " ", sb.Length - 1, 1)
        ' When no property qualified, sbFields is empty and the start index is -1. Replace then
        ' throws ArgumentOutOfRangeException before any SQL runs.
        sbFields.Replace(",", " ", sbFields.Length - 1, 1)
        ' The WHERE clause is added only after the trailing comma is gone, so the text stays
        ' valid.
        sb.Append(" where invoice_id=@invoice_id")
        _cmd.CommandText = sb.ToString()
        Return sbFields.ToString()
    End Function

    ''' <summary>
    ''' Binds one parameter per name in _fields, or per name in the full column list when _fields is
    ''' empty. The SQL type and value of each come from lf_SetPrmSQlTypeAndValue. Existing
    ''' parameters are cleared first, so this must run after the command text is set and before
    ''' anything else adds parameters. The method returns 1 whether or not any parameter was added.
    ''' </summary>
    Public Shared Function lf_AddInvoiceParameters(ByRef _cmd As SqlClient.SqlCommand, ByVal _inv As Invoice, ByVal _fields As String) As Int32
        Dim objType As Type = _inv.GetType()
        Dim _strarray As String = "invoice_id, project_id, contact_id, ol_client_id, create_date, " _
                    & "modify_date, account_balance, flag_accounting_export, adjust_credit_payments, " _
                    & "adjust_payments_received, adjust_refund_amount, adjust_total_charges, cap_amount, credit_payment, " _
                    & "expense_amount, expense_markup_amount, expense_tax_percent, flag_finalized, flag_fully_paid, " _
                    & "interest, invoice_amount, invoice_date, invoice_filename, invoice_number, " _
                    & "invoice_system_message, no_cap_amount, " _
                    & " retainer_payment_from, payment_received, payment_terms, retainer_payment_to, previous_balance, " _
                    & "refund_amount, remit_date, retainer_balance, retainer_refund, tax_amount1, " _
                    & "tax_amount2, terms, user_id, adjust_previous_balance, invoice_paid, " _
                    & " invoice_remaining, principle_id, project_number, time_amount, service_tax_percent, " _
                    & "created_by_id, modified_by_id, clc_contact_name, clc_leader_name, clc_principle_name, " _
                    & "clc_project_number, clc_project_name, invoice_method, " _
                    & " clc_project_name_full, clc_total_adjustment, clc_total_tax, flag_draft, clc_balance_due, " _
                    & "cutoff_date, clc_last_invoice_date, clc_last_invoice_amount, clc_due_date, clc_days_past_due, " _
                    & "flag_selected_invoice, clc_total_adjustments, qb_id, billoptexpmarkuptype, billoptexpmarkupvalue, qblinkid, clc_outstanding,invoice_title"

        ' With a field list from lf_BuildUpdateQuery, only the columns present in the SET clause
        ' are bound. An empty list binds every listed property, including those the SET clause
        ' left out.
        If Not String.IsNullOrEmpty(_fields) Then
            _strarray = _fields
        End If

        Dim _arrayitems As String() = _strarray.Split(New [Char]() {","c})

        ' pr and val are declared outside the loop and passed ByRef. A property type that
        ' lf_SetPrmSQlTypeAndValue does not recognise leaves both as they were after the previous
        ' property. For the first property they start as Variant and Nothing.
        Dim pr As System.Data.SqlDbType = SqlDbType.Variant
        Dim val As Object

        _cmd.Parameters.Clear()
        Dim prm As New SqlClient.SqlParameter()

        For Each _item As String In _arrayitems
            Dim _pr As System.Reflection.PropertyInfo = objType.GetProperty(_item.Trim())
            If _pr IsNot Nothing Then
                lf_SetPrmSQlTypeAndValue(_inv, _pr, pr, val)
                ' A new SqlParameter is created for each column because one parameter object
                ' cannot be added twice; adding the same instance again throws.
                prm = New SqlClient.SqlParameter()
                prm.SqlDbType = pr
                ' Trimming here removes the list's leading spaces and the trailing space that
                ' lf_BuildUpdateQuery leaves after the last name, so each name matches its
                ' placeholder.
                prm.ParameterName = "@" & _item.Trim()
                prm.Value = val
                _cmd.Parameters.Add(prm)

            End If
        Next
        Return 1
    End Function

    ''' <summary>
    ''' Picks a SqlDbType from the property's type name and reads the property's value, returning
    ''' both through ByRef arguments. Int32, Guid, DateTime, Double and String map to Int,
    ''' UniqueIdentifier, DateTime, Decimal and NVarChar. Double is sent as Decimal.
    ''' </summary>
    Private Shared Sub lf_SetPrmSQlTypeAndValue(ByVal _inv As Invoice, ByVal _pr As System.Reflection.PropertyInfo, ByRef _prmsqltype As SqlDbType, ByRef _prmvalue As Object)
        Dim _val As Object
        ' A Nullable(Of Int32) has "System.Int32" inside its generic FullName, so nullable and
        ' plain forms map alike. Types outside this chain, such as Decimal or Boolean, leave
        ' _prmsqltype as the caller passed it.
        If _pr.PropertyType.FullName.Contains("System.Int32") Then
            _prmsqltype = SqlDbType.Int
            _val = _pr.GetValue(_inv, Nothing)
        ElseIf _pr.PropertyType.FullName.Contains("System.Guid") Then
            _prmsqltype = SqlDbType.UniqueIdentifier
        ElseIf _pr.PropertyType.FullName.Contains("System.DateTime") Then
            _prmsqltype = SqlDbType.DateTime
        ElseIf _pr.PropertyType.FullName.Contains("System.Double") Then
            _prmsqltype = SqlDbType.Decimal
        ElseIf _pr.PropertyType.FullName.Contains("System.String") Then
            _prmsqltype = SqlDbType.NVarChar
        End If

        ' The value is read here for every type, whichever branch was taken above.
        _val = _pr.GetValue(_inv, Nothing)
        ' Strings that are Nothing or empty become DBNull.Value, so an empty text reaches the
        ' database as NULL.
        If _prmsqltype = SqlDbType.NVarChar Then
            If _val Is Nothing OrElse String.IsNullOrEmpty(_val.ToString()) Then
                _prmvalue = DBNull.Value
            Else
                _prmvalue = _val
            End If
        ElseIf Not _prmsqltype = SqlDbType.Variant Then
            If _val Is Nothing Then
                _prmvalue = DBNull.Value
            Else
                _prmvalue = _val
            End If
        End If

    End Sub

#End Region

#Region "Delete"


    ''' <summary>
    ''' Deletes an invoice only when no payment is tied to it. It returns False after showing a
    ''' message when a payment is found, and True after the delete call otherwise. With no As
    ''' clause, the result is an Object holding a Boolean. Every statement runs on the SqlConnection
    ''' stored in the session under "cnGlobal". Three checks run in order, each only while the
    ''' previous one found 0: items paid against the invoice, positive non-retainer items attached
    ''' through invoice_id_on, and the invoice's credit payment.
    ''' </summary>
    Public Shared Function gf_DeleteInvoice(ByVal pInvID As String, ByVal pProjID As String)
        ' Single quotes are doubled because the ID is placed inside a quoted SQL literal in each
        ' statement below.
        Dim sqlInvID As String = Replace(pInvID, "'", "''")
        Dim sqlPayments As String = "SELECT COUNT(TI.trans_id) FROM transaction_items ti WHERE ti.invoice_id = '" & sqlInvID & "'"
        ' The session entry "cnGlobal" must hold a SqlConnection; CType throws
        ' InvalidCastException for any other type. Outside a web request HttpContext.Current is
        ' Nothing, and the call fails before any SQL runs.
        Dim strResult As String = mdlData.gf_ExecuteQueryScalar(sqlPayments, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        Dim testvalue As Double

        ' The result of each check is converted to Double. The next check runs only while the
        ' running figure is 0, so the first non-zero figure decides the outcome.
        If CType(strResult, Double) = 0 Then 'figure 3
            ' This check counts positive items attached to the invoice through invoice_id_on that
            ' are not yet paid against any invoice and whose flag_retainer_payment_to is not 1.
            sqlPayments = "SELECT COUNT(TI.trans_id) FROM transaction_items ti WHERE ti.invoice_id_on = '" & sqlInvID & "' AND ti.invoice_id IS NULL "
            sqlPayments += "AND flag_retainer_payment_to <> 1 AND amount > 0;"
            strResult = mdlData.gf_ExecuteQueryScalar(sqlPayments, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        End If

        If CType(strResult, Double) = 0 Then 'figure 4
            ' credit_payment is negated, so a stored -50 gives CP 50 and blocks the delete, while
            ' 0 or NULL gives 0. The INNER JOIN needs an item whose invoice_id_on is this invoice.
            ' With no such item there is no row, and an empty result is treated as 0 next.
            sqlPayments = "SELECT ISNULL(credit_payment, 0) * -1 AS CP FROM invoice I INNER JOIN transaction_items TT ON I.invoice_id = TT.invoice_id_on WHERE I.invoice_id = '" & sqlInvID & "'"
            strResult = mdlData.gf_ExecuteQueryScalar(sqlPayments, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        End If

        ' Assigning the Integer 0 stores the text "0". The Double conversion below then sees a
        ' number, where an empty string would make CType throw.
        If strResult = String.Empty Then
            strResult = 0
        End If

        ' A positive figure blocks deletion. At 0 or below, items that still point at the invoice
        ' through invoice_id_on are unlinked before the invoice itself is deleted, so none is left
        ' referring to a missing invoice.
        If CType(strResult, Double) > 0 Then
            testvalue = 1
        Else
            sqlPayments = "UPDATE transaction_items SET invoice_id_on = NULL WHERE invoice_id_on = '" & sqlInvID & "'"
            mdlData.gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sqlPayments)
            testvalue = 0
        End If

        If testvalue > 0 Then
            Dim strMsg As String
            strMsg = "Payments have been applied against this invoice." + vbCr + "You must first delete the payments before this invoice can be deleted."
            ' The message goes to Alert.Show, and the method returns False without changing any
            ' row.
            Alert.Show(strMsg)
            Return False
        Else
            ' deleteAnyInvoice receives the raw pInvID rather than the copy with doubled quotes.
            ' The client ID is read from the session entry "gs_ol_client", and a missing entry
            ' makes ToString throw NullReferenceException.
            Invoice.deleteAnyInvoice(pInvID, pProjID, System.Web.HttpContext.Current.Session("gs_ol_client").ToString, False)
            Return True
        End If
    End Function
    ''' <summary>
    ''' Recomputes each phase of a project and writes it back through
    ''' project_phase.Update_project_phase. The invoiced fixed fees absorb the pending
    ''' invoice_bill_fees, the invoiced share is recalculated against budget_fees_fixed, and the
    ''' total of billed slips is added to clc_actual_percent_cap. The pending fee fields are then
    ''' zeroed. True is returned on both exit paths.
    ''' </summary>
    Public Shared Function fp_UpdatePhaseCals(ByVal pProjID As String) As Boolean
        '===2.) Update other billing phase cals
        '* sum all the clc_invoiced_fees_fixed values
        '* sum all the invoice_bill_fees values
        Dim clsApp As New SQLNative
        Dim dtBilledSlips As New DataTable
        Dim strBilledSlips As String

        ' A single project_phase object is reused for every row. Its three calculated fields are
        ' reset after each update, so a value from one phase does not flow into the next.
        Dim clsBillingPhase As New project_phase

        ' The LEFT JOIN keeps phases that have no billed slips, and ISNULL gives them a total of
        ' 0. A slip counts as billed when completion_image contains slip_billed.
        strBilledSlips = "SELECT ISNULL(t.total, 0) as total, pp.* From project_phase pp LEFT JOIN " _
            & "(SELECT SUM(ISNULL(total,0)) as total, phase_id from time_expense where completion_image LIKE '%slip_billed%' group by phase_id) t " _
            & "ON pp.project_phase_id = t.phase_id where pp.project_id = '" & Replace(pProjID, "'", "''") & "'"
        dtBilledSlips = mdlData.gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strBilledSlips)
        ' With no table there is nothing to recalculate, and the method still reports True.
        If dtBilledSlips Is Nothing Then
            Return True
        End If

        With dtBilledSlips
            Dim intPhaseIndex As Integer
            For intPhaseIndex = 0 To .Rows.Count - 1
                With .Rows(intPhaseIndex)
                    ' When the stored invoiced fixed fees are missing, this is skipped and the
                    ' object keeps its reset value of 0. For the first row, it keeps whatever the
                    ' new object started with.
                    If IsNumeric(.Item("clc_invoiced_fees_fixed")) Then
                        clsBillingPhase.clc_invoiced_fees_fixed = .Item("clc_invoiced_fees_fixed")
                    End If
                    If IsNumeric(.Item("invoice_bill_fees")) Then
                        ' If the running total is not yet numeric, it starts at 0, so the addition
                        ' below has a number to add to.
                        If Not IsNumeric(clsBillingPhase.clc_invoiced_fees_fixed) Then
                            clsBillingPhase.clc_invoiced_fees_fixed = 0
                        End If
                        ' The pending invoice_bill_fees is added to the fixed fees: 1000 already
                        ' invoiced plus 250 pending gives 1250.
                        clsBillingPhase.clc_invoiced_fees_fixed = CType(clsBillingPhase.clc_invoiced_fees_fixed + .Item("invoice_bill_fees"), System.Nullable(Of Decimal))
                    End If
                    ' Appending "" turns DBNull into an empty string, which IsNumeric rejects, so
                    ' the share is recalculated only when a budget exists. The share is a
                    ' fraction, not a percentage: 1250 invoiced against a budget of 5000 gives
                    ' 0.25.
                    If IsNumeric(.Item("budget_fees_fixed") & "") Then
                        clsBillingPhase.clc_invoiced_percent = CType(clsBillingPhase.clc_invoiced_fees_fixed / .Item("budget_fees_fixed"), System.Nullable(Of Decimal))
                    End If
                    If IsNumeric(.Item("total") & "") Then
                        ' A missing clc_actual_percent_cap counts as 0 before the billed-slip
                        ' total is added. A stored 200 plus slips totalling 300 gives 500.
                        clsBillingPhase.clc_actual_percent_cap = CType(IIf(IsNumeric(.Item("clc_actual_percent_cap") & ""), .Item("clc_actual_percent_cap"), 0) + .Item("total"), System.Nullable(Of Decimal))
                    End If
                    ' The pending fee and percent are zeroed because their amounts have now been
                    ' folded into clc_invoiced_fees_fixed.
                    clsBillingPhase.invoice_bill_fees = 0
                    clsBillingPhase.invoice_bill_percent = 0


                    clsBillingPhase.Update_project_phase(.Item("project_phase_id"), False)
                    ' The calculated fields are reset only after the update has been written, so
                    ' the next phase starts from 0.
                    clsBillingPhase.clc_invoiced_fees_fixed = 0
                    clsBillingPhase.clc_invoiced_percent = 0
                    clsBillingPhase.clc_actual_percent_cap = 0
                End With
            Next
        End With

        Return True


    End Function
#End Region

    ''' <summary>
    ''' Lists finalized invoices of client 1 dated within the range, newest first, for a billing
    ''' history view. Optional filters cover contact, invoice method, principle and project. An
    ''' amount range, the paid state and the export state can also narrow the list. INVREM is
    ''' invoice_remaining when positive and 0 otherwise, including NULL. 'Lock Icon' is 'Locked' for
    ''' exported invoices and empty otherwise.
    ''' </summary>
    Public Shared Function gf_GetBillingHistory(ByVal projectID As Guid?, ByVal fromdate As Date, ByVal todate As Date,
                                      ByVal clientid As Guid?, ByVal principleid As Guid?,
                                      ByVal invmethod As String, ByVal exported As Int16, ByVal paymentType As Int16,
                                      ByVal valueFrom As Int64, ByVal valueTo As Int64,
                                      ByVal _con As System.Data.SqlClient.SqlConnection, ByVal _trn As Object) As DataTable
        _cmd = _con.CreateCommand

        With _cmd
            .CommandText = "SELECT  I.invoice_id, I.invoice_date, I.invoice_number, I.invoice_method, " _
                        & " P.project_number, P.project_name, P.project_id, C.contact_id, C.contact_name, I.invoice_amount AS 'AMT', " _
                        & " CASE " _
                        & "WHEN I.invoice_remaining > 0 THEN I.invoice_remaining " _
                        & "WHEN I.invoice_remaining = -0 THEN 0 " _
                        & "ELSE 0 " _
                        & "END AS 'INVREM', " _
                        & " COALESCE(I.flag_fully_paid,0) AS FLAG, " _
                        & " CASE WHEN I.flag_accounting_export = 1 THEN 'Locked' ELSE '' END AS 'Lock Icon', " _
                        & " I.flag_fully_paid, I.clc_leader_name " _
                        & " FROM " _
                        & " invoice I " _
                        & " LEFT " _
                        & " JOIN project P " _
                        & " ON I.project_id = P.project_id " _
                        & " LEFT " _
                        & " JOIN contact C " _
                        & " ON I.contact_id = C.contact_id " _
                        & " WHERE " _
                        & " I.ol_client_id = 1 AND " _
                        & " I.flag_finalized = 1 AND " _
                        & " I.invoice_date BETWEEN @frmDate AND @toDate"
            .CommandType = CommandType.Text
            ' _trn is typed Object, so this assignment converts at run time. The value must be a
            ' SqlTransaction or Nothing, or InvalidCastException is thrown.
            .Transaction = _trn

            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@frmDate", SqlDbType.DateTime)).Value = fromdate
            .Parameters.Add(New SqlClient.SqlParameter("@toDate", SqlDbType.DateTime)).Value = todate

            If clientid.HasValue Then
                ''@contact_id uniqueidentifier
                _cmd.CommandText = _cmd.CommandText + " AND	c.contact_id = @contact_id"
                .Parameters.Add(New SqlClient.SqlParameter("@contact_id", SqlDbType.UniqueIdentifier)).Value = clientid.Value
            End If

            If Not String.IsNullOrEmpty(invmethod) Then
                ''@invoice_method varchar
                _cmd.CommandText = _cmd.CommandText + " AND	I.invoice_method = @invoice_method"
                .Parameters.Add(New SqlClient.SqlParameter("@invoice_method", SqlDbType.VarChar)).Value = invmethod
            End If

            If principleid.HasValue Then
                '@principle_id uniqueidentifier
                _cmd.CommandText = _cmd.CommandText + " AND	I.principle_id = @principle_id"
                .Parameters.Add(New SqlClient.SqlParameter("@principle_id", SqlDbType.UniqueIdentifier)).Value = principleid.Value
            End If
            If projectID.HasValue Then
                '@project_id uniqueidentifier
                _cmd.CommandText = _cmd.CommandText + " AND	P.project_id = @project_id"
                .Parameters.Add(New SqlClient.SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = projectID.Value
            End If
            ' valueFrom.ToString is never Nothing, so only the two numeric tests decide. A valueTo
            ' of 0 turns the amount filter off, and 100 to 500 keeps invoices with amounts from
            ' 100 to 500 inclusive. The Int64 bounds are sent as Int parameters, so a bound
            ' outside the Int32 range fails conversion when the command runs.
            If valueTo >= 1 And valueFrom >= 0 And valueFrom.ToString IsNot Nothing Then
                _cmd.CommandText = _cmd.CommandText + " AND	I.invoice_amount >= @valueFrom AND I.invoice_amount <= @valueTo"
                .Parameters.Add(New SqlClient.SqlParameter("@valueFrom", SqlDbType.Int)).Value = valueFrom
                .Parameters.Add(New SqlClient.SqlParameter("@valueTo", SqlDbType.Int)).Value = valueTo
            End If

            ' paymentType 1 keeps invoices not fully paid, counting NULL as unpaid. Value 2 keeps
            ' fully paid invoices. Zero or any other value adds no condition.
            Select Case paymentType
                Case 0

                Case 1
                    _cmd.CommandText = _cmd.CommandText + " AND	(I.flag_fully_paid IS NULL OR I.flag_fully_paid = 0) "

                Case 2
                    _cmd.CommandText = _cmd.CommandText + " AND	I.flag_fully_paid = 1 "
            End Select

            ' exported 1 keeps invoices flagged as exported. Value 2 keeps those not flagged,
            ' counting NULL as not exported. Zero or any other value adds no condition.
            Select Case exported
                Case 0

                Case 1
                    _cmd.CommandText = _cmd.CommandText + "	AND	I.flag_accounting_export = 1 "
                Case 2
                    _cmd.CommandText = _cmd.CommandText + "	AND	(I.flag_accounting_export IS NULL OR I.flag_accounting_export = 0) "
            End Select

        End With

        ' Appended after every optional condition, so ORDER BY ends the statement.
        _cmd.CommandText = _cmd.CommandText + " ORDER BY I.invoice_date DESC  "

        Dim _dbDT As New DataTable("Project History")
        Dim _da As New SqlClient.SqlDataAdapter(_cmd)
        _da.Fill(_dbDT)

        Return _dbDT

    End Function
End Class
