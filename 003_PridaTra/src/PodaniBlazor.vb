''' <summary>
''' Represents one Podani record as an ApiDataBase item: raw codes and dates sit beside ready-made
''' display strings, nullable values may be absent, and the ui-prefixed flags hold per-item action
''' switches. Barva is computed on each read by passing the Short Stav, widened to Integer, to the
''' shared GetBarva. GetBarva maps status codes 0, 1, 3, 4 and 5 to fixed hex colours, and any other
''' code, including 2 or a negative value, falls to "#ff8000"; for example, Stav 3 yields "#00C3C4".
''' Summary joins TypOznaceni, a space and Id on each read, so TypOznaceni "A" and Id "7" give "A
''' 7", and Nothing in either part counts as an empty string.
''' </summary>
Public Class PodaniBlazor
    Inherits ApiDataBase

    Public Overrides Property Id As String

    Public Property Typ As Integer
    Public Property TypOznaceni As String
    Public Property TypNazev As String
    Public Property PuvodniPodani As Integer?
    Public Property Cil As Integer?
    Public Property CilNazev As String
    Public Property DatumString As String
    Public Property DruhEnumId As Integer?
    Public Property DruhNazev As String
    Public Property MaPolozky As Boolean?
    Public Property Stav As Short
    Public Property StavOznaceni As String
    Public Property XMLVytvorenoUzivatelem As Short?
    Public Property UzivatelNazev As String
    Public Property DatumVytvoreni As Date?
    Public Property PodepsanoCertifikatem As String
    Public Property EmailString As String
    Public Property Testovaci As Boolean?
    Public Property TestovaciString As String
    Public Property RucneUpraveno As Boolean?
    Public Property UpravenoString As String
    Public Property DetailNazev As String
    Public Property PuvodniPodaniString As String
    Public Property RokFilter As Integer?
    Public Property DatumOrderBy As Date?
    Public Property CId As String
    Public Property XmlString As String

    Public Property uiVytvorit As Boolean?
    Public Property uiOdeslat As Boolean?
    Public Property uiDotazNaPodani As Boolean?
    Public Property uiUlozitJako As Boolean?
    Public Property uiUpravit As Boolean?
    Public Property uiZmenaStavu As Boolean?

    Public Property Barva As String
        Get
            Return GetBarva(Stav)
        End Get
        Set(value As String)

        End Set
    End Property

    Public Shared Function GetBarva(Stav As Integer)
        Select Case Stav
            Case 0 ''Rozpracováno
                Return "#009900"
            Case 1 ''Čistá verze
                Return "#3F00DD"
            Case 3 ''Podepsáno
                Return "#00C3C4"
            Case 4 '''vyexportováno
                Return "#FFC91E"
            Case 5 ''připraveno
                Return "#0066ff"
            Case Else
                Return "#ff8000"

        End Select
    End Function
    Public Overrides Property Summary As String
        Get
            Return TypOznaceni & " " & Id
        End Get
        Set(value As String)

        End Set
    End Property

    Public Overrides Property RowVersion As String
End Class
