Imports System.Reflection

Public Class QueryTests
    ''' <summary>
    ''' Collects each type in the assembly of Query.DokladESQuery that can be assigned to
    ''' MyQueryParams, so a new query class is tested without being listed.
    ''' </summary>
    Public Shared ReadOnly Property Queries As TheoryData(Of Type)
        Get
            Dim data As New TheoryData(Of Type)
            For Each t In GetType(Query.DokladESQuery).Assembly.GetTypes().Where(Function(e) GetType(MyQueryParams).IsAssignableFrom(e))
                data.Add(t)
            Next
            Return data
        End Get
    End Property

    ''' <summary>
    ''' One sample value per property type. A filter of any other type makes the Samples lookup
    ''' throw KeyNotFoundException, so a new type needs an entry here.
    ''' </summary>
    Private Shared ReadOnly Samples As New Dictionary(Of Type, Object) From {
        {GetType(String), "Nováková"}, {GetType(Integer), 7}, {GetType(Long), 9000000000L}, {GetType(Short), 3S},
        {GetType(Boolean), True}, {GetType(Decimal), 12.5D}, {GetType(Date), New Date(2024, 3, 5, 8, 30, 0)}}

    ' Every filter the class declares, with the query's name, kind and paging, comes back from its
    ' parameter string.
    <Theory>
    <MemberData(NameOf(Queries))>
    Public Sub FiltersTravelInTheParamString(type As Type)
        Dim q = CType(Activator.CreateInstance(type), MyQueryParams)
        ' Writable properties that ParamsHelper also declares by name are left out, so only the
        ' class's own filters are filled and compared.
        Dim filters = type.GetProperties().Where(Function(p) p.CanWrite AndAlso GetType(ParamsHelper).GetProperty(p.Name) Is Nothing).ToList()
        For Each p In filters
            ' Nullable types are unwrapped first, so an Integer? filter gets the Integer sample 7.
            p.SetValue(q, Samples(If(Nullable.GetUnderlyingType(p.PropertyType), p.PropertyType)))
        Next
        Dim back = ParamsHelper.ReadQueryParams(q.CreateParamString())
        Assert.Equal(type.Name, back.QueryName)
        ' IsQueryParams must read back True whatever the original flags were.
        Assert.Equal({q.IsSQLParams, q.IsDefaultQuery, True}, {back.IsSQLParams, back.IsDefaultQuery, back.IsQueryParams})
        Assert.Equal(q.ActionName, back.ActionName)
        Assert.Equal(q.Take, back.Take)
        For Each p In filters
            ' Read picks the typed getter that matches the filter's type, so values compare as
            ' their own types rather than as text.
            Assert.Equal(p.GetValue(q), Read(back, p))
        Next
    End Sub

    Private Shared Function Read(back As ParamsHelper, p As PropertyInfo) As Object
        ' String and any type not listed fall through to GetString.
        Select Case If(Nullable.GetUnderlyingType(p.PropertyType), p.PropertyType)
            Case GetType(Integer) : Return back.GetInt(p.Name)
            Case GetType(Long) : Return back.GetLong(p.Name)
            Case GetType(Short) : Return back.GetShort(p.Name)
            Case GetType(Boolean) : Return back.GetBoolean(p.Name)
            Case GetType(Decimal) : Return back.GetDecimal(p.Name)
            Case GetType(Date) : Return back.GetDatetime(p.Name)
            Case Else : Return back.GetString(p.Name)
        End Select
    End Function

    ' Worker tasks are told apart by WorkerTaskId alone.
    <Theory>
    <InlineData(GetType(WorkerQuery.AresServiceQuery), 1009, "MyUniversalWorkerQuery")>
    <InlineData(GetType(WorkerQuery.VypocetDokladuODQuery), 1010, "MyUniversalWorkerQuery")>
    <InlineData(GetType(WorkerQuery.PrvniUlohaQuery), 1001, "MyUniversalWorkerQuery")>
    <InlineData(GetType(Query.TrzbyDenniQuery), 1001, Nothing)>
    <InlineData(GetType(ProduktExportQuery), 1, Nothing)>
    Public Sub WorkerQueriesCarryTheirTask(type As Type, taskId As Integer, actionName As String)
        ' TrzbyDenniQuery carries task 1001 like PrvniUlohaQuery but has no ActionName, and
        ' ProduktExportQuery carries 1.
        Dim back = ParamsHelper.ReadQueryParams(CType(Activator.CreateInstance(type), MyQueryParams).CreateParamString())
        Assert.Equal(taskId, back.GetInt("WorkerTaskId"))
        Assert.Equal(actionName, back.ActionName)
    End Sub

    ' Export needs the RequiredForExport filters filled in.
    <Fact>
    Public Sub ExportNeedsItsRequiredFilters()
        Dim lst As New Query.DokladyLstQuery With {.OdData = New Date(2024, 1, 1)}
        ' ConvertToClientFormat runs before validation; with only OdData set, DoData is the single
        ' missing key.
        lst.ConvertToClientFormat()
        Assert.Equal({"DoData"}, lst.ValidateForExport().Keys)
        Dim export As New ProduktExportQuery With {.Cenik = 3}
        export.ConvertToClientFormat()
        Assert.Empty(export.ValidateForExport())
    End Sub
End Class
