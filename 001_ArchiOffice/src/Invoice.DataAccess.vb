' Holds an invoice's billing figures as plain properties and moves invoices between this class and
' SQL Server through InvoiceDAL. Each data method opens its own SqlConnection from SQLNative's
' connection string and calls one InvoiceDAL routine. The Using block then closes the connection,
' whether the method returns or throws. Reads return DataTables, or Invoice objects that
' convertToInvoice fills from properties whose names match the result columns. Writing goes the
' other way: gf_Save inserts a new invoice and its line items in one transaction, and it writes
' only objects still in the New state the constructor sets.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Reflection

Partial Public Class Invoice

    ''' <summary>
    ''' These are the backing fields for the properties below. Each is set directly by callers, or
    ''' by convertToInvoice when a result column has the property's exact name. Otherwise it keeps
    ''' its type default: 0, False, Nothing or DateTime.MinValue.
    ''' </summary>
    Private _retainerRefund As Double
    Private _retainerBalance As Double
    Private _refunds As Double
    Private _tax1Total As Double
    Private _tax2Total As Double
    Private _taxLabel1 As String
    Private _taxLabel2 As String
    Private _dueDate As DateTime
    Private _totalAdjustment As Double
    Private _previousBalance As Double
    ''' <summary>
    ''' Unlike the other amounts, this is a String, as is TermDays. A result column of this name
    ''' loads only if its cell holds a string, because SetValue does no type conversion.
    ''' </summary>
    Private _invoiceBalanceDue As String
    Private _total As Double
    Private _balance As Double
    Private _projectBalance As Double
    Private _slipAdjustment As Double
    Private _slipAdjustmentBasic As Double
    Private _slipAdjustmentAdditional As Double
    Private _showFeeCalc As Boolean
    Private _invoice_message As String
    Private _timeSQLQuery As String
    Private _projectTaxModel As String
    Private _projectTaxRate1 As Double
    Private _projectTaxRate2 As Double
    Private _dpesMult As Double
    Private _dpesType As String
    Private _TermDays As String
    Private _alt_invoice_number As String

    ''' <summary>
    ''' Property names double as column names for convertToInvoice. Renaming a property, even
    ''' changing its case, stops the matching column from loading, because GetProperty matches names
    ''' case-sensitively.
    ''' </summary>
    Public Property retainerRefund() As Double
        Get
            Return _retainerRefund
        End Get
        Set(value As Double)
            _retainerRefund = value
        End Set
    End Property

    Public Property retainerBalance() As Double
        Get
            Return _retainerBalance
        End Get
        Set(value As Double)
            _retainerBalance = value
        End Set
    End Property

    Public Property refunds() As Double
        Get
            Return _refunds
        End Get
        Set(value As Double)
            _refunds = value
        End Set
    End Property

    Public Property tax1Total() As Double
        Get
            Return _tax1Total
        End Get
        Set(value As Double)
            _tax1Total = value
        End Set
    End Property

    Public Property tax2Total() As Double
        Get
            Return _tax2Total
        End Get
        Set(value As Double)
            _tax2Total = value
        End Set
    End Property

    Public Property taxLabel1() As String
        Get
            Return _taxLabel1
        End Get
        Set(value As String)
            _taxLabel1 = value
        End Set
    End Property

    Public Property taxLabel2() As String
        Get
            Return _taxLabel2
        End Get
        Set(value As String)
            _taxLabel2 = value
        End Set
    End Property

    Public Property dueDate() As DateTime
        Get
            Return _dueDate
        End Get
        Set(value As DateTime)
            _dueDate = value
        End Set
    End Property

    Public Property totalAdjustment() As Double
        Get
            Return _totalAdjustment
        End Get
        Set(value As Double)
            _totalAdjustment = value
        End Set
    End Property

    Public Property previousBalance() As Double
        Get
            Return _previousBalance
        End Get
        Set(value As Double)
            _previousBalance = value
        End Set
    End Property

    Public Property invoiceBalanceDue() As String
        Get
            Return _invoiceBalanceDue
        End Get
        Set(value As String)
            _invoiceBalanceDue = value
        End Set
    End Property

    Public Property total() As Double
        Get
            Return _total
        End Get
        Set(value As Double)
            _total = value
        End Set
    End Property

    Public Property balance() As Double
        Get
            Return _balance
        End Get
        Set(value As Double)
            _balance = value
        End Set
    End Property

    Public Property projectBalance() As Double
        Get
            Return _projectBalance
        End Get
        Set(value As Double)
            _projectBalance = value
        End Set
    End Property

    Public Property slipAdjustment() As Double
        Get
            Return _slipAdjustment
        End Get
        Set(value As Double)
            _slipAdjustment = value
        End Set
    End Property

    Public Property slipAdjustmentBasic() As Double
        Get
            Return _slipAdjustmentBasic
        End Get
        Set(value As Double)
            _slipAdjustmentBasic = value
        End Set
    End Property

    Public Property slipAdjustmentAdditional() As Double
        Get
            Return _slipAdjustmentAdditional
        End Get
        Set(value As Double)
            _slipAdjustmentAdditional = value
        End Set
    End Property

    Public Property showFeeCalc() As Boolean
        Get
            Return _showFeeCalc
        End Get
        Set(value As Boolean)
            _showFeeCalc = value
        End Set
    End Property

    Public Property invoice_message() As String
        Get
            Return _invoice_message
        End Get
        Set(value As String)
            _invoice_message = value
        End Set
    End Property

    Public Property timeSQLQuery() As String
        Get
            Return _timeSQLQuery
        End Get
        Set(value As String)
            _timeSQLQuery = value
        End Set
    End Property

    Public Property projectTaxModel() As String
        Get
            Return _projectTaxModel
        End Get
        Set(value As String)
            _projectTaxModel = value
        End Set
    End Property

    Public Property projectTaxRate1() As Double
        Get
            Return _projectTaxRate1
        End Get
        Set(value As Double)
            _projectTaxRate1 = value
        End Set
    End Property

    Public Property projectTaxRate2() As Double
        Get
            Return _projectTaxRate2
        End Get
        Set(value As Double)
            _projectTaxRate2 = value
        End Set
    End Property

    Public Property dpesMult() As Double
        Get
            Return _dpesMult
        End Get
        Set(value As Double)
            _dpesMult = value
        End Set
    End Property

    Public Property dpesType() As String
        Get
            Return _dpesType
        End Get
        Set(value As String)
            _dpesType = value
        End Set
    End Property

    Public Property TermDays() As String
        Get
            Return _TermDays
        End Get
        Set(value As String)
            _TermDays = value
        End Set
    End Property

    Public Property alt_invoice_number() As String
        Get
            Return _alt_invoice_number
        End Get
        Set(value As String)
            _alt_invoice_number = value
        End Set
    End Property

    ''' <summary>
    ''' Starts an unsaved invoice with a zero time total and an empty line-item list. The New state
    ''' set here is the only state in which gf_Save writes anything.
    ''' </summary>
    Public Sub New()
        timeTotal = 0
        InvoiceLineItems = New List(Of InvoiceLineItem)()
        State = BoState.[New]
    End Sub

    ''' <summary>
    ''' Inserts this invoice, then each of its line items, on one connection and transaction.
    ''' Returns 1 after commit and 0 when nothing is written. Example: a New invoice with three
    ''' lines whose header insert returns 1 gets four inserts and one commit. If the header insert
    ''' returns 0 or less, no line is written. The connection is then disposed with the transaction
    ''' uncommitted, which rolls it back.
    ''' </summary>
    Public Function gf_Save() As Integer
        Try
            Dim selectedConnection As New SQLNative
            Using con As SqlConnection = New SqlConnection(selectedConnection.ConnectionString())

                ' A freshly constructed SqlConnection is closed, so Open always runs here; every
                ' method below repeats this check.
                If Not con.State = System.Data.ConnectionState.Open Then
                    con.Open()
                End If
                Dim trans As SqlTransaction
                ' The header and all lines share this transaction, so a failure on any line leaves
                ' no partial invoice. An exception skips Commit, and disposing the connection in
                ' Using rolls the work back.
                trans = con.BeginTransaction

                ' Objects in any other state return 0 without touching the database, because this
                ' method has no update branch.
                If Me.State = BoState.[New] Then
                    Dim i As Integer = InvoiceDAL.gf_CreateNewInvoice(Me, con, trans)
                    If i > 0 Then
                        ' Lines are inserted in list order on the same connection and transaction.
                        ' Their results are not checked, so only an exception stops the loop
                        ' before Commit.
                        For Each line In Me.InvoiceLineItems
                            InvoiceLineItemDAL.gf_CreateNewInvoiceLineItem(line, con, trans)
                        Next
                        If Not trans Is Nothing Then
                            trans.Commit()
                            Return 1
                        End If
                    Else
                        Return 0
                    End If
                Else
                    Return 0
                End If
            End Using
            Return 1
        Catch ex As SqlException
            ' Both handlers rethrow, so callers see the original exception type. By this point
            ' Using has already disposed the connection.
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds an Invoice by reflection. For each column of the row's table, the public property
    ''' with exactly that name receives the cell value. Null cells and columns with no matching
    ''' property are skipped, so those properties keep their defaults. Example: a row with total =
    ''' 250.0 and an extra column AuditNote yields an invoice whose total is 250, with everything
    ''' else as in a fresh New instance.
    ''' </summary>
    Public Shared Function convertToInvoice(_row As DataRow) As Invoice
        Try
            Dim _invoice As New Invoice

            Dim _type As Type = _invoice.GetType
            Dim _properties As PropertyInfo() = _type.GetProperties()
            For Each col As DataColumn In _row.Table.Columns
                ' DBNull cells are skipped rather than assigned, so a null column leaves the
                ' property at its default. For example, a null dueDate stays DateTime.MinValue.
                If _row.Item(col) Is DBNull.Value Then
                    Continue For
                End If
                Dim _prop As PropertyInfo = _type.GetProperty(col.ColumnName)
                If _prop IsNot Nothing Then
                    ' The cell's runtime type must be assignable to the property type; a Double
                    ' property needs a Double cell. If it is not, SetValue throws, the empty Catch
                    ' swallows the error, and the function returns Nothing instead of a partial
                    ' invoice.
                    _prop.SetValue(_invoice, _row.Item(col), Nothing)
                End If
            Next
            Return _invoice
        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' With isdetailrequired False, this calls the dated InvoiceDAL query. A missing from date
    ''' becomes Now minus 30 years and a missing to date becomes Now plus 10 years, so omitting both
    ''' covers a 40-year window around the current time. With isdetailrequired True, the date
    ''' arguments are ignored and the undated query runs, the same one the List overload uses.
    ''' </summary>
    Public Shared Function gf_GetInvoicesByProjectID(projectId As Guid, olclientID As Integer, invoiceFromDate As Nullable(Of DateTime), Optional invoiceToDate As Nullable(Of DateTime) = Nothing, Optional sortordre As String = "asc", Optional isdetailrequired As Boolean = False) As DataTable
        Try
            Dim selectedConnection As New SQLNative
            Using con As SqlConnection = New SqlConnection(selectedConnection.ConnectionString())

                If Not con.State = System.Data.ConnectionState.Open Then
                    con.Open()
                End If
                If Not isdetailrequired Then
                    Return InvoiceDAL.gf_GetInvoicesByProjectID(projectId, olclientID, (If(Not invoiceFromDate.HasValue, DateTime.Now.AddYears(-30), invoiceFromDate.Value)), (If(Not invoiceToDate.HasValue, DateTime.Now.AddYears(10), invoiceToDate.Value)), con, Nothing)
                End If

                If isdetailrequired Then
                    Return InvoiceDAL.gf_GetInvoicesByProjectID(projectId, olclientID, con, Nothing, False)
                End If
                Return Nothing
            End Using
        Catch ex As SqlException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Returns only the first row of the detail result as an Invoice, or Nothing when the table is
    ''' missing or empty. It can also return Nothing when that row fails to convert.
    ''' </summary>
    Public Shared Function gf_GetInvoiceDetail(_invoiceid As Guid) As Invoice
        Try
            Dim selectedConnection As New SQLNative
            Dim dt As DataTable
            Using con As SqlConnection = New SqlConnection(selectedConnection.ConnectionString())

                If Not con.State = System.Data.ConnectionState.Open Then
                    con.Open()
                End If
                dt = InvoiceDAL.gf_GetInvoiceDetail(_invoiceid, con, Nothing)
                ' Checking for Nothing before counting rows keeps an absent table from throwing.
                ' Extra rows beyond the first are ignored.
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    Return convertToInvoice(dt(0))

                End If
                Return Nothing
            End Using
        Catch ex As SqlException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Converts every row of the undated project query and drops rows that convertToInvoice could
    ''' not map. Returns an empty list, not Nothing, when the query yields no table.
    ''' </summary>
    Public Shared Function gf_GetInvoicesByProjectID(projectId As Guid, olclientID As Integer) As List(Of Invoice)
        Try
            Dim selectedConnection As New SQLNative
            Using con As SqlConnection = New SqlConnection(selectedConnection.ConnectionString())

                If Not con.State = System.Data.ConnectionState.Open Then
                    con.Open()
                End If
                Dim dt As DataTable
                dt = InvoiceDAL.gf_GetInvoicesByProjectID(projectId, olclientID, con, Nothing, False)
                Dim invoices As New List(Of Invoice)()
                If dt IsNot Nothing Then
                    For Each drow As DataRow In dt.Rows
                        Dim _invoice As Invoice = convertToInvoice(drow)
                        ' A row that fails conversion is skipped silently, so the list can hold
                        ' fewer invoices than the table has rows.
                        If _invoice IsNot Nothing Then
                            invoices.Add(_invoice)
                        End If
                    Next
                End If
                Return invoices
            End Using
        Catch ex As SqlException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Passes the call to InvoiceDAL with a fresh connection and no transaction. The leader filter
    ''' is forwarded after the connection arguments, matching that routine's parameter order.
    ''' </summary>
    Public Shared Function gf_GetBillingDraftInvoices(_projectID As Guid?, _fromdate As DateTime, _todate As DateTime, clientid As Guid?, _principlaid As Guid?, _invmethod As String, _leaderID As Guid?) As DataTable
        Try
            Dim selectedConnection As New SQLNative
            Using con As SqlConnection = New SqlConnection(selectedConnection.ConnectionString())

                If Not con.State = System.Data.ConnectionState.Open Then
                    con.Open()
                End If
                Return InvoiceDAL.gf_GetDraftInvoices(_projectID, _fromdate, _todate, clientid, _principlaid, _invmethod, con, Nothing, _leaderID)
            End Using
        Catch ex As SqlException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Forwards the filters and the aging value unchanged to InvoiceDAL on its own connection, with
    ''' no transaction. The returned DataTable is already filled before Using closes the connection,
    ''' so it stays usable.
    ''' </summary>
    Public Shared Function gf_GetBillingOutstandings(_projectID As Guid?, _fromdate As DateTime, _todate As DateTime, clientid As Guid?, _principlaid As Guid?, _invmethod As String, _aging As Int16) As DataTable
        Try
            Dim selectedConnection As New SQLNative
            Using con As SqlConnection = New SqlConnection(selectedConnection.ConnectionString())

                If Not con.State = System.Data.ConnectionState.Open Then
                    con.Open()
                End If
                Return InvoiceDAL.gf_GetBillingOutstandings(_projectID, _fromdate, _todate, clientid, _principlaid, _invmethod, _aging, con, Nothing)
            End Using
        Catch ex As SqlException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The nullable date bounds are passed through as they are, without the defaults
    ''' gf_GetInvoicesByProjectID applies for missing dates.
    ''' </summary>
    Public Shared Function gf_GetBillingProjects(_status As String, _sliptype As Int16, _fromdate As Nullable(Of Date), _todate As Nullable(Of Date), clientid As Guid?, _principlaid As Guid?, _invmethod As String) As DataTable
        Try
            Dim selectedConnection As New SQLNative
            Using con As SqlConnection = New SqlConnection(selectedConnection.ConnectionString())

                If Not con.State = System.Data.ConnectionState.Open Then
                    con.Open()
                End If
                Return InvoiceDAL.gf_GetBillingProjects(_status, _sliptype, _fromdate, _todate, clientid, _principlaid, _invmethod, con, Nothing)
            End Using
        Catch ex As SqlException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pass-through pattern. The exported, payment-type and value-range arguments
    ''' are forwarded positionally, so adding a parameter means updating this call in step.
    ''' </summary>
    Public Shared Function gf_GetBillingHistory(_projectID As Guid?, _fromdate As Date, _todate As Date, clientid As Guid?, _principleid As Guid?, _invmethod As String, _exported As Int16, _paymentType As Int16, _valueFrom As Integer, _valueTo As Integer) As DataTable
        Try
            Dim selectedConnection As New SQLNative
            Using con As SqlConnection = New SqlConnection(selectedConnection.ConnectionString())

                If Not con.State = System.Data.ConnectionState.Open Then
                    con.Open()
                End If
                Return InvoiceDAL.gf_GetBillingHistory(_projectID, _fromdate, _todate, clientid, _principleid, _invmethod, _exported, _paymentType, _valueFrom, _valueTo, con, Nothing)
            End Using
        Catch ex As SqlException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Looks an invoice up by id and converts the first row, returning Nothing when no row comes
    ''' back or conversion fails. It differs from gf_GetInvoiceDetail only in which InvoiceDAL query
    ''' it runs.
    ''' </summary>
    Public Shared Function gf_GetInvoicesID(_invoiceID As Guid) As Invoice
        Try
            Dim selectedConnection As New SQLNative
            Dim dt As DataTable
            Using con As SqlConnection = New SqlConnection(selectedConnection.ConnectionString())

                If Not con.State = System.Data.ConnectionState.Open Then
                    con.Open()
                End If

                dt = InvoiceDAL.gf_GetInvoicesByID(_invoiceID, con, Nothing)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    Return convertToInvoice(dt(0))
                End If
                Return Nothing
            End Using
        Catch ex As SqlException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Any count above zero means True; a zero or negative count means False. The count is held as
    ''' Int16, so the InvoiceDAL result must fit that range.
    ''' </summary>
    Public Shared Function gf_CheckForUnpaidInvoicesForContact(contact_id As Guid) As Boolean
        Try
            Dim selectedConnection As New SQLNative
            Using con As SqlConnection = New SqlConnection(selectedConnection.ConnectionString())

                If Not con.State = System.Data.ConnectionState.Open Then
                    con.Open()
                End If

                Dim iCount As Int16 = InvoiceDAL.gf_CheckForUnpaidInvoicesForContact(contact_id, con, Nothing)
                If iCount > 0 Then
                    Return True
                End If
                Return False
            End Using
        Catch ex As SqlException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Passes DateTime.MinValue and DateTime.MaxValue as bounds so the InvoiceDAL query spans every
    ''' date. The overload below takes explicit bounds instead.
    ''' </summary>
    Public Shared Function gf_GetProjectInvoicesTotalDetail(projectId As Guid, olclientID As Integer) As DataTable
        Try
            Dim selectedConnection As New SQLNative
            Using con As SqlConnection = New SqlConnection(selectedConnection.ConnectionString())

                If Not con.State = System.Data.ConnectionState.Open Then
                    con.Open()
                End If
                Return InvoiceDAL.gf_GetProjectInvoicesTotalDetail(projectId, olclientID, DateTime.MinValue, DateTime.MaxValue, con, Nothing)
            End Using
        Catch ex As SqlException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the same query as the overload above, with caller-supplied bounds passed through
    ''' unchanged.
    ''' </summary>
    Public Shared Function gf_GetProjectInvoicesTotalDetail(projectId As Guid, olclientID As Integer, fromdate As DateTime, todate As DateTime) As DataTable
        Try
            Dim selectedConnection As New SQLNative
            Using con As SqlConnection = New SqlConnection(selectedConnection.ConnectionString())

                If Not con.State = System.Data.ConnectionState.Open Then
                    con.Open()
                End If
                Return InvoiceDAL.gf_GetProjectInvoicesTotalDetail(projectId, olclientID, fromdate, todate, con, Nothing)
            End Using
        Catch ex As SqlException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the given string as a plain text command with no parameters on a fresh connection and
    ''' returns every row in a DataTable. The caller supplies the whole statement, so any values
    ''' must already be written into the text.
    ''' </summary>
    Public Shared Function gf_GetTable(ByVal sqlstr As String) As DataTable
        Try
            Dim selectedConnection As New SQLNative
            Using con As SqlConnection = New SqlConnection(selectedConnection.ConnectionString())

                If Not con.State = System.Data.ConnectionState.Open Then
                    con.Open()
                End If
                Dim cmd As SqlClient.SqlCommand = con.CreateCommand
                With cmd
                    .CommandText = sqlstr
                    .CommandType = CommandType.Text
                    .Transaction = Nothing
                End With

                ' The DataTable name is fixed, whichever statement runs.
                Dim dt As New DataTable("project invoices_total")
                Dim da As New SqlDataAdapter(cmd)
                ' Fill uses the connection that is already open and leaves it open. The enclosing
                ' Using closes it once the table is returned.
                da.Fill(dt)

                Return dt
            End Using
        Catch ex As SqlException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Function

End Class
