' Describes one message logged by a worker request: its severity Level, creation time and
' duration, an optional linked entity or blob file, and the sending user, with display color and
' Summary computed from these.
Imports System.ComponentModel.DataAnnotations

Public Class ApiWorkerMessage
    Inherits ApiDataBase
    Public Overrides Property Id As String

    Public Property Level As ApiWorkerRequest.StatusEnum

    ''' <summary>
    ''' The color is looked up from Level through ApiWorkerRequest.GetCompletedColor; assigned
    ''' values are discarded.
    ''' </summary>
    Public Property LevelColor As String
        Get
            Return ApiWorkerRequest.GetCompletedColor(Level)
        End Get
        Set(value As String)

        End Set
    End Property

    Public Property CreationDate As DateTimeOffset?
    Public Property Duration As Decimal
    Public Property Message As String
    Public Property EntityId As Long?
    Public Property EntityState As Long?
    Public Property BlobFileId As Integer?
    Public Property BlobFileString As String
    Public Property UserId As Integer
    Public Property UserName As String

    ''' <summary>
    ''' Example: UserName "admin" and Message "Done" give "admin - Done".
    ''' </summary>
    Public Overrides Property Summary As String
        Get
            Return UserName & " - " & Message
        End Get
        Set(value As String)

        End Set
    End Property

    Public Overrides Property RowVersion As String
End Class
