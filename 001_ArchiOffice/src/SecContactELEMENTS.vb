''' <summary>
''' Positions in the contact security list (Session("SecContact") = Security.gf_getSecurity(Contacts))
''' of the Billing &amp; Payments rows that end it: 38 access_billing, 39 create_invoice, ... 44 edit_invoice,
''' 46 print_invoice, 48 view_invoice, 49 view_transaction (the privileges in code order), named as
''' the contact's invoice page reads them; each name goes with the message it shows when refused.
''' </summary>
Public Enum SecContactELEMENTS
    SecCreateInvoice = 39
    ' "Edit Invoice"
    SecEditInvoice = 44
    ' "Preview and Print Invoices"
    SecPrintInvoice = 46
    ' "View Invoices"
    SecViewInvoice = 48
End Enum
