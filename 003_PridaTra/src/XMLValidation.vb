' Validates an XML string against XSD schemas taken from a given assembly's embedded resources,
' and returns the problems found as text instead of throwing. ValidateXml checks its arguments,
' loads each schema through Localizator.GetEmbeddedResource and then passes them to
' InternalValidate. InternalValidate reads the whole document with a validating reader whose
' handler records each error or warning. An empty result means nothing was reported.
Imports System.IO
Imports System.Linq
Imports System.Reflection
Imports System.Text
Imports System.Xml
Imports System.Xml.Schema

Public Class XMLValidation
	''' <summary>
	''' Only shared members are used, so instances are not allowed.
	''' </summary>
	Private Sub New()
	End Sub

#Region "XmlValidator"

	Public Shared Function ValidateXml(ByVal XmlString As String, ByVal xsdNames As List(Of String), ByVal assembly As Assembly) As String

		If IsNullString(XmlString) Then
			Throw New ArgumentNullException("Xml string")
		End If

		If xsdNames Is Nothing Then
			Throw New ArgumentNullException("Template names")
		End If

		Dim xsds As New List(Of String)
		For Each n As String In xsdNames
			Dim xsd As String = Localizator.GetEmbeddedResource(assembly, n)
			If xsd Is Nothing Then
				Throw New Exception("XSD file is missing: " & n)
			End If
			xsds.Add(xsd)
		Next

		Using reader As StringReader = New StringReader(XmlString)
			Return InternalValidate(reader, xsds)
		End Using
	End Function

	Private Shared Function InternalValidate(ByVal text As TextReader, ByVal xsds As List(Of String)) As String
		Dim settings As New XmlReaderSettings()
		Dim message As New StringBuilder
		settings.ValidationType = ValidationType.Schema
		For Each x As String In xsds
			' A Nothing namespace makes each schema use its own targetNamespace.
			settings.Schemas.Add(Nothing, XmlReader.Create(New StringReader(x)))
		Next
		AddHandler settings.ValidationEventHandler, Sub(sender As Object, e As ValidationEventArgs)
														' Each entry looks like "Row: 3 Column: 5 <message>
														' (Error)", followed by a separator line.
														message.AppendLine(String.Concat("Row: ", e.Exception.LineNumber.ToString, " Column: ", e.Exception.LinePosition.ToString, " ", e.Message, " (", e.Severity.ToString, ")"))
														message.AppendLine(" ")
													End Sub
		Using reader As XmlReader = XmlReader.Create(text, settings)
			' Validation happens as the reader advances, so the whole document must be read. XML
			' that is not well-formed still throws an XmlException here.
			While reader.Read
				' Just skip reading
			End While
		End Using

		Return message.ToString
	End Function

#End Region

End Class
