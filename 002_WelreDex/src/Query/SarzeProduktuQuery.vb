' Pairs a non-nullable Produkt, which reads 0 until set, with an optional Datum that stays Nothing
' unless a caller gives a date.
Imports PridaTra

Namespace Query
    Public Class SarzeProduktuQuery
        Inherits MyQueryParams
        Private _Produkt As Integer
        Public Property Produkt() As Integer
            Get
                Return _Produkt
            End Get
            Set(ByVal value As Integer)
                _Produkt = value
            End Set
        End Property
        ''' <summary>
        ''' Stored with any time part as given, and Nothing leaves it unset.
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
