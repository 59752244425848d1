''' <summary>
''' Defines an empty class and an export query that sets WorkerTaskId to 1 and requires Cenik.
''' </summary>
Public Class Class1
End Class

    Public Class ProduktExportQuery
        Inherits PridaTra.MyQueryParams

        Public Sub New()
            WorkerTaskId = 1
        End Sub

        <PridaTra.ToExport(RequiredForExport:=True)>
        Public Property Cenik As Integer?

    End Class
