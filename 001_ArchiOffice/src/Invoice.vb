' Holds one invoice's stored and working values as a plain property bag, with no methods in this
' part. The first region pairs a Guid identifier with nullable amounts, dates, flags and strings,
' so a missing value stays Nothing instead of becoming zero. The second region carries
' non-nullable Doubles, Booleans, SQL text, DataSets and strings, grouped under fee summary, fee
' detail and unpaid-invoice headings. Every member is an auto-property, so nothing is validated,
' recomputed or kept in step: totals, balances and Clc_ values hold only what a caller last
' assigned. Being Partial, the class can gain members from other declarations of Invoice.
Imports System.Web.UI.WebControls
Imports DAO = BasicQueries

Partial Public Class Invoice
#Region "Local Members"

#End Region

#Region "System Properties"
    ''' <summary>
    ''' Invoice_id is the only member in this region that is neither Nullable nor a reference type,
    ''' so it reads as Guid.Empty until assigned.
    ''' </summary>
    Public Property Invoice_id() As System.Guid
    Public Property Project_id() As System.Nullable(Of System.Guid)
    Public Property Contact_id() As System.Nullable(Of System.Guid)
    ''' <summary>
    ''' Ol_client_id is an Integer key, while the other id properties here are Guids.
    ''' </summary>
    Public Property Ol_client_id() As System.Nullable(Of Integer)
    Public Property Create_date() As System.Nullable(Of Date)
    Public Property Modify_date() As System.Nullable(Of Date)
    ''' <summary>
    ''' For these Nullable(Of Double) amounts, reading .Value while Nothing throws
    ''' InvalidOperationException. Use HasValue, or GetValueOrDefault, which yields 0.
    ''' </summary>
    Public Property Account_balance() As System.Nullable(Of Double)
    ''' <summary>
    ''' Flags are Nullable(Of Integer), not Boolean, so Nothing, 0 and any other value are distinct
    ''' states. No conversion to True or False happens here.
    ''' </summary>
    Public Property Flag_accounting_export() As System.Nullable(Of Integer)
    Public Property Adjust_credit_payments() As System.Nullable(Of Double)
    Public Property Adjust_payments_received() As System.Nullable(Of Double)
    Public Property Adjust_refund_amount() As System.Nullable(Of Double)
    Public Property Adjust_total_charges() As System.Nullable(Of Double)
    Public Property Cap_amount() As System.Nullable(Of Double)
    Public Property Credit_payment() As System.Nullable(Of Double)
    Public Property Expense_amount() As System.Nullable(Of Double)
    Public Property Expense_markup_amount() As System.Nullable(Of Double)
    Public Property Expense_tax_percent() As System.Nullable(Of Double)
    Public Property Flag_finalized() As System.Nullable(Of Integer)
    Public Property Flag_fully_paid() As System.Nullable(Of Integer)
    Public Property Interest() As System.Nullable(Of Double)
    Public Property Invoice_amount() As System.Nullable(Of Double)
    Public Property Invoice_date() As System.Nullable(Of Date)
    Public Property Invoice_filename() As String
    Public Property Invoice_number() As String
    Public Property Invoice_system_message() As String
    Public Property No_cap_amount() As System.Nullable(Of Double)
    Public Property Retainer_payment_from() As System.Nullable(Of Double)
    Public Property Payment_received() As System.Nullable(Of Double)
    ''' <summary>
    ''' Payment_terms and Terms are both Nullable(Of Guid) but have separate storage; assigning one
    ''' leaves the other unchanged.
    ''' </summary>
    Public Property Payment_terms() As System.Nullable(Of Guid)
    Public Property Retainer_payment_to() As System.Nullable(Of Double)
    Public Property Previous_balance() As System.Nullable(Of Double)
    Public Property Refund_amount() As System.Nullable(Of Double)
    Public Property Remit_date() As System.Nullable(Of Date)
    Public Property Retainer_balance() As System.Nullable(Of Double)
    Public Property Retainer_refund() As System.Nullable(Of Double)
    Public Property Tax_amount1() As System.Nullable(Of Double)
    Public Property Tax_amount2() As System.Nullable(Of Double)
    Public Property Terms() As System.Nullable(Of System.Guid)
    Public Property User_id() As System.Nullable(Of System.Guid)
    Public Property Adjust_previous_balance() As System.Nullable(Of Double)
    Public Property Invoice_paid() As System.Nullable(Of Double)
    Public Property Invoice_remaining() As System.Nullable(Of Double)
    Public Property Principle_id() As System.Nullable(Of System.Guid)
    Public Property Project_number() As String
    Public Property Time_amount() As System.Nullable(Of Double)
    Public Property Service_tax_percent() As System.Nullable(Of Double)
    Public Property Created_by_id() As System.Nullable(Of System.Guid)
    Public Property Modified_by_id() As System.Nullable(Of System.Guid)
    ''' <summary>
    ''' Clc_ values are stored fields, not computed ones. For example, setting Invoice_amount to 100
    ''' and Invoice_paid to 40 leaves Clc_balance_due as whatever it held before, not 60.
    ''' </summary>
    Public Property Clc_contact_name() As String
    Public Property Clc_leader_name() As String
    Public Property Clc_principle_name() As String
    Public Property Clc_project_number() As String
    Public Property Clc_project_name() As String
    Public Property Invoice_method() As String
    Public Property Clc_project_name_full() As String
    ''' <summary>
    ''' Clc_total_adjustment and Clc_total_adjustments are two separate properties, and a value
    ''' written to one is not seen through the other.
    ''' </summary>
    Public Property Clc_total_adjustment() As System.Nullable(Of Double)
    Public Property Clc_total_tax() As System.Nullable(Of Double)
    Public Property Flag_draft() As System.Nullable(Of Integer)
    Public Property Clc_balance_due() As System.Nullable(Of Double)
    Public Property Cutoff_date() As System.Nullable(Of Date)
    Public Property Clc_last_invoice_date() As System.Nullable(Of Date)
    Public Property Clc_last_invoice_amount() As System.Nullable(Of Double)
    Public Property Clc_due_date() As System.Nullable(Of Date)
    Public Property Clc_days_past_due() As System.Nullable(Of Integer)
    Public Property Flag_selected_invoice() As System.Nullable(Of Integer)
    Public Property Clc_total_adjustments() As System.Nullable(Of Double)
    Public Property Qb_id() As String
    Public Property Billoptexpmarkuptype() As String
    Public Property Billoptexpmarkupvalue() As System.Nullable(Of Double)
    Public Property Qblinkid() As String
    Public Property Clc_outstanding() As System.Nullable(Of Double)
    Public Property Invoice_title() As String
    ''' <summary>
    ''' InvoiceLineItems starts as Nothing, so a caller must assign a List before calling Add on it.
    ''' </summary>
    Public Property InvoiceLineItems() As List(Of InvoiceLineItem)
    Public Property Flag_detaileddraft() As System.Nullable(Of Integer)
