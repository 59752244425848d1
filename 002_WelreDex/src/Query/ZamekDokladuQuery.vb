' Adds a required Int64 DokladES to MyQueryParams; it is not nullable, so it is 0 until set.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.ComponentModel.DataAnnotations.Schema.ForeignKeyAttribute
Imports PridaTra

Namespace Query
	Public Class ZamekDokladuQuery
		Inherits MyQueryParams

		Public Property DokladES As Int64
	End Class
End Namespace
