' Holds a storage location that belongs to a warehouse. The location is logged under that
' warehouse rather than under itself: EntityId returns Sklad, EntityName is "Sklad", LogMessage
' names the location and IsDependent is True. Sklad is required but hidden from export.
Imports System.ComponentModel.DataAnnotations
Imports PridaTra


''' <summary>
''' převzato ze DEV verze verze
''' </summary>
Public Class UmisteniBlazor
    Inherits ApiDataBase
    Implements ILogItem


    Public Overrides Property Id As String

    <Required>
    Public Property Oznaceni As String

    ''' <summary>
    ''' Sklad holds the owning warehouse key and is reused as EntityId.
    ''' </summary>
    <Required>
    <ToExport(Hide:=True)>
    Public Property Sklad As String

    Public Property SkladNazev As String

    ''' <summary>
    ''' Trailing spaces are trimmed from Oznaceni and SkladNazev is appended in parentheses. For
    ''' example, "A1  " in "Main" gives "A1 (Main)".
    ''' </summary>
    Public Overrides Property Summary As String
        Get
            ' If Oznaceni is Nothing, the null-conditional gives Nothing, which concatenates as
            ' empty, so the result is " (Main)".
            Return Oznaceni?.TrimEnd() + " (" + SkladNazev + ")"
        End Get
        Set(value As String)
        End Set
    End Property
    Public Overrides Property RowVersion As String


    Property EntityId As String Implements ILogItem.EntityId
        Get
            Return Sklad
        End Get
        Set(value As String)
        End Set
    End Property

    Property EntityName As String Implements ILogItem.EntityName
        Get
            Return "Sklad"
        End Get
        Set(value As String)
        End Set
    End Property


    Property LogMessage As String Implements ILogItem.LogMessage
        Get
            ' Unlike Summary, this value is not trimmed, so "A1  " gives "location: A1  ". A
            ' Nothing Oznaceni gives "location: ".
            Return "location: " + Oznaceni
        End Get
        Set(value As String)
        End Set
    End Property

    Property IsDependent As Boolean Implements ILogItem.IsDependent
        Get
            Return True
        End Get
        Set(value As Boolean)
        End Set
    End Property

End Class
