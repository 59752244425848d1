' Country record whose Summary joins KodStatuCSSZ and NazevCely on read; assigning Summary has no
' effect.
Imports PridaTra

Public Class ZemeBlazor
    Inherits ApiDataBase

    Public Overrides Property Id As String
    Public Property NazevCely As String
    Public Property KodStatuCSSZ As String

    Public Overrides Property Summary As String
        Get
            ' Code K and name N give "K - N".
            Return KodStatuCSSZ + " - " + NazevCely
        End Get
        Set(value As String)
        End Set
    End Property

    Public Overrides Property RowVersion As String

End Class
