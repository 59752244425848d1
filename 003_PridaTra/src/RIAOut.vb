' Result record carrying a status number, text and optional numeric, decimal or date values.
Imports System.ComponentModel.DataAnnotations

Public Class RIAOut
    <Key>
    Public Property Id As Integer
    Public Property Res As Integer
    Public Property Inf As String
    Public Property IntNull As Long?
    Public Property DecVal As Decimal?
    Public Property SomeDate As DateTimeOffset?

    ''' <summary>
    ''' Always sets Id to 1, the data-annotations key; the optional Integer? widens into the Long?
    ''' IntNull.
    ''' </summary>
    Public Sub New(_res As Integer, _inf As String, Optional _intNull As Integer? = Nothing)
        Id = 1
        Res = _res
        Inf = _inf
        IntNull = _intNull
    End Sub
    Public Sub New()
    End Sub
End Class
