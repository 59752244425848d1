' Carries one row of daily sales totals, split by how payment was made. The warehouse, centre and
' folder keys are flagged Hide for export, while their text labels are not.
Imports PridaTra
Public Class TrzbyDenniBlazor
    Inherits ApiDataBase

    ''' <summary>
    ''' Each new instance gets a fresh GUID string as its Id, so two rows never start out with the
    ''' same Id.
    ''' </summary>
    Public Sub New()
        MyBase.New
        Id = Guid.NewGuid.ToString()
    End Sub

    Public Overrides Property Id As String
    Public Property Datum As Date?
    Public Property PocetDokladu As Integer?
    Public Property CenaCelkem As Decimal
    Public Property CenaBezDPH As Decimal
    Public Property Prevodem As Decimal
    Public Property ZaplacenoHotove As Decimal
    Public Property ZaplacenoKartou As Decimal
    Public Property Odvod As Decimal
    Public Property MenaNazev As String
    <ToExport(Hide:=True)>
    Public Property Sklad As Integer?
    Public Property SkladOznaceni As String
    <ToExport(Hide:=True)>
    Public Property Stredisko As Integer?
    Public Property StrediskoOznaceni As String
    <ToExport(Hide:=True)>
    Public Property Slozka As Integer?
    Public Property NazevSlozky As String
    ''' <summary>
    ''' Summary formats Datum as day.month.year followed by 24-hour time, with no leading zero on
    ''' the day or month. A Nothing Datum gives an empty string.
    ''' </summary>
    Public Overrides Property Summary As String
        Get
            Return String.Format("{0:d.M.yyyy HH:mm}", Me.Datum)
        End Get
        Set(value As String)
        End Set
    End Property
    Public Overrides Property RowVersion As String

End Class
