' Describes a payment method with flags, a nullable DruhPlatby code and Konto fields; Summary
' returns Nazev and ignores assignments. The shared GetColor maps a DruhPlatbyEnum value to a
' color name without needing an instance.
Imports System.ComponentModel.DataAnnotations
Imports PridaTra

Public Class ZpusobPlatbyBlazor
    Inherits ApiDataBase
    Public Overrides Property Id As String
    <Required>
    Public Property Nazev As String
    Public Property PlatbaDosleFaktury As Boolean
    Public Property ZaokrouhleniDoDPH As Boolean
    Public Property PlatebniKarta As Boolean
    ''' <summary>
    ''' 1=doklad je hotově placen, 2=platba kartou, 3=odvod hotovosti
    ''' </summary>
    ''' <returns>číslo typu platby, null pokud je platba na faktuře</returns>
    Public Property DruhPlatby As Short?
    Public Property KontoOznaceni As String
    Public Property DruhPlatbyNazev As String
    Public Property Konto As String
    Public Overrides Property Summary As String
        Get
            Return Nazev
        End Get
        Set(value As String)
        End Set
    End Property
    Public Overrides Property RowVersion As String
    ''' <summary>
    ''' Odvod, Kartou and Hotove map to red, blue and green; every other enum value, including an
    ''' undefined number cast to the enum, falls to black. A null DruhPlatby cannot be passed until
    ''' a value is chosen for it.
    ''' </summary>
    Public Shared Function GetColor(druh As DruhPlatbyEnum) As String
        Select Case druh
            Case DruhPlatbyEnum.Odvod
                Return "red"
            Case DruhPlatbyEnum.Kartou
                Return "blue"
            Case DruhPlatbyEnum.Hotove
                Return "green"
            Case Else
                Return "black"
        End Select
    End Function
End Class
