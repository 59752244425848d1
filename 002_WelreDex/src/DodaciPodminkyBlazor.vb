' Data class with a single name field, which is returned as its summary text; assigning Summary
' has no effect.
Imports PridaTra


Public Class DodaciPodminkyBlazor
    Inherits ApiDataBase

    Public Overrides Property Id As String

    Property Nazev As String
    Overrides Property Summary As String
        Get
            Return Nazev
        End Get
        Set(value As String)

        End Set
    End Property
    Public Overrides Property RowVersion As String
End Class
