' Models one ZamekEnum kind with its Nazev and an optional Datum. Id is derived from Typ and not
' stored, so records with the same Typ share an Id. Uroven is fixed at UrovenZamkuDokladu.Doklad.
' Summary appends the date when one is present.
Imports PridaTra

Public Class ZamekBlazor
    Inherits ApiDataBase

    Public Enum ZamekEnum
        Zamek_dokladu = 1
        Zamek_skladu = 2
        Zamek_slozky = 3
        Uzaverka_skladu = 4
        Zamek_skladu_prijmu = 6
        Zamek_DPH = 7
        Zamek_KH = 8
        Ucetni_zaverka = 9
        Zamek_Aplikace = 10
        Rocni_Zaverka = 11
        Uzaverka_pokladny = 12
        Slozka_Pro_Cteni = 13
    End Enum

    Public Overrides Property Id As String
        Get
            ' Converts the enum's underlying number to text; for example, Zamek_DPH gives "7". The
            ' values skip 5, so no member yields "5".
            Return Convert.ToInt32(Me.Typ).ToString()
        End Get
        Set(value As String)

        End Set
    End Property

    Public Property Nazev As String
    Public Property Datum As Date?
    Public Property Typ As ZamekEnum

    Public Property Uroven As UrovenZamkuDokladu
        Get
            Return UrovenZamkuDokladu.Doklad
        End Get
        Set(value As UrovenZamkuDokladu)

        End Set
    End Property

    Public Overrides Property Summary As String
        Get
            Dim r As String = ""
            ' Without a Datum, r stays empty and Summary is just Nazev. The d and M specifiers
            ' leave day and month unpadded.
            If Me.Datum.HasValue Then
                r = " - " & String.Format("{0:d.M. yyyy}", Me.Datum)
            End If
            Return Me.Nazev & r
        End Get
        Set(value As String)

        End Set
    End Property
    Public Overrides Property RowVersion As String
End Class
