' Default parameters adding an integer Slozka, an optional SourceDoc, SourceItems text and two
' Boolean switches.
Imports PridaTra

Namespace Query
Public Class DefaultDokladESQuery
    Inherits MyDefaultParams

    Public Property Slozka As Integer
    Public Property SourceDoc As Long?
    Public Property SourceItems As String
    Public Property SearchForUncompleted As Boolean
    Public Property OdvodHotovosti As Boolean
End Class
End Namespace
