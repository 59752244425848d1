' Lists unsettled payments against advance invoices. It carries the invoice, payment and amount
' fields, and most of them are nullable, so a row may lack any of them.
Imports System.ComponentModel.DataAnnotations
Imports PridaTra

Public Class NevyuctovanePlatbyBlazor
	Inherits ApiDataBase

	Public Overrides Property Id As String
	Public Property ZalohovaFaktura As Integer?
	Public Property Datum As Date?
	Public Property Castka As Decimal?
	Public Property DokladPlatby As Long?
	Public Property DatumPlatby As Date?
	Public Property Dal As Decimal?
	Public Property Zaplaceno As Decimal?
	Public Property Oznaceni As String
	Public Property Poznamka As String
	Public Property PlatbaId As Long?
	Public Property IdZF As Long?
	Public Property Adresa As Long?
	Public Property RadekDPH As Integer?
	Public Property CilSlozka As Integer?
	Public Property DruhFaktury As Integer?
	''' <summary>
	''' The summary is simply the Id, because no field is given as a display name. Assigned values
	''' are ignored.
	''' </summary>
	Public Overrides Property Summary As String
		Get
			Return Id
		End Get
		Set(ByVal Value As String)
		End Set
	End Property
	Public Overrides Property RowVersion As String

End Class
