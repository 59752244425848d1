' Declares six record classes that derive from ApiDataBase and mostly carry plain properties with
' Required validation attributes. Each class overrides Summary with a getter that builds display
' text from its own fields. Each of those Summary setters is empty, so the text is recomputed on
' every read and never stored. Four classes also implement ILogItem. They return Id as EntityId
' together with a fixed entity name, a Nothing LogMessage and IsDependent False, and those setters
' ignore input too. Several classes hold reference ids beside extra text properties whose names
' pair with them.
Option Explicit On
Option Infer Off
Option Strict On

Imports PridaTra
Imports System.ComponentModel.DataAnnotations

''' <summary>
''' Oznaceni is a nullable Integer, so an unset value stays Nothing for the Required check instead
''' of defaulting to zero.
''' </summary>
Public Class StrediskoBlazor : Inherits ApiDataBase : Implements ILogItem
    ''' <summary>Guid: Id záznamu</summary>
    <ToExport(Hide:=True)>
    Public Overrides Property Id As String
    ''' <summary>Integer: Označení střediska</summary>
    <Required()>
    Public Property Oznaceni As Integer?
    ''' <summary>String: Název střediska</summary>
    <Required()>
    Public Property Nazev As String
    ''' <summary>Bool: Zámek</summary>
    Public Property Zamek As Boolean

    Public Overrides Property Summary As String
        Get
            ' Joins number and name with " - ", so Oznaceni 12 and Nazev "Hlavni" give "12 -
            ' Hlavni".
            Return CStr(Oznaceni) & " - " & Nazev
        End Get
        Set(value As String)
        End Set
    End Property
    ''' <summary>
    ''' RowVersion is auto-implemented, so unlike Summary it keeps whatever value is assigned.
    ''' </summary>
    Public Overrides Property RowVersion As String

    ''' <summary>
    ''' EntityId mirrors Id and assignments are dropped, so the logged identity changes only when Id
    ''' itself changes.
    ''' </summary>
    Public Property EntityId As String Implements ILogItem.EntityId
        Get
            Return Id
        End Get
        Set(value As String)
        End Set
    End Property
    Public Property EntityName As String Implements ILogItem.EntityName
        Get
            ' The entity name reported to the log is a constant that does not depend on the
            ' record's contents.
            Return "Stredisko"
        End Get
        Set(value As String)
        End Set
    End Property
    ''' <summary>
    ''' No per-record message is supplied, and a value assigned here is discarded.
    ''' </summary>
    Public Property LogMessage As String Implements ILogItem.LogMessage
        Get
            Return Nothing
        End Get
        Set(value As String)
        End Set
    End Property
    Public Property IsDependent As Boolean Implements ILogItem.IsDependent
        Get
            Return False
        End Get
        Set(value As Boolean)
        End Set
    End Property
End Class

''' <summary>Třída: Blazor: Platná šarže</summary>
Public Class SarzeBlazor : Inherits ApiDataBase : Implements ILogItem

    Public Overrides Property Id As String
    <Required()>
    Public Property Oznaceni As String
    ''' <summary>
    ''' Expirace is optional; when it has no value, Summary leaves out the bracketed part.
    ''' </summary>
    Public Property Expirace As Date?

    ''' <summary>
    ''' This reference id is Required, while ProduktKod and ProduktNazev beside it carry text for
    ''' the same product.
    ''' </summary>
    <Required()> <ToExport(Hide:=True)>
    Public Property Produkt As String
    Public Property ProduktKod As String
    Public Property ProduktNazev As String

    Public Overrides Property Summary As String
        Get
            ' The null-conditional call yields Nothing rather than throwing when Oznaceni is
            ' Nothing, and it strips trailing spaces, so "LOT7  " becomes "LOT7".
            Dim result As String = Oznaceni?.TrimEnd
            ' The custom format d.M.yyyy gives day and month without leading zeros and literal
            ' dots. The & operator treats a Nothing result as empty text, so a record with only an
            ' expiry yields just " (d.M.yyyy)".
            If Expirace.HasValue Then result &= " (" & $"{Expirace:d.M.yyyy}" & ")"
            Return result
        End Get
        Set(value As String)
        End Set
    End Property
    Public Overrides Property RowVersion As String

    Public Property EntityId As String Implements ILogItem.EntityId
        Get
            Return Id
        End Get
        Set(value As String)
        End Set
    End Property
    Public Property EntityName As String Implements ILogItem.EntityName
        Get
            ' The constant entity name used for batch records in the log.
            Return "Sarze"
        End Get
        Set(value As String)
        End Set
    End Property
    Public Property LogMessage As String Implements ILogItem.LogMessage
        Get
            Return Nothing
        End Get
        Set(value As String)
        End Set
    End Property
    Public Property IsDependent As Boolean Implements ILogItem.IsDependent
        Get
            Return False
        End Get
        Set(value As Boolean)
        End Set
    End Property
