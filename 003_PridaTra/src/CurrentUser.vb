' Holds one user's profile and preferences as a data object built on ApiDataBase: contact details,
' name, address, role flags, language, print and accounting settings and folder choice, each in a
' plain backing field with no side effects. Validation rules are declared as DataAnnotations
' attributes and take effect only when something runs a validator over the object. FullName is
' computed from LastName and FirstName, and Summary reuses it. The ILogItem members report the Id
' and fixed values, and their setters discard what they are given.
Imports System.ComponentModel.DataAnnotations
Imports System.Text


Public Class CurrentUser
    Inherits ApiDataBase
    Implements ILogItem
    ''' <summary>
    ''' Members carry explicit values 0 to 3, so reordering them does not change the integer stored
    ''' in Action.
    ''' </summary>
    Public Enum ActionEnum
        ZmenaKalendare = 0
        Zalogovat = 1
        Odhlasit = 2
        ClientIsKnown = 3
    End Enum
    Private _Id As String
    ''' <summary>
    ''' Overrides the base Id with a plain field; no format or uniqueness is checked here.
    ''' </summary>
    Public Overrides Property Id As String
        Get
            Return _Id
        End Get
        Set(value As String)
            _Id = value
        End Set
    End Property

    Private _PhoneNumber As String
    Public Property PhoneNumber() As String
        Get
            Return _PhoneNumber
        End Get
        Set(ByVal value As String)
            _PhoneNumber = value
        End Set
    End Property

    Private _Email As String
    ''' <summary>
    ''' The attribute marks the value as an email address only for a validator; the setter accepts
    ''' any string, including Nothing.
    ''' </summary>
    <EmailAddressAttribute()>
    Public Property Email() As String
        Get
            Return _Email
        End Get
        Set(ByVal value As String)
            _Email = value
        End Set
    End Property

    Private _FirstName As String
    ''' <summary>
    ''' Required and the 40-character limit apply under validation only; a 41-character name is
    ''' stored as given and reported as an error only when the object is validated.
    ''' </summary>
    <Required()>
    <StringLength(40, ErrorMessage:="First name max length is 40 characters")>
    Public Property FirstName() As String
        Get
            Return _FirstName
        End Get
        Set(ByVal value As String)
            _FirstName = value
        End Set
    End Property

    Private _LastName As String
    <Required()>
    <StringLength(40, ErrorMessage:="Last name max length is 40 characters")>
    Public Property LastName() As String
        Get
            Return _LastName
        End Get
        Set(ByVal value As String)
            _LastName = value
        End Set
    End Property

    ''' <summary>
    ''' Built on every read as LastName, a space, then FirstName, returned through the property's
    ''' implicit return variable; for LastName "Novak" and FirstName "Jan" it gives "Novak Jan". A
    ''' Nothing part appends nothing, so a missing first name yields "Novak " with a trailing space.
    ''' The setter discards the value, so assigning FullName has no effect.
    ''' </summary>
    Public Property FullName As String
        Get
            Dim strBuild = New StringBuilder()
            strBuild.Append(LastName)
            strBuild.Append(" ")
            strBuild.Append(FirstName)
            FullName = strBuild.ToString()
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Private _Action As ActionEnum
    Public Property Action() As CurrentUser.ActionEnum
        Get
            Return _Action
        End Get
        Set(ByVal value As CurrentUser.ActionEnum)
            _Action = value
        End Set
    End Property

    Private _UIColor As String
    Public Property UIColor() As String
        Get
            Return _UIColor
        End Get
        Set(ByVal value As String)
            _UIColor = value
        End Set
    End Property

    Private _UIColorName As String
    Public Property UIColorName() As String
        Get
            Return _UIColorName
        End Get
        Set(ByVal value As String)
            _UIColorName = value
        End Set
    End Property

    Private _Street As String
    Public Property Street() As String
        Get
            Return _Street
        End Get
        Set(ByVal value As String)
            _Street = value
        End Set
    End Property

    Private _City As String
    Public Property City() As String
        Get
            Return _City
        End Get
        Set(ByVal value As String)
            _City = value
        End Set
    End Property

    Private _PostalCode As String
    Public Property PostalCode() As String
        Get
            Return _PostalCode
        End Get
        Set(ByVal value As String)
            _PostalCode = value
        End Set
    End Property

    ''' <summary>
    ''' Role flags default to False until set.
    ''' </summary>
    Private _WorkerUser As Boolean
    Public Property WorkerUser() As Boolean
        Get
            Return _WorkerUser
        End Get
        Set(ByVal value As Boolean)
            _WorkerUser = value
        End Set
    End Property

    Private _ServiceCertificate As Boolean
    Public Property ServiceCertificate() As Boolean
        Get
            Return _ServiceCertificate
        End Get
        Set(ByVal value As Boolean)
            _ServiceCertificate = value
        End Set
    End Property

    Private _Language As String
    ''' <summary>
    ''' Required under validation, unlike the other preference codes below.
    ''' </summary>
    <Required()>
    Public Property Language() As String
        Get
            Return _Language
        End Get
        Set(ByVal value As String)
            _Language = value
        End Set
    End Property

    Private _LanguageName As String
    ''' <summary>
    ''' Each ...Name property is a separate field from its code counterpart; nothing in this class
    ''' keeps the two in step.
    ''' </summary>
    Public Property LanguageName() As String
        Get
            Return _LanguageName
        End Get
        Set(ByVal value As String)
            _LanguageName = value
        End Set
    End Property

    Private _PrintLanguage As String
    Public Property PrintLanguage() As String
        Get
            Return _PrintLanguage
        End Get
        Set(ByVal value As String)
            _PrintLanguage = value
        End Set
    End Property

    Private _PrintLanguageName As String
    Public Property PrintLanguageName() As String
        Get
            Return _PrintLanguageName
        End Get
        Set(ByVal value As String)
            _PrintLanguageName = value
        End Set
    End Property

    Private _AccountingPeriod As String
    Public Property AccountingPeriod() As String
        Get
            Return _AccountingPeriod
        End Get
        Set(ByVal value As String)
            _AccountingPeriod = value
        End Set
    End Property

    Private _AccountingPeriodName As String
    Public Property AccountingPeriodName() As String
        Get
            Return _AccountingPeriodName
        End Get
        Set(ByVal value As String)
            _AccountingPeriodName = value
        End Set
    End Property

    Private _ShowAccountingPeriod As Boolean
    Public Property ShowAccountingPeriod() As Boolean
        Get
            Return _ShowAccountingPeriod
        End Get
        Set(ByVal value As Boolean)
            _ShowAccountingPeriod = value
        End Set
    End Property

    Private _FolderMenu As String
    Public Property FolderMenu() As String
        Get
            Return _FolderMenu
        End Get
        Set(ByVal value As String)
            _FolderMenu = value
        End Set
    End Property

    Private _FolderMenuName As String
    Public Property FolderMenuName() As String
        Get
            Return _FolderMenuName
        End Get
        Set(ByVal value As String)
            _FolderMenuName = value
        End Set
    End Property

    Private _SelectedFolder As String
    Public Property SelectedFolder() As String
        Get
            Return _SelectedFolder
        End Get
        Set(ByVal value As String)
            _SelectedFolder = value
        End Set
    End Property

    Private _RowVersion As String
    ''' <summary>
    ''' Overrides the base RowVersion as an opaque string; this class neither sets nor compares it.
    ''' </summary>
    Public Overrides Property RowVersion() As String
        Get
            Return _RowVersion
        End Get
        Set(ByVal value As String)
            _RowVersion = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the computed FullName, so it follows name changes automatically; the setter ignores
    ''' its value.
    ''' </summary>
    Public Overrides Property Summary As String
        Get
            Return FullName
        End Get
        Set(ByVal value As String)
            ' not implemented
        End Set
    End Property

    ''' <summary>
    ''' Mirrors Id on read; assignments are discarded, so EntityId changes only through Id.
    ''' </summary>
    Public Property EntityId As String Implements ILogItem.EntityId
        Get
            Return Id
        End Get
        Set(ByVal value As String)
            'not implemented
        End Set
    End Property
    ''' <summary>
    ''' Fixed entity name, shared with CurrentUserEmail, so both kinds report under the same name.
    ''' </summary>
    Public Property EntityName As String Implements ILogItem.EntityName
        Get
            Return "Uzivatel"
        End Get
        Set(ByVal value As String)
            'not implemented
        End Set
    End Property
    ''' <summary>
    ''' Always Nothing here, whereas CurrentUserEmail supplies a fixed text.
    ''' </summary>
    Public Property LogMessage As String Implements ILogItem.LogMessage
        Get
            Return Nothing
        End Get
        Set(ByVal value As String)
            'not implemented
        End Set
    End Property
    ''' <summary>
    ''' False for this class, while CurrentUserEmail returns True.
    ''' </summary>
    Public Property IsDependent As Boolean Implements ILogItem.IsDependent
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
            'not implemented
        End Set
    End Property
End Class
