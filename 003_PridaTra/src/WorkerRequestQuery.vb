' Query parameters with optional ids and an optional date range, plus two Boolean switches that
' default to False.
Imports System.ComponentModel.DataAnnotations

Public Class WorkerRequestQuery
	Inherits MyQueryParams

	Public Property QueueId As Integer?

	Public Property UserId As Integer?

	Public Property RequestId As Integer?

	Public Property CompanyId As Integer?

	Public Property AllCompanies As Boolean

	Public Property ActiveRequests As Boolean

	Public Property FromDate As DateTimeOffset?

	Public Property ToDate As DateTimeOffset?

End Class
