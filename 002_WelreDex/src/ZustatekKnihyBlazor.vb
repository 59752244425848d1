' Holds the Obrat, ObratMenaFirmy and PocatecniStav figures for one MenaNazev. It also has three
' error flags, an ErrMessage and an optional UzaverkaPokladny date. Summary shows MenaNazev only.
Imports PridaTra

Public Class ZustatekKnihyBlazor

    Inherits ApiDataBase

    Public Overrides Property Id As String

    Public Property MenaNazev As String

    Public Property Obrat As Decimal?
    Public Property ObratMenaFirmy As Decimal?
    Public Property PocatecniStav As Decimal?

    Public Property ErrNastaveni As Boolean
    Public Property ErrPocStav As Boolean
    Public Property ErrMena As Boolean
    Public Property ErrMessage As String

    Public Property IsError As Boolean
        Set(value As Boolean)

        End Set
        Get
            ' Returns True when any of the three flags is set. Or on Booleans evaluates all three
            ' operands, and any value written to IsError is discarded.
            Return Me.ErrNastaveni Or Me.ErrPocStav Or Me.ErrMena
        End Get
    End Property

    Public Property UzaverkaPokladny As Date?

    Public Overrides Property Summary As String
        Get
            Return MenaNazev
        End Get
        Set(value As String)

        End Set
    End Property
    Public Overrides Property RowVersion As String
End Class
