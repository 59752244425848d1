''' <summary>
''' Query parameters with an optional document number and date plus an optional DateTimeOffset
''' range.
''' </summary>
Public Class RecognizerLogQuery
	Inherits MyQueryParams

	Public Sub New()
		MyBase.New()
	End Sub

	Public Property DocumentNr As Integer?

	Public Property DocumentDate As Date?

	Public Property FromDate As DateTimeOffset?

	Public Property ToDate As DateTimeOffset?

End Class
