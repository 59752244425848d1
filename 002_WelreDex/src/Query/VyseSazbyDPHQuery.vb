' Carries one optional Integer, IdSazby, on MyQueryParams. It stays Nothing until set, which keeps
' "not given" apart from 0.
Imports PridaTra

Namespace Query
    Public Class VyseSazbyDPHQuery
        Inherits MyQueryParams
        Private _IdSazby As Nullable(Of Integer)
        Public Property IdSazby() As Nullable(Of Integer)
            Get
                Return _IdSazby
            End Get
            Set(ByVal value As Nullable(Of Integer))
                _IdSazby = value
            End Set
        End Property
    End Class
End Namespace