#End Region

#Region "Custom Properties"


    ''' <summary>
    ''' State holds a BoState value; nothing in this part sets or checks it.
    ''' </summary>
    Public Property State() As BoState
    Public Property cutOffStart() As String
    Public Property cutOffEnd() As String
    ''' <summary>
    ''' cap is Int16, capAmount is Double and Cap_amount is Nullable(Of Double); the three are not
    ''' linked, so each must be set on its own.
    ''' </summary>
    Public Property cap() As Int16
    Public Property capAmount() As Double
    Public Property principal() As String
    Public Property numberPrevious() As String
    ''' <summary>
    ''' compoundInterest, interestRate and interestTerms are Strings, so any calculation must parse
    ''' them first and handle text that does not parse.
    ''' </summary>
    Public Property compoundInterest() As String
    Public Property interestRate() As String
    Public Property interestTerms() As String


    ''' +--------------------------------
    ''' | Project Fee Summary Section
    ''' +--------------------------------
    Public Property fixedFeeSQLQuery() As String

    ''' <summary>
    ''' The fixed-fee totals and percentages are Strings, unlike the Double totals of the detail
    ''' sections. Callers must parse them before summing, and the formatting is whatever the setter
    ''' chose.
    ''' </summary>
    Public Property fixedFeeTotal() As String
    Public Property fixedFeeTotalBudgetPer() As String
    Public Property fixedFeeTotalBudget() As String
    Public Property fixedFeeTotalPreviousPer() As String
    Public Property fixedFeeTotalPrevious() As String
    Public Property fixedFeeTotalBillPer() As String
    Public Property fixedFeeTotalBill() As String
    Public Property fixedFeeTotalRemain() As String
    Public Property fixedFeeTax1() As String
    Public Property fixedFeeTax2() As String
    Public Property fixedFeeTotal_withTax() As String

    Public Property ds_fixedFees() As DataSet

    ''' +--------------------------------
    ''' | Project Fee Details Section
    ''' +--------------------------------
    ''' 

    ''' Basic Fee and Additional service Section
    ''' --------------------------------
    ''' 
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Property timeShow() As Boolean

    Public Property ds_HourlyBasicSvc() As DataSet
    Public Property hourlyBasicSvcSQLQuery() As String


    ''' <summary>
    ''' These Doubles default to 0 rather than Nothing, so an unset tax or total cannot be told
    ''' apart from a real zero.
    ''' </summary>
    Public Property timeTax1() As Double
    Public Property timeTax2() As Double
    Public Property timeTaxTotal() As Double
    ''' <summary>
    ''' showTimeAdj and showRetainer are Strings, not Booleans like timeShow, so callers compare
    ''' text rather than test a flag.
    ''' </summary>
    Public Property showTimeAdj() As String
    Public Property timeTotal() As Double
    Public Property hourlyBasicSvcTotal() As Double
    Public Property taxTotal() As Double
    Public Property expenseTotal() As Double
    Public Property retainerFromForInvoice() As Double
    Public Property showRetainer() As String
    Public Property retainerFrom() As Double
    Public Property creditsForInvoice() As Double
    Public Property credits() As Double
    Public Property expenseTax1() As Double
    Public Property expenseTax2() As Double
    Public Property hourlyBasicSvcTax1() As Double
    Public Property hourlyBasicSvcTax2() As Double
    Public Property hourlyBasicSvcTotal_withTax() As Double
    Public Property hourlyBasicSvcTaxTotal() As Double
    Public Property tax1() As Double
    Public Property tax2() As Double
    Public Property additionalTotal() As Double
    Public Property timeTotal_withTax() As Double
    Public Property timeAdjustment() As Double
    ''' <summary>
    ''' adjustmentApplyTo and adjustmentMethod are plain Integers with no list of allowed values
    ''' here, so any Integer is accepted as is.
    ''' </summary>
    Public Property adjustmentApplyTo() As Integer
    Public Property adjustmentMethod() As Integer
    Public Property adjustmentValue() As Double
    Public Property adjustmentBy() As String

    Public Property expenseShow() As Boolean
    Public Property expenseSQLQuery() As String


    Public Property expenseAdjustment() As Double
    Public Property expenseMarkup() As Double
    Public Property expenseTaxTotal() As Double
    Public Property expenseTotal_withTax() As Double
    ''' <summary>
    ''' expense_markup_by is Int16, separate from Billoptexpmarkuptype and Billoptexpmarkupvalue;
    ''' none of the three is checked against the others.
    ''' </summary>
    Public Property expense_markup_by() As Int16

    ''' Unpaid Invoice Details Section
    ''' --------------------------------
    ''' 
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Property dtUnpaidInvs() As DataTable
    Public Property payments() As Double
    Public Property retainerTo() As Double
    Public Property retainerRefund() As Double
    Public Property retainerBalance() As Double
    Public Property refunds() As Double
    Public Property tax1Total() As Double
    Public Property tax2Total() As Double
    Public Property taxLabel1() As String
    Public Property taxLabel2() As String
    ''' <summary>
    ''' dueDate is a non-nullable DateTime, so an unset value reads as DateTime.MinValue, whereas
    ''' Clc_due_date stays Nothing when unset.
    ''' </summary>
    Public Property dueDate() As DateTime
    Public Property totalAdjustment() As Double
    Public Property previousBalance() As Double
    ''' <summary>
    ''' invoiceBalanceDue is a String, while balance, total and projectBalance are Doubles, so
    ''' comparing them needs a parse.
    ''' </summary>
    Public Property invoiceBalanceDue() As String
    Public Property total() As Double
    Public Property balance() As Double
    Public Property projectBalance() As Double
    Public Property slipAdjustment() As Double
    Public Property slipAdjustmentBasic() As Double
    Public Property slipAdjustmentAdditional() As Double
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Public Property showFeeCalc() As Boolean

    Public Property invoice_message() As String
    Public Property timeSQLQuery() As String

    ''' <summary>
    ''' projectTaxModel is text beside two Double rates that default to 0, so an unset rate behaves
    ''' like a zero rate to any code that multiplies by it.
    ''' </summary>
    Public Property projectTaxModel() As String
    Public Property projectTaxRate1() As Double
    Public Property projectTaxRate2() As Double

    Public Property dpesMult() As Double
    Public Property dpesType() As String
    ''' <summary>
    ''' TermDays is a String, so day arithmetic on it needs parsing first.
    ''' </summary>
    Public Property TermDays() As String

    ''' <summary>
    ''' alt_invoice_number and Invoice_number are independent properties; neither is copied into the
    ''' other.
    ''' </summary>
    Public Property alt_invoice_number() As String


#End Region

End Class
