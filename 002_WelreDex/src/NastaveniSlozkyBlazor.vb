' Describes one folder setting whose Typ selects between folder, currency and conflict variants.
' Ids and display names travel together for each referenced entity.
Imports System.ComponentModel.DataAnnotations
Imports PridaTra

Public Class NastaveniSlozkyBlazor
	Inherits ApiDataBase

	Public Overrides Property Id As String
	Public Property Typ As TypEnum
	Public Property Slozka As Integer
	Public Property MenaSlozky As Integer?
	Public Property SlozkaNazev As String
	Public Property DruhDokladuES As Integer?
	Public Property DruhDokladuESNazev As String
	Public Property Mena As Integer?
	Public Property MenaNazev As String
	Public Property Stredisko As Integer?
	Public Property StrediskoNazev As String
	Public Property Konto As Integer?
	Public Property KontoNazev As String
	Public Property KonfliktSlozka As Integer?
	Public Property KonflitkSlozkaNazev As String
	''' <summary>
	''' The summary shows only the folder name, and assigned values are ignored.
	''' </summary>
	Public Overrides Property Summary As String
		Get
			Return SlozkaNazev
		End Get
		Set(ByVal Value As String)
		End Set
	End Property
	Public Overrides Property RowVersion As String

	''' <summary>
	''' Explicit values 0 to 3 fix how each variant maps to a stored integer.
	''' </summary>
	Public Enum TypEnum
		slozka = 0
		meny = 1
		konfliktSlozky = 2
		konfliktMeny = 3
	End Enum

''' <summary>
''' Each new instance gets a fresh GUID string as its Id, so unsaved settings already have distinct
''' keys.
''' </summary>
Sub New()
	Id = Guid.NewGuid.ToString
End Sub

End Class
