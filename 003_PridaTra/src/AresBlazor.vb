''' <summary>
''' Holds a company's registry and address details as an entity change. Cislo is computed from the
''' two house numbers, and BlazorEntityName is a fixed name.
''' </summary>
Public Class AresBlazor
    Inherits EntityChange

    Sub New()

    End Sub

    Overrides Property Id As String
    Property KodAdresnihoMista As Long?
    Property Nazev As String
    Property ICO As Integer
    Property DIC As String
    Property JePlatceDPH As Boolean
    Property Mesto As String
    Property CastObce As String
    Property Oblast As String
    Property Ulice As String
    ReadOnly Property Cislo As String
        Get
            ' With no CisloPopisne, CisloOrientacni is returned alone; with both, "12" and "3a"
            ' give "12/3a"; with only CisloPopisne, "12".
            If GlobalFunctions.IsNothing(CisloPopisne) Then Return CisloOrientacni
            If Not GlobalFunctions.IsNothing(CisloOrientacni) Then Return CStr(CisloPopisne) & "/" & CisloOrientacni
            Return CisloPopisne?.ToString()
        End Get
    End Property
    Property CisloPopisne As Integer?
    Property CisloOrientacni As String
    Property PSC As String
    Property KodZeme As String
    Property AddressId As String
    Property NewAddress As Boolean
    Property InsertBankAccounts As Boolean

    Overrides Property Summary As String
    Overrides Property RowVersion As String
    Overrides Property BlazorEntityName As String
        Get
            ' Setting this is ignored.
            Return "AresBlazor"
        End Get
        Set(value As String)
        End Set
    End Property
End Class
