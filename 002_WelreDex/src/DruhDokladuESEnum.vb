''' <summary>
''' Document type codes with explicit values that are not in ascending order. Stored numbers stay
''' fixed however the members are listed.
''' </summary>
Public Enum DruhDokladuESEnum
    None = 0
    Closure = 1
    DeliveryNote = 53
    ReceiptNote = 52
    TransferNote = 54
    Invoice = 38
    InvoiceReceived = 40
    Order = 57
    OrderReceived = 58
    InventoryChecks = 59
    VAT = 2
    Majetek = 4
    Pokladny = 22
    Interni_doklady = 24
    Vypisy_z_uctu = 27
    Vydane_fakt_ES = 36
    Zauctovani_mezd = 43
    Nabidky = 56
    Upominky = 60
End Enum

''' <summary>
''' Document states with explicit values in spaced groups: 1–2, 11, 21–22, 51–53.
''' </summary>
Public Enum StavOD
    None = 0
    Vyskl_cast = 1
    Vyskladneno = 2
    Objednano = 11
    Prijato_cast = 21
    Prijato = 22
    Vytvoreno = 51
    Vytisteno = 52
    Odeslano = 53
End Enum
