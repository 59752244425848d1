' Models a bank account owned by an address, inheriting EntityChange rather than ApiDataBase. It
' carries account number parts, bank and currency references and their display names. Adresa and
' Mena are Required, but Banka is not. For logging it points back to the owning address: EntityId
' returns Adresa, EntityName is fixed to "Adresa", IsDependent is True, and the log text is the
' account label Oznaceni.
Imports ODataAPI
Imports ODataAPI.Api
Imports PridaTra
Imports System.ComponentModel.DataAnnotations

Public Class BankovniUcetBlazor
    Inherits EntityChange
    Implements ILogItem


    Public Overrides Property Id As String

    Public Property IBAN As String
    Public Property Poznamka As String
    ''' <summary>
    ''' Pokud je účet zrušen lze jej používat pouze pro list, ale nelze přidávat tráns. do pokladní knihy a vydávat doklady
    ''' </summary>
    Public Property Zrusen As Boolean?
    ''' <summary>
    ''' Jako výchozí je ukládán nejvyrušší účet provozní zapsaného v KP
    ''' </summary>
    Public Property Vychozi As Boolean?
    Public Property SWIFT As String
    Public Property Predcisli As String
    Public Property Cislo As String

    Public Property Firma As Short?
    Public Property CisloNorm As String
    Public Property Cislouctu As String
    Public Property KodBanky As String
    Public Property Oznaceni As String

    Public Property MenaNazev As String
    Public Property AdresaNazev As String
    Public Property BankaNazev As String

    <Required>
    Public Property Adresa As String

    Public Property Banka As String

    <Required>
    Public Property Mena As String

    Public Property Check As Boolean

    ''' <summary>
    ''' Summary and LogMessage both return Oznaceni.
    ''' </summary>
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
            ' EntityId is Nothing whenever Adresa has not been set, because the getter reads that
            ' field directly.
            Return Adresa

        End Get
        Set(value As String)

        End Set
    End Property

    Public Property EntityName As String Implements ILogItem.EntityName
        Get
            Return "Adresa"

        End Get
        Set(value As String)

        End Set
    End Property

    Public Property LogMessage As String Implements ILogItem.LogMessage
        Get
            Return Oznaceni
        End Get
        Set(value As String)

        End Set
    End Property

    Public Property IsDependent As Boolean Implements ILogItem.IsDependent
        Get
            Return True
        End Get
        Set(value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Returns the class name as a literal string, so renaming the class does not change this
    ''' value, and the empty setter drops any assignment.
    ''' </summary>
    Public Overrides Property BlazorEntityName As String
        Get
            Return "BankovniUcetBlazor"

        End Get
        Set(value As String)

        End Set
    End Property

End Class
