''' <summary>
''' Holds one submission row for display: its type, employee, employment relation, state, dates and
''' related ids. Barva and Summary are derived from the stored values rather than kept.
''' </summary>
Public Class PodaniPolozkaBlazor
	Inherits ApiDataBase

	Public Overrides Property Id() As String
	Property Podani() As Integer?
	Property TypPodani As Integer
	Property TypPodaniNazev() As String
	Property Zamestnanec() As String
	Property ZamestnanecId() As Long?
	Property PPZ() As String
	Property PracovniPomerZamestnance() As Integer
	Property ZalohaDS() As Decimal?
	Property DatumZalohyDS As Date?

	Property Nazev() As String
	Property StavPodani() As Int16?
	Property StavPodaniNazev() As String

	Property DatumVytvoreni() As Date?
	Property ZauctovaniMezd() As Long?
	Property PolozkaPM() As Integer?
	Property CisloPojistence() As String
	Property TypPolozky() As Int16?

	Property EldpId() As Integer?


	''' <summary>
	''' Gives Nothing when StavPodani holds no value. Assigning has no effect.
	''' </summary>
	Public Property Barva() As String
		Get
			If Not StavPodani.HasValue Then Return Nothing
			Return PodaniBlazor.GetBarva(StavPodani.Value)
		End Get
		Set(ByVal Value As String)

		End Set
	End Property


	Public Overrides Property Summary() As String
		Get
			' Joins the employee, PPZ and Podani with spaces, and a Nothing part adds only its
			' space. For example, when Podani is Nothing the result ends in a space. Assigning has
			' no effect.
			Return Zamestnanec & " " & PPZ & " " & Podani
		End Get
		Set(ByVal Value As String)
		End Set
	End Property

	Public Overrides Property RowVersion() As String
End Class
