''' <summary>
''' Two report codes for Prodejka, set explicitly to 1 and 2.
''' </summary>
Public Enum TiskSestavaEnum
    Prodejka_A4 = 1
    Prodejka_8cm = 2
End Enum
