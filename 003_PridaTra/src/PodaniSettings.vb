''' <summary>
''' Plain data holder with an integer Id, three string fields (Nazev, CilNazev, Cerifikat) and
''' nullable Integer fields, each of which may be Nothing.
''' </summary>
Public Class PodaniSettings
    Public Property Id As Integer
    Public Property DefualtEnumId As Integer?
    Public Property Nazev As String
    Public Property CilNazev As String
    Public Property Cerifikat As String
    Public Property TypPolozky As Integer?
    Public Property Email As Integer?
    Public Property Druh As Integer?
    Public Property Testovaci As Integer?
    Public Property Poznamka As Integer?
    Public Property MaCertifikat As Integer?
    Public Property Datum As Integer?
End Class