End Class

''' <summary>Třída: Blazor: Sklad</summary>
Public Class SkladBlazor : Inherits ApiDataBase : Implements ILogItem
    ''' <summary>Guid: Id záznamu</summary>
    Public Overrides Property Id As String
    ''' <summary>Integer: Označení skladu</summary>
    <Required()>
    Public Property Oznaceni As Integer?
    ''' <summary>String: Název skladu</summary>
    <Required()>
    Public Property Nazev As String
    ''' <summary>
    ''' These flags default to False when a record is created without them.
    ''' </summary>
    Public Property SledovatUmisteni As Boolean
    Public Property Vyrobky As Boolean
    Public Property ZapornyStav As Boolean
    Public Property VyzadujeOpravneni As Boolean
    Public Property CelniSklad As Boolean
    Public Property ZamekDo As Date?

    ''' <summary>
    ''' Stredisko is the only Required reference among these hidden ids. StrediskoNazev and the
    ''' other Nazev properties below hold text beside them.
    ''' </summary>
    <ToExport(Hide:=True)> <Required()>
    Public Property Stredisko As String
    <ToExport(Hide:=True)>
    Public Property SkupinaSkladu As String
    <ToExport(Hide:=True)>
    Public Property Eshop As String
    <ToExport(Hide:=True)>
    Public Property KontoZasob As String
    <ToExport(Hide:=True)>
    Public Property KontoNakladu As String
    <ToExport(Hide:=True)>
    Public Property KontoTrzeb As String
    <ToExport(Hide:=True)>
    Public Property KontoPorizeni As String

    Public Property StrediskoNazev As String
    Public Property SkupinaSkladuNazev As String
    Public Property EshopNazev As String
    Public Property KontoZasobNazev As String
    Public Property KontoNakladuNazev As String
    Public Property KontoTrzebNazev As String
    Public Property KontoPorizeniNazev As String

    Public Overrides Property Summary As String
        Get
            ' Summary follows the same number-dash-name pattern as StrediskoBlazor, for example "3
            ' - Hlavni".
            Return CStr(Oznaceni) & " - " & Nazev
        End Get
        Set(value As String)
        End Set
    End Property
    Public Overrides Property RowVersion As String

    Public Property EntityId As String Implements ILogItem.EntityId
        Get
            Return Id
        End Get
        Set(value As String)
        End Set
    End Property
    Public Property EntityName As String Implements ILogItem.EntityName
        Get
            ' The constant entity name used for these records in the log.
            Return "Sklad"
        End Get
        Set(value As String)
        End Set
    End Property
    Public Property LogMessage As String Implements ILogItem.LogMessage
        Get
            Return Nothing
        End Get
        Set(value As String)
        End Set
    End Property
    Public Property IsDependent As Boolean Implements ILogItem.IsDependent
        Get
            Return False
        End Get
        Set(value As Boolean)
        End Set
    End Property
End Class
''' <summary>
''' Třída: Blazor: Skladová karta
''' </summary>
Public Class SkladniKartaBlazor
    Inherits ApiDataBase
    ''' <summary>Guid: Id úkonu</summary>
    <ToExport(Hide:=True)>
    Public Overrides Property Id As String
    ''' <summary>Decimal: Množství</summary>
    Public Property Mnozstvi As Decimal
    ''' <summary>Decimal: Cena za hodnoty při pohybu skladu</summary>
    Public Property Cena As Decimal
    ''' <summary>Decimal: Cena za jednotku měření</summary>
    Public Property CenaMJ As Decimal?
    ''' <summary>Guid: Id jednotky produktu</summary>
    Public Property Produkt As String
    ''' <summary>Guid: Id skladu</summary>
    Public Property Sklad As String
    ''' <summary>String: Kód produktu</summary>
    Public Property ProduktKod As String
    ''' <summary>String: Název produktu</summary>
    Public Property ProduktNazev As String
    ''' <summary>String: Název kódu političky produktu </summary>
    Public Property NazevKod As String
    ''' <summary>String: Označení skladu</summary>
    Public Property SkladOznaceni As String
    ''' <summary>String: Název skladu</summary>
    Public Property SkladNazev As String
    ''' <summary>String: Název měny</summary>
    Public Property MenaNazev As String
    ''' <summary>String: Název jednotky</summary>
    Public Property MJ As String
    ''' <summary>Enum: None, Oprava</summary>
    <ToExport(Hide:=True)>
    Public Property Akce As AkceEnum
    ''' <summary>Enum: None, Oprava</summary>
    Public Enum AkceEnum
        ''' <summary>
        ''' An unassigned Akce holds zero, which is None.
        ''' </summary>
        None
        Oprava
    End Enum
    Public Overrides Property Summary As String
        Get
            ' The interpolation turns a Nothing ProduktKod or SkladOznaceni into empty text, so
            ' "P01" and "3" give "P01 (3)". Assignments to Summary are ignored.
            Return $"{ProduktKod} ({SkladOznaceni})"
        End Get
        Set(value As String)

        End Set
    End Property
    ''' <summary>
    ''' This class has no ILogItem members, so RowVersion is its last override.
    ''' </summary>
    Public Overrides Property RowVersion As String
End Class
''' <summary>
''' Summary returns the Required Oznaceni as is, without trimming or adding a number.
''' </summary>
Public Class SkupinaSkladuBlazor : Inherits ApiDataBase : Implements ILogItem
    ''' <summary>Guid: Id záznamu</summary>
    <ToExport(Hide:=True)>
    Public Overrides Property Id As String
    ''' <summary>String: Označení skupiny skladu</summary>
    <Required()>
    Public Property Oznaceni As String

    Public Overrides Property Summary As String
        Get
            Return Oznaceni
        End Get
        Set(value As String)
        End Set
    End Property
    Public Overrides Property RowVersion As String

    Public Property EntityId As String Implements ILogItem.EntityId
        Get
            Return Id
        End Get
        Set(value As String)
        End Set
    End Property
    Public Property EntityName As String Implements ILogItem.EntityName
        Get
            ' The constant entity name used for these records in the log.
            Return "SkupinaSkladu"
        End Get
        Set(value As String)
        End Set
    End Property
    Public Property LogMessage As String Implements ILogItem.LogMessage
        Get
            Return Nothing
        End Get
        Set(value As String)
        End Set
    End Property
    Public Property IsDependent As Boolean Implements ILogItem.IsDependent
        Get
            Return False
        End Get
        Set(value As Boolean)
        End Set
    End Property
