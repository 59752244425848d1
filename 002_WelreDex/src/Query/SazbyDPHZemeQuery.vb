' Holds a Zeme Integer, which defaults to 0 and cannot be Nothing, and an optional Datum that
' stays Nothing until set.
Imports PridaTra

Namespace Query
    Public Class SazbyDPHZemeQuery
        Inherits MyQueryParams
        Private _Zeme As Integer
        Public Property Zeme() As Integer
            Get
                Return _Zeme
            End Get
            Set(ByVal value As Integer)
                _Zeme = value
            End Set
        End Property
        ''' <summary>
        ''' Nothing and a set date are separate states, and no range is checked.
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
    End Class
End Namespace
