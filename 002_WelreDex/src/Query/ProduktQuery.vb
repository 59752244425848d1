' Collects the optional inputs of one query as settable properties on MyQueryParams, with no logic
' beyond storing them. Most inputs are Nullable, so Nothing can mean "not supplied" and stays
' distinct from 0. Only Filter and FillInfo are plain value types, defaulting to 0 and False, and
' ProductSearch is a String that defaults to Nothing. The whole-number properties differ in width:
' Adresa is Long, MernaJednotka is Short and the others are Integer, so a value copied between
' them must fit the narrower type.
Imports PridaTra

Namespace Query
    Public Class ProduktQuery
        Inherits MyQueryParams

        ''' <summary>
        ''' Kept exactly as given, including surrounding spaces or an empty string; there is no
        ''' trimming or case change here.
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
        ''' Independent of Atribut: nothing ties the two together or requires one when the other is
        ''' set.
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
        ''' Separate from CenikOcen, and either, both or neither may be set.
        ''' </summary>
        Private _Cenik As Nullable(Of Integer)
        Public Property Cenik() As Nullable(Of Integer)
            Get
                Return _Cenik
            End Get
            Set(ByVal value As Nullable(Of Integer))
                _Cenik = value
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
        ''' Nullable(Of Short) limits values to the range -32768 to 32767, narrower than the Integer
        ''' properties beside it.
        ''' </summary>
        Private _MernaJednotka As Nullable(Of Short)
        Public Property MernaJednotka() As Nullable(Of Short)
            Get
                Return _MernaJednotka
            End Get
            Set(ByVal value As Nullable(Of Short))
                _MernaJednotka = value
            End Set
        End Property
        ''' <summary>
        ''' Long rather than Integer, so it can hold identifiers beyond 2147483647.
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
        ''' <summary>
        ''' Not nullable, so an untouched instance reports 0, and 0 cannot be told apart from a
        ''' filter that was never set.
        ''' </summary>
        Private _Filter As Integer
        Public Property Filter() As Integer
            Get
                Return _Filter
            End Get
            Set(ByVal value As Integer)
                _Filter = value
            End Set
        End Property
        ''' <summary>
        ''' Defaults to False and changes only when a caller sets True.
        ''' </summary>
        Private _FillInfo As Boolean
        Public Property FillInfo() As Boolean
            Get
                Return _FillInfo
            End Get
            Set(ByVal value As Boolean)
                _FillInfo = value
            End Set
        End Property
        ''' <summary>
        ''' Nothing leaves the date unspecified, and a set value is stored with its time part
        ''' intact.
        ''' </summary>
        Private _Datum As Nullable(Of Date)
        Public Property Datum() As Nullable(Of Date)
            Get
                Return _Datum
            End Get
            Set(ByVal value As Nullable(Of Date))
                _Datum = value
            End Set
        End Property
        ''' <summary>
        ''' Decimal keeps the exact value given, so 25.375 stays 25.375 with no rounding here, and
        ''' Nothing leaves it unset.
        ''' </summary>
        Private _Kurs As Nullable(Of Decimal)
        Public Property Kurs() As Nullable(Of Decimal)
            Get
                Return _Kurs
            End Get
            Set(ByVal value As Nullable(Of Decimal))
                _Kurs = value
            End Set
        End Property
        ''' <summary>
        ''' Independent of Kurs: setting one neither sets nor checks the other.
        ''' </summary>
        Private _Mena As Nullable(Of Integer)
        Public Property Mena() As Nullable(Of Integer)
            Get
                Return _Mena
            End Get
            Set(ByVal value As Nullable(Of Integer))
                _Mena = value
            End Set
        End Property
        ''' <summary>
        ''' Nothing here is distinct from 0, and no range check is made.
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
        ''' <summary>
        ''' Separate from Cenik, with no check between the two.
        ''' </summary>
        Private _CenikOcen As Nullable(Of Integer)
        Public Property CenikOcen() As Nullable(Of Integer)
            Get
                Return _CenikOcen
            End Get
            Set(ByVal value As Nullable(Of Integer))
                _CenikOcen = value
            End Set
        End Property
    End Class
End Namespace
