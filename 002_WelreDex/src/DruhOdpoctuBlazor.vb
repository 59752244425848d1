' Carries a deduction kind whose only data besides Id is a required name, which also serves as its
' summary.
Imports System.ComponentModel.DataAnnotations
Imports PridaTra

Public Class DruhOdpoctuBlazor
	Inherits ApiDataBase

	Public Overrides Property Id As String
	<Required>
	Public Property Nazev As String

	Public Overrides Property Summary As String
		Get
			Return Nazev
		End Get
		Set(ByVal Value As String)
		End Set
	End Property
	Public Overrides Property RowVersion As String

End Class
