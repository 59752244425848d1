' Extends MyQueryParams with a FieldName string alongside optional values: dates, Adresa, Mena,
' VSym, SazbyDPH, Sklad and SkladPrijmu.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.ComponentModel.DataAnnotations.Schema.ForeignKeyAttribute
Imports PridaTra

Namespace Query
	Public Class DokladESZmenaQuery
		Inherits MyQueryParams

		Public Property FieldName As String
		''' <summary>
		''' DokladES is a String here, while ZamekDokladuQuery declares a property of the same name
		''' as Int64.
		''' </summary>
		Public Property DokladES As String
		Public Property DruhDokladu As Int32?
		Public Property Slozka As Int32?
		Public Property Datum() As DateTime?
		Public Property DatumVystaveni() As DateTime?
		Public Property DatumPlneni() As DateTime?
		Public Property Adresa() As Int64?
		Public Property Mena As Int32?
		''' <summary>
		''' VSym is Decimal, not an integer type, so it can hold values beyond Int32 range.
		''' </summary>
		Public Property VSym As Decimal?
		Public Property DatumSplatnosti As DateTime?
		Public Property SazbyDPH As Int32?
		Public Property Sklad As Int32?
		Public Property SkladPrijmu As Int32?
	End Class
End Namespace
