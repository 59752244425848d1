' Declares nothing of its own, so all of its parameters come from the inherited MyQueryParams.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.ComponentModel.DataAnnotations.Schema.ForeignKeyAttribute
Imports PridaTra

Namespace Query
	Public Class DruhDokladuESAllQuery
		Inherits MyQueryParams

	End Class
End Namespace
