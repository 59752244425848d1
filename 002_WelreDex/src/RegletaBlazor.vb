''' <summary>
''' Flat data row keyed by Id, holding Sklad and Produkt numbers and paired quantity and price
''' values in PS, P, V and KS groups, plus display strings. Summary returns Id, and assigning to it
''' has no effect.
''' </summary>
Public Class RegletaBlazor
	Inherits PridaTra.ApiDataBase

	Public Overrides Property Id As String
	Public Overrides Property Summary As String
		Get
			Return Id
		End Get

		Set(value As String)
		End Set
	End Property
	Public Overrides Property RowVersion As String

	Public Property Sklad As Integer?
	Public Property Produkt As Integer?
	Public Property PSMnozstvi As Decimal?
	Public Property PSCena As Decimal?
	Public Property MnozstviP As Decimal?
	Public Property CenaP As Decimal?
	Public Property MnozstviV As Decimal?
	Public Property CenaV As Decimal?
	Public Property KSMNozstvi As Decimal?
	Public Property KSCena As Decimal?
	Public Property NazevKod As String
	Public Property Oznaceni As String
	Public Property MJ As String
End Class
