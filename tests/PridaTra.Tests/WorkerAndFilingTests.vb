''' <summary>
''' Tests query and filing helpers. ValidateForExport reports required export properties that are
''' neither set nor cancelled. Each worker query type round-trips through the parameter string with
''' its WorkerTaskId. PodaniCreator builds an ELDP filing whose header, items, HTML and detail text
''' are checked. IsNewPodaniRequest recognises requests by task id.
''' </summary>
Public Class WorkerAndFilingTests
    Private Class ExportQuery
        Inherits MyQueryParams
        ''' <summary>
        ''' FromDate is required for export unless its cancel property AllDates holds a value.
        ''' </summary>
        <ToExport(RequiredForExport:=True, RFECancelProperty:="AllDates")>
        Public Property FromDate As Date?
        Public Property AllDates As Boolean?
    End Class

    <Theory>
    <InlineData(Nothing, "FromDate")>
    <InlineData("FromDate", Nothing)>
    <InlineData("AllDates", Nothing)>
    Public Sub ExportCheckListsRequiredPropertiesNeitherSetNorCancelled(setName As String, missing As String)
        Dim q As New ExportQuery
        ' AddValue sets the filter by name. Setting either FromDate or AllDates clears the
        ' requirement.
        If setName IsNot Nothing Then q.AddValue(setName, 1)
        Dim v = q.ValidateForExport()
        If missing Is Nothing Then
            Assert.Empty(v)
        Else
            ' ValidateForExport maps each missing property name to its reasons, here only
            ' "RequiredForExport".
            Assert.Equal({"RequiredForExport"}, v(missing))
        End If
    End Sub

    <Theory>
    <InlineData(GetType(SubmitMessageQuery), 1000)>
    <InlineData(GetType(DZDPNQuery), 1004)>
    <InlineData(GetType(DotazNaPodaniQuery), 1006)>
    <InlineData(GetType(NewPodaniQuery), 1011)>
    Public Sub WorkerRequestTravelsWithItsTaskId(queryType As Type, taskId As Integer)
        ' Every listed type travels as ActionName "MyUniversalWorkerQuery" and is told apart by
        ' WorkerTaskId: 1000, 1004, 1006 and 1011.
        Dim q = CType(Activator.CreateInstance(queryType), MyUniversalWorkerQuery)
        q.AddValue("Poznamka", "čtvrtletí")
        Dim back = ParamsHelper.ReadQueryParams(q.CreateParamString())
        Assert.Equal(queryType.Name, back.QueryName)
        Assert.Equal("MyUniversalWorkerQuery", back.ActionName)
        Assert.Equal(taskId, back.GetInt("WorkerTaskId"))
        Assert.Equal("čtvrtletí", back.GetString("Poznamka"))
    End Sub

    <Fact>
    Public Sub FilingRequestCarriesHeaderItemsAndSummary()
        Dim c = PodaniCreator.CreateELDP(2024, {7})
        c.AddELDPItem("Novák Jan", "12", "34")
        Assert.Equal(GlobalFunctions.TypPodaniEnum.ELDP, c.TypPodani)
        ' The header is a ";"-separated column list followed by "*"-delimited values, e.g. "Rok;"
        ' then "*2024**".
        Assert.Equal("Rok;*2024**", c.Header.Value)
        ' The item lists the ids in the reverse order of the arguments: "12", "34" gives
        ' "*34*12*".
        Assert.Equal("PPZId;ELDPId;*34*12*", c.Items.Single().Value)
        Assert.True(c.IsSingle)
        ' GetHtml writes each item name followed by "<br>".
        Assert.Equal("Novák Jan<br>", c.GetHtml())
    End Sub

    <Theory>
    <InlineData(0, "Podaní typ: ELDP")>
    <InlineData(11, "...")>
    Public Sub FilingDetailFallsBackToTypeAndStopsAfterTenItems(count As Integer, lastLine As String)
        Dim c = PodaniCreator.CreateELDP(2024, Nothing)
        For i = 1 To count
            c.AddELDPItem("Položka " & i, "1", "2")
        Next
        ' With no items the detail ends with the type line "Podaní typ: ELDP". With 11 items it
        ' stops after ten and ends with "...".
        Assert.Equal(lastLine, c.GetDetail().TrimEnd().Split(Environment.NewLine).Last())
        ' A filing created with Nothing reports no HasPodanis.
        Assert.False(c.HasPodanis)
    End Sub

    <Fact>
    Public Sub FilingItemRejectsNonNumericIds()
        ' The ids are parsed as numbers, so "abc" throws FormatException.
        Assert.Throws(Of FormatException)(Sub() PodaniCreator.CreateELDP(2024, Nothing).AddELDPItem("x", "abc", "1"))
    End Sub

    <Theory>
    <InlineData(1011, True)>
    <InlineData(1006, False)>
    Public Sub NewFilingRequestIsRecognisedByTaskId(taskId As Integer, expected As Boolean)
        ' Only 1011 counts as a new filing, and a Nothing request returns False rather than
        ' throwing.
        Assert.Equal(expected, PodaniCreator.IsNewPodaniRequest(New ApiWorkerRequest With {.WorkerTaskId = taskId}))
        Assert.False(PodaniCreator.IsNewPodaniRequest(Nothing))
    End Sub
End Class
