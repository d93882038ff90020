' Holds one invoice's data as auto-implemented properties only, with no logic or validation, so
' every value is whatever the caller last assigned. The first block uses nullable types (Guid?,
' Date?, Double?, Integer?), so Nothing can be told apart from zero; the later camelCase block
' uses plain Double, Short and Boolean, which start at 0 or False and cannot show that a value was
' never set. Several figures appear in both blocks, such as cap_amount and capAmount, as
' independent properties, so writing one never updates the other and code must keep them in step.
Partial Public Class Invoice

    Public Property invoice_id As Guid
    ''' <summary>
    ''' Nullable, unlike invoice_id, so readers must check HasValue or compare with Nothing before
    ''' using .Value, or an InvalidOperationException is thrown.
    ''' </summary>
    Public Property project_id As Guid?
    Public Property contact_id As Guid?
    Public Property ol_client_id As Integer?
    Public Property create_date As Date?
    Public Property modify_date As Date?
    Public Property account_balance As Double?
    ''' <summary>
    ''' The flag_ properties are Integer? rather than Boolean, so they can hold Nothing or any
    ''' integer; a test such as flag_finalized = 1 is Nothing, not False, when the property is
    ''' unset.
    ''' </summary>
    Public Property flag_accounting_export As Integer?
    Public Property adjust_credit_payments As Double?
    Public Property adjust_payments_received As Double?
    Public Property adjust_refund_amount As Double?
    Public Property adjust_total_charges As Double?
    Public Property cap_amount As Double?
    Public Property credit_payment As Double?
    Public Property expense_amount As Double?
    Public Property expense_markup_amount As Double?
    Public Property expense_tax_percent As Double?
    Public Property flag_finalized As Integer?
    Public Property flag_fully_paid As Integer?
    Public Property interest As Double?
    Public Property invoice_amount As Double?
    Public Property invoice_date As Date?
    ''' <summary>
    ''' String properties start as Nothing, not an empty string, so calling members such as Length
    ''' on them needs a null check first.
    ''' </summary>
    Public Property invoice_filename As String
    Public Property invoice_number As String
    Public Property invoice_system_message As String
    Public Property no_cap_amount As Double?
    Public Property retainer_payment_from As Double?
    Public Property payment_received As Double?
    Public Property payment_terms As Guid?
    Public Property retainer_payment_to As Double?
    Public Property previous_balance As Double?
    Public Property refund_amount As Double?
    Public Property remit_date As Date?
    Public Property retainer_balance As Double?
    Public Property retainer_refund As Double?
    Public Property tax_amount1 As Double?
    Public Property tax_amount2 As Double?
    Public Property terms As Guid?
    Public Property user_id As Guid?
    Public Property adjust_previous_balance As Double?
    Public Property invoice_paid As Double?
    Public Property invoice_remaining As Double?
    Public Property principle_id As Guid?
    Public Property project_number As String
    Public Property time_amount As Double?
    Public Property service_tax_percent As Double?
    Public Property created_by_id As Guid?
    Public Property modified_by_id As Guid?
    Public Property clc_contact_name As String
    Public Property clc_leader_name As String
    Public Property clc_principle_name As String
    Public Property clc_project_number As String
    Public Property clc_project_name As String
    Public Property invoice_method As String
    Public Property clc_project_name_full As String
    Public Property clc_total_adjustment As Double?
    Public Property clc_total_tax As Double?
    Public Property flag_draft As Integer?
    Public Property clc_balance_due As Double?
    Public Property cutoff_date As Date?
    Public Property clc_last_invoice_date As Date?
    Public Property clc_last_invoice_amount As Double?
    Public Property clc_due_date As Date?
    Public Property clc_days_past_due As Integer?
    Public Property flag_selected_invoice As Integer?
    Public Property clc_total_adjustments As Double?
    Public Property qb_id As String
    Public Property billoptexpmarkuptype As String
    Public Property billoptexpmarkupvalue As Double?
    Public Property qblinkid As String
    Public Property clc_outstanding As Double?
    Public Property invoice_title As String

    ''' <summary>
    ''' Not initialised here, so the list is Nothing until a caller assigns one; calling Add before
    ''' that throws a NullReferenceException.
    ''' </summary>
    Public Property InvoiceLineItems As List(Of InvoiceLineItem)

    Public Property flag_detaileddraft As Integer?
    Public Property State As BoState

    ''' <summary>
    ''' These hold text, not Date, and nothing converts them to or from cutoff_date, so each caller
    ''' must parse them and handle text that does not parse.
    ''' </summary>
    Public Property cutOffStart As String
    Public Property cutOffEnd As String
    ''' <summary>
    ''' Short and Double, not nullable, so cap and capAmount read 0 when unset, unlike cap_amount,
    ''' which reads Nothing.
    ''' </summary>
    Public Property cap As Short
    Public Property capAmount As Double
    Public Property principal As String
    Public Property numberPrevious As String
    Public Property compoundInterest As String
    Public Property interestRate As String
    Public Property interestTerms As String

    ''' <summary>
    ''' The fixed-fee figures are all strings, so arithmetic on them needs a numeric parse; an unset
    ''' one is Nothing and fails Double.Parse.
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
    ''' Nothing until assigned, so code reading its tables must check for that first.
    ''' </summary>
    Public Property ds_fixedFees As DataSet


    ''' <summary>
    ''' Defaults to False, so the time section counts as hidden unless a caller sets it.
    ''' </summary>
    Public Property timeShow As Boolean

    Public Property ds_HourlyBasicSvc As DataSet
    Public Property hourlyBasicSvcSQLQuery As String
    ''' <summary>
    ''' Plain Doubles start at 0, so a total never computed reads the same as a real zero and sums
    ''' over these fields include it silently.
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
    ''' Kept as bare numbers with no enumeration here, so the meaning of each value rests wholly on
    ''' the code that sets and reads it.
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
    ''' Short, while expenseMarkup is Double; an assigned value outside -32768 to 32767 throws an
    ''' OverflowException.
    ''' </summary>
    Public Property expense_markup_by As Short

    ''' <summary>
    ''' Nothing until assigned; iterating its Rows before then throws a NullReferenceException.
    ''' </summary>
    Public Property dtUnpaidInvs As DataTable
    Public Property payments As Double
    Public Property retainerTo As Double

End Class
