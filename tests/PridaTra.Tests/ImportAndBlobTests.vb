''' <summary>
''' Checks how an imported item row derives its missing amounts, and the rules BlobFile and
''' BlobFileQuery keep for owners, expiry, legacy codes, filters, sizes and packed lists. Each row
''' starts with some amounts left Nothing. CalcVatIncl or CalcVatExcl then fills in the rest, and
''' the tests check the values and the warnings on derived fields.
''' </summary>
Public Class ImportAndBlobTests
    <Fact>
    Public Sub VatInclusiveRowFillsMissingAmountsAndUnitPrice()
        ' From total 120 and VAT 20: ex VAT is 120 − 20 = 100, the rate is 20 / 100 = 20 %, and
        ' the unit price is 120 / 3 = 40. That unit price is marked VAT-inclusive and warned as
        ' derived.
        Dim r As New DocumentProductImport.ItemRow With {.Total = 120D, .Vat = 20D, .Quantity = 3D}
        r.CalcVatIncl()
        Assert.Equal(Of Decimal?)(20D, r.TaxRate)
        Assert.Equal(Of Decimal?)(100D, r.ExVat)
        Assert.Equal(Of Decimal?)(40D, r.UnitPrice)
        Assert.True(r.UnitPriceVatIncl)
        Assert.True(r.IsValid)
        Assert.Equal("UnitPrice", r.Warnings.Single().PropertyName)
    End Sub

    ''' <summary>
    ''' Any two of ex VAT, VAT and rate give the third. 100 and 20 give 20 %, and 20 % of 100 gives
    ''' VAT 20. A rate of 0 leaves the total equal to ex VAT.
    ''' </summary>
    <Theory>
    <InlineData(100, 20, Nothing, 20, 120)>
    <InlineData(Nothing, 20, 20, 20, 120)>
    <InlineData(100, Nothing, 20, 20, 120)>
    <InlineData(100, Nothing, 0, 0, 100)>
    Public Sub VatExclusiveRowDerivesTheMissingOne(exVat As Object, vat As Object, rate As Object, expRate As Integer, expTotal As Integer)
        Dim r As New DocumentProductImport.ItemRow With {.ExVat = ToDec(exVat), .Vat = ToDec(vat), .TaxRate = ToDec(rate)}
        r.CalcVatExcl()
        Assert.Equal(Of Decimal?)(expRate, r.TaxRate)
        Assert.Equal(Of Decimal?)(expTotal, r.Total)
        Assert.True(r.IsValid)
    End Sub

    Private Shared Function ToDec(v As Object) As Decimal?
        Return If(v Is Nothing, CType(Nothing, Decimal?), CDec(v))
    End Function

    ''' <summary>
    ''' 120 / 40 = 3 is whole, so the quantity is taken with a warning. 100 / 40 = 2.5 is not whole,
    ''' so the quantity and the VAT-inclusive flag stay Nothing.
    ''' </summary>
    <Theory>
    <InlineData(120, 40, 3, True)>
    <InlineData(100, 40, Nothing, Nothing)>
    Public Sub MissingQuantityIsTakenOnlyWhenWhole(total As Integer, unitPrice As Integer, quantity As Object, vatIncl As Object)
        Dim r As New DocumentProductImport.ItemRow With {.Total = total, .UnitPrice = unitPrice}
        r.CalcVatIncl()
        Assert.Equal(Of Decimal?)(ToDec(quantity), r.Quantity)
        Assert.Equal(Of Boolean?)(vatIncl, r.UnitPriceVatIncl)
        Assert.Equal(quantity IsNot Nothing, r.Warnings IsNot Nothing AndAlso r.Warnings.Any(Function(w) w.PropertyName = "Quantity"))
    End Sub

    <Theory>
    <InlineData(BlobFile.BlobType.uzivatelCertifikat, "Uzivatel")>
    <InlineData(BlobFile.BlobType.uzaverkaSoubor, "Zaverka")>
    <InlineData(BlobFile.BlobType.report, Nothing)>
    Public Sub BlobLogsUnderItsOwnerEntity(type As BlobFile.BlobType, entity As String)
        Assert.Equal(entity, New BlobFile With {.TypeOfBlob = type}.LogEntityName)
    End Sub

    <Theory>
    <InlineData(BlobFile.BlobType.report, 30)>
    <InlineData(BlobFile.BlobType.userExport, 7)>
    <InlineData(BlobFile.BlobType.picProdukt, Nothing)>
    Public Sub OnlyReportsAndExportsExpire(type As BlobFile.BlobType, days As Object)
        ' Expiry is Created plus 30 days for reports and 7 days for user exports; other types have
        ' no StoredTo.
        Dim f As New BlobFile With {.TypeOfBlob = type, .Created = New DateTimeOffset(2024, 1, 1, 0, 0, 0, TimeSpan.Zero)}
        Assert.Equal(If(days Is Nothing, CType(Nothing, DateTimeOffset?), f.Created.Value.AddDays(CInt(days))), f.StoredTo)
    End Sub

    <Fact>
    Public Sub BlobFileRulesReadTypeExtensionAndLegacyCodes()
        Assert.Equal(BlobFile.BlobType.kontrolniHlaseni, BlobFile.GetNewType(120))
        Assert.Equal(BlobFile.BlobType.staraPriloha, BlobFile.GetNewType(999))
        Assert.Equal({40}, BlobFile.GetOldTypes(BlobFile.BlobType.logoCompany))
        ' Extensions are lowercased and given a dot, png is dropped, and .none is appended.
        Assert.Equal(".pdf,.xml,.none", BlobFile.GetFileFilterString("pdf|XML|png"))
        Assert.True(New BlobFile With {.FileName = "cert.P12", .TypeOfBlob = BlobFile.BlobType.report}.IsCertificate)
        Assert.True(New BlobFile With {.FileName = "logo", .TypeOfBlob = BlobFile.BlobType.logoCompany}.IsImage)
        ' 1536 / 1000 = 1.536, shown as 1.54 KB, so sizes use 1000-based units rounded to two
        ' places.
        Assert.Equal("1.54 KB", New BlobFile With {.Size = 1536}.SizeName)
    End Sub

    <Fact>
    Public Sub TaskResultsAndTypeListRoundTrip()
        Dim f As New BlobFile
        ' The trailing pipe of Hotovo| is gone when the result is read back.
        f.AddTaskResult(0, "Hotovo|")
        f.AddTaskResult(2, "Chyba")
        Assert.Equal({"0§Hotovo", "2§Chyba"}, f.GetTaskResults().Select(Function(r) r.Res & "§" & r.Inf))
        Dim q As New BlobFileQuery
        q.AddType(BlobFile.BlobType.report)
        q.AddType(BlobFile.BlobType.print)
        ' Adding report again leaves the string unchanged, so each type is kept once, in the order
        ' first added.
        q.AddType(BlobFile.BlobType.report)
        Assert.Equal("5|18", q.AddedTypesString)
        Assert.Equal({BlobFile.BlobType.report, BlobFile.BlobType.print}, BlobFileQuery.GetBlobTypes(q.AddedTypesString))
        Assert.Throws(Of Exception)(Function() New BlobFileQuery("x7", BlobFile.BlobType.report))
    End Sub
End Class
