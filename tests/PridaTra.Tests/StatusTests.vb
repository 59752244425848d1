''' <summary>
''' Tests the colour and state mappings of worker requests, notifications, filings and card colours.
''' It also covers ApiUser permission matching, and the entity warning string built by AddWarrning
''' and read back by GetWarrnings.
''' </summary>
Public Class StatusTests
    <Theory>
    <InlineData(1, ApiWorkerRequest.StatusEnum.OK, "#00b33c")>
    <InlineData(0, ApiWorkerRequest.StatusEnum.Err, "#e62e00")>
    <InlineData(-1, ApiWorkerRequest.StatusEnum.Warning, "yellow")>
    <InlineData(5, ApiWorkerRequest.StatusEnum.Unknown, "white")>
    Public Sub WorkerStatusMapsToStateAndColour(stav As Integer, state As ApiWorkerRequest.StatusEnum, colour As String)
        ' GetCompleted maps 1 to OK, 0 to Err and -1 to Warning. Any other number, such as 5, maps
        ' to Unknown.
        Dim r As New ApiWorkerRequest With {.Completed = ApiWorkerRequest.GetCompleted(stav)}
        Assert.Equal(state, r.Completed)
        Assert.Equal(colour, r.CompletedColor)
        ' ApiNotification takes its colour from a Short Status and must match
        ' ApiWorkerRequest.CompletedColor for the same number.
        Assert.Equal(colour, New ApiNotification With {.Status = CShort(stav)}.Color)
    End Sub

    <Fact>
    Public Sub WorkerRequestShowsLogStepsAndSubmissionKind()
        Dim r As New ApiWorkerRequest With {.StatusLog = "Start||Konec", .WorkerTaskId = 1006}
        ' StatusLog is split on "|" with empty parts kept, so "Start||Konec" gives three steps.
        Assert.Equal({"Start", "", "Konec"}, r.GetStatusLogs())
        ' WorkerTaskId 1006 marks the request as a submission.
        Assert.True(r.IsSubmission)
        Assert.Equal(ApiWorkerRequest.StatusEnum.None, ApiWorkerRequest.GetCompleted(Nothing))
        ' A notification with its default Status shows the same colour as status 0.
        Assert.Equal("#e62e00", New ApiNotification().Color)
    End Sub

    <Theory>
    <InlineData(0, "#009900")>
    <InlineData(5, "#0066ff")>
    <InlineData(2, "#ff8000")>
    Public Sub FilingStatusColour(stav As Integer, colour As String)
        ' GetBarva gives 0 "#009900", 5 "#0066ff" and 2 "#ff8000".
        Assert.Equal(colour, CStr(PodaniBlazor.GetBarva(stav)))
    End Sub

    <Theory>
    <InlineData("Write", True)>
    <InlineData("write", False)>
    <InlineData("Read;Write", False)>
    <InlineData(" ", True)>
    Public Sub PermissionMatchesWholeEntryExactly(permission As String, expected As Boolean)
        ' Permissions is a ";"-separated list compared case-sensitively by whole entry. "write"
        ' and the full string "Read;Write" both fail.
        Assert.Equal(expected, New ApiUser With {.Permissions = "Read;Write"}.HasPermission(permission))
    End Sub

    <Fact>
    Public Sub UserWithoutPermissionsIsRefused()
        ' A user whose Permissions were never set has no permission.
        Assert.False(New ApiUser().HasPermission("Read"))
    End Sub

    <Fact>
    Public Sub EntityWarningsAndValidationFieldsRoundTrip()
        Dim e As New AresBlazor
        e.AddWarrning("Nazev", "Příliš dlouhý|")
        e.AddWarrning("Nazev", "Prázdný")
        e.AddWarrning(Nothing, "Obecně")
        e.AddValidationField("ICO")
        e.AddValidationField("ICO")
        ' Fields are joined by "|", a field and its messages by "§", and messages by "*". A
        ' Nothing field is stored as "all", and a "|" inside a message is dropped so it cannot
        ' break the format.
        Assert.Equal("Nazev§Příliš dlouhý*Prázdný|all§Obecně", e.WarningString)
        Assert.Equal({"Příliš dlouhý", "Prázdný"}, e.GetWarrnings()("Nazev"))
        Assert.True(e.HasWarrnings())
        ' Adding the same validation field twice keeps one entry.
        Assert.Equal({"ICO"}, e.GetValidationFields())
        e.WarningString = ""
        ' An empty WarningString means no warnings.
        Assert.False(e.HasWarrnings())
    End Sub
End Class
