' Extends MyQueryParams with an optional SlozkyMenu number and two Boolean flags, NovaSlozka and
' ES, which default to False.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.ComponentModel.DataAnnotations.Schema.ForeignKeyAttribute
Imports PridaTra

Namespace Query
	Public Class DruhDokladuESQuery
		Inherits MyQueryParams

		Public Property SlozkyMenu() As Int32?
		Public Property NovaSlozka As Boolean
		Public Property ES As Boolean

	End Class
End Namespace
