' Holds three inputs on MyQueryParams. Slozka is a plain Integer that defaults to 0, while Sklad
' and VlozitProdukty are Nullable and stay Nothing until set.
Imports PridaTra

Namespace Query
    Public Class RecognizerQuery
        Inherits MyQueryParams
        Private _Slozka As Integer
        Public Property Slozka() As Integer
            Get
                Return _Slozka
            End Get
            Set(ByVal value As Integer)
                _Slozka = value
            End Set
        End Property
        Private _Sklad As Nullable(Of Integer)
        Public Property Sklad() As Nullable(Of Integer)
            Get
                Return _Sklad
            End Get
            Set(ByVal value As Nullable(Of Integer))
                _Sklad = value
            End Set
        End Property
        ''' <summary>
        ''' Typed Nullable(Of Integer) rather than Boolean, so any whole number or Nothing can be
        ''' stored, and no range is enforced.
        ''' </summary>
        Private _VlozitProdukty As Nullable(Of Integer)
        Public Property VlozitProdukty() As Nullable(Of Integer)
            Get
                Return _VlozitProdukty
            End Get
            Set(ByVal value As Nullable(Of Integer))
                _VlozitProdukty = value
            End Set
        End Property
    End Class
End Namespace
