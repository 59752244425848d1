' Holds one stock-card location row: quantity, product, batch, expiry and their display labels.
' Summary is built only from the batch and location labels, and any value assigned to it is
' discarded.
Imports PridaTra

Public Class KartaUmisteniBlazor
	Inherits PridaTra.ApiDataBase

	Public Overrides Property Id As String
	Public Property Mnozstvi As Decimal?
	Public Property SkladniKarta As String
	Public Property Umisteni As String
	Public Property Sarze As String
	Public Property Produkt As String
	Public Property ProduktKod As String
	Public Property ProduktNazev As String
	Public Property SkladOznaceni As String
	Public Property UmisteniOznaceni As String
	Public Property SarzeOznaceni As String
	Public Property Expirace As DateTime?
	Public Property ZakazkaOznaceniStr As String
	Public Property MJ As String
	Public Overrides Property Summary As String
		Get
			' Either label may be missing, so the separator is added only when both are present.
			' For example, SarzeOznaceni "B1" and UmisteniOznaceni "A-01" give "batch: B1, loc.:
			' A-01". Only "A-01" gives "loc.: A-01", and neither gives "".
			Dim txt As String = ""
			If Not GlobalFunctions.IsNullString(SarzeOznaceni) Then
				txt = "batch: " & SarzeOznaceni
			End If

			If Not GlobalFunctions.IsNullString(UmisteniOznaceni) Then
				If txt <> "" Then
					txt &= ", "
				End If
				txt &= "loc.: " & UmisteniOznaceni
			End If

			Return txt

		End Get

		Set(value As String)
		End Set
	End Property
	Public Overrides Property RowVersion As String
End Class
