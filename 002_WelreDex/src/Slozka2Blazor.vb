' Slozka2Blazor is a flat data entity: it holds plain settings values and string codes that refer
' to other records. Most codes are paired with a separate *Nazev display property. A few read-only
' properties are computed from the stored fields. Their setters accept a value and discard it. The
' class also implements ILogItem by returning fixed or mirrored values, so a logger can identify
' the record without extra setup.
Imports System.ComponentModel.DataAnnotations
Imports PridaTra
Imports PridaTra.ToExport

Public Class Slozka2Blazor
    Inherits EntityChange
    Implements ILogItem


    ''' <summary>
    ''' Id is the stored key. EntityId reads it back, so the log identity always matches this value.
    ''' </summary>
    Public Overrides Property Id As String
    ''' <summary>
    ''' Nazev is required by validation and also serves as the Summary text.
    ''' </summary>
    <Required()>
    Public Property Nazev As String
    Public Property ZamekDo As Date?
    Public Property Minimum As Integer?
    Public Property Maximum As Integer?
    Public Property VolnyRozsah As Long
    Public Property PouzityRozsah As Long
    Public Property PosledniDokument As Long?
    Public Property Zustatek As Decimal
    Public Property UzaverkaPokladny As Date?
    Public Property ZauctovaniNaDoklad As Boolean
    Public Property KSym As Decimal?
    Public Property PouzivatSSym As Boolean
    Public Property Polozka As Integer?
    Public Property ZauctovatOnline As Boolean
    Public Property ZpusobOceneni As Integer
    Public Property ZadatCisloZakazky As Boolean
    Public Property KontrolovatCisloZakazky As Boolean
    Public Property Zauctovat As Boolean
    Public Property Poradi As Short?
    Public Property BarCode As Boolean
    Public Property ZobrazitRazitko As Boolean
    Public Property ZobrazitPodpis As Boolean?
    Public Property StrediskoPohledavekPodleFaktury As Boolean?
    Public Property Zaokrouhlit As Short
    Public Property ElektronickyPodpis As Boolean
    Public Property VyzadujeOpravneni As Boolean
    Public Property HasWriteAccess As Boolean


    Public Property ddES As String
    ''' <summary>
    ''' DruhDokladuES must be integer text, because Barva converts it with CInt on every read.
    ''' </summary>
    <Required()>
    <ToExport(Hide:=True)>
    Public Property DruhDokladuES As String

    ''' <summary>
    ''' Most code properties are marked ToExport(Hide:=True), while their *Nazev counterparts below
    ''' carry no export attribute. Zahlavi and ddES are left unmarked.
    ''' </summary>
    <ToExport(Hide:=True)>
    Public Property Mena As String
    <ToExport(Hide:=True)>
    Public Property VychoziBankUcet As String
    <ToExport(Hide:=True)>
    Public Property Eshop As String
    <ToExport(Hide:=True)>
    Public Property Cenik As String
    Public Property Zahlavi As String
    <ToExport(Hide:=True)>
    Public Property Zapati As String
    <ToExport(Hide:=True)>
    Public Property TextEmailu As String
    <ToExport(Hide:=True)>
    Public Property VychoziAdresa As String
    <ToExport(Hide:=True)>
    Public Property Konto As String
    <ToExport(Hide:=True)>
    Public Property Stredisko As String
    <ToExport(Hide:=True)>
    Public Property Sklad As String
    <ToExport(Hide:=True)>
    Public Property DruhDD As String
    <ToExport(Hide:=True)>
    Public Property DruhOdpoctu As String
    <ToExport(Hide:=True)>
    Public Property VychoziDruhDokladu As String
    <ToExport(Hide:=True)>
    Public Property VychoziZpusobPlatby As String
    <ToExport(Hide:=True)>
    Public Property Stav As String
    <ToExport(Hide:=True)>
    Public Property Formular As String
    <ToExport(Hide:=True)>
    Public Property Sestava As String
    <ToExport(Hide:=True)>
    Public Property QRC As String
    <ToExport(Hide:=True)>
    Public Property DiscrepancyMode As String


    ''' <summary>
    ''' Nothing in this class ties these names to their codes: changing VychoziBankUcet leaves
    ''' VychoziBankUcetNazev as it was.
    ''' </summary>
    Public Property VychoziBankUcetNazev As String
    Public Property EshopNazev As String
    Public Property CenikNazev As String
    Public Property CilovaSlozka As Integer?
    Public Property CilovaSlozka2 As Integer?
    Public Property CilovaSlozkaF As Integer?
    Public Property VychoziAdresaNazev As String
    Public Property KontoNazev As String
    Public Property StrediskoNazev As String
    Public Property SkladNazev As String
    Public Property DruhDDNazev As String
    Public Property DruhOdpoctuNazev As String
    Public Property VychoziDruhDokladuNazev As String
    Public Property DruhDokladuESNazev As String
    Public Property DruhDokladuESKod As String
    Public Property DruhDokladuESDoklady As String
    Public Property MenaNazev As String

    Public Property MenaZustatkuNazev As String

    Public Property VychoziZpusobPlatbyNazev As String
    Public Property StavNazev As String
    Public Property FormularNazev As String
    Public Property SestavaNazev As String
    Public Property QRCNazev As String
    Public Property DiscrepancyModeNazev As String
    ''' <summary>
    ''' Barva is derived on each read by passing CInt(DruhDokladuES) to GetColorType. For example,
    ''' "3" becomes 3. A Nothing value converts to 0, and non-numeric text throws
    ''' InvalidCastException. Assigning Barva has no effect.
    ''' </summary>
    Public Property Barva As String
        Get
            Return DruhDokladuESBlazor.GetColorType(CInt(DruhDokladuES))
        End Get
        Set(value As String)

        End Set
    End Property

    ''' <summary>
    ''' EntityId returns Id, and its setter is empty, so writes through ILogItem cannot change the
    ''' key.
    ''' </summary>
    Public Property EntityId As String Implements ILogItem.EntityId
        Get
            Return Id
        End Get
        Set(value As String)
        End Set
    End Property

    ''' <summary>
    ''' EntityName is the constant "Slozka", even for a derived type. This differs from
    ''' BlazorEntityName, which follows the runtime type.
    ''' </summary>
    Public Property EntityName As String Implements ILogItem.EntityName
        Get
            Return "Slozka"
        End Get
        Set(value As String)
        End Set
    End Property


    ''' <summary>
    ''' Summary returns Nazev. Its setter ignores the value, so the summary changes only when Nazev
    ''' changes.
    ''' </summary>
    Public Overrides Property Summary As String
        Get
            Return Nazev
        End Get
        Set(value As String)
        End Set
    End Property

    ''' <summary>
    ''' LogMessage always returns Nothing, so this entity contributes no custom log text.
    ''' </summary>
    Public Property LogMessage As String Implements ILogItem.LogMessage
        Get
            Return Nothing
        End Get
        Set(value As String)
        End Set
    End Property

    ''' <summary>
    ''' IsDependent is fixed at False regardless of any assigned value.
    ''' </summary>
    Public Property IsDependent As Boolean Implements ILogItem.IsDependent
        Get
            Return False
        End Get
        Set(value As Boolean)
        End Set
    End Property

    Public Overrides Property RowVersion As String

    ''' <summary>
    ''' BlazorEntityName uses GetType.Name, so a subclass reports its own type name rather than
    ''' Slozka2Blazor.
    ''' </summary>
    Public Overrides Property BlazorEntityName As String
        Get
            Return Me.GetType.Name
        End Get
        Set(value As String)

        End Set
    End Property
End Class
