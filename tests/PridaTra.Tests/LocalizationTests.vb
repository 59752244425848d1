''' <summary>
''' Tests for Localizator. GetTrans turns a key into a caption for a language id, and can also
''' record a screen title for each page section. GetAllKeys must return the same key set for "cs"
''' and "en". ReadDicFile parses dictionary text into flat pairs.
''' </summary>
Public Class LocalizationTests
    <Theory>
    <InlineData("1", "Uložit")>
    <InlineData("0", "Save")>
    <InlineData(Nothing, "Uložit")>
    Public Sub CaptionComesBackInTheUsersLanguage(langId As String, expected As String)
        ' Passing Nothing as the language id gives the same caption as "1".
        Assert.Equal(expected, New Localizator().GetTrans("Ulozit", langId))
    End Sub

    <Theory>
    <InlineData("NeznamyKlic", "NeznamyKlic")>
    <InlineData("", "[nothing]")>
    Public Sub UnknownKeyFallsBackToItself(key As String, expected As String)
        ' An unknown key comes back unchanged, while an empty key comes back as the literal
        ' "[nothing]".
        Assert.Equal(expected, New Localizator().GetTrans(key, "1"))
    End Sub

    <Fact>
    Public Sub BothLanguagesShipTheSameKeys()
        Dim keys = New Localizator().GetAllKeys()
        Assert.NotEmpty(keys("cs"))
        ' Both key lists are sorted before comparing, so only membership matters. NotEmpty stops
        ' two empty lists from passing.
        Assert.Equal(keys("cs").OrderBy(Function(k) k), keys("en").OrderBy(Function(k) k))
    End Sub

    <Fact>
    Public Sub FirstTitleIsKeptPerPageSection()
        Dim l As New Localizator
        l.GetTrans("Ulozit", "1", "Orders/Edit/5", "Objednávky")
        l.GetTrans("Ulozit", "1", "Orders/List", "Jiný")
        ' The section is the first path segment. "Orders/Edit/5" and "Orders/List" share "Orders",
        ' and the second title does not replace the first.
        Assert.Equal("Objednávky", l.ScreenTitleDic("Orders"))
    End Sub

    <Theory>
    <InlineData("{""a"": ""b"", ""c"": ""d""}", 2)>
    <InlineData("{""a"": ""b""}", 0)>
    Public Sub DictionaryFileIsReadAsFlatPairs(text As String, count As Integer)
        Assert.Equal(count, Localizator.ReadDicFile(text).Count)
    End Sub

    <Fact>
    Public Sub MalformedDictionaryFileThrows()
        ' Assert.Throws needs exactly Exception, not a subclass, when a pair has no value.
        Assert.Throws(Of Exception)(Function() Localizator.ReadDicFile("{""a"", ""b"": ""c""}"))
    End Sub
End Class
