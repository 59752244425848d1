' Wraps one Integer, Skupina, on MyQueryParams. Being non-nullable, it reads 0 until a caller
' assigns it.
Imports PridaTra
Namespace Query

    Public Class ProduktySkupiny
        Inherits MyQueryParams
        Private _Skupina As Integer
        Public Property Skupina() As Integer
            Get
                Return _Skupina
            End Get
            Set(ByVal value As Integer)
                _Skupina = value
            End Set
        End Property
    End Class
End Namespace
