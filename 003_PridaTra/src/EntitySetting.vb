''' <summary>
''' Holds the settings of one named entity as an ApiDataBase record: quick-add and close or next
''' behaviour flags, a default marker, and read, insert, update, delete and export permission flags.
''' Summary is computed from EntityName on every read, so it always matches that name.
''' </summary>
Public Class EntitySetting
    Inherits ApiDataBase

    Public Overrides Property Id As String

    Public Property EntityName As String
    Public Property QuickAddEnabled As Boolean
    Public Property CloseAndAdd As Boolean
    Public Property CloseAndAddClone As Boolean
    Public Property UpdateAndClose As Boolean?
    Public Property NextEntity As Boolean
    Public Property IsDefault As Boolean
    Public Property CanRead As Boolean
    Public Property CanInsert As Boolean
    Public Property CanUpdate As Boolean
    Public Property CanDelete As Boolean
    Public Property CanExport As Boolean

    Public Overrides Property Summary As String
        Get
            Return EntityName
        End Get
        Set(value As String)

        End Set
    End Property

    Public Overrides Property RowVersion As String
End Class
