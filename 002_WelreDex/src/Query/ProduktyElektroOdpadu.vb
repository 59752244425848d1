' Wraps one Integer, ElektroOdpad, on MyQueryParams. It is not nullable, so an instance that never
' sets it carries 0.
Imports PridaTra
Namespace Query

    Public Class ProduktyElektroOdpadu
        Inherits MyQueryParams
        Private _ElektroOdpad As Integer
        Public Property ElektroOdpad() As Integer
            Get
                Return _ElektroOdpad
            End Get
            Set(ByVal value As Integer)
                _ElektroOdpad = value
            End Set
        End Property
    End Class
End Namespace
