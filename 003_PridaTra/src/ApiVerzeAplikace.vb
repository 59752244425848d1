''' <summary>
''' One release note of the application: version, date, title, HTML description and an optional link.
''' </summary>
Public Class ApiVerzeAplikace
    Inherits ApiDataBase
    Public Overrides Property Id As String
    Public Overrides Property Summary As String
        Get
            Return Title
        End Get
        Set(value As String)
        End Set
    End Property
    Public Overrides Property RowVersion As String
    Property Version As String
    Property PubDate As DateTimeOffset?
    Property Title As String
    Property Description As String
    Property Link As String
End Class
