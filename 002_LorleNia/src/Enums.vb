''' <summary>
''' Declares enumerations for business-object states, transaction kinds with fixed integer codes,
''' and sync categories.
''' </summary>
Public Enum BoState
    [New]
    [Old]
    Dirty
    Deleted

End Enum

Public Enum TransactionType As Integer
    Payment = 0
    Credit = 1
    Refund = 2
    Retainer = 3
    Overpayment = 4
End Enum

#Region "Sync-related Enum"
Public Enum UserSync
    contact
    [event]
    email
End Enum
#End Region
