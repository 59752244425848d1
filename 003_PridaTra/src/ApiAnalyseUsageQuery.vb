''' <summary>
''' Query parameters for usage analysis by error flag, client app, screen URI, date range, company
''' and action, with Take defaulting to 40.
''' </summary>
Public Class ApiAnalyseUsageQuery
    Inherits MyQueryParams
    Public Sub New()
        Take = 40
    End Sub
    Public Property Errors As Boolean
    Public Property ClientAppId As Integer?
    Public Property ScreenUri As String
    Public Property FromDate As DateTimeOffset
    Public Property ToDate As DateTimeOffset
    Public Property CompanyId As String
    Public Property ActionId As String
End Class
