' Data class of nullable short ids paired with dates, their string counterparts, and PriznaniDPH
' and KH dates and codes. Only PriznaniDPHSummary is computed; every other member is a plain
' auto-property.
Imports PridaTra

Public Class DokladAktBlazor
    Inherits ApiDataBase

    Property Vytvoril As Short?
    Property DatumVytvoreni As Date?
    Property Aktualizoval As Short?
    Property PoslAktualizace As Date?
    Property Zauctoval As Short?
    Property DatumUctovani As Date?

    Property VytvorilStr As String
    Property AktualizovalStr As String
    Property ZauctovalStr As String

    Property PriznaniDPH As Date?
    Property PriznaniDPHdruh As String
    Property PriznaniDPHCD As Integer?
    ''' <summary>
    ''' Returns Nothing when PriznaniDPHCD is null; otherwise it joins code and kind, so 3 and "R"
    ''' give "3 (R)". Assignments are discarded.
    ''' </summary>
    Property PriznaniDPHSummary As String
        Get
            Return If(PriznaniDPHCD Is Nothing, Nothing, $"{PriznaniDPHCD} ({PriznaniDPHdruh})")
        End Get
        Set(value As String)

        End Set
    End Property
    Property KH As Date?
    Property KHDruh As String
    Property EET As String

    Public Overrides Property Id As String
    Public Overrides Property Summary As String
    Public Overrides Property RowVersion As String

End Class
