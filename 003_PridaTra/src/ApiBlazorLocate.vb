''' <summary>
''' Data record holding a label with its entity, screen, translation, language and flags. Its
''' constructor replaces the base "new" Id with a GUID, so IsNew starts false.
''' </summary>
Public Class ApiBlazorLocate
	Inherits ApiDataBase

	Public Sub New()
		Me.Id = Guid.NewGuid.ToString
	End Sub

	Public Overrides Property Id As String

	Property Label As String
	Property BlazorEntityName As String
	Property ScreenName As String
	Property Translation As String
	Property Languague As String
	Property IsBlazorEntity As Boolean
	Property IsBlazorProperty As Boolean
	Property IsOnScreen As Boolean


	Overrides Property Summary As String
	Overrides Property RowVersion As String
End Class
