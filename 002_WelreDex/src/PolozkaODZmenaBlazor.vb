Imports PridaTra
Public Class PolozkaODZmenaBlazor
    Inherits EntityChange
    Public Overrides Property Id As String

    ''' <summary>
    ''' Non-nullable, so a level that was never filled in reads as 0, the same as empty stock.
    ''' </summary>
    Public Property StavSkladu As Decimal
    Public Property StavPolozky As Decimal
    Public Property StavSarze As Decimal
    Public Property StavUmisteni As Decimal
    'Zjišťuje jestli zboží je skladové
    Public Property ToStore As Boolean
    Public Property VyseSazbyDPH As String
    Public Property VyseSazbyDPHNazev As String
    Public Property Produkt As String
    Public Property MernaJednotkaProduktu As String
    Public Property MernaJednotkaProduktuNazev As String
    Public Property CenaSkladova As Decimal
    Public Property CenaSkladovaPrijmu As Decimal
    Public Property CenaKatalogova As Decimal
    'Finální cena dokladu v cm€ !!!
    Public Property CenaCelkem As Decimal
    'bez dph !!!
    'WELDERIX-1098 ulozeno v jedn mene a v kazd nemusi byt suma
    Public Property CenaBezDPH As Decimal
    'Původní cena vynásobená množstvím
    Public Property CenaZaJednotku As Decimal
    'Especial consumption taxes
    'WELDERIX-1098 ulozeno v jedn mene a v kazd nemusi byt suma
    Public Property SpotrebniDan As Decimal
    Public Property CenaZahrnujeDPH As Boolean
    Public Property Umisteni As String
    'Pokud se zboží přijímá do jiného umístění/skladu než ze kterého jde ven
    Public Property UmisteniPrijmu As String
    Public Property Sarze As String
    ''' <summary>
    ''' Unlike the stock and price fields, quantity can be Nothing, which stays distinct from 0.
    ''' </summary>
    Public Property Mnozstvi As Decimal?
    Public Sub New()
        ' Each change starts with a fresh GUID string as Id.
        Me.Id = Guid.NewGuid.ToString
    End Sub


    Public Overrides Property BlazorEntityName As String
        Get
            ' Fixed entity name; the empty setter drops assignments.
            Return "PolozkaDokladuODBlazor"
        End Get
        Set(value As String)
        End Set
    End Property

End Class
