' Describes one attribute value assigned to a product, keyed by the required Produkt and
' AtributHodnota references, with code and name fields beside them for display. ToExport marks the
' reference keys with Hide and gives StringValue a SerialNumber of 1100. Its ILogItem members
' attach log entries to the owning product: EntityId returns Produkt, EntityName is fixed to
' "Produkt", and IsDependent is True. Each computed property has an empty setter, so assigned
' values are dropped and the getter rebuilds the value from other fields.
Imports ODataAPI
Imports ODataAPI.Api
Imports PridaTra
Imports System.ComponentModel.DataAnnotations

Public Class AtributHodnotaProduktBlazor
    Inherits ApiDataBase
    Implements ILogItem

    Public Overrides Property Id As String
    <Required>
    <ToExport(Hide:=True)>
    Public Property Produkt As String
    <Required>
    <ToExport(Hide:=True)>
    Public Property AtributHodnota As String
    <ToExport(SerialNumber:=1100)>
    Public Property StringValue As String

    Public Property ProduktKod As String
    Public Property ProduktNazev As String
    <ToExport(Hide:=True)>
    Public Property ProduktNazevKod As String
    <ToExport(Hide:=True)>
    Public Property Atribut As String
    Public Property AtributNazev As String
    Public Property AtributHodnotaNazev As String


    ''' <summary>
    ''' For example, ProduktKod "P1", AtributNazev "Barva" and AtributHodnotaNazev "Modrá" give "P1 - Barva
    ''' (Modrá)".
    ''' </summary>
    Public Overrides Property Summary As String
        Get
            Return ProduktKod + " - " + AtributNazev + " (" + AtributHodnotaNazev + ")"
        End Get
        Set(value As String)
        End Set
    End Property
    Public Overrides Property RowVersion As String

    Public Property EntityId As String Implements ILogItem.EntityId
        Get
            Return Produkt

        End Get
        Set(value As String)

        End Set
    End Property

    Public Property EntityName As String Implements ILogItem.EntityName
        Get
            Return "Produkt"

        End Get
        Set(value As String)

        End Set
    End Property

    Public Property LogMessage As String Implements ILogItem.LogMessage
        Get
            ' With AtributNazev "Barva" and AtributHodnotaNazev "Modrá" this gives "atributte:
            ' Barva (Modrá)"; ProduktKod is left out here because the product is identified
            ' through EntityId.
            Return "atributte: " + AtributNazev + " (" + AtributHodnotaNazev + ")"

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
