''' <summary>
''' Configures Contacts namespace parameters on the ApiData path, with filter length 3 and Take 30.
''' </summary>
Public Class ContactsQuery
    Inherits ParamsHelper
    Public Sub New()
        Me.QueryNamespace = NameOf(Contacts)
        Me.FilterStringLenth = 3
        Me.Take = 30
        Path = "ApiData"
    End Sub

End Class
