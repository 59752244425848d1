''' <summary>
''' Query parameters with an optional end date for downloading exchange rates.
''' </summary>
Public Class DownloadExchangeRatesQuery
    Inherits MyQueryParams
    Public Sub New()

    End Sub

    Public Property ToDate As Date?

End Class
