''' <summary>
''' Parameter helper for namespace "Users" at path "ApiData"; the second constructor also adds a
''' NotInFolder value.
''' </summary>
Public Class UsersQuery
	Inherits ParamsHelper

	Public Sub New()
		Init()
	End Sub

	Public Sub New(NotInFolder As String)
		Init()
		Me.AddValue(ParamsHelper.NotInFolder, NotInFolder)
	End Sub

	Private Sub Init()
		Me.QueryNamespace = "Users"
		Me.FilterStringLenth = 3
		Me.Path = "ApiData"
	End Sub

End Class
