''' <summary>
''' Holds one worker request for display: who asked for which worker task in which queue, its
''' timing, progress, status and related entity. Several properties are computed on read and ignore
''' assigned values (CompletedColor, IsSubmission, Summary), so setting them has no effect.
''' GetCompleted turns a nullable integer code into StatusEnum, that value is kept in Completed, and
''' CompletedColor passes it to GetCompletedColor.
''' </summary>
Public Class ApiWorkerRequest
    Inherits ApiDataBase
    Overrides Property Id As String
    Property SerialNr As Integer

    Property Timestamp As DateTimeOffset = DateTimeOffset.Now
    Property RequestDate As DateTimeOffset?
    Property StartDate As DateTimeOffset?
    Property CompleteDate As DateTimeOffset?
    Property UserId As Integer?
    Property Company As Integer?
    Property CompanyName As String
    Property UserName As String
    Property WorkerTaskId As Integer?
    Property WorkerTaskName As String
    Property QueueId As Integer?
    Property QueueName As String
    Property IsProcessed As Boolean
    Property Instance As String
    Property Progress As String
    Property Status As String
    Property StatusLog As String

    ''' <summary>
    ''' Splits StatusLog on "|" into separate entries, so "a|b" gives "a" and "b"; a value that
    ''' IsNullString rejects gives an empty list instead of failing.
    ''' </summary>
    Function GetStatusLogs() As IEnumerable(Of String)
        Dim Result As New List(Of String)
        If GlobalFunctions.IsNullString(StatusLog) = False Then
            Result = StatusLog.Split("|"c).ToList
        End If
        Return Result
    End Function

    Enum StatusEnum
        Unknown = -3
        None = -2
        Err = 0
        OK = 1
        Warning = -1
    End Enum
    Property Completed As StatusEnum = StatusEnum.None
    Shared Function GetCompleted(Stav As Integer?) As StatusEnum
        If Stav Is Nothing Then Return StatusEnum.None
        ' Stav is known to be non-null here; codes not listed, such as 5 or -3, fall to Unknown.
        Select Case Stav
            Case 0 : Return StatusEnum.Err
            Case -1 : Return StatusEnum.Warning
            Case 1 : Return StatusEnum.OK
            Case -2 : Return StatusEnum.None
            Case Else : Return StatusEnum.Unknown
        End Select
    End Function
    Property CompletedColor As String
        Get
            Return GetCompletedColor(Completed)
        End Get
        Set(value As String)
        End Set
    End Property

    Property Duration As Decimal?
    Property DurationString As String
    Property UserRequestCount As Integer
    Property EntityId As String
    Property EntityName As String
    Property EntityState As Integer?

    Property IsSubmission As Boolean
        Get
            ' Compares against the WorkerTaskId of freshly built query objects, and Or builds
            ' both; a null WorkerTaskId makes the test False.
            If WorkerTaskId = New NewPodaniQuery().WorkerTaskId Or
                WorkerTaskId = New DotazNaPodaniQuery().WorkerTaskId Then Return True Else Return False
        End Get
        Set(value As Boolean)
        End Set
    End Property

    Sub New()
    End Sub

    ''' <summary>
    ''' Err is red, Warning yellow, OK green; None and Unknown both get white.
    ''' </summary>
    Shared Function GetCompletedColor(Status As StatusEnum) As String
        Select Case Status
            Case StatusEnum.Err
                Return "#e62e00"
            Case StatusEnum.Warning
                Return "yellow"
            Case StatusEnum.OK
                Return "#00b33c"
            Case Else
                Return "white"
        End Select
    End Function

    Overrides Property Summary As String
        Get
            ' Setting Summary is ignored because it is always rebuilt from these two names.
            Return UserName & " - " & WorkerTaskName
        End Get
        Set(value As String)
        End Set
    End Property
    Overrides Property RowVersion As String
End Class
