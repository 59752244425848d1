''' <summary>
''' Binds a parameter name to the ParamsHelper that holds it. The constructor rejects a null name or
''' helper with ArgumentNullException, and an empty name is allowed.
''' </summary>
Public Class ParamsBindItem
    Public Property ParamName As String
    Public Property Params As ParamsHelper
    Sub New(p_ParamName As String, p_Params As ParamsHelper)
        If p_Params Is Nothing Then
            Throw New ArgumentNullException("ParamsHelper")
        End If

        If p_ParamName Is Nothing Then
            Throw New ArgumentNullException("ParamName")
        End If

        Me.ParamName = p_ParamName
        Me.Params = p_Params
    End Sub
End Class
