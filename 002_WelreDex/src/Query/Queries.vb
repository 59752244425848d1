' Query parameter types, one per kind of lookup. Each inherits a shared base (MyQueryParams in
' most cases, MyDefaultParams or MySQLParams in one case each) and adds its filter values as
' properties. Nullable properties can stay without a value, while non-nullable ones always carry
' one, zero or False by default. Two properties are marked with the ToExport attribute, and one
' type sets its WorkerTaskId in its constructor.
Imports PridaTra

Namespace Query

    ''' <summary>
    ''' Agregace and DruhDokladuES are non-nullable, so a new instance sends 0 for them unless they
    ''' are set. Produkt is a String here, unlike the Integer? Produkt in VyrobniCisloQuery.
    ''' </summary>
    Public Class SumaPolDoklQuery
        Inherits MyQueryParams

        Public Property Firma As Integer?
        Public Property Agregace As Integer
        Public Property DruhDokladuES As Integer
        Public Property Skupina As Integer?
        Public Property Adresa As Long?
        Public Property Slozka As Integer?
        Public Property Sklad As Integer?
        Public Property VcetnePrevodek As Integer?
        Public Property Skladovat As Integer?
        Public Property ObdobiOd As Date?
        Public Property ObdobiDo As Date?
        Public Property Produkt As String

    End Class

    ''' <summary>
    ''' Declares no members of its own, so it carries only the inherited parameters.
    ''' </summary>
    Public Class UzaverkaQuery
        Inherits MyQueryParams

    End Class

    Public Class VyrobniCisloQuery
        Inherits MyQueryParams

        Public Property Firma As Integer
        Public Property Sklad As Integer?
        Public Property Produkt As Integer?
        Public Property TypVystupu As Integer?

    End Class

    ''' <summary>
    ''' Like UzaverkaQuery, it carries only the inherited parameters.
    ''' </summary>
    Public Class SkupinaDefault
        Inherits MyQueryParams

    End Class

    Public Class SkupinaQuery
        Inherits MyQueryParams

        Public Property Konto As Integer?
        Public Property Master As Integer?
        Public Property Cinnost As Integer?
        Public Property ProductSearch As String

    End Class

    Public Class NastaveniSlozkyQuery
        Inherits MyQueryParams

        Public Property Slozka As Integer?
        Public Property Firma As Integer
        ''' <summary>
        ''' PouzeKonflikty and BezKonfliktu are independent flags. Nothing in this type stops both
        ''' from being True at once.
        ''' </summary>
        Public Property PouzeKonflikty As Boolean
        Public Property BezKonfliktu As Boolean

    End Class

    Public Class SlozkaProdejkaQuery
        Inherits MyQueryParams

        Public Property PouzeVybranou As Boolean
        Public Property SlozkaId As Integer?

    End Class

    Public Class SlozkaQuery
        Inherits MyQueryParams

        Public Property Slozka As Integer?
        Public Property DruhDokladuES As Integer

        ''' <summary>
        ''' The two balance flags each pair with their own date, VyplnitZustatek with ZustatekKDatu
        ''' and VypZustatek with KDatu. Nothing here links a flag to its date.
        ''' </summary>
        Public Property VyplnitRozsahInfo As Boolean
        Public Property VyplnitZustatek As Boolean
        Public Property ZustatekKDatu As Date?

        Public Property VypZustatek As Boolean
        Public Property KDatu As Date?

        Public Property Aktivni As Integer?

    End Class

    Public Class SlozkaSablony
        Inherits MyQueryParams

        Public Property Slozka As Integer

    End Class

    Public Class SlozkaUzivateleQuery

        Inherits MyQueryParams
        Public Property Uzivatel As Integer?
        Public Property DruhDokladuES As Integer?
        Public Property Spravuje As Integer?
        Public Property UcetniObdobi As Long?
        Public Property Aktivni As Integer?

        ''' <summary>
        ''' Both properties carry ToExport with SQLIgnore set to True, unlike the other properties
        ''' in this namespace.
        ''' </summary>
        <ToExport(SQLIgnore:=True)>
        Public Property HomeScreen As Boolean
        <ToExport(SQLIgnore:=True)>
        Public Property DruhDokladuESReq As Boolean

    End Class

    ''' <summary>
    ''' Inherits MyDefaultParams instead of MyQueryParams, so it builds on a different base than
    ''' UzaverkaPokladnyQuery, which also has a Slozka.
    ''' </summary>
    Public Class UzaverkaPokladnyDefault
        Inherits MyDefaultParams
        Public Property Slozka As Integer

    End Class

    Public Class UzaverkaPokladnyQuery
        Inherits MyQueryParams

        Public Property Slozka As Integer
        Public Property UzaverkaMeny As Integer?

    End Class

    Public Class ZustatekKnihyQuery
        Inherits MyQueryParams

        Public Property Slozka As Integer
        Public Property Firma As Integer
        ''' <summary>
        ''' W is declared as Integer rather than WParmEnum, so it accepts any integer, not only the
        ''' two named values 0 and 1.
        ''' </summary>
        Public Property W As Integer

        Public Enum WParmEnum
            meny = 0
            mena_firmy = 1
        End Enum

    End Class

    Public Class FakturaceSablonyQuery
        Inherits MyQueryParams
        Public Property ZdrojSlozka As Integer?
        Public Property CilSlozka As Integer
        Public Property ZdrojDoklad As Long?
        Public Property DatumPlneni As Date?
        Public Property DatumVystaveni As Date?
        Public Property User As Integer
        Public Property Firma As Integer

    End Class

    Public Class OceneniVydejek

        Inherits MyQueryParams

        Public Property Firma As Integer?
        Public Property PN As Integer?

    End Class

    Public Class SkladniKartaOprava

        Inherits MyQueryParams
        Public Property Firma As Integer?
        Public Property Produkt As Integer?

    End Class

    Public Class UzavritSklad
        Inherits MyQueryParams

        Public Property Firma As Integer?
        Public Property Uzaverka As Integer
        Public Property DruhZaverky As Integer?
        Public Property Uzivatel As Integer?

    End Class

    Public Class TransferRulesQuery
        Inherits MyQueryParams

        Public Property TransferRuleHeader As Integer

    End Class

    Public Class TransferSlozkaQuery
        Inherits MyQueryParams

        Public Property Slozka As Integer
        Public Property IsTarget As Boolean

    End Class

    ''' <summary>
    ''' This is the only type here that inherits MySQLParams. Its constructor assigns WorkerTaskId
    ''' 1001 on every new instance, so a different id must be set after construction.
    ''' </summary>
    Public Class TrzbyDenniQuery
        Inherits MySQLParams
        Public Sub New()
            WorkerTaskId = 1001
        End Sub


        Public Property Firma As Integer
        Public Property Slozka As Integer
        ''' <summary>
        ''' Odd and Dod are nullable, so either end of the date range can be left open, while Firma
        ''' and Slozka default to 0.
        ''' </summary>
        Public Property Odd As Date?
        Public Property Dod As Date?
    End Class


    Public Class UmisteniSkladuQuery
        Inherits MyQueryParams

        Public Property Sklad As Integer

    End Class

    Public Class ZakazkaQuery
        Inherits MyQueryParams

        Public Property Adresa As Long?
        Public Property Platnost As Date?
        ''' <summary>
        ''' Zauctovane is a nullable Boolean, so it has three states: True, False or no value.
        ''' </summary>
        Public Property Zauctovane As Boolean?
        Public Property Datum As Date?
    End Class

    Public Class ZpusobPlatbyQuery
        Inherits MyQueryParams

        ''' <summary>
        ''' Pokladna is a plain Boolean, so a new instance sends False unless it is set.
        ''' </summary>
        Public Property Pokladna As Boolean

    End Class

End Namespace
