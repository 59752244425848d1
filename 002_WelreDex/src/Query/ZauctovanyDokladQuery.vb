' Extends MyQueryParams with a non-nullable Firma that defaults to 0. It also has optional Doklad
' (Int64) and Ukazka (Int32) values that stay Nothing when unset.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.ComponentModel.DataAnnotations.Schema.ForeignKeyAttribute
Imports PridaTra

Namespace Query
	Public Class ZauctovanyDokladQuery
		Inherits MyQueryParams

		Public Property Firma As Int32
		Public Property Doklad() As Int64?
		Public Property Ukazka() As Int32?

	End Class
End Namespace
