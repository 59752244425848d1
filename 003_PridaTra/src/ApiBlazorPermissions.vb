''' <summary>
''' Data record of per-entity flags and permission strings for read, export, insert, update and
''' delete. It has no constructor of its own, so Id starts as "new" and IsNew is true until Id is
''' assigned.
''' </summary>
Public Class ApiBlazorPermissions
    Inherits ApiDataBase

	Overrides Property Id As String
	Property BlazorEntityName As String
	Property InsertEnabled As Boolean
	Property HasController As Boolean
	Property ControllerAutohrize As Boolean

	Property ReadPermission As String
	Property ExportPermission As String
	Property InsertPermission As String
	Property UpdatePermission As String
	Property DeletePermission As String

	Overrides Property Summary As String
	Overrides Property RowVersion As String

End Class
