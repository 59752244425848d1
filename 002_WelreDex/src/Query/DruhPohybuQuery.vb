' Adds one optional Int32, Konto, to the MyQueryParams parameters; it stays Nothing when not set.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.ComponentModel.DataAnnotations.Schema.ForeignKeyAttribute
Imports PridaTra

Namespace Query
	Public Class DruhPohybuQuery
		Inherits MyQueryParams

		Public Property Konto() As Int32?
	End Class
End Namespace
