' Parameters for worker task 1009, which carry an address string and set Take to 60.
Imports System.ComponentModel.DataAnnotations

Namespace WorkerQuery
    Public Class AresServiceQuery
        Inherits PridaTra.MyUniversalWorkerQuery
        Sub New()
            MyBase.New()
            ' Fixed task ID; the constructor also calls the base constructor explicitly.
            Me.WorkerTaskId = 1009
            Me.Take = 60
        End Sub

        <Display(Name:="Adresa")>
        Public Property AddressString As String
    End Class
End Namespace
