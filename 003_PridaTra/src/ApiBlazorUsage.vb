' Usage log record of screen, user, company, action, API, client app and error details. A GUID Id
' is set on construction, so IsNew starts false.
Imports System.ComponentModel.DataAnnotations
Public Class ApiBlazorUsage
	Inherits ApiDataBase

	Public Sub New()
		Me.Id = Guid.NewGuid.ToString
	End Sub
	Public Overrides Property Id As String

	Property ScreenUri As String
	Property ScreenTitle As String
	Property B2CUser As String
	Property LogDate As DateTimeOffset?
	Property Email As String
	Property UserName As String
	Property CompanyName As String
	Property ActionName As String
	Property ApiName As String
	Property ClientApp As String
	Property ErrorMessage As String
	Property ErrorStack As String
	''' <summary>
	''' Computed as UserName + " - " + ScreenTitle, so "u1" and "Orders" give "u1 - Orders". The
	''' setter discards its value.
	''' </summary>
	Public Overrides Property Summary As String
		Get
			Return UserName + " - " + ScreenTitle
		End Get
		Set(value As String)

		End Set
	End Property


	Public Overrides Property RowVersion As String

End Class
