' Holds two values, Doklad and All, that a caller sets before passing the object on as
' MyQueryParams-derived parameters, with nothing beyond storing them.
Imports PridaTra
Namespace Query

    Public Class PolozkaODProduktQuery
        Inherits MyQueryParams
        ''' <summary>
        ''' Not nullable, so an unset Doklad reads as 0.
        ''' </summary>
        Private _Doklad As Long
        Public Property Doklad() As Long
            Get
                Return _Doklad
            End Get
            Set(ByVal value As Long)
                _Doklad = value
            End Set
        End Property
        ''' <summary>
        ''' Plain Integer with no range check, so any value is passed through, and the default is 0.
        ''' </summary>
        Private _All As Integer
        Public Property All() As Integer
            Get
                Return _All
            End Get
            Set(ByVal value As Integer)
                _All = value
            End Set
        End Property
    End Class
End Namespace
