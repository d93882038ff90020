' Holds the state of one invoice as plain auto-implemented properties, with no logic, validation
' or cross-field updates, so every value is exactly what a caller last assigned. The first block
' mirrors stored invoice columns, mostly as Nullable values, and the later blocks keep
' non-nullable totals, query text, DataSets and a line-item list beside them. Related figures
' appear twice, such as cap_amount and capAmount, or expense_markup_amount and expenseMarkup.
' Neither copy updates the other, so code that changes one must set its counterpart itself.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Mail
Imports Microsoft.VisualBasic


Imports BQTimeLock2015Netx64
Imports Jayrock.Json
Imports Jayrock.Json.Conversion

Partial Public Class Invoice
    
    ''' <summary>
    ''' The only key typed as a plain Guid. A new instance starts with Guid.Empty here until a
    ''' caller assigns an identifier.
    ''' </summary>
    Public Property invoice_id As Guid
    ''' <summary>
    ''' Nullable(Of T) fields start as Nothing. HasValue separates an absent value from a real zero
    ''' or Guid.Empty, so readers should test HasValue or use GetValueOrDefault rather than reading
    ''' Value directly, which throws when empty.
    ''' </summary>
    Public Property project_id As Nullable(Of Guid)
    Public Property contact_id As Nullable(Of Guid)
    Public Property ol_client_id As Nullable(Of Integer)
    Public Property create_date As Nullable(Of DateTime)
    Public Property modify_date As Nullable(Of DateTime)
    Public Property account_balance As Nullable(Of Double)
    Public Property flag_accounting_export As Nullable(Of Integer)
    Public Property adjust_credit_payments As Nullable(Of Double)
    Public Property adjust_payments_received As Nullable(Of Double)
    Public Property adjust_refund_amount As Nullable(Of Double)
    Public Property adjust_total_charges As Nullable(Of Double)
    Public Property cap_amount As Nullable(Of Double)
    Public Property credit_payment As Nullable(Of Double)
    Public Property expense_amount As Nullable(Of Double)
    Public Property expense_markup_amount As Nullable(Of Double)
    Public Property expense_tax_percent As Nullable(Of Double)
    Public Property flag_finalized As Nullable(Of Integer)
    Public Property flag_fully_paid As Nullable(Of Integer)
    Public Property interest As Nullable(Of Double)
    Public Property invoice_amount As Nullable(Of Double)
    Public Property invoice_date As Nullable(Of DateTime)
    ''' <summary>
    ''' String properties default to Nothing rather than an empty string, so callers that
    ''' concatenate or call methods on them need a null check first.
    ''' </summary>
    Public Property invoice_filename As String
    Public Property invoice_number As String
    Public Property invoice_system_message As String
    Public Property no_cap_amount As Nullable(Of Double)
    Public Property retainer_payment_from As Nullable(Of Double)
    Public Property payment_received As Nullable(Of Double)
    Public Property payment_terms As Nullable(Of Guid)
    Public Property retainer_payment_to As Nullable(Of Double)
    Public Property previous_balance As Nullable(Of Double)
    Public Property refund_amount As Nullable(Of Double)
    Public Property remit_date As Nullable(Of DateTime)
    Public Property retainer_balance As Nullable(Of Double)
    Public Property retainer_refund As Nullable(Of Double)
    Public Property tax_amount1 As Nullable(Of Double)
    Public Property tax_amount2 As Nullable(Of Double)
    Public Property terms As Nullable(Of Guid)
    Public Property user_id As Nullable(Of Guid)
    Public Property adjust_previous_balance As Nullable(Of Double)
    Public Property invoice_paid As Nullable(Of Double)
    Public Property invoice_remaining As Nullable(Of Double)
    Public Property principle_id As Nullable(Of Guid)
    Public Property project_number As String
    Public Property time_amount As Nullable(Of Double)
    Public Property service_tax_percent As Nullable(Of Double)
    Public Property created_by_id As Nullable(Of Guid)
    Public Property modified_by_id As Nullable(Of Guid)
    Public Property clc_contact_name As String
    Public Property clc_leader_name As String
    Public Property clc_principle_name As String
    Public Property clc_project_number As String
    Public Property clc_project_name As String
    Public Property invoice_method As String
    Public Property clc_project_name_full As String
    Public Property clc_total_adjustment As Nullable(Of Double)
    Public Property clc_total_tax As Nullable(Of Double)
    ''' <summary>
    ''' The flag_ fields are nullable Integers rather than Booleans, so a third state, Nothing,
    ''' exists beside any numeric values callers assign.
    ''' </summary>
    Public Property flag_draft As Nullable(Of Integer)
    Public Property clc_balance_due As Nullable(Of Double)
    Public Property cutoff_date As Nullable(Of DateTime)
    Public Property clc_last_invoice_date As Nullable(Of DateTime)
    Public Property clc_last_invoice_amount As Nullable(Of Double)
    Public Property clc_due_date As Nullable(Of DateTime)
    Public Property clc_days_past_due As Nullable(Of Integer)
    Public Property flag_selected_invoice As Nullable(Of Integer)
    Public Property clc_total_adjustments As Nullable(Of Double)
    Public Property qb_id As String
    Public Property billoptexpmarkuptype As String
    Public Property billoptexpmarkupvalue As Nullable(Of Double)
    Public Property qblinkid As String
    Public Property clc_outstanding As Nullable(Of Double)
    Public Property invoice_title As String
    
    ''' <summary>
    ''' Starts as Nothing, not as an empty list, so the list must be created before items are added
    ''' to it.
    ''' </summary>
    Public Property InvoiceLineItems As List(Of InvoiceLineItem)
    ''' <summary>
    ''' Starts at the default value of BoState, the member whose underlying value is zero, until a
    ''' caller sets it.
    ''' </summary>
    Public Property State As BoState

    Public Property flag_detaileddraft As Nullable(Of Integer)
    ''' <summary>
    ''' Cutoff bounds are held as text, separate from the DateTime cutoff_date above, so no parsing
    ''' or date checking happens on assignment.
    ''' </summary>
    Public Property cutOffStart As String
    Public Property cutOffEnd As String

    ''' <summary>
    ''' Unlike cap_amount, this value cannot be absent. An unset instance reads 0 here and 0.0 in
    ''' capAmount.
    ''' </summary>
    Public Property cap As Short
    Public Property capAmount As Double
    Public Property principal As String
    Public Property numberPrevious As String
    Public Property compoundInterest As String
    Public Property interestRate As String
    Public Property interestTerms As String

    ''' <summary>
    ''' The fixed-fee totals and percentages are Strings, not numbers. Arithmetic on them requires
    ''' parsing, and text that is not numeric passes through unchecked.
    ''' </summary>
    Public Property fixedFeeSQLQuery As String
    Public Property fixedFeeTotal As String
    Public Property fixedFeeTotalBudgetPer As String
    Public Property fixedFeeTotalBudget As String
    Public Property fixedFeeTotalPreviousPer As String
    Public Property fixedFeeTotalPrevious As String
    Public Property fixedFeeTotalBillPer As String
    Public Property fixedFeeTotalBill As String
    Public Property fixedFeeTotalRemain As String
    Public Property fixedFeeTax1 As String
    Public Property fixedFeeTax2 As String
    Public Property fixedFeeTotal_withTax As String

    ''' <summary>
    ''' Holds a caller-supplied DataSet reference. The property adds no copying or disposal of its
    ''' own.
    ''' </summary>
    Public Property ds_fixedFees As DataSet
    Public Property timeShow As Boolean
    Public Property ds_HourlyBasicSvc As DataSet
    Public Property hourlyBasicSvcSQLQuery As String
    ''' <summary>
    ''' Non-nullable Doubles default to 0, so an unset total cannot be told apart from a computed
    ''' zero.
    ''' </summary>
    Public Property timeTax1 As Double
    Public Property timeTax2 As Double
    Public Property timeTaxTotal As Double
    Public Property showTimeAdj As String
    Public Property timeTotal As Double
    Public Property hourlyBasicSvcTotal As Double
    Public Property taxTotal As Double
    Public Property expenseTotal As Double
    Public Property retainerFromForInvoice As Double
    Public Property showRetainer As String
    Public Property retainerFrom As Double
    Public Property creditsForInvoice As Double
    Public Property credits As Double
    Public Property expenseTax1 As Double
    Public Property expenseTax2 As Double
    Public Property hourlyBasicSvcTax1 As Double
    Public Property hourlyBasicSvcTax2 As Double
    Public Property hourlyBasicSvcTotal_withTax As Double
    Public Property hourlyBasicSvcTaxTotal As Double
    Public Property tax1 As Double
    Public Property tax2 As Double
    Public Property additionalTotal As Double
    Public Property timeTotal_withTax As Double
    Public Property timeAdjustment As Double
    ''' <summary>
    ''' adjustmentApplyTo and adjustmentMethod are raw Integers with no range checks, so any value
    ''' is accepted.
    ''' </summary>
    Public Property adjustmentApplyTo As Integer
    Public Property adjustmentMethod As Integer
    Public Property adjustmentValue As Double
    Public Property adjustmentBy As String
    Public Property expenseShow As Boolean
    Public Property expenseSQLQuery As String
    Public Property expenseAdjustment As Double
    Public Property expenseMarkup As Double
    Public Property expenseTaxTotal As Double
    Public Property expenseTotal_withTax As Double
    ''' <summary>
    ''' Stored as Short, a narrower type than the Integer flags above, so assigned values must fit
    ''' its range of -32768 to 32767.
    ''' </summary>
    Public Property expense_markup_by As Short

    'Unpaid past invoices
    Public Property dtUnpaidInvs As DataTable
    ''' <summary>
    ''' The payments and retainerTo values default to 0 and are independent of payment_received and
    ''' retainer_payment_to, which stay Nothing until a caller sets them.
    ''' </summary>
    Public Property payments As Double
    Public Property retainerTo As Double

End Class
