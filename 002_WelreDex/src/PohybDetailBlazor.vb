''' <summary>
''' Data object made of plain auto-properties, mostly nullable dates, decimals and numbers beside
''' text labels, so a missing value stays Nothing rather than zero. ToExport(Hide:=True) marks
''' Razeni, Doklad, the key-like Produkt, Sklad, Sarze and Umisteni, and the colour, while their
''' readable counterparts such as ProduktNazev, SkladOznaceni, OznaceniSarze and OznaceniUmisteni
''' carry no such attribute. DruhDokladuESBarva is recomputed on each read through
''' DruhDokladuESBlazor.GetColorType, so changing DruhDokladuES is the only way to change it.
''' Summary returns Id and likewise ignores assignments.
''' </summary>
Public Class PohybDetailBlazor
    Inherits PridaTra.ApiDataBase
    Public Overrides Property Id As String
    Public Property Datum As Date?
    <PridaTra.ToExport(Hide:=True)>
    Public Property Razeni As Integer
    Public Property CisloDokladu As String
    <PridaTra.ToExport(Hide:=True)>
    Public Property Doklad As Long?
    Public Property DruhDokladuESKod As String
    Public Property AdresaNazev As String
    <PridaTra.ToExport(Hide:=True)>
    Public Property Produkt As Integer?
    Public Property NazevKod As String
    Public Property ProduktNazev As String
    <PridaTra.ToExport(Hide:=True)>
    Public Property Sklad As String
    Public Property SkladOznaceni As String

    Public Property Poznamka As String
    Public Property Mnozstvi As Decimal?
    Public Property CenaBezDPH As Decimal?
    Public Property CenaCelkem As Decimal?
    Public Property Cena As Decimal?
    Public Property CenaMJ As Decimal?
    Public Property MenaNazev As String
    <PridaTra.ToExport(Hide:=True)>
    Public Property Sarze As Integer?
    Public Property OznaceniSarze As String

    Public Property Expirace As Date?
    <PridaTra.ToExport(Hide:=True)>
    Public Property Umisteni As Integer?
    Public Property OznaceniUmisteni As String
    Public Property NazevMJ As String
    Public Property ZakazkaNazev As String
    Public Property CilovaPolozka As Long?
    Public Property DruhDokladuES As Integer?
    <PridaTra.ToExport(Hide:=True)>
    Public Property DruhDokladuESBarva As String
        Get
            ' The colour comes from DruhDokladuES. If it is Nothing, no colour is
            ' returned. Assignments are ignored.
            If Not DruhDokladuES.HasValue Then Return Nothing
            Return DruhDokladuESBlazor.GetColorType(DruhDokladuES.Value)

        End Get
        Set(value As String)

        End Set
    End Property
    Public Overrides Property Summary As String
        Get
            Return Id
        End Get
        Set(value As String)
        End Set
    End Property

    Public Overrides Property RowVersion As String
End Class
