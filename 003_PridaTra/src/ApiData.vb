''' <summary>
''' Result record. The two-argument constructor sets Res and Summary and assigns a GUID Id. The
''' empty constructor leaves Id as "new".
''' </summary>
Public Class ApiData
	Inherits ApiDataBase

	Public Overrides Property Id As String
	Property Res As Integer
	Property Inf As String

	Overrides Property Summary As String
	Property ObjectString As String
	Overrides Property RowVersion As String

	Public Sub New(ByVal p_res As Integer, ByVal p_summary As String)
		Me.Id = System.Guid.NewGuid().ToString
		Me.Res = p_res
		Me.Summary = p_summary
	End Sub
	Public Sub New()

	End Sub
End Class
