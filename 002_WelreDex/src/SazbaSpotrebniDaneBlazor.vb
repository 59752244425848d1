Imports System.ComponentModel.DataAnnotations
''' <summary>
''' Every auto-implemented property holds state, while the ILogItem members at the end return
''' constants or Id and keep nothing.
''' </summary>
Public Class SazbaSpotrebniDaneBlazor
	Inherits PridaTra.ApiDataBase
	Implements PridaTra.ILogItem
    Public Overrides Property Id As String

    ''' <summary>
    ''' This is nullable so that Required can reject a missing value; a plain Integer would default
    ''' to 0 and always pass.
    ''' </summary>
    <Required>
    Public Property Oznaceni As Integer?
    <Required>
    Public Property Nazev As String
    ''' <summary>
    ''' As a non-nullable Decimal this always has a value, so Required never fails here and an unset
    ''' rate reads as 0.
    ''' </summary>
    <Required>
    Public Property PevnaSazba As Decimal

    <PridaTra.ToExport(Hide:=True)>
    Public Property MernaJednotka As String

    Public Property MernaJednotkaNazev As String

    ''' <summary>
    ''' The setter discards its value, so Summary is always rebuilt from Oznaceni and Nazev on each
    ''' read.
    ''' </summary>
    Public Overrides Property Summary As String
        Get
            ' & treats a Nothing Oznaceni as empty: 12 and "Beer" give "12 - Beer", Nothing gives
            ' " - Beer".
            Return Oznaceni & " - " & Nazev
        End Get
        Set(value As String)
        End Set
    End Property

    Public Overrides Property RowVersion As String

    ''' <summary>
    ''' Mirrors Id; EntityName, LogMessage and IsDependent below are constants and every setter
    ''' discards its value.
    ''' </summary>
    Public Property EntityId As String Implements PridaTra.ILogItem.EntityId
        Get
            Return Id
        End Get
        Set(value As String)
        End Set
    End Property

    Public Property EntityName As String Implements PridaTra.ILogItem.EntityName
        Get
            Return "SazbaSpotrebniDane"
        End Get
        Set(value As String)
        End Set
    End Property

    Public Property LogMessage As String Implements PridaTra.ILogItem.LogMessage
        Get
            Return Nothing
        End Get
        Set(value As String)
        End Set
    End Property

    Public Property IsDependent As Boolean Implements PridaTra.ILogItem.IsDependent
        Get
            Return False
        End Get
        Set(value As Boolean)
        End Set
    End Property

End Class