End Class
''' <summary>
''' Třída: Blazor: Skladové karty
''' </summary>
Public Class SkladKDatuBlazor
    Inherits ApiDataBase

    ''' <summary>
    ''' Id is derived from row, so row needs a value before Id is read. Assigning Id has no effect.
    ''' </summary>
    Public Overrides Property Id As String
        Get
            ' Id comes from row here rather than from stored state, unlike the other classes.
            Return row.ToString()
        End Get
        Set(value As String)

        End Set
    End Property

    ''' <summary>
    ''' Sklad and Produkt are nullable Integers here, whereas the other classes hold these
    ''' references as Strings.
    ''' </summary>
    Public Property Sklad As Integer?
    Public Property Produkt As Integer?
    ''' <summary>
    ''' Mnozstvi and Cena are nullable, so a missing quantity or price stays Nothing instead of
    ''' zero.
    ''' </summary>
    Public Property Mnozstvi As Decimal?
    Public Property Cena As Decimal?
    Public Property NazevProduktu As String
    Public Property Oznaceniproduktu As String
    Public Property NazevSkupiny As String
    Public Property NazevMJ As String
    Public Property NazevSkladu As String
    Public Property OznaceniSkladu As String
    Public Property NazevKod As String
    ''' <summary>
    ''' row is the only source of Id in this class.
    ''' </summary>
    Public Property row As String

    Public Overrides Property Summary As String
        Get
            ' The dash has no surrounding spaces, unlike the other summaries, so "3" and "Hlavni"
            ' give "3-Hlavni".
            Return Me.OznaceniSkladu & "-" & Me.NazevSkladu
        End Get
        Set(value As String)
        End Set
    End Property
    ''' <summary>
    ''' Among this class's overrides, only RowVersion keeps an assigned value.
    ''' </summary>
    Public Overrides Property RowVersion As String

End Class
