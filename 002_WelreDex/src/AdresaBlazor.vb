' Holds one address-book record as an editable entity, using validation attributes to mark
' required fields and cap text lengths. It reports itself to logging through ILogItem under the
' fixed name "Adresa", with its own Id. Create builds a new record from an AresBlazor result, and
' Update copies the same fields into an existing record. Both reject a null source and stamp
' DatumAres. SetComboDetail appends a tax identifier and location lines to a list the caller
' supplies. Setters of the computed properties discard what is assigned.
Imports System.ComponentModel.DataAnnotations
Imports PridaTra

Public Class AdresaBlazor
    Inherits EntityChange
    Implements ILogItem

    <ToExport(Hide:=True)>
    Overrides Property Id As String

    <Required>
    <StringLength(200, ErrorMessage:="Name max length is 200 characters")>
    Property Nazev As String

    <StringLength(60, ErrorMessage:="Ulice max length is 60 characters")>
    Property JmenoUlice As String

    <StringLength(10, ErrorMessage:="Číslo orient. max length is 10 characters")>
    Property CisloOri As String

    Property CisloPop As Integer?

    Property Mesto As String

    Property Oblast As String

    Property PSC As String

    <EmailAddress>
    Property Email As String

    Property DatovaSchranka As String

    Property Ico As String

    Property Dic As String

    Property Poznamka As String

    Property Kod As String

    Property Kategorie As String

    Property ObchodniZona As String

    Property SplatnostFaktury As Short?

    Property WWW As String

    Property Doprava As Short?

    Property ProdejniCenaNaDL As Boolean

    Property Blokace As Boolean

    Property PlatceDPH As Boolean?

    Property ZarazeniDPH As Integer?

    <Required>
    <ToExport(Hide:=True)>
    Property Slozka As String

    <ToExport(Hide:=True)>
    Property VychoziBankovniUcet As String

    <ToExport(Hide:=True)>
    Property Cenik As String

    <ToExport(Hide:=True)>
    Property KontoOdberatele As String

    <ToExport(Hide:=True)>
    Property ZpusobPlatby As String

    <ToExport(Hide:=True)>
    Property Zeme As String

    Property DatumAres As DateTimeOffset?

    Property AresServiceOff As Short?

    Property ZemeNazev As String

    Property ZpusobPlatbyNazev As String

    Property CenikNazev As String

    <ToExport(Hide:=True)>
    Property Ulice As String

    Property AdresarNazev As String

    Property KontoOdberateleOzanceni As String


    Public Overrides Property Summary As String
        Get
            ' VB's & treats Nothing as an empty string, so Nazev "Alfa" with Dic Nothing yields
            ' "Alfa " with a trailing space rather than throwing.
            Return Nazev & " " & Dic
        End Get
        Set(value As String)

        End Set
    End Property

    Public Overrides Property RowVersion As String

    Public Property EntityId As String Implements ILogItem.EntityId
        Get
            ' The setter discards its value, so the logged identity always follows Id.
            Return Me.Id
        End Get
        Set(value As String)

        End Set
    End Property

    Public Property EntityName As String Implements ILogItem.EntityName
        Get
            Return "Adresa"
        End Get
        Set(value As String)

        End Set
    End Property

    Public Property LogMessage As String Implements ILogItem.LogMessage
        Get
            ' No message and IsDependent False mean log entries stand for the address itself
            ' rather than for a parent entity.
            Return Nothing
        End Get
        Set(value As String)

        End Set
    End Property

    Public Property IsDependent As Boolean Implements ILogItem.IsDependent
        Get
            Return False
        End Get
        Set(value As Boolean)

        End Set
    End Property
    Enum AdresaAkce
        None = 0
        DoplnitUcty = 1
        Aktualizovat = 2
        AktualizovatPouzeAdresu = 3
    End Enum

    ''' <summary>
    ''' Akce holds one of the AdresaAkce values above, and None (0) is its default until set.
    ''' </summary>
    Overloads Property Akce As AdresaAkce

    Overrides Property BlazorEntityName As String
        Get
            Return "AdresaBlazor"
        End Get
        Set(value As String)

        End Set
    End Property

    Public Shared Function Create(ares As AresBlazor) As AdresaBlazor
        If ares Is Nothing Then
            Throw New ArgumentNullException(NameOf(ares))
        End If
        Dim res As New AdresaBlazor
        res.Update(ares)
        Return res
    End Function

    Public Sub Update(ares As AresBlazor)
        If ares Is Nothing Then
            Throw New ArgumentNullException(NameOf(ares))
        End If
        ' Each field is overwritten unconditionally, so a Nothing value in the ARES record clears
        ' the stored one. Street text goes to JmenoUlice, not Ulice.
        Ico = CStr(ares.ICO)
        Dic = ares.DIC
        JmenoUlice = ares.Ulice
        Oblast = ares.Oblast
        PSC = ares.PSC
        Mesto = ares.Mesto
        Nazev = ares.Nazev
        PlatceDPH = ares.JePlatceDPH
        CisloPop = ares.CisloPopisne
        CisloOri = ares.CisloOrientacni
        ' DatumAres is the local time of copying, with its offset, not a time taken from the
        ' source record.
        DatumAres = DateTimeOffset.Now

    End Sub

    ''' <summary>
    ''' DIČ takes precedence over IČ. For example, Dic "" and Ico "123" add "IČ:123", and Dic "CZ1"
    ''' adds only "DIČ:CZ1". Ulice, Mesto and PSC are then always appended, even when they are empty
    ''' or Nothing.
    ''' </summary>
    Public Overrides Sub SetComboDetail(lst As List(Of String))
        If Dic.IsNullString Then
            If Not Ico.IsNullString Then
                lst.Add("IČ:" & Ico)
            End If
        Else
            lst.Add("DIČ:" & Dic)
        End If
        lst.Add(Ulice)
        lst.Add(Mesto)
        lst.Add(PSC)
    End Sub

End Class
