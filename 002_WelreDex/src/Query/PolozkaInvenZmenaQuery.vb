' Holds the inputs for one query as settable properties on top of MyQueryParams, with no logic of
' its own. Callers fill the properties and pass the object on, and each getter returns exactly the
' last value set. The Nullable(Of Integer) properties stay Nothing until they are assigned, so a
' consumer can tell a value that was not given from 0. DokladES defaults to 0, and the two String
' properties default to Nothing.
Imports PridaTra

Namespace Query
    Public Class PolozkaInvenZmenaQuery
        Inherits MyQueryParams
        ''' <summary>
        ''' Stored as given, with no check that the string is non-empty or names anything.
        ''' </summary>
        Private _FieldName As String
        Public Property FieldName() As String
            Get
                Return _FieldName
            End Get
            Set(ByVal value As String)
                _FieldName = value
            End Set
        End Property
        ''' <summary>
        ''' Long and not nullable, so an instance that never sets it reports 0 rather than Nothing.
        ''' </summary>
        Private _DokladES As Long
        Public Property DokladES() As Long
            Get
                Return _DokladES
            End Get
            Set(ByVal value As Long)
                _DokladES = value
            End Set
        End Property
        ''' <summary>
        ''' Nothing means unset, and Produkt = 0 is a separate value that has been set.
        ''' </summary>
        Private _Produkt As Nullable(Of Integer)
        Public Property Produkt() As Nullable(Of Integer)
            Get
                Return _Produkt
            End Get
            Set(ByVal value As Nullable(Of Integer))
                _Produkt = value
            End Set
        End Property
        Private _MernaJednotkaProduktu As Nullable(Of Integer)
        Public Property MernaJednotkaProduktu() As Nullable(Of Integer)
            Get
                Return _MernaJednotkaProduktu
            End Get
            Set(ByVal value As Nullable(Of Integer))
                _MernaJednotkaProduktu = value
            End Set
        End Property
        Private _Sarze As Nullable(Of Integer)
        Public Property Sarze() As Nullable(Of Integer)
            Get
                Return _Sarze
            End Get
            Set(ByVal value As Nullable(Of Integer))
                _Sarze = value
            End Set
        End Property
        ''' <summary>
        ''' Independent of the other nullable filters: any combination of them may be set, and
        ''' nothing checks one against another.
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
        ''' <summary>
        ''' No format or length check is made, and an empty string and Nothing are kept as different
        ''' values.
        ''' </summary>
        Private _Ean As String
        Public Property Ean() As String
            Get
                Return _Ean
            End Get
            Set(ByVal value As String)
                _Ean = value
            End Set
        End Property
    End Class
End Namespace
