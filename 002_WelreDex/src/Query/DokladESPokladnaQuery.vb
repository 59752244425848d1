' Extends MyQueryParams with a required Slozka number plus optional OdData/DoData dates, Adresa
' key, OdCastka/DoCastka amounts and ZpusobPlatby code.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.ComponentModel.DataAnnotations.Schema.ForeignKeyAttribute
Imports PridaTra

Namespace Query
	Public Class DokladESPokladnaQuery
		Inherits MyQueryParams

		''' <summary>
		''' Slozka is not nullable, so it is 0 rather than Nothing when unset.
		''' </summary>
		Public Property Slozka As Int32
		Public Property OdData() As DateTime?
		Public Property DoData() As DateTime?
		Public Property Adresa() As Int64?
		Public Property OdCastka() As Decimal?
		Public Property DoCastka() As Decimal?
		Public Property ZpusobPlatby As Int32?

	End Class
End Namespace
