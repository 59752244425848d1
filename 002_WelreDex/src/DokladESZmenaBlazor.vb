''' <summary>
''' Carries changed field values for the entity reported as DokladESBlazor, with change handling
''' inherited from PridaTra.EntityChange. The constructor gives each instance a new GUID string as
''' its Id, and the other properties are plain settable values.
''' </summary>
Public Class DokladESZmenaBlazor
    Inherits PridaTra.EntityChange

    Sub New()
        ' Each change starts with its own identifier, though callers can still overwrite Id.
        Id = Guid.NewGuid.ToString()
    End Sub
    Public Overrides Property Id As String

    Public Overrides Property BlazorEntityName As String
        Get
            ' The setter ignores its value, so this name never changes.
            Return "DokladESBlazor"
        End Get
        Set(value As String)

        End Set
    End Property

    Public Property SazbyDPH As String

    ''' <summary>
    ''' Rozdělení textové pole
    ''' </summary>
    Public Property RadekDPH As String

    Public Property DruhDanovehoDokladu As String

    Public Property Narok As String

    Public Property Prijemce As String
    Public Property ZpusobPlatby As String

    ''' <summary>
    ''' Datum splatnosti daňového dokladu
    ''' </summary>
    Public Property DatumSplatnosti As Date?

    Public Property JeVydany As Boolean
    ''' <summary>
    ''' Data z adresáře - Záložka platná pro DPH
    ''' </summary>
    Public Property JePlatceDPH As Boolean?

    Public Property Datum As Date?
    Public Property Kurs As Decimal?
    Public Property BankovniUcet As String
    Public Property Cenik As String
End Class
