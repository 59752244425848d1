''' <summary>
''' Query parameters carrying a single integer RequestId, which is zero unless set.
''' </summary>
Public Class WorkerRequestMessageQuery
	Inherits MyQueryParams

	Public Property RequestId As Integer

End Class
