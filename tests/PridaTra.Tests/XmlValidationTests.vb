''' <summary>
''' Tests XMLValidation.ValidateXml against a schema embedded in the test assembly. Valid XML yields
''' an empty string, and a schema error yields a message with row, column and element name. A
''' missing schema resource or malformed XML throws instead.
''' </summary>
Public Class XmlValidationTests
    ''' <summary>
    ''' Manifest resource name of the schema in the executing assembly.
    ''' </summary>
    Private Shared ReadOnly Xsd As New List(Of String) From {"PridaTra.Tests.order.xsd"}

    <Theory>
    <InlineData("<Order><Amount>12.5</Amount></Order>", "")>
    <InlineData("<Order><Amount>dvanáct</Amount></Order>", "'Amount'")>
    <InlineData("<Order><Price>1</Price></Order>", "'Price'")>
    Public Sub XmlIsCheckedAgainstTheEmbeddedSchema(xml As String, expected As String)
        Dim result = XMLValidation.ValidateXml(xml, Xsd, System.Reflection.Assembly.GetExecutingAssembly())
        If expected = "" Then
            Assert.Equal("", result)
        Else
            ' Errors carry "Row: 1 Column: " followed by text naming the offending element in
            ' quotes.
            Assert.StartsWith("Row: 1 Column: ", result)
            Assert.Contains(expected, result)
        End If
    End Sub

    <Fact>
    Public Sub MissingSchemaOrBrokenXmlThrows()
        Dim asm = System.Reflection.Assembly.GetExecutingAssembly()
        ' An unknown schema name raises exactly Exception, while unclosed XML raises XmlException
        ' instead of returning an error string.
        Assert.Throws(Of Exception)(Function() XMLValidation.ValidateXml("<Order/>", New List(Of String) From {"none.xsd"}, asm))
        Assert.Throws(Of System.Xml.XmlException)(Function() XMLValidation.ValidateXml("<Order>", Xsd, asm))
    End Sub
End Class
