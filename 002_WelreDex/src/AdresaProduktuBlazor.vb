' Links a product to an address, with an address-specific Kod, delivery time and minimum order
' quantity. Produkt and Adresa are required references hidden from export, while ProduktKod,
' ProduktNazev and AdresaNazev are exported in positions 1 to 3. For logging it reports itself as
' a dependent "Produkt" entity identified by the Produkt value, so its changes are filed under the
' product rather than under its own Id.
Imports System.ComponentModel.DataAnnotations
Imports PridaTra

Public Class AdresaProduktuBlazor
    Inherits ApiDataBase
    Implements PridaTra.ILogItem


    Overrides Property Id As String

    <Required>
    Property Kod As String
    Property Nazev As String

    Property DodaciLhuta As Decimal?

    Property MinimalniObjednaciMnozstvi As Decimal?

    <Required>
    <ToExport(Hide:=True)>
    Property Produkt As String

    <Required>
    <ToExport(Hide:=True)>
    Property Adresa As String

    <ToExport(SerialNumber:=1)>
    Property ProduktKod As String

    <ToExport(SerialNumber:=2)>
    Property ProduktNazev As String

    <ToExport(Hide:=True)>
    Property ProduktNazevKod As String


    <ToExport(SerialNumber:=3)>
    Property AdresaNazev As String

    Public Overrides Property Summary As String
        Get
            ' For example, Kod "A1", AdresaNazev "Alfa" and ProduktKod "P9" give "A1 - Alfa (P9)".
            ' LogMessage prefixes this text with "code: ".
            Return $"{Kod} - {AdresaNazev} ({ProduktKod})"
        End Get
        Set(value As String)

        End Set
    End Property

    Public Overrides Property RowVersion As String

    Public Property EntityId As String Implements PridaTra.ILogItem.EntityId
        Get
            ' Returns the product reference, not Id, so every row for one product shares one log
            ' identity.
            Return Produkt
        End Get
        Set(value As String)

        End Set
    End Property

    Public Property EntityName As String Implements PridaTra.ILogItem.EntityName
        Get
            Return "Produkt"
        End Get
        Set(value As String)

        End Set
    End Property

    Public Property LogMessage As String Implements PridaTra.ILogItem.LogMessage
        Get
            Return $"code: {Summary}"
        End Get
        Set(value As String)

        End Set
    End Property

    Public Property IsDependent As Boolean Implements PridaTra.ILogItem.IsDependent
        Get
            Return True
        End Get
        Set(value As Boolean)

        End Set
    End Property
End Class
