' Carries one record with Doklad, CisloDokladu, Konto and KontoNazev, the MD and Dal amounts with
' their MDD and DalD counterparts and MenaOznaceni, plus StrediskoOznaceni, CinnostOznaceni,
' ZakazkaNazev, address and Poznamka fields. Several fields carry ToExport(Hide:=True). VSymstr
' exposes VSym as a Long? through GlobalFunctions conversions, and Summary shows CisloDokladu.
Imports PridaTra

Public Class ZauctovanyDokladBlazor
    Inherits ApiDataBase

    Public Overrides Property Id As String
    <ToExport(Hide:=True)>
    Public Property Doklad As Long
    Public Property DruhDokladuESkod As String
    Public Property CisloDokladu As Integer?
    <ToExport(Hide:=True)>
    Public Property Konto As Decimal?
    Public Property KontoNazev As String

    Public Property MD As Decimal?
    Public Property Dal As Decimal?
    Public Property StrediskoOznaceni As Integer?
    Public Property CinnostOznaceni As Integer?
    Public Property ZakazkaNazev As String
    <ToExport(Hide:=True)>
    Public Property Adresa As String
    Public Property MDD As Decimal?
    Public Property DalD As Decimal?
    Public Property MenaOznaceni As String
    Public Property AdresaNazev As String
    Public Property Poznamka As String
    <ToExport(Hide:=True)>
    Public Property DatumUctovani As Date?
    <ToExport(Hide:=True)>
    Public Property VSym As Decimal?

    ''' <summary>
    ''' VSymstr stores nothing of its own: reads convert VSym, and writes overwrite VSym through
    ''' GlobalFunctions.
    ''' </summary>
    Public Property VSymstr As Long?
        Get
            Return GlobalFunctions.ConvertToLong(Me.VSym)
        End Get
        Set(ByVal value As Long?)
            Me.VSym = GlobalFunctions.ConvertToDecimal(value)
        End Set
    End Property

    Public Property suma As Decimal?

    Public Overrides Property Summary As String
        Get
            ' The ?. operator yields Nothing when CisloDokladu has no value, so Summary becomes
            ' Nothing rather than an empty string.
            Return Me.CisloDokladu?.ToString()
        End Get
        Set(value As String)

        End Set
    End Property
    Public Overrides Property RowVersion As String
End Class
