' Adds one optional Int64, VyuctovaniPlatby, to the parameters inherited from MyQueryParams.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.ComponentModel.DataAnnotations.Schema.ForeignKeyAttribute
Imports PridaTra

Namespace Query
	Public Class PrijatePlatbyZalohQuery
		Inherits MyQueryParams

		Public Property VyuctovaniPlatby() As Int64?
	End Class
End Namespace
