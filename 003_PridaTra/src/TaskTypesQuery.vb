''' <summary>
''' Parameter helper preset to namespace "WorkerTaskTypes", path "ApiData" and filter length 3.
''' </summary>
Public Class TaskTypesQuery
	Inherits ParamsHelper

	Public Sub New()
		Me.QueryNamespace = "WorkerTaskTypes"
		Me.FilterStringLenth = 3
		Me.Path = "ApiData"
	End Sub

End Class
