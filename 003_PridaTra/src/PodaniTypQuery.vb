''' <summary>
''' Query parameters whose only setting is the SubmissionTypes query namespace.
''' </summary>
Public Class PodaniTypQuery
    Inherits MyQueryParams
    Public Sub New()
        QueryNamespace = NameOf(SubmissionTypes)
    End Sub
End Class
