Imports ODataAPI
Imports ODataAPI.Api
Imports PridaTra
Imports System.ComponentModel.DataAnnotations

''' <summary>
''' Price of one product in one price list. It is written to the change log under the product.
''' </summary>
Public Class CenaProduktuBlazor
    Inherits ApiDataBase
    Implements ILogItem
    Public Sub New()

    End Sub
    Public Overrides Property Id As String
    ''' <summary>
    ''' Datum, od kdy platí cena
    ''' </summary>
    <Required>
    <ToExport(SerialNumber:=7)>
    Public Property DatumPlatnosti As Date?
    ''' <summary>
    ''' Datum, do kdy platí cena
    ''' </summary>
    <ToExport(SerialNumber:=8)>
    Public Property PlatiDo As Date?
    ''' <summary>
    ''' Cena produktu (definovaná v ceníku)
    ''' </summary>
    <Required>
    <ToExport(SerialNumber:=4)>
    Public Property Cena As Decimal
    ''' <summary>
    ''' Aplikovaný rabat/sleva
    ''' </summary>
    <ToExport(SerialNumber:=5)>
    Public Property Rabat As Integer?

    ''' <summary>
    ''' Produkt, ke kterému je cena přidělena
    ''' </summary>
    <ToExport(Hide:=True)>
    <Required>
    Public Property Produkt As String
    ''' <summary>
    ''' Ceník, ke kterému je cena přidělena
    ''' </summary>
    <ToExport(Hide:=True)>
    <Required>
    Public Property Cenik As String

    ''' <summary>
    ''' SerialNumber sets the export column order. Produkt and Cenik are hidden keys, and only the
    ''' readable code and name fields are exported.
    ''' </summary>
    <ToExport(SerialNumber:=1)>
    Public Property ProduktKod As String
    <ToExport(SerialNumber:=2)>
    Public Property ProduktNazev As String

    <ToExport(Hide:=True)>
    Public Property ProduktNazevKod As String

    Public Property CenikNazev As String


    ''' <summary>
    ''' Cena ceníku se zadává v zadané měně
    ''' </summary>
    <ToExport(SerialNumber:=6)>
    Public Property CenikMenaNazev As String
    ''' <summary>
    ''' Cena ceníku se zadává s DPH?
    ''' </summary>
    <ToExport(SerialNumber:=7)>
    Public Property CenikDPHIncl As Boolean


    <ToExport(SerialNumber:=3)>
    Public Property MUNazev As String

    Public Overrides Property Summary As String
        Get
            Return ProduktKod + " - " + CenikNazev
        End Get
        Set(value As String)
        End Set
    End Property

    Public Overrides Property RowVersion As String

    ''' <summary>
    ''' Changes are logged against the owning product, not this price. This matches EntityName
    ''' "Produkt" and IsDependent True.
    ''' </summary>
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
            Dim retval As String
            ' String.Format writes an empty date when DatumPlatnosti is Nothing.
            retval = CenikNazev + " (" + String.Format("{0:d.M.yyyy}", DatumPlatnosti)
            ' A price with no end date is shown with "?" as its upper bound.
            If (PlatiDo.HasValue) Then
                retval += " - " + String.Format("{0:d.M.yyyy}", PlatiDo)
            Else
                retval += " - ?"
            End If
            Return retval + ")"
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

    ''' <summary>
    ''' Only ProduktKod; the public Summary also appends CenikNazev. Nothing reads this private member.
    ''' </summary>
    Private Property Summary1 As String
        Get
            Return ProduktKod
        End Get
        Set(value As String)

        End Set
    End Property
End Class
