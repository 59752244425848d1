' Holds eight inputs on MyQueryParams for one query, each a plain property over its own backing
' field. Six are Nullable, so a fresh instance leaves them as Nothing. TypVystupu is a plain
' Integer that reads 0 until set, and produktnazev is a String that reads Nothing. Because Visual
' Basic ignores case in names, the lower-case properties such as sklad and dod can be used as
' Sklad and Dod.
Imports PridaTra

Namespace Query
    Public Class SkladKDatuQuery
        Inherits MyQueryParams
        Private _sklad As Nullable(Of Integer)
        Public Property sklad() As Nullable(Of Integer)
            Get
                Return _sklad
            End Get
            Set(ByVal value As Nullable(Of Integer))
                _sklad = value
            End Set
        End Property
        Private _produkt As Nullable(Of Integer)
        Public Property produkt() As Nullable(Of Integer)
            Get
                Return _produkt
            End Get
            Set(ByVal value As Nullable(Of Integer))
                _produkt = value
            End Set
        End Property
        ''' <summary>
        ''' A single date with no matching end date in this class, and a set value keeps its time
        ''' part.
        ''' </summary>
        Private _dod As Nullable(Of Date)
        Public Property dod() As Nullable(Of Date)
            Get
                Return _dod
            End Get
            Set(ByVal value As Nullable(Of Date))
                _dod = value
            End Set
        End Property
        Private _Firma As Nullable(Of Integer)
        Public Property Firma() As Nullable(Of Integer)
            Get
                Return _Firma
            End Get
            Set(ByVal value As Nullable(Of Integer))
                _Firma = value
            End Set
        End Property
        ''' <summary>
        ''' Non-nullable, so 0 and unset look the same to readers, unlike the nullable TypVystupu in
        ''' RegletaQuery.
        ''' </summary>
        Private _TypVystupu As Integer
        Public Property TypVystupu() As Integer
            Get
                Return _TypVystupu
            End Get
            Set(ByVal value As Integer)
                _TypVystupu = value
            End Set
        End Property
        ''' <summary>
        ''' Held alongside produkt with no link between them, so both, either or neither may be set,
        ''' and the text is not trimmed.
        ''' </summary>
        Private _produktnazev As String
        Public Property produktnazev() As String
            Get
                Return _produktnazev
            End Get
            Set(ByVal value As String)
                _produktnazev = value
            End Set
        End Property
        Private _skupina As Nullable(Of Integer)
        Public Property skupina() As Nullable(Of Integer)
            Get
                Return _skupina
            End Get
            Set(ByVal value As Nullable(Of Integer))
                _skupina = value
            End Set
        End Property
        ''' <summary>
        ''' Nothing stays distinct from 0, and no range is checked.
        ''' </summary>
        Private _Zdroj As Nullable(Of Integer)
        Public Property Zdroj() As Nullable(Of Integer)
            Get
                Return _Zdroj
            End Get
            Set(ByVal value As Nullable(Of Integer))
                _Zdroj = value
            End Set
        End Property
    End Class
End Namespace
