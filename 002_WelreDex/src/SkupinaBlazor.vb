' Holds one group record as an ApiDataBase object that can also be written to the change log
' through ILogItem. Nazev is the only Required property and is also what Summary shows. The
' properties marked ToExport with SerialNumber are numbered 1 to 5, while the account codes,
' Master and Cinnost are marked Hide. Each ILogItem member computes its value from Id or a
' constant, and every setter discards what is assigned.
Imports System.ComponentModel.DataAnnotations
Imports PridaTra


''' <summary>
''' převzato ze DEV verze verze
''' </summary>
Public Class SkupinaBlazor
    Inherits ApiDataBase
    Implements ILogItem


    Public Overrides Property Id As String

    <ToExport(SerialNumber:=1)>
    <Required>
    Public Property Nazev As String

    <ToExport(SerialNumber:=2)>
    Public Property Odepsat As Boolean


    <ToExport(SerialNumber:=3)>
    Public Property Vychozi As Boolean?

    Public Property Popis As String

    Public Property Eshop As Boolean?

    <ToExport(Hide:=True)>
    Public Property KontoNaklady As String

    <ToExport(Hide:=True)>
    Public Property KontoPorizeni As String

    <ToExport(Hide:=True)>
    Public Property KontoZasoby As String

    <ToExport(Hide:=True)>
    Public Property KontoZbozi As String

    <ToExport(Hide:=True)>
    Public Property KontoTrzeb As String


    <ToExport(Hide:=True)>
    Public Property Master As String

    <ToExport(Hide:=True)>
    Public Property Cinnost As String

    ''' <summary>
    ''' These name properties carry no ToExport attribute, unlike the hidden code properties above
    ''' them.
    ''' </summary>
    Public Property KontoNakladyNazev As String
    Public Property KontoPorizeniNazev As String
    Public Property KontoZasobyNazev As String
    Public Property KontoZboziNazev As String
    Public Property KontoTrzebNazev As String

    ''' <summary>
    ''' MasterNazev is numbered 5 and CinnostNazev below it is numbered 4, so the numbers do not
    ''' follow the declaration order.
    ''' </summary>
    <ToExport(SerialNumber:=5)>
    Public Property MasterNazev As String

    <ToExport(SerialNumber:=4)>
    Public Property CinnostNazev As String


    ''' <summary>
    ''' Shows Nazev. Assigned values are discarded.
    ''' </summary>
    Public Overrides Property Summary As String
        Get
            Return Nazev
        End Get
        Set(value As String)
        End Set
    End Property

    Public Overrides Property RowVersion As String


    Property EntityId As String Implements ILogItem.EntityId
        Get
            ' Log entries are keyed by the group's own Id.
            Return Id
        End Get
        Set(value As String)
        End Set
    End Property

    Property EntityName As String Implements ILogItem.EntityName
        Get
            Return "Skupina"
        End Get
        Set(value As String)
        End Set
    End Property

    Property LogMessage As String Implements ILogItem.LogMessage
        Get
            ' This type never supplies a log message.
            Return Nothing
        End Get
        Set(value As String)
        End Set
    End Property

    Property IsDependent As Boolean Implements ILogItem.IsDependent
        Get
            ' False here, whereas UmisteniBlazor reports True and keys its entries by its parent
            ' warehouse.
            Return False
        End Get
        Set(value As Boolean)
        End Set
    End Property

End Class
