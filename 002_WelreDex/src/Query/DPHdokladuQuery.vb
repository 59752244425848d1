' Carries one optional Int64 value, Doklad, on top of the parameters inherited from MyQueryParams.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.ComponentModel.DataAnnotations.Schema.ForeignKeyAttribute
Imports PridaTra

Namespace Query
	Public Class DPHdokladuQuery
		Inherits MyQueryParams

		Public Property Doklad() As Int64?
	End Class
End Namespace
