' Holds two optional filter values on MyQueryParams. Both are Nullable, so an instance can leave
' either one unset, and a reader then sees Nothing instead of 0.
Imports PridaTra

Namespace Query
    Public Class PolozkaVCQuery
        Inherits MyQueryParams
        ''' <summary>
        ''' Long-sized, unlike SkladniKarta, so values above Integer.MaxValue (2147483647) fit here.
        ''' </summary>
        Private _PolozkaOD As Nullable(Of Long)
        Public Property PolozkaOD() As Nullable(Of Long)
            Get
                Return _PolozkaOD
            End Get
            Set(ByVal value As Nullable(Of Long))
                _PolozkaOD = value
            End Set
        End Property
        ''' <summary>
        ''' Nothing here is distinct from 0, and no range is checked.
        ''' </summary>
        Private _SkladniKarta As Nullable(Of Integer)
        Public Property SkladniKarta() As Nullable(Of Integer)
            Get
                Return _SkladniKarta
            End Get
            Set(ByVal value As Nullable(Of Integer))
                _SkladniKarta = value
            End Set
        End Property
    End Class
End Namespace
