' Adds one optional Int32, DruhDokladuES, to the MyQueryParams parameters; it stays Nothing when
' not set.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.ComponentModel.DataAnnotations.Schema.ForeignKeyAttribute
Imports PridaTra

Namespace Query
	Public Class DruhDokladuQuery
		Inherits MyQueryParams

		Public Property DruhDokladuES() As Int32?
	End Class
End Namespace
