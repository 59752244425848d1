''' <summary>
''' Runs sequentially from 1 to 39 with no 0 member. Names shared with ODEnums carry different
''' numbers here.
''' </summary>
Public Enum ESEnum
    ''' <summary>
    ''' A variable of this enum that was never assigned holds 0, which matches no member, so checks
    ''' against PredvahaStav or any other named value fail until one is set.
    ''' </summary>
    PredvahaStav = 1
    PredvahaVystup = 2
    SaldoVystup = 3
    UkazkaZauctovani = 4
    DPHinterval = 5
    DPHdruh = 6
    KHdruh = 7
    KHvystup = 8
    Schvaleni = 9
    Aplikace = 10
    UcSlozka = 11
    StavZaverky = 12
    Zaverka = 13
    Subjekt = 14
    TypSubjektu = 15
    DruhKontaktu = 16
    TypHB = 17
    DruhTextu = 18
    OdeslaniEmailu = 19
    DPHdruhPlatce = 20
    DPHtypSubjektu = 21
    StavZauct = 22
    DruhPlatby = 23
    StavPodani = 24
    VykazVystup = 25
    AnoNe = 26
    RezimPlneni = 27
    Slozka_QRC = 28
    Slozka_ZpusobOceneni = 29
    Slozka_Stav = 30
    Vlozit_Produkty = 31
    PrevzetiPolOd_Filtr = 32
    RecoProdukty = 33
    RecoCil = 34
    AresService = 35
    AdresarTyp = 36
    AdresaFiltr = 37
    DPHstavZauct = 38
    ''' <summary>
    ''' Each member has an explicit number, so reordering the lines leaves values unchanged; a new
    ''' member added as 40 keeps the run unbroken.
    ''' </summary>
    VyuctovaniZalohy = 39
End Enum
