Imports PridaTra
''' <summary>
''' Holds one record for the Blazor side and exposes it to logging through ILogItem. The log
''' properties and Summary are computed, so their empty setters discard any assigned value.
''' </summary>
Public Class ZakazkaBlazor
    Inherits ApiDataBase
    Implements ILogItem

    Public Overrides Property Id As String
    ''' <summary>
    ''' Because the type is Integer?, an unset value is Nothing, and DataAnnotations validation
    ''' reports it as missing.
    ''' </summary>
    <ComponentModel.DataAnnotations.Required>
    Public Property Oznaceni As Integer?
    <ComponentModel.DataAnnotations.Required>
    Public Property Nazev As String
    Public Property Poznamka As String
    Public Property Datum As Date?
    Public Property DatumUzavreni As Date?
    Public Property OznaceniStr As String
    Public Property OznaceniKey As String
    Public Property Kod As String
    Public Property Adresa As String
    Public Property AdresaNazev As String

    ''' <summary>
    ''' EntityId always mirrors Id, so changing Id changes the log key, while assigning EntityId
    ''' directly has no effect.
    ''' </summary>
    Public Property EntityId As String Implements ILogItem.EntityId
        Get
            Return Me.Id
        End Get
        Set(value As String)
        End Set
    End Property
    Property EntityName As String Implements ILogItem.EntityName
        Get
            ' Log entries are keyed by this name plus Id. IsDependent is False and LogMessage is
            ' Nothing.
            Return "Zakazka"
        End Get
        Set(value As String)
        End Set
    End Property
    Public Overloads Property LogMessage As String Implements ILogItem.LogMessage
        Get
            Return Nothing
        End Get
        Set(value As String)
        End Set
    End Property

    Property IsDependent As Boolean Implements ILogItem.IsDependent
        Get
            Return False
        End Get
        Set(value As Boolean)
        End Set
    End Property
    Public Overrides Property Summary As String
        Get
            ' Uses the text OznaceniStr, not Oznaceni, so Summary stays empty until that string is
            ' filled.
            Return Me.OznaceniStr
        End Get
        Set(value As String)
        End Set
    End Property

    ''' <summary>
    ''' Overrides the base property as a plain auto-property, so it stores whatever value is
    ''' assigned.
    ''' </summary>
    Public Overrides Property RowVersion As String

End Class
