' Pairs a plain Integer Produkt, defaulting to 0, with an optional Sklad that stays Nothing unless
' a caller assigns it, and both are simple stored properties.
Imports PridaTra

Namespace Query
    Public Class SkladniKartaProduktu
        Inherits MyQueryParams
        Private _Produkt As Integer
        Public Property Produkt() As Integer
            Get
                Return _Produkt
            End Get
            Set(ByVal value As Integer)
                _Produkt = value
            End Set
        End Property
        ''' <summary>
        ''' Nullable, so leaving it as Nothing is distinct from 0.
        ''' </summary>
        Private _Sklad As Nullable(Of Integer)
        Public Property Sklad() As Nullable(Of Integer)
            Get
                Return _Sklad
            End Get
            Set(ByVal value As Nullable(Of Integer))
                _Sklad = value
            End Set
        End Property
    End Class
End Namespace
