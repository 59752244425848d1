' Stores one value of an attribute, with Atribut as the required reference to its owner and
' AtributNazev for display. For logging it is a dependent "Atribut" entity whose EntityId is the
' owning attribute, so value changes appear in that attribute's log with the value name as the
' message.
Imports System.ComponentModel.DataAnnotations
Imports PridaTra

Public Class AtributHodnotaBlazor
    Inherits ApiDataBase
    Implements ILogItem

    Overrides Property Id As String

    <Required>
    Property Nazev As String

    <Required>
    Property Atribut As String

    Property AtributNazev As String


    Public Overrides Property Summary As String
        Get
            ' For example, Nazev "Red" and AtributNazev "Color" give "Red (Color)". If
            ' AtributNazev is Nothing, the result is "Red ()".
            Return $"{Nazev} ({AtributNazev})"
        End Get
        Set(value As String)

        End Set
    End Property

    Public Overrides Property RowVersion As String

    Public Property EntityId As String Implements ILogItem.EntityId
        Get
            ' Uses the owner's reference rather than Id, so all values of one attribute share a
            ' single log identity.
            Return Atribut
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
            ' For Nazev "Red" the message is "value: Red", which tells entries for different
            ' values apart under the shared identity.
            Return $"value: {Nazev}"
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
End Class
