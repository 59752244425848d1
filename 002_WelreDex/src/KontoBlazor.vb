' Data class for one Konto row. It has no ILogItem side and changes how its combo entry is shown.
Imports System.ComponentModel.DataAnnotations
Imports PridaTra

Public Class KontoBlazor
    Inherits ApiDataBase
    Public Overrides Property Id As String
    <Required>
    Public Property Nazev As String
    ''' <summary>
    ''' Required on a non-nullable Decimal always passes, because the value can never be Nothing, so
    ''' zero is accepted.
    ''' </summary>
    <Required>
    Public Property Oznaceni As Decimal
    Public Property Poznamka As String
    Public Property Mena As Short?
    Public Property OznaceniStr As String
    Public Property MenaNazev As String

    Public Overrides Property Summary As String
        Get
            Return Me.OznaceniStr & " - " & Me.Nazev
        End Get
        Set(value As String)

        End Set
    End Property
    Public Overrides Property RowVersion As String

    Public Overrides Function ComboDetailDefaultOn() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Appends MenaNazev to the caller's list even when it is Nothing.
    ''' </summary>
    Public Overrides Sub SetComboDetail(values As List(Of String))
        values.Add(Me.MenaNazev)
    End Sub

End Class
