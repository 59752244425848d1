' Defines an attribute with a required name and type reference, plus TypNazev for showing the
' type's name. It is logged as an independent "Atribut" entity keyed by its own Id, with no
' message. AtributHodnotaBlazor logs under the same entity name, so its values share this
' attribute's log.
Imports System.ComponentModel.DataAnnotations
Imports PridaTra

Public Class AtributBlazor
    Inherits ApiDataBase
    Implements ILogItem


    Overrides Property Id As String

    <Required>
    Property Nazev As String

    <Required>
    Property Typ As String

    Property TypNazev As String

    Public Overrides Property Summary As String
        Get
            Return Nazev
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
            Return "Atribut"
        End Get
        Set(value As String)

        End Set
    End Property

    Public Property LogMessage As String Implements ILogItem.LogMessage
        Get
            ' Returning Nothing here and False below marks entries as changes to the attribute
            ' itself, not to a dependent row.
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
