' Carries a single Integer, SazbyDPH, on MyQueryParams. The value defaults to 0 and is stored
' without checks.
Imports PridaTra

Namespace Query
    Public Class RadekDPHSazebQuery
        Inherits MyQueryParams
        Private _SazbyDPH As Integer
        Public Property SazbyDPH() As Integer
            Get
                Return _SazbyDPH
            End Get
            Set(ByVal value As Integer)
                _SazbyDPH = value
            End Set
        End Property
    End Class
End Namespace
