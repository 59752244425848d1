' Email request record whose three Required fields support data-annotation validation.
' ConvertMessageToHtml rewrites MessageText as HTML in place.
Imports System.ComponentModel.DataAnnotations
Public Class ApiEmail
	Inherits ApiDataBase

	Public Sub New()
		Me.Id = Guid.NewGuid.ToString
	End Sub
	Public Overrides Property Id As String
	<Required> Property EmailTo As String
	<Required> Property Subject As String
	<Required> Property MessageText As String
	Property Password As String

	Overrides Property Summary As String
	Overrides Property RowVersion As String

	''' <summary>
	''' Text that already contains "&lt;div&gt;" is left unchanged. Other text is wrapped in a div
	''' with each Environment.NewLine turned into &lt;br&gt;, so "a", NewLine, "b" becomes
	''' "&lt;div&gt;a&lt;br&gt;b&lt;/div&gt;".
	''' </summary>
	Public Sub ConvertMessageToHtml()
		Dim divInit = "<div>"
		Dim divEnd = "</div>"
		Dim cad = Me.MessageText
		If IsNullString(Me.MessageText) = False Then
			If Me.MessageText.Contains(divInit) Then
			Else
				cad = divInit + cad + divEnd
				If MessageText.Contains(Environment.NewLine) Then
					cad = cad.Replace(Environment.NewLine, "<br>")

				End If
			End If

		Else
			cad = divInit + divEnd
		End If
		Me.MessageText = cad

	End Sub

End Class
