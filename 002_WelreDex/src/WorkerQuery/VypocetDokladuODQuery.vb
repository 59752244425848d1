' Parameters for worker task 1010 that identify one document by its ID and number.
Imports System.ComponentModel.DataAnnotations

Namespace WorkerQuery
    Public Class VypocetDokladuODQuery
        Inherits PridaTra.MyUniversalWorkerQuery
        Sub New()
            Me.WorkerTaskId = 1010
            ' NameOf keeps these names in step with the properties when they are renamed.
            Me.EIPN = NameOf(DokladId)
            Me.ENPN = NameOf(CisloDokladu)
        End Sub
        <Display(Name:="Doklad ID")>
        Public Property DokladId As Long
        <Display(Name:="Číslo dokladu")>
        Public Property CisloDokladu As Integer
    End Class
End Namespace
