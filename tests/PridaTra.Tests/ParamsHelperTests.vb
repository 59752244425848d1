Public Class ParamsHelperTests
    <Fact>
    Public Sub ParamStringReadsBackItsQueryAndValues()
        Dim p = ParamsHelper.CreateQueryParams("All")
        p.QueryNamespace = "Users"
        p.Take = 30
        p.AddValue("Name", "Nováková")
        Dim back = ParamsHelper.ReadQueryParams(p.CreateParamString())
        Assert.Equal("All", back.QueryName)
        Assert.Equal("Users", back.QueryNamespace)
        Assert.Equal(30, back.Take)
        Assert.Equal("Nováková", back.GetString("Name"))
    End Sub
End Class
