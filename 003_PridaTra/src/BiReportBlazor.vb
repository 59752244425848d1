''' <summary>
''' Carries a report's embed address and access token with base fields.
''' </summary>
Public Class BiReportBlazor
    Inherits ApiDataBase
    Overrides Property Id As String
    Overrides Property Summary As String
    Property EmbedUrl As String
    Property AccessToken As String
    Overrides Property RowVersion As String
End Class
