' Describes a folder record exchanged as API data and written to the log. Most properties are
' plain values set by the caller. Barva, Summary and the ILogItem members are computed from those
' values instead, so their setters discard whatever is assigned.
Imports PridaTra

Public Class SlozkaBlazor
    Inherits ApiDataBase
    Implements ILogItem

    Public Overrides Property Id As String
    <ComponentModel.DataAnnotations.Required>
    Public Property Nazev As String
    <ComponentModel.DataAnnotations.Required, ToExport(Hide:=True)>
    Public Property DruhDokladuES As String
    Public Property DruhDokladuESNazev As String
    Public Property DruhDokladuESKod As String
    Public Property ZamekDo As Date?
    Public Property Zustatek As Decimal?
    Public Property ZustatekKDatu As Date?
    Public Property KodISO As String
    ''' <summary>
    ''' Barva is worked out on each read by passing DruhDokladuES to
    ''' DruhDokladuESBlazor.GetColorType. The empty setter means an assignment, such as one made
    ''' during deserialization or binding, has no effect.
    ''' </summary>
    Public Property Barva As String
        Get
            Return DruhDokladuESBlazor.GetColorType(DruhDokladuES)
        End Get
        Set(value As String)

        End Set
    End Property

    Public Overrides Property Summary As String
        Get
            Return Me.Nazev
        End Get
        Set(value As String)
        End Set
    End Property
    Public Overrides Property RowVersion As String
    ''' <summary>
    ''' Log entries refer to this record by its own Id under the fixed name "Slozka". LogMessage
    ''' returns Nothing and IsDependent returns False, so the entry adds no text of its own and is
    ''' not flagged as dependent.
    ''' </summary>
    Property EntityId As String Implements ILogItem.EntityId
        Get
            Return Me.Id
        End Get
        Set(value As String)
        End Set
    End Property
    Property EntityName As String Implements ILogItem.EntityName
        Get
            Return "Slozka"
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

End Class
