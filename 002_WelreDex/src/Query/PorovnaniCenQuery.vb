' Groups the inputs for one comparison as settable properties, derived from MySQLParams rather
' than from MyQueryParams like the neighbouring query classes. Slozka, Firma and Cenik are plain
' Integers that default to 0. Only Adresa is nullable, so it is the one value a caller can leave
' visibly unset. Nothing in the class checks that the values fit together.
Imports PridaTra

Namespace Query
    Public Class PorovnaniCenQuery
        Inherits MySQLParams
        Private _Slozka As Integer
        Public Property Slozka() As Integer
            Get
                Return _Slozka
            End Get
            Set(ByVal value As Integer)
                _Slozka = value
            End Set
        End Property
        Private _Firma As Integer
        Public Property Firma() As Integer
            Get
                Return _Firma
            End Get
            Set(ByVal value As Integer)
                _Firma = value
            End Set
        End Property
        Private _Cenik As Integer
        Public Property Cenik() As Integer
            Get
                Return _Cenik
            End Get
            Set(ByVal value As Integer)
                _Cenik = value
            End Set
        End Property
        ''' <summary>
        ''' Decimal, default 0, stored without any sign or range check, so a negative value passes
        ''' through unchanged.
        ''' </summary>
        Private _Odchylka As Decimal
        Public Property Odchylka() As Decimal
            Get
                Return _Odchylka
            End Get
            Set(ByVal value As Decimal)
                _Odchylka = value
            End Set
        End Property
        ''' <summary>
        ''' Non-nullable Date, so if it is never set it holds Date.MinValue rather than Nothing, and
        ''' a reader cannot tell it was left out.
        ''' </summary>
        Private _OdData As Date
        Public Property OdData() As Date
            Get
                Return _OdData
            End Get
            Set(ByVal value As Date)
                _OdData = value
            End Set
        End Property
        ''' <summary>
        ''' No check that DoData is not earlier than OdData, so an inverted range is stored as
        ''' given.
        ''' </summary>
        Private _DoData As Date
        Public Property DoData() As Date
            Get
                Return _DoData
            End Get
            Set(ByVal value As Date)
                _DoData = value
            End Set
        End Property
        ''' <summary>
        ''' Nullable Long, so Nothing stays distinct from 0.
        ''' </summary>
        Private _Adresa As Nullable(Of Long)
        Public Property Adresa() As Nullable(Of Long)
            Get
                Return _Adresa
            End Get
            Set(ByVal value As Nullable(Of Long))
                _Adresa = value
            End Set
        End Property
    End Class
End Namespace
