''' <summary>
''' Query parameters for searching analysis data by entity, screen, table, column, role, permission
''' or free filter, with a page size of 40.
''' </summary>
Public Class ApiAnalyseParams
    Inherits MyQueryParams
    Public Sub New()
        Take = 40
    End Sub
    Public Property BlazorEntityName As String
    Public Property ScreenName As String
    Public Property DBTableName As String
    Public Property BlazorEntityProperty As String
    Public Property DBTableColumn As String
    Public Property RoleName As String
    Public Property PermissionId As String
    Public Property Filter As String
End Class
