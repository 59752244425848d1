''' <summary>
''' Query parameters for SQL. PageSize mirrors Take, and assignments to PageSize have no effect.
''' </summary>
Public Class MySQLParams
    Inherits MyQueryParams
    Public Sub New()
        IsSQLParams = True
    End Sub
    Public Property PageSize As Integer
        Get
            Return Take
        End Get
        Set(value As Integer)
        End Set
    End Property
End Class
