' Parameters for worker task 1001 with an optional storage group filter.
Imports System.ComponentModel.DataAnnotations

Namespace WorkerQuery
    Public Class PrvniUlohaQuery
        Inherits PridaTra.MyUniversalWorkerQuery
        Sub New()
            Me.WorkerTaskId = 1001
        End Sub
        <Display(Name:="Sklad. skupina")>
        Public Property SkupinaSkladu As Integer?
    End Class
End Namespace
