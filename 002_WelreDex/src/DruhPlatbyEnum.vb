''' <summary>
''' Payment kinds with explicit values 0 to 4, listed out of numeric order.
''' </summary>
Public Enum DruhPlatbyEnum
    None = 0
    Hotove = 2
    Kartou = 3
    Prikazem = 1
    Odvod = 4
End Enum
