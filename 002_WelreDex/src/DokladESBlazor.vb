' Represents one document header for the Blazor front end. It stores raw codes, such as
' DruhDokladuES, DruhDokladu and DiscrepancyMode, next to their display names. Read-only views
' derive from those codes: the document-type enum, colours, the warehouse and deposit flags, lock
' state and a summary. Those views have empty setters, so any value assigned to them is silently
' dropped and recomputed on the next read. The shared check functions classify a document from its
' type enum plus its kind code. The ILogItem members give the entity a fixed log identity.
Imports PridaTra
Imports System.ComponentModel.DataAnnotations

Public Class DokladESBlazor
    Inherits EntityChange
    Implements ILogItem

    ''' <summary>
    ''' Sets the transfer options every new instance starts with: the four transfer flags are on and
    ''' LockParent is off, until a caller changes them.
    ''' </summary>
    Public Sub New()
        MyBase.New
        TrasferNotZero = True
        NotTransfered = True
        BindDocuments = True
        RemoveItems = True
        LockParent = False
    End Sub

#Region "Data"
    ''' <summary>
    ''' Also exposed through ILogItem.EntityId, so both report the same key.
    ''' </summary>
    Public Overrides Property Id As String

    <Required>
    Public Property CisloDokladu As Integer

    Public Property Oznaceni As String

    Public Property Nazev As String

    <Required>
    Public Property Datum As Date

    Public Property DatumPlneni As Date?

    Public Property DatumOdpoctu As Date?

    Public Property DatumSplatnosti As Date?

    ''' <summary>
    ''' Unlike Datum, this date is nullable, so Required can reject a header whose issue date was
    ''' never set.
    ''' </summary>
    <Required>
    Public Property DatumVystaveni As Date?

    <ToExport(Hide:=True)>
    Public Property DatumPozadovany As Date?

    <ToExport(Hide:=True)>
    Public Property DatumPotvrzeny As Date?

    <ToExport(Hide:=True)>
    Public Property AdresaPlatceDPH As Boolean?

    <ToExport(Hide:=True)>
    Public Property VSym As Decimal?

    <ToExport(Hide:=True)>
    Public Property VSym2 As Decimal?

    <ToExport(Hide:=True)>
    Public Property KSym As Decimal?

    <ToExport(Hide:=True)>
    Public Property SSym As Decimal?

    <ToExport(Hide:=True)>
    Public Property Urok As Decimal?

    Public Property Kurs As Decimal

    Public Property Storno As Boolean

    <ToExport(Hide:=True)>
    Public Property Stav As Short?

    Public Property TextZahlavi As String

    Public Property Celkem As Decimal

    Public Property BezDPHCelkem As Decimal

    Public Property VyseZalohy As Decimal?

    Public Property Zaokrouhleni As Decimal?

    Public Property ZaplacenoKartou As Decimal?

    Public Property MD As Decimal?

    Public Property Dal As Decimal?

    <ToExport(Hide:=True)>
    Public Property Kalk As Short

    <ToExport(Hide:=True)>
    Public Property RezimPlneni As Short?

    <ToExport(Hide:=True)>
    Public Property DruhDokladuESc As Integer?

    <ToExport(Hide:=True)>
    Public Property WarnString As String

    ''' <summary>
    ''' Holds one of the integer values of the nested AkceDokladuEnum below; Zadna (0) is the
    ''' default for a new instance.
    ''' </summary>
    <ToExport(Hide:=True)>
    Public Property AkceDokladu As DokladESBlazor.AkceDokladuEnum

    <ToExport(Hide:=True)>
    Public Property LSTObjectString As String

    <ToExport(Hide:=True)>
    Public Property FirstPDFFileId As String

    <ToExport(Hide:=True)>
    Public Property FirstPDFFileName As String

    <Required, ToExport(Hide:=True)>
    Public Property Slozka As String

    <ToExport(Hide:=True)>
    Public Property Narok As String

    <ToExport(Hide:=True)>
    Public Property Mena As String

    <ToExport(Hide:=True)>
    Public Property DruhDokladu As String

    <ToExport(Hide:=True)>
    Public Property DruhDanovehoDokladu As String

    <Required, ToExport(Hide:=True)>
    Public Property SazbyDPH As String

    <ToExport(Hide:=True)>
    Public Property RadekDPH As String

    <ToExport(Hide:=True)>
    Public Property Objednavka As String

    <ToExport(Hide:=True)>
    Public Property DruhPohybu As String

    <ToExport(Hide:=True)>
    Public Property SkladPrijmu As String

    <Required, ToExport(Hide:=True)>
    Public Property Sklad As String

    <Required, ToExport(Hide:=True)>
    Public Property Adresa As String

    <ToExport(Hide:=True)>
    Public Property BankovniUcetAdresy As String

    <ToExport(Hide:=True)>
    Public Property BankovniUcet As String

    <ToExport(Hide:=True)>
    Public Property Cenik As String

    <ToExport(Hide:=True)>
    Public Property DodaciPodminky As String

    <ToExport(Hide:=True)>
    Public Property PlatebniPodminky As String

    <ToExport(Hide:=True)>
    Public Property DiscrepancyMode As String

    <ToExport(Hide:=True)>
    Public Property InventarizovatTyp As String

    <ToExport(Hide:=True)>
    Public Property Zahlavi As String

    <ToExport(Hide:=True)>
    Public Property Zapati As String

    <ToExport(Hide:=True)>
    Public Property Doprava As String

    <ToExport(Hide:=True)>
    Public Property StrediskoTrzeb As String

    <ToExport(Hide:=True)>
    Public Property Cinnost As String

    <ToExport(Hide:=True)>
    Public Property Zakazka As String

    <ToExport(Hide:=True)>
    Public Property ZpusobPlatby As String

    <ToExport(Hide:=True)>
    Public Property ObchodniZastupce As String

    <ToExport(Hide:=True)>
    Public Property Prijemce As String

    Public Property UzivatelNazev As String

    <ToExport(Hide:=True)>
    Public Property DruhDokladuES As String

    Public Property DruhDokladuESDokument As String

    <ToExport(Hide:=True)>
    Public Property DruhDokladuESNazev As String

    Public Property NarokNazev As String

    Public Property MenaNazev As String

    Public Property SlozkaNazev As String

    Public Property DruhDokladuNazev As String

    Public Property DruhDanovehoDokladuNazev As String

    Public Property SazbyDPHNazev As String

    Public Property RadekDPHNazev As String

    Public Property ObjednavkaNazev As String

    Public Property DruhPohybuNazev As String

    Public Property SkladPrijmuNazev As String

    Public Property SkladNazev As String

    Public Property AdresaNazev As String

    Public Property BankovniUcetAdresyNazev As String

    Public Property BankovniUcetNazev As String

    Public Property CenikNazev As String

    <ToExport(Hide:=True)>
    Public Property ZamekDokladu As Boolean

    Public Property DodaciPodminkyNazev As String

    Public Property PlatebniPodminkyNazev As String

    Public Property ZahlaviNazev As String

    Public Property ZapatiNazev As String

    Public Property DopravaNazev As String

    Public Property StrediskoTrzebNazev As String

    Public Property CinnostNazev As String

    Public Property ZakazkaNazev As String

    Public Property ZpusobPlatbyNazev As String

    <ToExport(Hide:=True)>
    Public Property ZpusobPlatbyDruh As DruhPlatbyEnum

    Public Property ObchodniZastupceNazev As String

    Public Property PrijemceNazev As String

    Public Property DiscrepancyModeName As String

    Public Property InventarizovatTypName As String

    <ToExport(Hide:=True)>
    Public Property VytistenyDokument As String

    <ToExport(Hide:=True)>
    Public Property KaretniTransakceString As String

    ''' <summary>
    ''' Parses the DruhDokladuES string code with Convert.ToInt32 and casts it to the enum, so "5"
    ''' becomes the member valued 5. A Nothing code yields 0, and a non-numeric code throws a
    ''' FormatException. Assignments are ignored; change DruhDokladuES instead.
    ''' </summary>
    <ToExport(Hide:=True)>
    Public Property DocEsType As DruhDokladuESEnum
        Get
            Return CType(Convert.ToInt32(DruhDokladuES), DruhDokladuESEnum)
        End Get
        Set(value As DruhDokladuESEnum)
        End Set
    End Property

    ''' <summary>
    ''' Recomputed from the same DruhDokladuES code on every read, via the colour table in
    ''' DruhDokladuESBlazor; assigned values are discarded.
    ''' </summary>
    <ToExport(Hide:=True)>
    Public Property Barva As String
        Get
            Return DruhDokladuESBlazor.GetColorType(CInt(DruhDokladuES))
        End Get
        Set(value As String)
        End Set
    End Property

    ''' <summary>
    ''' Follows ZpusobPlatbyDruh, so the colour changes only when the payment kind changes.
    ''' </summary>
    <ToExport(Hide:=True)>
    Public Property ZpusobPlatbyBarva As String
        Get
            Return ZpusobPlatbyBlazor.GetColor(ZpusobPlatbyDruh)
        End Get
        Set(value As String)
        End Set
    End Property

    ''' <summary>
    ''' Combines the derived DocEsType with the raw DruhDokladu code through WarehouseDocumentCheck.
    ''' Any parse failure in DocEsType surfaces here too.
    ''' </summary>
    Public Property IsWarehouseDocument As Boolean
        Get
            Return WarehouseDocumentCheck(DocEsType, DruhDokladu)
        End Get
        Set(value As Boolean)
        End Set
    End Property

    <ToExport(Hide:=True)>
    Public Property VyplnitInventurniSeznam As Boolean

    <ToExport(Hide:=True)>
    Public Property ZahrnoutNulove As Boolean

    <ToExport(Hide:=True)>
    Public Property NulovatMnozstvi As Boolean

    <ToExport(Hide:=True)>
    Public Property VychoziMJ As Boolean

    <ToExport(Hide:=True)>
    Public Property FromAI As Boolean

    <ToExport(Hide:=True)>
    Public Property FromISDOC As Boolean

    <ToExport(Hide:=True)>
    Public Property Zauctovano As Boolean

    <ToExport(Hide:=True)>
    Public Property IsLockedPosting As Boolean

    Public Property Schvalil As String

    <ToExport(Hide:=True)>
    Public Property ES As Boolean

    <ToExport(Hide:=True)>
    Public Property ZamekFU As Integer

    <ToExport(Hide:=True)>
    Public Property ZauctOnline As Boolean

    <ToExport(Hide:=True)>
    Public Property SourceDocuments As String

    <ToExport(Hide:=True)>
    Public Property SourceItems As String

    <ToExport(Hide:=True)>
    Public Property TrasferNotZero As Boolean

    <ToExport(Hide:=True)>
    Public Property NotTransfered As Boolean

    <ToExport(Hide:=True)>
    Public Property BindDocuments As Boolean

    <ToExport(Hide:=True)>
    Public Property RemoveItems As Boolean

    <ToExport(Hide:=True)>
    Public Property LockParent As Boolean

    <ToExport(Hide:=True)>
    Public Property ESEdit As Boolean

    Public Property ReferencniDoklad As String

    ''' <summary>
    ''' Maps DiscrepancyMode to a flag: the code "1" reads as True and any other number as False.
    ''' Setting True stores "1". Setting False clears the mode to Nothing, so a previous code such
    ''' as "2" is lost rather than kept.
    ''' </summary>
    Public Property KH10tis As Boolean
        Get
            If CDbl(DiscrepancyMode) = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If value Then
                DiscrepancyMode = CStr(1)
                Return
            End If
            DiscrepancyMode = Nothing
        End Set
    End Property

    ''' <summary>
    ''' Exposes the decimal variable symbol as a Long for editing; both directions go through the
    ''' GlobalFunctions converters, so VSym stays the stored value.
    ''' </summary>
    Public Property VSymstr As Long?
        Get
            Return GlobalFunctions.ConvertToLong(VSym)
        End Get
        Set(value As Long?)
            VSym = GlobalFunctions.ConvertToDecimal(value)
        End Set
    End Property

    ''' <summary>
    ''' Same Long wrapper as VSymstr, over SSym.
    ''' </summary>
    Public Property SSymstr As Long?
        Get
            Return GlobalFunctions.ConvertToLong(SSym)
        End Get
        Set(value As Long?)
            SSym = GlobalFunctions.ConvertToDecimal(value)
        End Set
    End Property

    ''' <summary>
    ''' Same Long wrapper as VSymstr, over KSym.
    ''' </summary>
    Public Property KSymstr As Long?
        Get
            Return GlobalFunctions.ConvertToLong(KSym)
        End Get
        Set(value As Long?)
            KSym = GlobalFunctions.ConvertToDecimal(value)
        End Set
    End Property

    ''' <summary>
    ''' True only when Locks exists and holds at least one entry. A Nothing dictionary yields False
    ''' through the null-conditional call and If, not an exception.
    ''' </summary>
    <ToExport(Hide:=True)>
    Public Property IsLocked As Boolean
        Get
            Return If(Locks?.Any(), False)
        End Get
        Set(value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' Keyed by lock name; only the keys are shown by GetLocks, and IsLocked is derived from
    ''' whether any entry exists.
    ''' </summary>
    <ToExport(Hide:=True)>
    Public Property Locks As Dictionary(Of String, UrovenZamkuDokladu)

    ''' <summary>
    ''' Builds one line per lock key, each ending with a line terminator, for example "A" and "B"
    ''' give "A\r\nB\r\n". The IsLocked test guarantees Locks is non-null before the loop. With no
    ''' locks it returns Nothing, not an empty string.
    ''' </summary>
    Public Function GetLocks() As String
        If IsLocked Then
            Dim sb As New System.Text.StringBuilder
            For Each lockItem As KeyValuePair(Of String, UrovenZamkuDokladu) In Locks
                sb.AppendLine(lockItem.Key)
            Next
            Return sb.ToString
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Delivery, inventory, receipt and transfer notes count regardless of kind. An invoice counts
    ''' only when its kind code is exactly "1": Invoice with "1" gives True, while Invoice with "4"
    ''' gives False. Every other type gives False.
    ''' </summary>
    Public Shared Function WarehouseDocumentCheck(DocEsType As DruhDokladuESEnum, DruhDokladu As String) As Boolean
        If DocEsType = DruhDokladuESEnum.DeliveryNote Then
            Return True
        ElseIf DocEsType = DruhDokladuESEnum.InventoryChecks Then
            Return True
        ElseIf DocEsType = DruhDokladuESEnum.ReceiptNote Then
            Return True
        ElseIf DocEsType = DruhDokladuESEnum.TransferNote Then
            Return True
        ElseIf DocEsType = DruhDokladuESEnum.Invoice And DruhDokladu = "1" Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The order of the tests matters. Offers, orders, received orders, payroll postings and
    ''' reminders are excluded first. VAT and Closure documents then return True even when the kind
    ''' is "4". Only after that does a kind of "4" exclude the document. For example, VAT with "4"
    ''' gives True, but Invoice with "4" gives False. Anything else gives True.
    ''' </summary>
    Public Shared Function AccountingDocumentCheck(DocEsType As DruhDokladuESEnum, DruhDokladu As String) As Boolean
        If DocEsType = DruhDokladuESEnum.Nabidky Then
            Return False
        ElseIf DocEsType = DruhDokladuESEnum.Order Then
            Return False
        ElseIf DocEsType = DruhDokladuESEnum.OrderReceived Then
            Return False
        ElseIf DocEsType = DruhDokladuESEnum.Zauctovani_mezd Then
            Return False
        ElseIf DocEsType = DruhDokladuESEnum.Upominky Then
            Return False
        ElseIf DocEsType = DruhDokladuESEnum.VAT Then
            Return True
        ElseIf DocEsType = DruhDokladuESEnum.Closure Then
            Return True
        ElseIf DruhDokladu = "4" Then
            Return False
        Else
            Return True
        End If
    End Function
#End Region
#Region "Enums"
    ''' <summary>
    ''' Values are explicit, and 9 is not used. When adding members, keep the existing numbers,
    ''' because AkceDokladu holds them as integers.
    ''' </summary>
    Public Enum AkceDokladuEnum
        Zadna = 0
        Precenit = 1
        Zauctovat = 2
        Prepocitat = 3
        ZrusitPotvrzeni = 4
        Odemknout = 5
        Tisk = 6
        ZrusitPlatbu = 7
        OdstranZauctovani = 8
        Copy = 10
        NovaZakazka = 11
        Uzamknout = 12
    End Enum
#End Region
#Region "Property private class"
    ''' <summary>
    ''' Joins the number and type name, for example 125 with "FAD" gives "125 (FAD)". A Nothing name
    ''' leaves empty parentheses, because &amp; treats Nothing as an empty string.
    ''' </summary>
    Public Overrides Property Summary As String
        Get
            Return CisloDokladu & " (" & DruhDokladuESNazev & ")"
        End Get
        Set(value As String)
        End Set
    End Property


    Public Property EntityId As String Implements ILogItem.EntityId
        Get
            Return Id
        End Get
        Set(value As String)
        End Set
    End Property

    ''' <summary>
    ''' A fixed log name, independent of the runtime type, unlike BlazorEntityName below.
    ''' </summary>
    Public Property EntityName As String Implements ILogItem.EntityName
        Get
            Return "DokladES"
        End Get
        Set(value As String)
        End Set
    End Property
    ''' <summary>
    ''' Log entries for this entity carry no message of their own; assignments are ignored.
    ''' </summary>
    Public Property LogMessage As String Implements ILogItem.LogMessage
        Get
            Return Nothing
        End Get
        Set(value As String)
        End Set
    End Property

    ''' <summary>
    ''' Always reports the entity as independent; the setter discards input.
    ''' </summary>
    Public Property IsDependent As Boolean Implements ILogItem.IsDependent
        Get
            Return False
        End Get
        Set(value As Boolean)
        End Set
    End Property
#End Region
#Region "Property"
    ''' <summary>
    ''' Plain backing store for the overridden RowVersion, with no conversion on get or set.
    ''' </summary>
    Private _RowVersion As String

    Public Overrides Property RowVersion As String
        Get
            Return Me._RowVersion
        End Get
        Set(value As String)
            Me._RowVersion = value
        End Set
    End Property
    ''' <summary>
    ''' Uses the runtime type, so a derived class reports its own name rather than "DokladESBlazor".
    ''' </summary>
    Public Overrides Property BlazorEntityName As String
        Get
            Return Me.GetType.Name
        End Get
        Set(value As String)
        End Set
    End Property

    ''' <summary>
    ''' True only when DruhDokladu converts to 4 and the type name is "FAD" or "FES". For example,
    ''' "4" with "FES" gives True, "4" with "FAV" gives False, and "1" with "FAD" gives False. The
    ''' name test is evaluated only inside the true branch of If.
    ''' </summary>
    <ToExport(Hide:=True)>
    Public Property JeZaloha As Boolean
        Get
            Return If(GlobalFunctions.ConvertToInt(Me.DruhDokladu) = 4, Me.DruhDokladuESNazev = "FAD" Or Me.DruhDokladuESNazev = "FES", False)
        End Get
        Set(value As Boolean)

        End Set
    End Property
#End Region
End Class
