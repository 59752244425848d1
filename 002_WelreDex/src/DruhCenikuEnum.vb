''' <summary>
''' Named numeric codes, starting at 100, one per way of deriving a price.
''' </summary>
Public Enum DruhCenikuEnum
    SkladPlusProc = 100
    ZdrojDokladPlusProc = 101
    CenikPlusProc = 102
End Enum
