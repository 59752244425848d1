''' <summary>
''' Carries an Id, POD, SN and Firma; Summary returns SN and ignores assigned values.
''' </summary>
Public Class PolozkaVCBlazor
	Inherits PridaTra.ApiDataBase

	Public Overrides Property Id As String
	Public Property POD As Long?
	Public Property SN As String
	Public Property Firma As Short?

	Public Overrides Property RowVersion As String

	Public Overrides Property Summary As String
		Get
			Return SN
		End Get

		Set(value As String)
		End Set
	End Property
End Class
