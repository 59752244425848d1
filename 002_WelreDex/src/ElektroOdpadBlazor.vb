' Represents an entry with Oznaceni, Nazev and a nullable Poplatek, each marked Required for
' DataAnnotations validation. Summary joins Oznaceni and Nazev. The ILogItem members report the
' record under its own Id with a constant name, no message and IsDependent False, and they ignore
' any assigned values.
Imports System.ComponentModel.DataAnnotations
Imports PridaTra

Public Class ElektroOdpadBlazor
    Inherits ApiDataBase
    Implements ILogItem


    <ToExport(Hide:=False)>
    Public Overrides Property Id As String

    <Required>
    Public Property Oznaceni As String

    <Required>
    Public Property Nazev As String

    <Required>
    Public Property Poplatek As Decimal?

    Public Overrides Property Summary As String
        Get
            Return Me.Oznaceni & " - " & Me.Nazev
        End Get
        Set(ByVal value As String)
        End Set
    End Property
    Public Overrides Property RowVersion As String

#Region "ILogItem"

    Public Property EntityId As String Implements ILogItem.EntityId
        Get
            ' The record logs itself, unlike a dependent item, so EntityId is its own Id.
            Return Me.Id
        End Get
        Set(value As String)

        End Set
    End Property

    Public Property EntityName As String Implements ILogItem.EntityName
        Get
            Return "EletroOdpad"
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

    Public Property IsDependent As Boolean Implements ILogItem.IsDependent
        Get
            Return False
        End Get
        Set(value As Boolean)

        End Set
    End Property

#End Region

End Class
