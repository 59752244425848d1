''' <summary>
''' Query parameters that carry only the identifier of the requested report.
''' </summary>
Public Class BiReportQuery
    Inherits MyQueryParams


    Public Sub New()

    End Sub
    Public Property ReportId As String


End Class
