''' <summary>
''' Round-trips a query from ParamsHelper.CreateQueryParams through CreateParamString and
''' ReadQueryParams. It checks that the query name, namespace, Take and typed values (a string with
''' diacritics and a DateTimeOffset) come back, and that CreateClon carries the values over.
''' </summary>
Public Class ParamsHelperTests
    <Fact>
    Public Sub ParamStringReadsBackItsQueryAndValues()
        Dim p = ParamsHelper.CreateQueryParams("All")
        p.QueryNamespace = "Users"
        p.Take = 30
        p.AddValue("Name", "Nováková")
        Dim at As New DateTimeOffset(2024, 3, 5, 10, 0, 0, New TimeSpan(5, 30, 0))
        p.AddValue("At", at)
        Dim back = ParamsHelper.ReadQueryParams(p.CreateParamString())
        Assert.Equal(at, back.GetDatetimeOffset("At"))
        Assert.Equal("Nováková", ParamsHelper.CreateClon(p).GetString("Name"))
        Assert.Equal("All", back.QueryName)
        Assert.Equal("Users", back.QueryNamespace)
        Assert.Equal(30, back.Take)
        Assert.Equal("Nováková", back.GetString("Name"))
    End Sub
End Class
