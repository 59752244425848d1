' Holds one closing record. Id is taken from the numeric key IdPK when that key is non-zero and
' from a stored string otherwise. Summary shows KDatu, and the ILogItem members log the record as
' "Uzaverka" under that same Id, with no message.
Imports PridaTra


''' <summary>
''' převzato ze DEV verze WELDERIXBack
''' </summary>
Public Class UzaverkaBlazor
    Inherits ApiDataBase
    Implements ILogItem

#Region "DB columns"

    ''' <summary>
    ''' Holds only what is assigned to Id, and is read back only while IdPK is 0.
    ''' </summary>
    Private Property m_Id As String
    Public Property Stav As Short?

    Public Property IdPK As Integer

    Public Property Datum As Date?

    Public Property Uzivatel As Short?

    Public Property Firma As Short?

    Public Property Sklad As Integer?

    Public Property Hodnota As Decimal?

    Public Property Oznaceni As String

    Public Property RegletaOd As Date?

    Public Property SkupinaSkladu As Integer?

    ''' <summary>
    ''' Unlike Datum, KDatu is not nullable, so Summary always has a date to format.
    ''' </summary>
    Public Property KDatu As Date

#End Region

#Region "cizi klice"

    Public Property SkladOznaceni As String
    Public Property UzivatelNazev As String
    Public Property StavNazev As String

#End Region

    Public Overrides Property Summary As String
        Get
            ' Formats the date with the current culture, and gives the default Date value if KDatu
            ' was never set.
            Return KDatu.ToString()
        End Get
        Set(value As String)
        End Set
    End Property
    Public Overrides Property RowVersion As String

    ''' <summary>
    ''' Id, not the date shown by the public Summary. Nothing reads this private member.
    ''' </summary>
    Private Property ILogItem_Summary As String
        Get
            Return Id
        End Get
        Set(value As String)
        End Set
    End Property

    Property EntityId As String Implements ILogItem.EntityId
        Get
            ' Follows the IdPK rule in the Id getter.
            Return Id
        End Get
        Set(value As String)
        End Set
    End Property

    Property EntityName As String Implements ILogItem.EntityName
        Get
            Return "Uzaverka"
        End Get
        Set(value As String)
        End Set
    End Property

    Property LogMessage As String Implements ILogItem.LogMessage
        Get
            Return Nothing
        End Get
        Set(value As String)
        End Set
    End Property

    Property IsDependent As Boolean Implements ILogItem.IsDependent
        Get
            Return False
        End Get
        Set(value As Boolean)
        End Set
    End Property

    Public Overrides Property Id As String
        Get
            ' IdPK 42 gives "42" whatever m_Id holds. IdPK 0 with Id set to "abc" gives "abc".
            ' Setting Id never changes IdPK, so once IdPK is non-zero the setter has no visible
            ' effect.
            Return If(IdPK = 0, m_Id, CStr(Me.IdPK))
        End Get
        Set(value As String)
            m_Id = value
        End Set
    End Property
End Class
