' Represents a named address directory, whose Summary is just Nazev. Assignments to Summary are
' discarded.
Imports System.ComponentModel.DataAnnotations
Imports PridaTra

Public Class AdresarBlazor
    Inherits ApiDataBase

    Overrides Property Id As String
    Property Nazev As String

    Public Overrides Property RowVersion As String

    Public Overrides Property Summary As String
        Get
            Return Nazev
        End Get
        Set(value As String)

        End Set
    End Property

End Class
