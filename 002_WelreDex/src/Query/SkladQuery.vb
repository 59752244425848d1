' Holds three optional Integer inputs on MyQueryParams: SkupinaSkladu, Konto and Stredisko. Each
' is Nullable and stays Nothing until set, so a caller can supply any combination, and nothing in
' the class checks them against each other.
Imports PridaTra

Namespace Query
    Public Class SkladQuery
        Inherits MyQueryParams
        Private _SkupinaSkladu As Nullable(Of Integer)
        Public Property SkupinaSkladu() As Nullable(Of Integer)
            Get
                Return _SkupinaSkladu
            End Get
            Set(ByVal value As Nullable(Of Integer))
                _SkupinaSkladu = value
            End Set
        End Property
        ''' <summary>
        ''' Nothing and 0 are different values here, so a caller that means to leave it out must not
        ''' assign 0.
        ''' </summary>
        Private _Konto As Nullable(Of Integer)
        Public Property Konto() As Nullable(Of Integer)
            Get
                Return _Konto
            End Get
            Set(ByVal value As Nullable(Of Integer))
                _Konto = value
            End Set
        End Property
        Private _Stredisko As Nullable(Of Integer)
        Public Property Stredisko() As Nullable(Of Integer)
            Get
                Return _Stredisko
            End Get
            Set(ByVal value As Nullable(Of Integer))
                _Stredisko = value
            End Set
        End Property
    End Class
End Namespace
