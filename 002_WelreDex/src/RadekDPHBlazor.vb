''' <summary>
''' Holds a numbered, named row on ApiDataBase. Summary joins Radek and Nazev, so a null Radek gives
''' " - Nazev", and writes are ignored.
''' </summary>
Public Class RadekDPHBlazor
    Inherits PridaTra.ApiDataBase

    Public Overrides Property Id As String

    Public Property Nazev As String

    Public Property Radek As Integer?

    Public Overrides Property Summary As String
        Get
            Return Radek & " - " & Nazev
        End Get
        Set(value As String)

        End Set
    End Property


    Public Overrides Property RowVersion As String
End Class
