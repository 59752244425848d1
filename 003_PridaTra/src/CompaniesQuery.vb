''' <summary>
''' Configures parameters for the Companies namespace on the ApiData path, with filter string length
''' 3.
''' </summary>
Public Class CompaniesQuery
    Inherits ParamsHelper
    Public Sub New()
        Init()
    End Sub
    Private Sub Init()
        QueryNamespace = NameOf(Companies)
        FilterStringLenth = 3
        Me.Path = "ApiData"
    End Sub

End Class
