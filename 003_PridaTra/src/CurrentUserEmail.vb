''' <summary>
''' Holds one user's outgoing mail settings as an ApiDataBase data object: the SMTP server, port,
''' SSL choice, sender address and SMTP credentials, plus the send-by choice with its separate
''' display name, all in plain backing fields. Port and UseSSL are nullable, so an unset value stays
''' distinct from 0 or False. Summary gives UserName, or Id.ToString when UserName is Nothing. As an
''' ILogItem it reports its Id, the same entity name as CurrentUser, the fixed message "email
''' settings" and IsDependent True where CurrentUser reports False; every ILogItem setter and the
''' Summary setter discard their value.
''' </summary>
Public Class CurrentUserEmail
    Inherits ApiDataBase
    Implements ILogItem
    Private _Id As String
    Public Overrides Property Id As String
        Get
            Return _Id
        End Get
        Set(value As String)
            _Id = value
        End Set
    End Property
    Private _UserName As String
    Public Property UserName() As String
        Get
            Return _UserName
        End Get
        Set(ByVal value As String)
            _UserName = value
        End Set
    End Property

    Private _SendByMenu As String
    Public Property SendByMenu() As String
        Get
            Return _SendByMenu
        End Get
        Set(ByVal value As String)
            _SendByMenu = value
        End Set
    End Property

    Private _SendByMenuName As String
    Public Property SendByMenuName() As String
        Get
            Return _SendByMenuName
        End Get
        Set(ByVal value As String)
            _SendByMenuName = value
        End Set
    End Property

    Private _SMTPServer As String
    Public Property SMTPServer() As String
        Get
            Return _SMTPServer
        End Get
        Set(ByVal value As String)
            _SMTPServer = value
        End Set
    End Property

    Private _Port As System.Nullable(Of Integer)
    Public Property Port() As System.Nullable(Of Integer)
        Get
            Return _Port
        End Get
        Set(ByVal value As System.Nullable(Of Integer))
            _Port = value
        End Set
    End Property

    Private _UseSSL As System.Nullable(Of Boolean)
    Public Property UseSSL() As System.Nullable(Of Boolean)
        Get
            Return _UseSSL
        End Get
        Set(ByVal value As System.Nullable(Of Boolean))
            _UseSSL = value
        End Set
    End Property

    Private _UserEmail As String
    Public Property UserEmail() As String
        Get
            Return _UserEmail
        End Get
        Set(ByVal value As String)
            _UserEmail = value
        End Set
    End Property

    Private _SmtpUserName As String
    Public Property SmtpUserName() As String
        Get
            Return _SmtpUserName
        End Get
        Set(ByVal value As String)
            _SmtpUserName = value
        End Set
    End Property

    Private _Password As String
    Public Property Password() As String
        Get
            Return _Password
        End Get
        Set(ByVal value As String)
            _Password = value
        End Set
    End Property

    Private _RowVersion As String
    Public Overrides Property RowVersion() As String
        Get
            Return _RowVersion
        End Get
        Set(ByVal value As String)
            _RowVersion = value
        End Set
    End Property

    Public Overrides Property Summary As String
        Get
            Return If(UserName, Id.ToString)
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Public Property EntityId As String Implements ILogItem.EntityId
        Get
            Return Id
        End Get
        Set(ByVal value As String)
            'not implemented
        End Set
    End Property
    Public Property EntityName As String Implements ILogItem.EntityName
        Get
            Return "Uzivatel"
        End Get
        Set(ByVal value As String)
            'not implemented
        End Set
    End Property
    Public Property LogMessage As String Implements ILogItem.LogMessage
        Get
            Return "email settings"
        End Get
        Set(ByVal value As String)
            'not implemented
        End Set
    End Property
    Public Property IsDependent As Boolean Implements ILogItem.IsDependent
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
            'not implemented
        End Set
    End Property
End Class
