' Holds a price list with its name, required currency reference, kind, a purchase flag and a
' VAT-inclusive flag, plus display names for the currency and the kind. Unlike the product-level
' records, it logs as its own entity: EntityId is its own Id, EntityName is "Cenik" and
' IsDependent is False. Summary and the private Summary1 both return Nazev.
Imports ODataAPI
Imports ODataAPI.Api
Imports PridaTra
Imports System.ComponentModel.DataAnnotations
Public Class CenikBlazor
    Inherits ApiDataBase
    Implements ILogItem

    Public Overrides Property Id As String
    <Required>
    Public Property Nazev As String
    Public Property CenaZahrnujeDPH As Boolean
    <ToExport(Hide:=True)>
    Public Property Nakupni As Boolean
    <Required>
    <ToExport(Hide:=True)>
    Public Property Mena As String


    <ToExport(Hide:=True)>
    Public Property Druh As String

    Public Property MenaNazev As String
    Public Property DruhNazev As String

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
            Return "Cenik"

        End Get
        Set(value As String)

        End Set
    End Property

    Public Property LogMessage As String Implements ILogItem.LogMessage
        Get
            ' Returns Nothing instead of text built from the fields, unlike the other log items
            ' here.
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
    Private Property Summary1 As String
        Get
            Return Nazev
        End Get
        Set(value As String)

        End Set
    End Property
End Class
