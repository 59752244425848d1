''' <summary>
''' Holds an identifier, name and code; Summary joins the code, trimmed of trailing spaces, and the
''' name with " - ", and ignores any value assigned to it.
''' </summary>
Public Class PredmetPlneniBlazor
	Inherits PridaTra.ApiDataBase
    Public Overrides Property Id As String
    Public Property Nazev As String
    Public Property Oznaceni As String

    Public Overrides Property Summary As String
        Get
            Return Oznaceni?.TrimEnd() + " - " + Nazev
        End Get
        Set(value As String)
        End Set
    End Property

    Public Overrides Property RowVersion As String
End Class
