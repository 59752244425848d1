' Extends MySQLParams with a non-nullable Firma that defaults to 0. It also has optional Slozka,
' OdData/DoData, Sklad, Produkt, Adresa and DruhDokladuES values.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.ComponentModel.DataAnnotations.Schema.ForeignKeyAttribute
Imports PridaTra

Namespace Query
	Public Class PohybDetailQuery
		Inherits MySQLParams

		Public Property Firma As Int32
		Public Property Slozka() As Int32?
		''' <summary>
		''' Date? is the Visual Basic alias of DateTime?, so these hold the same type as the other
		''' queries' date properties.
		''' </summary>
		Public Property OdData() As Date?
		Public Property DoData() As Date?
		Public Property Sklad() As Int32?
		Public Property Produkt() As Int32?
		Public Property Adresa() As Int64?
		Public Property DruhDokladuES() As Int32?

	End Class
End Namespace
