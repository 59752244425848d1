Imports PridaTra

Public Class VyseSazbyDPHBlazor
    Inherits ApiDataBase

    Public Overrides Property Id As String
    ''' <summary>
    ''' Setting Nazev is the only way to change what Summary reports, because Summary has no storage
    ''' of its own.
    ''' </summary>
    Public Property Nazev As String

    ''' <summary>
    ''' Always returns Nazev. Assignments are discarded.
    ''' </summary>
    Public Overrides Property Summary As String
        Get
            Return Nazev
        End Get
        Set(value As String)
        End Set
    End Property

    ''' <summary>
    ''' A plain auto-property override that keeps whatever string is assigned, unchecked.
    ''' </summary>
    Public Overrides Property RowVersion As String
End Class
