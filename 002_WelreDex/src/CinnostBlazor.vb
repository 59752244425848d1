' Data class for a record with a number and a name. It builds a combined summary and returns fixed
' identity values for ILogItem. Every computed property ignores assignments and derives its value
' from other properties or constants.
Imports PridaTra
Imports System.ComponentModel.DataAnnotations

Public Class CinnostBlazor
    Inherits ApiDataBase
    Implements ILogItem

    <ToExport(Hide:=True)> Overrides Property Id As String
    <Required> Property Oznaceni As Integer?
    <Required> Property Nazev As String
    Property Neziskova As Boolean


    ''' <summary>
    ''' Summary joins the two fields: Oznaceni 12 and Nazev "Sklad" give "12 - Sklad". A null
    ''' Oznaceni interpolates as empty, giving " - Sklad".
    ''' </summary>
    Overrides Property Summary As String
        Get
            Return $"{Oznaceni} - {Nazev}"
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
            Return "Cinnost"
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
