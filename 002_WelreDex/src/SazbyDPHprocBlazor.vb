' Holds a VAT rate entry with its level name and fractional rate. Summary delegates to the shared
' DejNazevSazby, which other code can also call to label a rate.
Imports PridaTra

Public Class SazbyDPHprocBlazor
	Inherits PridaTra.ApiDataBase

	Public Property SazbyDPH As Short?
	Public Property VyseSazbyDPH As Byte?
	Public Property Sazba As Decimal?
	Public Overrides Property Id As String
	Public Property VyseSazbyDPHNazev As String

	Public Overrides Property Summary As String
		Get
			Return DejNazevSazby(VyseSazbyDPHNazev, Sazba)
		End Get

		Set(value As String)
		End Set
	End Property

	''' <summary>
	''' Appends a space, Sazba times 100 formatted with "." and "%" to the name, so 0.21 is
	''' formatted from 21. When Sazba is Nothing, the name is returned unchanged.
	''' </summary>
	Public Shared Function DejNazevSazby(VyseSazbyDPHNazev As String, Sazba As Decimal?) As String
		Dim VyseSazbyDPHNazevPolozka As String = VyseSazbyDPHNazev

		If Sazba.HasValue Then
			VyseSazbyDPHNazevPolozka &= " " & GlobalFunctions.ConvertStringFromDecimal(Sazba * 100D, ".") & "%"
		End If
		Return VyseSazbyDPHNazevPolozka
	End Function

	Public Overrides Property RowVersion As String
End Class
