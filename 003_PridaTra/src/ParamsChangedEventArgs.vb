''' <summary>
''' Event data for a parameter change. It carries the parameter's name, its new value as Object and
''' whether the change also changed the page.
''' </summary>
Public Class ParamsChangedEventArgs
    Inherits EventArgs
    Public Property PageChanged As Boolean
    Public Property ParamName As String
    Public Property ParamValue As Object
    Sub New(ByVal p_ParamName As String, ByVal p_PageChanged As Boolean, ByVal p_ParamValue As Object)

        Me.PageChanged = p_PageChanged
        Me.ParamName = p_ParamName
        Me.ParamValue = p_ParamValue
    End Sub
    Sub New()

    End Sub
End Class
