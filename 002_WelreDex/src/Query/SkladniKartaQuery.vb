' Collects the search inputs for one query as stored properties on MyQueryParams, with no logic of
' its own. Four are Strings that default to Nothing: ProductSearch, EAN, Nenulove and Pozornost.
' The other six are Nullable(Of Integer), so a fresh instance has nothing set, and each getter
' returns exactly the last value assigned.
Imports PridaTra

Namespace Query
    Public Class SkladniKartaQuery
        Inherits MyQueryParams
        ''' <summary>
        ''' Kept as given with no trimming, and an empty string is distinct from Nothing.
        ''' </summary>
        Private _ProductSearch As String
        Public Property ProductSearch() As String
            Get
                Return _ProductSearch
            End Get
            Set(ByVal value As String)
                _ProductSearch = value
            End Set
        End Property
        ''' <summary>
        ''' No format or check-digit validation is done when this is set.
        ''' </summary>
        Private _EAN As String
        Public Property EAN() As String
            Get
                Return _EAN
            End Get
            Set(ByVal value As String)
                _EAN = value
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
        Private _Skupina As Nullable(Of Integer)
        Public Property Skupina() As Nullable(Of Integer)
            Get
                Return _Skupina
            End Get
            Set(ByVal value As Nullable(Of Integer))
                _Skupina = value
            End Set
        End Property
        ''' <summary>
        ''' Nothing here is distinct from 0, and the class does not check it against Sklad.
        ''' </summary>
        Private _Umisteni As Nullable(Of Integer)
        Public Property Umisteni() As Nullable(Of Integer)
            Get
                Return _Umisteni
            End Get
            Set(ByVal value As Nullable(Of Integer))
                _Umisteni = value
            End Set
        End Property
        Private _Atribut As Nullable(Of Integer)
        Public Property Atribut() As Nullable(Of Integer)
            Get
                Return _Atribut
            End Get
            Set(ByVal value As Nullable(Of Integer))
                _Atribut = value
            End Set
        End Property
        ''' <summary>
        ''' Not tied to Atribut, so either may be set without the other.
        ''' </summary>
        Private _AtributHodnota As Nullable(Of Integer)
        Public Property AtributHodnota() As Nullable(Of Integer)
            Get
                Return _AtributHodnota
            End Get
            Set(ByVal value As Nullable(Of Integer))
                _AtributHodnota = value
            End Set
        End Property
        ''' <summary>
        ''' Nullable here, whereas ProduktQuery declares Filter as a plain Integer that defaults to
        ''' 0.
        ''' </summary>
        Private _Filter As Nullable(Of Integer)
        Public Property Filter() As Nullable(Of Integer)
            Get
                Return _Filter
            End Get
            Set(ByVal value As Nullable(Of Integer))
                _Filter = value
            End Set
        End Property
        ''' <summary>
        ''' A String rather than a Boolean, so any text, an empty string or Nothing can be stored,
        ''' and the class does not interpret it.
        ''' </summary>
        Private _Nenulove As String
        Public Property Nenulove() As String
            Get
                Return _Nenulove
            End Get
            Set(ByVal value As String)
                _Nenulove = value
            End Set
        End Property
        ''' <summary>
        ''' Like Nenulove, a free String with no parsing or checks here.
        ''' </summary>
        Private _Pozornost As String
        Public Property Pozornost() As String
            Get
                Return _Pozornost
            End Get
            Set(ByVal value As String)
                _Pozornost = value
            End Set
        End Property
    End Class
End Namespace
