''' <summary>
''' Data record pairing an entity property with a table column, with their types, a read-only flag
''' and import-error fields. It has no constructor of its own, so Id stays "new" from ApiDataBase
''' and IsNew is true until Id is assigned.
''' </summary>
Public Class ApiBlazorPairing
    Inherits ApiDataBase

	Overrides Property Id As String
	Property BlazorEntityName As String
	Property DBTableName As String
	Property BlazorEntityProperty As String
	Property DBTableColumn As String

	Property BlazorEntityPropertyType As String
	Property DBTableColumnType As String
	Property BlazorDependency As String
	Property IsReadOnly As Boolean
	Property ErrorColumn As Boolean
    Property ImportError As String

	Overrides Property Summary As String
	Overrides Property RowVersion As String

End Class
