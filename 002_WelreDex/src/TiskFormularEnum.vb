''' <summary>
''' A single printable form code, Prodejka, with value 1.
''' </summary>
Public Enum TiskFormularEnum
    Prodejka = 1
End Enum
