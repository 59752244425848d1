' Adds a single Boolean switch, VytvoritNeex, to MyDefaultParams, and it reads False until a
' caller sets it.
Imports PridaTra
Namespace Query

    Public Class ProduktDefaultQuery
        Inherits MyDefaultParams
        ''' <summary>
        ''' Setting it has no side effect; the value is only stored.
        ''' </summary>
        Private _VytvoritNeex As Boolean
        Public Property VytvoritNeex() As Boolean
            Get
                Return _VytvoritNeex
            End Get
            Set(ByVal value As Boolean)
                _VytvoritNeex = value
            End Set
        End Property
    End Class
End Namespace
