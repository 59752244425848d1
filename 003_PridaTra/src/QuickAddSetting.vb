''' <summary>
''' Summary ignores assignments and always returns PropertyName.
''' </summary>
Public Class QuickAddSetting
    Inherits ApiDataBase

    ''' <summary>
    ''' Id and RowVersion override the base members as plain auto-properties with no added logic.
    ''' </summary>
    Public Overrides Property Id As String
    Public Property EntityName As String
    Public Property PropertyValue As Object
    Public Property PropertyName As String
    Public Property PropertyCaption As String
    Public Property TextboxOrder As Integer
    Public Property IsMaster As Boolean

    Public Overrides Property Summary As String
        Set(value As String)
        End Set
        Get
            ' With PropertyName set to "Email", Summary reads "Email" even right after Summary was
            ' assigned another value.
            Return PropertyName
        End Get
    End Property

    Public Overrides Property RowVersion As String
End Class
