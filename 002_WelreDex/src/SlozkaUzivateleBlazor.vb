' Holds a folder row as seen by a user, with numeric keys next to their display texts. Only Barva
' and Summary are computed, and both ignore assigned values.
Imports PridaTra

Public Class SlozkaUzivateleBlazor
    Inherits ApiDataBase
    Public Property DruhDokladuES As Integer
    Public Property Nazev As String
    Public Property Mena As Short?
    Public Property UcetniObdobi As Short?
    Public Property Firma As Short?
    Public Property ZamekDo As Date?
    Public Property Poradi As Short?
    Public Property FirmaId As Short?
    Public Property DruhDokladuE As String
    Public Property Mena1 As String
    Public Overridable Property Slozka2 As Integer
    Public Property Barva As String
        Get
            Return DruhDokladuESBlazor.GetColorType(Me.DruhDokladuES)
        End Get
        Set(value As String)

        End Set
    End Property
    Public Property KodISO As String
    Public Property Kod As String
    Public Property OznaceniUO As Integer?
    Public Overrides Property Id As String

    ''' <summary>
    ''' Summary joins Kod and Nazev with one space, so Kod "A1" and Nazev "Cash" give "A1 Cash". A
    ''' Nothing Kod leaves a leading space, because &amp; treats Nothing as an empty string.
    ''' </summary>
    Public Overrides Property Summary As String
        Get
            Return Me.Kod & " " & Me.Nazev
        End Get
        Set(value As String)

        End Set
    End Property

    Public Overrides Property RowVersion As String


End Class
