''' <summary>
''' Price-comparison row for export: hidden source fields (document, product, unit price, catalogue
''' price, deviation) feed read-only display properties that mirror or format them. The setters of
''' those display properties discard their input, so the state lives only in the hidden fields. To
''' change what is shown, set CenaZaJednotku, CenaKat and Odchylka.
''' </summary>
Public Class PorovnaniCenBlazor
    Inherits PridaTra.ApiDataBase

    ' Doklad
    Public Overrides Property Id As String

    <PridaTra.ToExport(Hide:=True)>
    Public Property Doklad As Long?

    Public Property CisloDokladu As Integer?
    Public Property Datum As Date?

    ' Produkt

    <PridaTra.ToExport(Hide:=True)>
    Public Property Produkt As Integer?

    Public Property ProduktKod As String
    Public Property ProduktNazev As String

    ' Cena zjištěná z požadavku

    <PridaTra.ToExport(Hide:=True)>
    Public Property CenaZaJednotku As Decimal?

    ''' <summary>
    ''' Mirrors CenaZaJednotku, so it is Nothing whenever the unit price is unset.
    ''' </summary>
    Public Property CenaDoklad As Decimal?
        Get
            Return CenaZaJednotku
        End Get
        Set(value As Decimal?)
            ' Ignore
        End Set
    End Property

    ' Cena katalogová (v ceníku nebo v produktové kartě)

    <PridaTra.ToExport(Hide:=True)>
    Public Property CenaKat As Decimal?

    Public Property CenaCenik As Decimal?
        Get
            Return CenaKat
        End Get
        Set(value As Decimal?)
            ' Ignore
        End Set
    End Property

    ' Odchylka

    <PridaTra.ToExport(Hide:=True)>
    Public Property Odchylka As Decimal?

    Public Property OdchylkaProc As String
        Get
            If Odchylka.HasValue Then
                ' Convert.ToInt32 rounds halves to even, so 12.5 shows as "12%" and 13.5 as "14%".
                Return Convert.ToInt32(Odchylka) & "%"
            Else
                Return Nothing
            End If
        End Get
        Set(value As String)
            ' Ignore
        End Set
    End Property

    ' Částka

    Public Property Castka As Decimal?

    ' Currency

    Public Property MenaNazev As String

    ' === Overrides ===

    Public Overrides Property Summary As String
        Get
            ' A missing CisloDokladu concatenates as an empty string, leaving a leading space
            ' before the product code.
            Return CisloDokladu & " " & ProduktKod
        End Get
        Set(ByVal value As String)
            'Ignore
        End Set
    End Property

    ' === Optimistic concurrency ===

    Public Overrides Property RowVersion As String
End Class
