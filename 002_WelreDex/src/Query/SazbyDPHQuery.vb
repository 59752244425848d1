' Holds two optional inputs on MyQueryParams, KDatu and Zeme. Both are Nullable, so either can be
' left as Nothing, which stays distinct from a zero or default value.
Imports PridaTra

Namespace Query
    Public Class SazbyDPHQuery
        Inherits MyQueryParams
        Private _KDatu As Nullable(Of Date)
        Public Property KDatu() As Nullable(Of Date)
            Get
                Return _KDatu
            End Get
            Set(ByVal value As Nullable(Of Date))
                _KDatu = value
            End Set
        End Property
        ''' <summary>
        ''' Nullable here but a plain Integer in SazbyDPHZemeQuery, so copying from this one into
        ''' that one needs a Nothing check.
        ''' </summary>
        Private _Zeme As Nullable(Of Integer)
        Public Property Zeme() As Nullable(Of Integer)
            Get
                Return _Zeme
            End Get
            Set(ByVal value As Nullable(Of Integer))
                _Zeme = value
            End Set
        End Property
    End Class
End Namespace
