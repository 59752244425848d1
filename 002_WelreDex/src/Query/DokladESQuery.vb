' Extends MyQueryParams with values for selecting documents. Every value type here is nullable, so
' any value left unset stays Nothing. The values include Int64 keys, Int32 codes, a date pair, a
' Decimal Castka and two strings.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.ComponentModel.DataAnnotations.Schema.ForeignKeyAttribute
Imports PridaTra

Namespace Query
	Public Class DokladESQuery
		Inherits MyQueryParams

		Public Property DokladId() As Int64?
		Public Property DependencyDocument() As Int64?
		Public Property DruhDokladuES() As Int32?
		Public Property Slozka() As Int32?
		Public Property OdData() As DateTime?
		Public Property DoData() As DateTime?
		Public Property Adresa() As  Int64?
		Public Property Sklad() As Int32?
		''' <summary>
		''' Transfer and RepName are plain strings, so they too start as Nothing.
		''' </summary>
		Public Property Transfer() As String
		Public Property Filter As Int32?
		Public Property Castka As Decimal?
		Public Property CisloDokladu As Int32?
		Public Property Zakazka As Int32?
		Public Property RepName As String

	End Class
End Namespace
