''' <summary>
''' Members numbered 1 through 26, each distinct and set explicitly. Reordering or inserting members
''' leaves existing stored numbers unchanged.
''' </summary>
Public Enum ODEnums
    DruhKontaktu = 1
    DruhProduktu = 2
    DruhAtributu = 3
    Slozka_QRC = 4
    Slozka_Sestava = 5
    Slozka_Formular = 6
    Slozka_Stav = 7
    PevnyText_Druh = 8
    DiscrepancyMode = 9
    TypZamku = 10
    DruhCeniku = 11
    PohybFiltr = 12
    TypInventury = 13
    FilterODDoklad = 14
    BindingType = 15
    UrovenSchvaleni = 16
    EmailMode = 17
    Barva = 18
    Produkt_Filtr = 19
    TypKaretniTransakce = 20
    TypKaretnihoTerm = 21
    StavUzaverky = 22
    AgregaceSkladu = 23
    AgregacePolOD = 24
    AgregaceReglety = 25
    DruhFaktury = 26
End Enum
