''' <summary>
''' Notification record, not derived from ApiDataBase, whose Color is computed from Status.
''' </summary>
Public Class ApiNotification

	Property Id As Integer
	Property Message As String
	Property RequestId As Integer?

	Property Status As Short?
	Property Color As String
		Get
			' A missing Status counts as 0 before the cast to StatusEnum. Assigning Color has no
			' effect.
			Dim s As Integer = 0
			If Me.Status.HasValue Then
				s = Me.Status.Value
			End If
			Return ApiWorkerRequest.GetCompletedColor(CType(s, ApiWorkerRequest.StatusEnum))
		End Get
		Set(value As String)

		End Set
	End Property


	Property RequestDate As DateTimeOffset?
	Property WorkerTaskId As Integer?
	Property WorkerTaskName As String

End Class
