' Holds one document-kind record for the Blazor client, with display text derived from its fields.
' The colour comes from a fixed table keyed by the numeric Id, and the summary comes from the name
' and code.
Imports System.ComponentModel.DataAnnotations
Imports PridaTra

Public Class DruhDokladuESBlazor
	Inherits ApiDataBase

	Public Overrides Property Id As String
	Public Property Nazev As String
	Public Property Kod As String
	Public Property NazevDokl As String

	''' <summary>
	''' The setter discards assigned values. The getter passes the string Id to GetColorType, which
	''' converts it to Integer first.
	''' </summary>
	Public Property Barva As String
		Set(ByVal Value As String)
		End Set
		Get
			Return GetColorType(Id)
		End Get
	End Property

	''' <summary>
	''' Any Id not listed falls to Case Else, which returns the same colour as Id 1. For example, Id
	''' 7 yields "#FFEAE8".
	''' </summary>
	Public Shared Function GetColorType(Id As Integer) As String
		Select Case Id
			Case -1
				Return "#000000"
			Case 1
				Return "#FFEAE8"
			Case 0
				Return "#994d00"
			Case 6
				Return "#e6e600"
			Case 38
				Return "#FFC91E"
			Case 40
				Return "#dd9339"
			Case 52
				Return "#00C3C4"
			Case 53
				Return "#009900"
			Case 54
				Return "#3F00DD"
			Case 56
				Return "#99e600"
			Case 57
				Return "#BB0DFF"
			Case 58
				Return "#e63900"
			Case 59
				Return "#0066ff"
			Case 100
				Return "#b3cccc"
			Case Else
				Return "#FFEAE8"
		End Select

	End Function

	''' <summary>
	''' If Nazev is "Faktura" and Kod is "FV", the result is "Faktura (FV)". Assigned values are
	''' ignored.
	''' </summary>
	Public Overrides Property Summary As String
		Get
			Return Nazev + " (" + Kod + ")"
		End Get
		Set(ByVal Value As String)
		End Set
	End Property
	Public Overrides Property RowVersion As String

End Class
