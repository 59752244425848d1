Imports PridaTra
Imports System.Xml.Serialization

Public Class DokladyLstBlazor
    Inherits PridaTra.ApiDataBase

    Public Overrides Property Id As String

    <ToExport(hide:=True)>
    Public Property Slozka As String

    Public Property Kod As String
    Public Property CisloDokladu As Integer
    ''' Název dokladu

    Public Property Nazev As String
    Public Property Datum As Date?
    Public Property DatumPozadovany As Date?
    Public Property DatumPotvrzeny As Date?
    Public Property DatumVystaveni As Date?
    Public Property DatumSplatnosti As Date?
    Public Property Druh As String

    Public Property AdresaNazev As String
    Public Property MD As Decimal?
    Public Property Dal As Decimal?
    Public Property Celkem As Decimal?
    Public Property BezDPHCelkem As Decimal?
    Public Property Saldo As Decimal?
    Public Property Mena As String

    ''' <summary>
    ''' typ dokladu Typ dokladu ES 0 - Standard, 1 - Okamžitý příjemka , 2 - Vydejka, 3 - Zálohová faktura, 4 - Přijatá faktura, 5 - Uhrazená faktura
    ''' </summary>
    <ToExport(hide:=True)>
    Public Property DruhDokladuES As Integer?

    <ToExport(hide:=True)>
    Public Property StavD As Integer?

    Public Property Storno As Boolean?
    <ToExport(hide:=True)>
    Public Property VSym As Decimal?
    Public Property VSymstr As Long?
        Get
            ' Has no storage of its own; reads and writes pass through VSym, so both properties
            ' always describe the same value.
            Return GlobalFunctions.ConvertToLong(VSym)
        End Get
        Set(value As Long?)
            VSym = GlobalFunctions.ConvertToDecimal(value)
        End Set
    End Property
    <ToExport(hide:=True)>
    Public Property ZpusobPlatby As Integer?
    Public Property Zamek As Boolean?
    Public Property ZamekFU As Boolean?


    Public Property Kalk As String
    <ToExport(hide:=True)>
    Public Property KalkId As Short

    Public Property Stav As String

    Public Property OznaceniSkladu As Integer?
    Public Property NazevSlozky As String
    <ToExport(hide:=True)>
    Public Property Modul As Integer?

    Public Property Schvalil As String
    Public Property Pocetpriloh As Integer?

    Public Property AkceDokladu As DokladESBlazor.AkceDokladuEnum
    <ToExport(hide:=True)>
    Public Property Konto As Integer?

    <ToExport(hide:=True)>
    Public Property Adresa As Long?

    ''' <summary>
    ''' Link na dokumnet při přenosu z W (Web) do dokumentu
    ''' </summary>
    <ToExport(hide:=True)>
    Public Property PodaniLink As String

    ''' <summary>
    ''' Numeric pole příchozích datových zpráv ID
    ''' </summary>
    <ToExport(hide:=True)>
    Public Property Podanis As Integer()

    ''' <summary>
    ''' True pokud existuje Podání ID
    ''' </summary>
    <ToExport(hide:=True)>
    Public Property MaPodani As Boolean
        Get
            ' True only when Podanis holds at least one ID; Nothing and an empty array both give
            ' False. The setter discards values, so this always mirrors Podanis.
            If Podanis Is Nothing Then
                Return False
            ElseIf Podanis.Length = 0 Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(value As Boolean)

        End Set
    End Property
    Public Property Zauctovano As Boolean?

    ''' <summary>
    ''' Połočné pole jen pro interní výpočty
    ''' </summary>
    <ToExport(hide:=True)>
    Public Property CilSlozka As String
    Public Property StavOD As String

    ''' <summary>
    ''' "ZAV" 4 - Kontrola  uzávěrku daní PŘIZNÁNÍ pro příznání
    ''' </summary>
    <ToExport(hide:=True)>
    Public Property DokladZaverky As Integer?
        Get
            ' Returns CisloDokladu only for Kod "ZAV" with Druh "4"; every other document yields
            ' Nothing. Both tests are always evaluated, since And does not short-circuit.
            If Kod = "ZAV" And Druh = "4" Then Return CisloDokladu
            Return Nothing
        End Get
        Set(value As Integer?)

        End Set
    End Property

    Public Overrides Property Summary As String
        Get
            ' The Integer is converted implicitly to text, e.g. 1024 becomes "1024"; assignments
            ' are discarded.
            Return CisloDokladu
        End Get
        Set(value As String)

        End Set
    End Property
    Public Overrides Property RowVersion As String
    <ToExport(hide:=True)>
    Public Property Barva As String
        Get
            ' Gives Nothing when DruhDokladuES holds no value.
            If Not DruhDokladuES.HasValue Then Return Nothing
            Return DruhDokladuESBlazor.GetColorType(DruhDokladuES.Value)
        End Get
        Set(ByVal Value As String)
        End Set
    End Property


End Class
