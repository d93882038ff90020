''' <summary>
''' Plain holder of one client's invoice defaults; a Nullable property left as Nothing means no
''' value is set.
''' </summary>
Public Class InvoiceDefault
    ''' <summary>
    ''' Unlike the Nullable properties, this Guid and the Integer below always hold a value, so an
    ''' unassigned one cannot be told apart from a deliberately stored one.
    ''' </summary>
    Public Property Invoice_defaults_id As Guid
    Public Property Ol_client_id As Integer
    Public Property Invoice_number As String
    Public Property Payment_terms_days As Nullable (Of Integer)
    Public Property Slips_require_approval As Nullable (Of Integer)
    Public Property Timer_round_to_minutes As Nullable (Of Integer)
    Public Property Expense_markup_use_percent As Nullable (Of Integer)
    Public Property Expense_markup As Nullable (Of Double)
    Public Property Start_of_week_day_number As Nullable (Of Integer)
    ''' <summary>
    ''' String properties have no Nullable wrapper; an unassigned String is Nothing, which is how
    ''' "not set" shows for them.
    ''' </summary>
    Public Property Billing_period_timespan As String
    Public Property Invoice_output_method As String
    Public Property Invoices_path_pc As String
    Public Property Invoices_path_mac As String
    Public Property Flag_show_header_footer As Nullable (Of Integer)
    Public Property Invoice_balance_due As Nullable (Of Integer)
    Public Property Flag_inv_incmplt_slips_time As Nullable (Of Integer)
    Public Property Flag_inv_incmplt_slips_expense As Nullable (Of Integer)
    Public Property Interest_terms_days As Nullable (Of Integer)
    Public Property Billing_eff_target_prcnt As Nullable (Of Double)
    Public Property Invoice_report As Nullable (Of Integer)
    ''' <summary>
    ''' Nullable, so unlike Invoice_defaults_id this Guid may be absent altogether.
    ''' </summary>
    Public Property Pref_invoice_output As Nullable (Of Guid)
End Class
