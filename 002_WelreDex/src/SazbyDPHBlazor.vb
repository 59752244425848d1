' Describes a named entry on ApiDataBase with an optional PlatiOd and PlatiDo range and a country
' code and name.
Imports PridaTra

Public Class SazbyDPHBlazor
    Inherits ApiDataBase


    Public Overrides Property Id As String

    Public Property Nazev As String

    Public Property PlatiOd As Date?

    Public Property PlatiDo As Date?

    Public Property Zeme As String

    Public Property ZemeNazev As String

    Public Overrides Property Summary As String
        Get
            ' Assignments are discarded. Nazev "A" with a null ZemeNazev gives "A ()", because &
            ' treats Nothing as empty.
            Return Nazev & " (" & ZemeNazev & ")"
        End Get
        Set(value As String)

        End Set
    End Property


    Public Overrides Property RowVersion As String
End Class
