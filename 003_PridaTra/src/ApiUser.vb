' Holds a signed-in user's profile, settings and permission list as an ApiDataBase record, with
' the B2C identity as its Id, the user name as its Summary, and permission checks against a
' semicolon-separated Permissions string.
Imports System.ComponentModel.DataAnnotations

Public Class ApiUser
    Inherits ApiDataBase

    Public Property B2CUser As String
    Public Property Language As String
    Public Property PrintLanguage As String
    Public Property SelectedFolder As Integer?
    Public Property AccountingPeriod As Integer?
    Public Property Menu As Integer
    Public Property UIColor As String
    Public Property Login As String
    Public Property AppName As String
    Public Property ApiName As String
    Public Property ShowTroubles As Boolean
    Public Property ClientIsNew As Boolean
    Public Property ClientAppId As Integer?
    Public Property UserName As String
    Public Property LocalId As String
    Public Property UserId As Integer
    Public Property CompanyName As String
    Public Property MSAccount As String
    Public Property EmailMode As GlobalFunctions.SendByEnum
    Public Property CompanyId As Integer
    Public Property VATPayer As Boolean
    Public Property LogOut As Long
    Public Property Expiration As Long
    Public Property Version As Long
    Public Property Permissions As String
    Public Property WorkerUser As Boolean
    Public Property UserRequestCount As Integer
    Public Property NotificationCount As Integer
    ''' <summary>
    ''' Id only mirrors B2CUser; values assigned to it are discarded.
    ''' </summary>
    Public Overrides Property Id As String
        Get
            Return B2CUser
        End Get
        Set(value As String)

        End Set
    End Property
    Public Overrides Property Summary As String
        Get
            Return UserName
        End Get
        Set(value As String)

        End Set
    End Property

    Public Overrides Property RowVersion As String

    ''' <summary>
    ''' An empty or whitespace-only request is always granted; otherwise an empty or whitespace
    ''' Permissions denies it. Matching is exact and case-sensitive with no trimming, so Permissions
    ''' "read;write" grants "write" but not "Write" or " write".
    ''' </summary>
    Public Function HasPermission(Permission As String) As Boolean
        Dim m = Permission

        If String.IsNullOrEmpty(m) Then
            Return True
        ElseIf String.IsNullOrWhiteSpace(m) Then
            Return True
        ElseIf String.IsNullOrEmpty(Permissions) Then
            Return False
        ElseIf String.IsNullOrWhiteSpace(Permissions) Then
            Return False
        End If

        ' Removing semicolons keeps the request within one entry, so "read;write" becomes
        ' "readwrite" and fails against the list above.
        m = m.Replace(";", "")

        Return Permissions.Split(";"c).Where(Function(e) e = m).Any
    End Function
End Class
