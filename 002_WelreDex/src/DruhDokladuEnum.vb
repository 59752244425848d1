''' <summary>
''' Two document kinds whose values are set explicitly, 12 and 4.
''' </summary>
Public Enum DruhDokladuEnum
    Prijata_platba = 12
    Zaloha = 4
End Enum
