' Defines the database half of the Invoice class. It holds billing totals and tax fields, saves a
' new invoice together with its line items in one transaction, and loads invoices and billing
' report tables through InvoiceDAL. Each method opens its own SqlConnection from the SQLNative
' connection string and hands it to a single InvoiceDAL call. Only gf_Save also passes a
' transaction; the read methods pass Nothing. Rows become Invoice objects through
' convertToInvoice, which matches result column names to the property names declared in this
' class, so renaming either side silently stops that value from loading.
Imports System.Data.SqlClient
Imports System.Data
Partial Public Class Invoice

#Region "Propeties"

    ''' <summary>
    ''' convertToInvoice fills these properties by exact, case-sensitive name match with result
    ''' columns, because Type.GetProperty(String) is case-sensitive. A property with no same-named
    ''' column keeps its default (0, Nothing or Date.MinValue).
    ''' </summary>
    Public Property retainerRefund As Double
    Public Property retainerBalance As Double
    Public Property refunds As Double
    Public Property tax1Total As Double
    Public Property tax2Total As Double
    Public Property taxLabel1 As String
    Public Property taxLabel2 As String
    Public Property dueDate As Date
    Public Property totalAdjustment As Double

    Public Property previousBalance As Double
    ''' <summary>
    ''' This is a String while the other amounts are Double. A numeric column of this name is turned
    ''' into text by Convert.ChangeType inside convertToInvoice.
    ''' </summary>
    Public Property invoiceBalanceDue As String
    Public Property total As Double
    Public Property balance As Double
    Public Property projectBalance As Double

    Public Property slipAdjustment As Double
    Public Property slipAdjustmentBasic As Double
    Public Property slipAdjustmentAdditional As Double
    Public Property showFeeCalc As Boolean
    Public Property invoice_message As String
    Public Property timeSQLQuery As String

    Public Property projectTaxModel As String
    Public Property projectTaxRate1 As Double
    Public Property projectTaxRate2 As Double

    Public Property dpesMult As Double
    Public Property dpesType As String
    ''' <summary>
    ''' This is a String, so a numeric column of this name is converted to text during row mapping
    ''' rather than kept as a number.
    ''' </summary>
    Public Property TermDays As String
    Public Property alt_invoice_number As String


#End Region

#Region "Method"

    ''' <summary>
    ''' Starts with an empty line item list so gf_Save can loop over it without a null check. Marks
    ''' the object New, which is the only state gf_Save will insert.
    ''' </summary>
    Public Sub New()
        InvoiceLineItems = New List(Of InvoiceLineItem)
        Me.State = BoState.New
    End Sub

    ''' <summary>
    ''' Returns 1 once the header and every line item have been inserted and committed. Returns 0
    ''' when the object is not in the New state or when the header insert returns zero or less. On a
    ''' 0 result or an exception, no Commit happens and the open transaction is rolled back when the
    ''' Using block closes the connection.
    ''' </summary>
    Public Function gf_Save() As Int32

        Dim tTrans As SqlTransaction

        Try
            Using conn As New SqlConnection(New SQLNative().ConnectionString)

                'save item info

                With conn
                    'make sure connection is open
                    If .State <> ConnectionState.Open Then .Open()
                    ' The transaction is started before the state check, so it exists even on the
                    ' paths that return 0 and leave it uncommitted.
                    tTrans = conn.BeginTransaction

                    'create new invoice
                    If Me.State = BoState.New Then

                        ' The header is inserted before the line items, inside the same
                        ' transaction, so the items are written only after their invoice row.
                        If InvoiceDAL.gf_CreateNewInvoice(Me, conn, tTrans) > 0 Then

                            'create invoice line items
                            For Each ili In Me.InvoiceLineItems
                                ' This call's return value is not checked. A line item failure
                                ' stops the save only if it throws, which skips Commit and
                                ' discards the header insert too.
                                InvoiceLineItemDAL.gf_CreateNewInvoiceLineItem(ili, conn, tTrans)

                            Next

                            If tTrans IsNot Nothing Then
                                ' Commit comes only after all line items are inserted, so the
                                ' invoice and its items become visible together.
                                tTrans.Commit()
                                Return 1
                            End If
                        Else
                            Return 0
                        End If
                    Else
                        Return 0
                    End If

                End With
            End Using

            Return 1

        Catch ex As SqlException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds an Invoice by copying each non-null column into the public property of the same name.
    ''' Columns with no matching property are ignored. If any conversion or SetValue throws, the
    ''' exception is swallowed and the function ends without a Return, so it yields Nothing; callers
    ''' must expect Nothing for a row that cannot be mapped.
    ''' </summary>
    Public Shared Function convertToInvoice(_row As DataRow) As Invoice

        Try
            'build invoice from row
            Dim retInvoice As New Invoice

            Dim objType As Type = retInvoice.GetType()
            Dim objProperties() As System.Reflection.PropertyInfo = objType.GetProperties()
            Dim keyname As String

            For Each dr As DataColumn In _row.Table.Columns

                ' A DBNull column is skipped, leaving the property at its type default rather than
                ' failing the conversion.
                If _row(dr) Is DBNull.Value Then

                Else
                    keyname = dr.ColumnName
                    Dim o As System.Reflection.PropertyInfo = objType.GetProperty(keyname)
                    If o IsNot Nothing Then
                        ' A column value that is not already of the property type, such as a
                        ' decimal column feeding a Double property, is converted to that type first.
                        Dim colValue As Object = _row(dr)
                        ' For a nullable property such as Date?, the target type becomes the
                        ' underlying Date, so the conversion below aims at the non-nullable type.
                        Dim propType As Type = If(Nullable.GetUnderlyingType(o.PropertyType), o.PropertyType)
                        ' Example: a decimal column holding 12.50 feeding a Double property
                        ' becomes 12.5 through ChangeType. A value already of the property type
                        ' passes through unchanged. Enum targets are left out because ChangeType
                        ' cannot convert into an enum. Values that are not IConvertible, such as a
                        ' Guid, go straight to SetValue.
                        If Not propType.IsInstanceOfType(colValue) AndAlso Not propType.IsEnum AndAlso TypeOf colValue Is IConvertible Then
                            colValue = Convert.ChangeType(colValue, propType)
                        End If
                        o.SetValue(retInvoice, colValue, Nothing)
                    End If
                End If

            Next

            Return retInvoice

        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Returns the raw DataTable. The header-only branch sends a date window; the detail branch
    ''' calls the other InvoiceDAL overload, which takes no dates and gets False as its last
    ''' argument, so the date arguments are not used there.
    ''' </summary>
    Public Shared Function gf_GetInvoicesByProjectID(projectId As Guid _
                                                    , olclientID As Integer _
                                                    , invoiceFromDate As Date? _
                                                    , Optional invoiceToDate As Date? = Nothing _
                                                    , Optional sortordre As String = "asc" _
                                                    , Optional isdetailrequired As Boolean = False _
                                                    ) As DataTable

        Try
            Using conn As New SqlConnection(New SQLNative().ConnectionString)

                With conn
                    'make sure connection is open
                    If .State <> ConnectionState.Open Then .Open()

                    'only load invoice header
                    If Not isdetailrequired Then
                        ' Missing dates widen to an open range. Called with neither date, the
                        ' window runs from 30 years before now to 10 years after now, so every
                        ' plausible invoice date is included.
                        Return InvoiceDAL.gf_GetInvoicesByProjectID(projectId _
                                                                    , olclientID _
                                                                    , If(invoiceFromDate Is Nothing, Date.Now.AddYears(-30), _
                                                                         invoiceFromDate) _
                                                                    , If(invoiceToDate Is Nothing, Date.Now.AddYears(10), _
                                                                            invoiceToDate) _
                                                                    , conn _
                                                                    , Nothing _
                                                                    )
                    ElseIf isdetailrequired Then
                        Return InvoiceDAL.gf_GetInvoicesByProjectID(projectId _
                                                                    , olclientID _
                                                                    , conn _
                                                                    , Nothing _
                                                                    , False _
                                                                    )
                    Else
                        Return Nothing
                    End If
                End With
            End Using
        Catch ex As SqlException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Maps only the first row of the detail result and returns Nothing when the query gives no
    ''' table or no rows.
    ''' </summary>
    Public Shared Function gf_GetInvoiceDetail(_invoiceid As Guid) As Invoice

        Try
            Dim _first As DataTable
            Using conn As New SqlConnection(New SQLNative().ConnectionString)

                With conn
                    'make sure connection is open
                    If .State <> ConnectionState.Open Then .Open()

                    _first = InvoiceDAL.gf_GetInvoiceDetail(_invoiceid, conn, Nothing)
                    If Not _first Is Nothing AndAlso _first.Rows.Count > 0 Then
                        ' Can also return Nothing when convertToInvoice fails on the row, so a
                        ' Nothing result does not always mean the invoice was missing.
                        Return convertToInvoice(_first(0))
                    Else
                        Return Nothing
                    End If
                End With
            End Using
        Catch ex As SqlException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Unlike the DataTable overload, this one takes no dates. It maps every row to an Invoice and
    ''' returns an empty list, never Nothing, when the query gives no table.
    ''' </summary>
    Public Shared Function gf_GetInvoicesByProjectID(projectId As Guid, olclientID As Integer) As List(Of Invoice)

        Try
            Using conn As New SqlConnection(New SQLNative().ConnectionString)

                With conn
                    'make sure connection is open
                    If .State <> ConnectionState.Open Then .Open()

                    Dim _first As DataTable
                    _first = InvoiceDAL.gf_GetInvoicesByProjectID(projectId, olclientID, conn, Nothing, False)

                    Dim retInvoices As New List(Of Invoice)
                    Dim tInv As Invoice
                    If Not _first Is Nothing Then
                        For Each _row In _first.Rows
                            tInv = convertToInvoice(_row)
                            ' Rows that convertToInvoice could not map are dropped, so the list
                            ' can hold fewer invoices than the table had rows.
                            If Not tInv Is Nothing Then
                                retInvoices.Add(tInv)
                            End If
                        Next
                    End If

                    Return retInvoices

                End With
            End Using
        Catch ex As SqlException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Passes every filter straight through. Nullable Guids allow a filter to be left empty, and
    ''' _leaderID goes after the connection and transaction to match the InvoiceDAL parameter order.
    ''' </summary>
    Public Shared Function gf_GetBillingDraftInvoices(_projectID As Guid?,
                                              _fromdate As Date,
                                              _todate As Date,
                                              clientid As Guid?,
                                              _principlaid As Guid?,
                                              _invmethod As String,
                                              _leaderID As Guid?) As DataTable

        Try
            Using conn As New SqlConnection(New SQLNative().ConnectionString)

                With conn
                    'make sure connection is open
                    If .State <> ConnectionState.Open Then .Open()

                    Return InvoiceDAL.gf_GetDraftInvoices(_projectID,
                                                  _fromdate,
                                                  _todate,
                                                  clientid,
                                                  _principlaid,
                                                  _invmethod,
                                                  conn,
                                                  Nothing,
                                                  _leaderID)
                End With
            End Using
        Catch ex As SqlException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' A pass-through to InvoiceDAL that adds the _aging filter. The connection closes when the
    ''' call returns, so the result must not need it afterwards.
    ''' </summary>
    Public Shared Function gf_GetBillingOutstandings(_projectID As Guid?, _fromdate As Date, _todate As Date, clientid As Guid?, _principlaid As Guid?, _invmethod As String, _aging As Int16) As DataTable

        Try
            Using conn As New SqlConnection(New SQLNative().ConnectionString)

                With conn
                    'make sure connection is open
                    If .State <> ConnectionState.Open Then .Open()

                    Return InvoiceDAL.gf_GetBillingOutstandings(_projectID, _fromdate, _todate, clientid, _principlaid, _invmethod, _aging, conn, Nothing)
                End With
            End Using
        Catch ex As SqlException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other billing reports, both dates here are nullable and go to InvoiceDAL
    ''' unchanged, with no default range filled in.
    ''' </summary>
    Public Shared Function gf_GetBillingProjects(_status As String, _sliptype As Int16, _fromdate As Date?, _todate As Date?, clientid As Guid?, _principlaid As Guid?, _invmethod As String) As DataTable

        Try
            Using conn As New SqlConnection(New SQLNative().ConnectionString)

                With conn
                    'make sure connection is open
                    If .State <> ConnectionState.Open Then .Open()

                    Return InvoiceDAL.gf_GetBillingProjects(_status, _sliptype, _fromdate, _todate, clientid, _principlaid, _invmethod, conn, Nothing)
                End With
            End Using
        Catch ex As SqlException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Forwards all ten filters in the order given, including the export flag, payment type and the
    ''' _valueFrom to _valueTo range, with no checking or defaulting here.
    ''' </summary>
    Public Shared Function gf_GetBillingHistory(_projectID As Guid?, _fromdate As Date, _todate As Date, clientid As Guid?, _principleid As Guid?, _invmethod As String, _exported As Int16, _paymentType As Short, _valueFrom As Integer, _valueTo As Integer) As DataTable

        Try
            Using conn As New SqlConnection(New SQLNative().ConnectionString)

                With conn
                    'make sure connection is open
                    If .State <> ConnectionState.Open Then .Open()

                    Return InvoiceDAL.gf_GetBillingHistory(_projectID, _fromdate, _todate, clientid, _principleid, _invmethod, _exported, _paymentType, _valueFrom, _valueTo, conn, Nothing)
                End With
            End Using
        Catch ex As SqlException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Works like gf_GetInvoiceDetail but uses the by-ID query. It gives Nothing for no rows or
    ''' when the first row cannot be mapped.
    ''' </summary>
    Public Shared Function gf_GetInvoicesID(_invoiceID As Guid) As Invoice

        Try
            Dim _first As DataTable
            Using conn As New SqlConnection(New SQLNative().ConnectionString)

                With conn
                    'make sure connection is open
                    If .State <> ConnectionState.Open Then .Open()

                    _first = InvoiceDAL.gf_GetInvoicesByID(_invoiceID, conn, Nothing)
                    If Not _first Is Nothing AndAlso _first.Rows.Count > 0 Then
                        Return convertToInvoice(_first(0))
                    Else
                        Return Nothing
                    End If
                End With
            End Using
        Catch ex As SqlException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Converts the count from InvoiceDAL into a Boolean: True for any positive count, False for
    ''' zero or a negative count.
    ''' </summary>
    Public Shared Function gf_CheckForUnpaidInvoicesForContact(contact_id As Guid) As Boolean

        Try
            Dim _first As Int16
            Using conn As New SqlConnection(New SQLNative().ConnectionString)

                With conn
                    'make sure connection is open
                    If .State <> ConnectionState.Open Then .Open()

                    ' The InvoiceDAL result is stored in an Int16, so it must fit that range or
                    ' the assignment raises an overflow.
                    _first = InvoiceDAL.gf_CheckForUnpaidInvoicesForContact(contact_id, conn, Nothing)
                    If _first > 0 Then
                        Return True
                    Else
                        Return False
                    End If
                End With
            End Using
        Catch ex As SqlException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The all-dates overload sends Date.MinValue and Date.MaxValue as the window, so every invoice
    ''' of the project and client is totalled.
    ''' </summary>
    Public Shared Function gf_GetProjectInvoicesTotalDetail(projectId As Guid, olclientID As Integer) As DataTable
        Dim dbrecords As DataTable


        Try
            Using conn As New SqlConnection(New SQLNative().ConnectionString)

                With conn
                    'make sure connection is open
                    If .State <> ConnectionState.Open Then .Open()

                    dbrecords = InvoiceDAL.gf_GetProjectInvoicesTotalDetail(projectId _
                                                             , olclientID _
                                                             , Date.MinValue _
                                                             , Date.MaxValue _
                                                             , conn _
                                                             , Nothing _
                                                             )

                    Return dbrecords

                End With
            End Using
        Catch ex As SqlException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same as the overload above but with a caller-chosen window. The dates are passed unchanged,
    ''' so the caller decides whether the range ends are inclusive.
    ''' </summary>
    Public Shared Function gf_GetProjectInvoicesTotalDetail(projectId As Guid,
                                                            olclientID As Integer,
                                                            fromdate As Date,
                                                            todate As Date) As DataTable
        Dim dbrecords As DataTable


        Try
            Using conn As New SqlConnection(New SQLNative().ConnectionString)

                With conn
                    'make sure connection is open
                    If .State <> ConnectionState.Open Then .Open()

                    dbrecords = InvoiceDAL.gf_GetProjectInvoicesTotalDetail(projectId _
                                                             , olclientID _
                                                             , fromdate _
                                                             , todate _
                                                             , conn _
                                                             , Nothing _
                                                             )

                    Return dbrecords

                End With
            End Using
        Catch ex As SqlException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs sqlstr verbatim as a text command with no parameters, so any values must already be
    ''' embedded in the string by the caller. The table always gets the same name whatever the query
    ''' returns.
    ''' </summary>
    Public Shared Function gf_GetTable(sqlstr As String) As DataTable
        Dim _da As SqlDataAdapter
        Dim _comm As SqlCommand
        Dim _dt As DataTable

        Try
            Using conn As New SqlConnection(New SQLNative().ConnectionString)

                With conn
                    'make sure connection is open
                    If .State <> ConnectionState.Open Then .Open()
                    _comm = conn.CreateCommand
                    With _comm
                        .CommandText = sqlstr
                        .CommandType = CommandType.Text
                        .Transaction = Nothing
                    End With

                    _dt = New DataTable("project invoices_total")
                    _da = New SqlDataAdapter(_comm)
                    ' Fill reads every row into _dt while the connection is still open. The
                    ' returned table therefore stays usable after the Using block closes the
                    ' connection.
                    _da.Fill(_dt)

                    Return _dt

                End With
            End Using
        Catch ex As SqlException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region


End Class
