''' <summary>
''' Transaction kinds; Payment is 0, so it is the default value.
''' </summary>
Public Enum TransactionType
    Payment = 0
    Reversal = 1
    Refund = 2
End Enum
