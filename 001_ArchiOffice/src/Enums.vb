''' <summary>
''' Named value sets for transaction kinds, the BoState states and the UserSync item kinds.
''' </summary>
Public Enum TransactionType
    Payment
    Credit
    Refund
    Retainer
    Overpayment
End Enum

Public Enum BoState
    [New]
    Old
    Dirty
    Deleted
End Enum

Public Enum UserSync
    contact
    [event]
    email
End Enum
