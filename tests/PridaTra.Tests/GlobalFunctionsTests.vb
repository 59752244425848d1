''' <summary>
''' Pins down the GlobalFunctions text, number and date helpers by input and expected output, mostly
''' as theory rows that each form one worked case. The helpers are called directly and share no
''' state, so the tests need no order and no setup beyond a small class pair for the copy test.
''' </summary>
Public Class GlobalFunctionsTests
    ''' <summary>
    ''' The last separator is taken as the decimal point and earlier dots or spaces as grouping. So
    ''' 1.000.000 reads as 1000.000, which is 1000. In 1 234,50 the space groups and the comma marks
    ''' the fraction.
    ''' </summary>
    <Theory>
    <InlineData("1.234.567", "1234.567")>
    <InlineData("1.000.000", "1000")>
    <InlineData("1 234,50", "1234.5")>
    <InlineData("-12,5", "-12.5")>
    Public Sub DecimalTextTakesTheLastGroupAsFraction(text As String, expected As String)
        Assert.Equal(Of Decimal?)(Decimal.Parse(expected, Globalization.CultureInfo.InvariantCulture), GlobalFunctions.ConvertStringToDecimal(text))
    End Sub

    ''' <summary>
    ''' A minus anywhere but the front, a lone minus, or letters all throw ArgumentException.
    ''' </summary>
    <Theory>
    <InlineData("12-5")>
    <InlineData("-")>
    <InlineData("abc")>
    Public Sub DecimalTextThatIsNoNumberThrows(text As String)
        Assert.Throws(Of ArgumentException)(Function() GlobalFunctions.ConvertStringToDecimal(text))
    End Sub

    <Theory>
    <InlineData(12.5, Nothing, "12.5")>
    <InlineData(3, 2, "3,00")>
    Public Sub DecimalIsWrittenWithChosenSeparatorAndPlaces(value As Double, decimals As Object, expected As String)
        ' Rows with no places use a dot and keep 12.5 as it is. Rows with 2 places use a comma and
        ' pad, so 3 becomes 3,00; whitespace-only text parses to Nothing.
        Dim sep = If(decimals Is Nothing, ".", ",")
        Assert.Equal(expected, GlobalFunctions.ConvertStringFromDecimal(CDec(value), sep, CType(decimals, Integer?)))
        Assert.Null(GlobalFunctions.ConvertStringToDecimal(" "))
    End Sub

    <Theory>
    <InlineData(7, 3, "3,3,1")>
    <InlineData(3, 1, "1,1,1")>
    Public Sub SplitListMakesChunksOfTheAskedSize(count As Integer, size As Integer, expected As String)
        ' Seven items in chunks of three give 3, 3 and a remainder of 1.
        Dim chunks = GlobalFunctions.SplitList(Enumerable.Range(1, count).Cast(Of Object)(), size)
        Assert.Equal(expected, String.Join(",", chunks.Select(Function(c) c.Count)))
    End Sub

    Public Class Person
        Public Property Name As String
        Public Overridable Property Age As Integer
    End Class
    Public Class Employee
        Inherits Person
        Public Overrides Property Age As Integer
        Public Property Role As String
    End Class

    <Fact>
    Public Sub ConstructCopiesBaseValuesIntoDerivedType()
        Dim e = GlobalFunctions.Construct(Of Person, Employee)(New Person With {.Name = "Jana", .Age = 40})
        Assert.Equal("Jana", e.Name)
        Assert.Equal(40, e.Age)
    End Sub

    <Theory>
    <InlineData("1.2.2024", True)>
    <InlineData("01. 02. 2024", True)>
    <InlineData("2024-02-01", False)>
    Public Sub CzechDateFormsAreRecognised(text As String, ok As Boolean)
        Dim d As Date
        Assert.Equal(ok, GlobalFunctions.TryParseCZDate(text, d))
        If ok Then Assert.Equal(New Date(2024, 2, 1), d)
    End Sub

    <Fact>
    Public Sub TextHelpersNormaliseCzechText()
        Assert.Equal("Prilis zlutoucky kun", GlobalFunctions.RemoveDiacritics("Příliš žluťoučký kůň"))
        Assert.Equal(New Date(2024, 2, 1), GlobalFunctions.ConvertDateFromString("1.2.2024 10:00").Value)
        Assert.Equal("ČT", GlobalFunctions.GetDayOfWeekCZ(New Date(2024, 2, 1)))
        Assert.Equal("Novak", GlobalFunctions.GetHalfWordsString("J Novák Praha"))
        ' Nothing and the empty string both write as nothing between pipes. Reading back turns
        ' empty and space-only parts into Nothing.
        Assert.Equal("a|||3", GlobalFunctions.ListToArrayString(New Object() {"a", Nothing, "", 3}))
        Assert.Equal(New String() {"a", Nothing, Nothing, "3"}, GlobalFunctions.ArrayStringToList("a|| |3").ToArray())
        Assert.Equal("Ahoj svete", GlobalFunctions.RemoveHTMLTags("<b>Ahoj</b> svete"))
    End Sub

    ''' <summary>
    ''' Results are percent of the length. Novák to nowak is 1 edit in 5, so 20, which means case
    ''' and the accent are not counted. ab to ba is one transposition in 2, so 50.
    ''' </summary>
    <Theory>
    <InlineData("Novák", "nowak", 20)>
    <InlineData("Jan Novák", "Ing. Jan Novák", 0)>
    <InlineData("ab", "ba", 50)>
    Public Sub NameDistanceIsRelativeAndSkipsLeadingWords(pattern As String, value As String, expected As Integer)
        Assert.Equal(expected, GlobalFunctions.RelativeDLDistance(pattern, value))
    End Sub

    ''' <summary>
    ''' A difference of one in the second decimal place counts as similar; two does not.
    ''' </summary>
    <Theory>
    <InlineData(1.0, 1.01, True)>
    <InlineData(1.0, 1.02, False)>
    Public Sub AmountsDifferingInTheLastPlaceAreSimilar(a As Double, b As Double, expected As Boolean)
        Assert.Equal(expected, GlobalFunctions.IsSimilar(CDec(a), CDec(b)))
    End Sub

    <Fact>
    Public Sub EqualityIgnoresDecimalScaleAndTokensUseLettersAndDigits()
        Assert.True(GlobalFunctions.IsEqual(1.5D, 1.50D))
        Assert.True(GlobalFunctions.IsEqual(1, "1"))
        Assert.False(GlobalFunctions.IsEqual(Nothing, 0))
        Dim token = GlobalFunctions.GenerateToken(20, False)
        Assert.Matches("^[A-Za-z0-9]{20}$", token)
    End Sub
End Class
