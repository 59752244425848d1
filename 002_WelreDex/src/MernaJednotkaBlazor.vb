' Data class for one MernaJednotka row. Its Id is hidden for export, and Nazev is required and
' used as the summary. As an ILogItem it keys entries by Id under the entity name "MernaJednotka",
' sends no message and reports itself dependent, unlike KatalogBlazor and MenaBlazor.
Imports System.ComponentModel.DataAnnotations
Imports PridaTra

Public Class MernaJednotkaBlazor : Inherits ApiDataBase
    Implements ILogItem

    <ToExport(Hide:=True)> Public Overrides Property Id As String
    <Required>
    Public Property Nazev As String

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
            Return "MernaJednotka"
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
    ''' Because of Shadows, only callers going through ILogItem or this type see True; a reference
    ''' typed as the base class reaches the base member.
    ''' </summary>
    Public Shadows Property IsDependent As Boolean Implements ILogItem.IsDependent
        Get
            Return True
        End Get
        Set(value As Boolean)

        End Set
    End Property

End Class
