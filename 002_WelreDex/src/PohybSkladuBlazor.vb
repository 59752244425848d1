Imports PridaTra

''' <summary>
''' Stock movement row. Numeric keys are hidden from export, and their readable names and labels
''' are exported in their place.
''' </summary>
Public Class PohybSkladuBlazor
	Inherits PridaTra.ApiDataBase

	Public Overrides Property Id As String

	''' <summary>
	''' Datum přijetí na sklad
	''' </summary>
	Public Property Datum As DateTime?

	''' <summary>
	''' Datum druhé kalkulace (PriceLevel). Přijetý pohyb může mít jiný STL a PL.
	''' Pro zpětnou kalkulaci je potřeba brát vlastní datum vzniku. Tedy Razeni.
	''' Je ale možné, že Razeni může chybět. V takovém případě se do tabulky PohybSkladu uloží aktuální datum
	''' </summary>
	<ToExport(Hide:=True)>
	Public Property Razeni As Integer

	''' <summary>
	''' CisloDokladu 
	''' </summary>
	Public Property CisloDokladu As String

	<ToExport(Hide:=True)>
	Public Property Doklad As Long?

	''' <summary>
	''' DruhDokladuES
	''' </summary>
	<ToExport(Hide:=True)>
	Public Property DruhDokladuES As Integer?
	Public Property DruhDokladuESOznaceni As String

	''' <summary>
	''' Název přijmout od k. a. nebo vydat k. a.
	''' </summary>
	Public Property AdresaNazev As String

	<ToExport(Hide:=True)>
	Public Property Produkt As Integer?

	''' <summary>
	''' Kód produktu
	''' </summary>
	Public Property ProduktKod As String

	''' <summary>
	''' Název produktu
	''' </summary>
	Public Property ProduktNazev As String

	<ToExport(Hide:=True)>
	Public Property Sklad As String

	''' <summary>
	''' Označení skladu
	''' </summary>
	Public Property SkladOznaceni As String

	''' <summary>
	''' Množství pohybu
	''' </summary>
	Public Property MnozstviPohybu As Decimal?

	''' <summary>
	''' Cena pohybu
	''' </summary>
	Public Property CenaPohybu As Decimal?


	''' <summary>
	''' Pohybové množství
	''' </summary>
	Public Property StockLevel As Decimal?

	''' <summary>
	''' Pohybová cena 
	''' </summary>
	Public Property PriceLevel As Decimal?

	''' <summary>
	''' Cena za jednotku MU
	''' </summary>
	Public Property CenaMJ As Decimal?

	Public Property MenaNazev As String

	<ToExport(Hide:=True)>
	Public Property Sarze As Integer?

	Public Property SarzeNazev As String
	Public Property Expirace As DateTime?

	<ToExport(Hide:=True)>
	Public Property Umisteni As Integer?
	Public Property UmisteniNazev As String
	Public Property MU As String
	Public Property ZakladniMU As String
	Public Property ZakazkaNazev As String
	Public Property MnozstviPrubezne As Decimal?

	''' <summary>
	''' Returns Nothing when DruhDokladuES is empty, otherwise the color for its value.
	''' </summary>
	<ToExport(Hide:=True)>
	Public Property DruhDokladuESBarva As String
		Get
			If Not DruhDokladuES.HasValue Then
				Return Nothing
			End If
			Return DruhDokladuESBlazor.GetColorType(DruhDokladuES.Value)
		End Get

		Set(value As String)
		End Set
	End Property

	''' <summary>
	''' Batch name and location name separated by one space. The space is added only when both
	''' are present. This is hidden from export, and the setter ignores assigned values.
	''' </summary>
	<ToExport(Hide:=True)>
	Public Overrides Property Summary As String
		Get
			Dim txt As String = ""
			If Not GlobalFunctions.IsNullString(SarzeNazev) Then
				txt &= SarzeNazev
			End If
			If Not GlobalFunctions.IsNullString(UmisteniNazev) Then
				If txt <> "" Then
					txt &= " "
				End If
				txt &= UmisteniNazev
			End If
			Return txt
		End Get

		Set(value As String)
		End Set
	End Property
	Public Overrides Property RowVersion As String

End Class
