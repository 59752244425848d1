' Holds seven optional inputs on MyQueryParams, and every one is Nullable, so a fresh instance has
' all of them as Nothing and a caller sets only what applies. Each property just stores and
' returns its own backing field. Visual Basic ignores case in names, so callers can write the
' lower-case produkt and sklad as Produkt and Sklad. For the same reason, no second member
' differing from them only by case can be added to this class.
Imports PridaTra

Namespace Query
    Public Class RegletaQuery
        Inherits MyQueryParams
        ''' <summary>
        ''' Nothing is distinct from 0 here, and no check against the other properties is made.
        ''' </summary>
        Private _Firma As Nullable(Of Integer)
        Public Property Firma() As Nullable(Of Integer)
            Get
                Return _Firma
            End Get
            Set(ByVal value As Nullable(Of Integer))
                _Firma = value
            End Set
        End Property
        Private _Uzaverka As Nullable(Of Integer)
        Public Property Uzaverka() As Nullable(Of Integer)
            Get
                Return _Uzaverka
            End Get
            Set(ByVal value As Nullable(Of Integer))
                _Uzaverka = value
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
        ''' Nullable here, whereas SkladKDatuQuery declares its TypVystupu as a plain Integer, so
        ''' code that moves a value between them must handle Nothing.
        ''' </summary>
        Private _TypVystupu As Nullable(Of Integer)
        Public Property TypVystupu() As Nullable(Of Integer)
            Get
                Return _TypVystupu
            End Get
            Set(ByVal value As Nullable(Of Integer))
                _TypVystupu = value
            End Set
        End Property
        Private _Uzivatel As Nullable(Of Integer)
        Public Property Uzivatel() As Nullable(Of Integer)
            Get
                Return _Uzivatel
            End Get
            Set(ByVal value As Nullable(Of Integer))
                _Uzivatel = value
            End Set
        End Property
        Private _sklad As Nullable(Of Integer)
        Public Property sklad() As Nullable(Of Integer)
            Get
                Return _sklad
            End Get
            Set(ByVal value As Nullable(Of Integer))
                _sklad = value
            End Set
        End Property
        ''' <summary>
        ''' Has three states: Nothing, True or False. In Visual Basic, an If test on a Nullable(Of
        ''' Boolean) that is Nothing takes the False branch.
        ''' </summary>
        Private _PouzeObraty As Nullable(Of Boolean)
        Public Property PouzeObraty() As Nullable(Of Boolean)
            Get
                Return _PouzeObraty
            End Get
            Set(ByVal value As Nullable(Of Boolean))
                _PouzeObraty = value
            End Set
        End Property
    End Class
End Namespace
