' Carries three nullable amounts and a quantity for a product, warehouse, address and group, plus
' their display names. Id is hidden from export and doubles as Summary.
Imports PridaTra

Public Class SumaPolDoklBlazor
    Inherits ApiDataBase
    <ToExport(Hide:=True)>
    Public Overrides Property Id As String

    ''' <summary>
    ''' Properties declared without a modifier are Public by default in Visual Basic.
    ''' </summary>
    Property Produkt As Integer?

    Property Sklad As Integer?

    Property Adresa As Long?

    Property Skupina As Integer?

    Property CenaSkladova As Decimal?

    Property CenaBezDPH As Decimal?

    Property CenaCelkem As Decimal?

    Property Mnozstvi As Decimal?

    Property NazevMJ As String


    Public Property SkladOznaceni As String
    Public Property NazevKod As String
    Public Property AgreOznaceni As String

    Public Overrides Property Summary As String
        Get
            ' Assignments to Summary are ignored.
            Return Id
        End Get
        Set(value As String)
        End Set
    End Property

    Public Overrides Property RowVersion As String

End Class
