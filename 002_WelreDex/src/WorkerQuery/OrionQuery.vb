' Parameters with a create flag and an optional document ID, without a task ID.
Imports System.ComponentModel.DataAnnotations

Namespace WorkerQuery
    Public Class OrionQuery
        Inherits PridaTra.MyQueryParams
        <Display(Name:="Vytvořit")>
        Public Property Create As Boolean
        <Display(Name:="Iden. doklad.")>
        Public Property DocumentId As Long?
    End Class
End Namespace
