' Data class for one Katalog row. It shows Nazev as its summary and implements ILogItem with fixed
' answers: log entries are keyed by Id under the entity name "Katalog", carry no message and are
' not dependent. Each computed property has an empty setter, so any value assigned to it is
' discarded.
Imports System.ComponentModel.DataAnnotations
Imports PridaTra

Public Class KatalogBlazor
    Inherits ApiDataBase

    Implements ILogItem

    Public Overrides Property Id As String
    <Required>
    Public Property Nazev As String
    Public Property Vychozi As Boolean

    Public Overrides Property Summary As String
        Get
            Return Me.Nazev
        End Get
        Set(value As String)

        End Set
    End Property
    Public Overrides Property RowVersion As String

    Public Property EntityId As String Implements ILogItem.EntityId
        Get
            Return Me.Id
        End Get
        Set(value As String)

        End Set
    End Property

    Public Property EntityName As String Implements ILogItem.EntityName
        Get
            Return "Katalog"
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

    ''' <summary>
    ''' Shadows hides the base member of this name, so a reference typed as ApiDataBase reaches the
    ''' base member, while ILogItem callers get False.
    ''' </summary>
    Public Shadows Property IsDependent As Boolean Implements ILogItem.IsDependent
        Get
            Return False
        End Get
        Set(value As Boolean)

        End Set
    End Property

End Class
