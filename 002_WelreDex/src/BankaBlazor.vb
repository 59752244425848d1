' Holds a bank with name, domestic flag, code and address reference plus its display name. Summary
' joins code and name, so KodBanky "K1" and Nazev "Alfa" give "K1 - Alfa".
Imports ODataAPI.Api
Imports PridaTra
Imports System.ComponentModel.DataAnnotations
Public Class BankaBlazor
    Inherits ApiDataBase


    Public Overrides Property Id As String

    Public Property Nazev As String
    Public Property Tuzemska As Boolean
    Public Property KodBanky As String
    Public Property Adresa As String

    Public Property AdresaNazev As String


    Public Overrides Property Summary As String
        Get
            Return KodBanky + " - " & Nazev
        End Get
        Set(value As String)
        End Set
    End Property


    Public Overrides Property RowVersion As String
End Class
