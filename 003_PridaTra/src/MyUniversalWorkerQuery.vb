''' <summary>
''' Base for worker queries that sets ActionName to this class's name, whatever the subclass.
''' </summary>
Public Class MyUniversalWorkerQuery
    Inherits MyQueryParams

    Public Sub New()
        ActionName = NameOf(MyUniversalWorkerQuery)
    End Sub

End Class
