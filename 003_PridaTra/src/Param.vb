''' <summary>
''' Pairs a parameter name with its string value and offers an empty constructor for setting the
''' properties later.
''' </summary>
Public Class Param
    Public Property ParamValue As String
    Public Property ParamName As String

    Sub New(p_ParamName As String, p_ParamValue As String)
        Me.ParamValue = p_ParamValue
        Me.ParamName = p_ParamName

    End Sub
    Sub New()
    End Sub
End Class
