' Describes one record that links an EAN1 value to a product and its measuring unit. Id, Summary
' and RowVersion override ApiDataBase members. Required marks EAN1, Produkt and
' MernaJednotkaProduktu for DataAnnotations validation. The ILogItem members compute their values
' from other properties and discard writes, so log data follows whatever Produkt and
' MernaJednotkaNazev hold when read.
Imports System.ComponentModel.DataAnnotations
Imports PridaTra

Public Class EANBlazor
    Inherits ApiDataBase
    Implements ILogItem

    Public Overrides Property Id As String

    <ToExport(SerialNumber:=3)>
    <Required>
    Public Property EAN1 As String

    <Required>
    <ToExport(Hide:=True)>
    Public Property Produkt As String

    <Required>
    <ToExport(Hide:=True)>
    Public Property MernaJednotkaProduktu As String

    <ToExport(SerialNumber:=1)>
    Public Property ProduktKod As String
    <ToExport(SerialNumber:=2)>
    Public Property ProduktNazev As String
    <ToExport(Hide:=True)>
    Public Property ProduktNazevKod As String


    <ToExport(SerialNumber:=4)>
    Public Property MernaJednotkaNazev As String

    Public Overrides Property Summary As String
        Get
            ' VB's & turns Nothing into an empty string. For example, EAN1 "123",
            ' MernaJednotkaNazev "ks" and ProduktKod "P1" give "123 - ks (P1)", and empty parts
            ' leave only the separators.
            Return EAN1 & " - " & MernaJednotkaNazev & " (" & ProduktKod & ")"
        End Get
        Set(ByVal value As String)
        End Set
    End Property
    Public Overrides Property RowVersion As String

#Region "ILogItem"

    Public Property EntityId As String Implements ILogItem.EntityId
        Set(value As String)
        End Set
        Get
            ' Log entries are attributed to the owning Produkt, not to this record's Id. This
            ' matches the EntityName "Produkt" and IsDependent True below.
            Return Produkt
        End Get
    End Property
    Public Property EntityName As String Implements ILogItem.EntityName
        Set(value As String)
        End Set
        Get
            Return "Produkt"
        End Get
    End Property
    Public Property LogMessage As String Implements ILogItem.LogMessage
        Set(value As String)
        End Set
        Get
            Return "ean: " & Me.MernaJednotkaNazev
        End Get
    End Property
    Public Property IsDependent As Boolean Implements ILogItem.IsDependent
        Set(value As Boolean)
        End Set
        Get
            Return True
        End Get
    End Property

#End Region

End Class
