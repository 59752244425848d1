Imports PridaTra


''' <summary>
''' Overrides Id, Summary and RowVersion from ApiDataBase as plain stored auto-properties.
''' </summary>
Public Class UzaverkaUmisteniBlazor
    Inherits ApiDataBase
    Public Overrides Property Id As String

    Public Overrides Property Summary As String

    Public Overrides Property RowVersion As String
End Class
