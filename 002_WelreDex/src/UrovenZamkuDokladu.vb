''' <summary>
''' Three lock levels numbered 0 to 2, so Doklad is the default.
''' </summary>
Public Enum UrovenZamkuDokladu
    Doklad = 0
    Polozky = 1
    Zauctovani = 2
End Enum
