' Data class for a charge with amount, rate and optional date. It links by id to a receipt, an
' address and a currency, each paired with a display-name field. It implements ILogItem with
' constant values plus its own Id, and ignores writes to computed properties.
Imports PridaTra
Imports System.ComponentModel.DataAnnotations

Public Class DodatecneNakladyBlazor
    Inherits ApiDataBase
    Implements ILogItem

    Public Overrides Property Id As String

    <Required> Property Nazev As String
    ''' <summary>
    ''' Because Decimal is non-nullable, an unset value is 0 and still satisfies Required, which
    ''' only rejects null; the same holds for Kurs.
    ''' </summary>
    <Required> Property Castka As Decimal
    Property VSym As Decimal?

    <Required> Property Kurs As Decimal
    Property DatumZapocteni As Date?
    Property Prijemka As String
    Property Adresa As String
    Property Mena As String
    Property PrijemkaNazev As String
    Property AdresaNazev As String
    Property MenaNazev As String


    ''' <summary>
    ''' Summary combines the name with the receipt display name: Nazev "Clo" and PrijemkaNazev "P-7"
    ''' give "Clo (P-7)". A null PrijemkaNazev yields "Clo ()".
    ''' </summary>
    Overrides Property Summary As String
        Get
            Return $"{Nazev} ({PrijemkaNazev})"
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
            Return "DodatecneNaklady"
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

    Public Overloads Property IsDependent As Boolean Implements ILogItem.IsDependent
        Get
            Return False
        End Get
        Set(value As Boolean)

        End Set
    End Property

End Class
