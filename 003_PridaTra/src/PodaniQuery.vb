''' <summary>
''' Query parameters that select Podani records by string, optional id, optional TypPodani and an
''' optional ShowAll value.
''' </summary>
Public Class PodaniQuery
    Inherits MyQueryParams
    Public Sub New()

    End Sub
    Public Property PodaniString As String
    Public Property PodaniId As Integer?
    Public Property TypPodani As Integer?
    Public Property ShowAll As Integer?

End Class
