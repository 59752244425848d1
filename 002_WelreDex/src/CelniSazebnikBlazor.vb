' Holds a customs tariff entry with a required numeric Kod, Nazev and a unit. Summary groups the
' digits of Kod, so Kod 1234567890123 with Nazev "X" gives "123 456 789 0123 - X".
Imports ODataAPI.Api
Imports System.ComponentModel.DataAnnotations
Imports PridaTra
Public Class CelniSazebnikBlazor
    Inherits ApiDataBase

    Public Overrides Property Id As String
    <Required>
    Public Property Kod As Decimal
    <Required>
    Public Property Nazev As String

    Public Property Jednotka As String
    Public Overrides Property Summary As String
        Get
            Return String.Format("{0:### ### ### ####}", Kod) + " - " + Nazev
        End Get
        Set(value As String)
        End Set
    End Property


    Public Overrides Property RowVersion As String


End Class
