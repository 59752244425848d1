' Query whose constructor presets the inherited WorkerTaskId to 1000; TaskToRequest is optional.
Imports System.ComponentModel.DataAnnotations

Public Class SubmitMessageQuery
	Inherits MyUniversalWorkerQuery

	Public Sub New()
		Me.WorkerTaskId = 1000
	End Sub

	Public Property TaskToRequest As Integer?


End Class
