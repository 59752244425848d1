''' <summary>
''' Data object whose Summary returns Nazev and discards any value assigned to it.
''' </summary>
Public Class PlatebniPodminkyBlazor
    Inherits PridaTra.ApiDataBase

    Public Overrides Property Id As String

    Public Property Nazev As String

    Public Overrides Property Summary As String
        Get
            Return Nazev
        End Get
        Set(value As String)
        End Set
    End Property

    Public Overrides Property RowVersion As String


End Class
