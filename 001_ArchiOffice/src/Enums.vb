''' <summary>
''' Integer-coded states for business objects, payment transaction kinds and the kinds of user data
''' that are synced.
''' </summary>
Public Enum BoState As Integer
    [New] = 0
    Old = 1
    Dirty = 2
    Deleted = 3
End Enum

Public Enum TransactionType As Integer
    Payment = 0
    Credit = 1
    Refund = 2
    Retainer = 3
    Overpayment = 4
End Enum

Public Enum UserSync As Integer
    contact = 0
    [event] = 1
    email = 2
End Enum
