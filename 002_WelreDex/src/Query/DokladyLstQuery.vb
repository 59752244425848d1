' Extends MySQLParams rather than MyQueryParams with a required Firma and many optional values for
' listing documents. Some properties carry ToExport settings. OdData and DoData are marked
' RequiredForExport. RepName, Odeslat and ZaverkaVsym are marked SQLIgnore.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.ComponentModel.DataAnnotations.Schema.ForeignKeyAttribute
Imports PridaTra

Namespace Query
	Public Class DokladyLstQuery
		Inherits MySQLParams

		''' <summary>
		''' Firma is not nullable, so it is 0 when left unset, unlike every other value-type
		''' property here.
		''' </summary>
		Public Property Firma As Int32
		Public Property Uzivatel() As Int32?
		Public Property Slozka() As Int32?
		Public Property Adresa() As Int64?
		Public Property Sklad() As Int32?

		<ToExport(RequiredForExport:=True)>
		Public Property OdData() As DateTime?

		<ToExport(RequiredForExport:=True)>
		Public Property DoData() As DateTime?
		''' <summary>
		''' Doklad is Int32 while DokladId is Int64; they are two separate properties.
		''' </summary>
		Public Property Doklad() As Int32?
		Public Property DokladId() As Int64?
		Public Property Modul() As Int32?
		Public Property ZpusobPlatby() As Int32?
		Public Property Storno() As Int32?
		Public Property Nazev() As String
		Public Property VSym() As Decimal?
		Public Property ddES() As Int32?
		Public Property OdkazDoklad() As Int64?
		Public Property StavZauct() As Int32?
		Public Property Zakazka() As Int32?

		''' <summary>
		''' Only these three properties carry SQLIgnore; Odeslat and ZaverkaVsym are non-nullable
		''' Booleans that default to False.
		''' </summary>
		<ToExport(SQLIgnore:=True)>
		Public Property RepName() As String
		<ToExport(SQLIgnore:=True)>
		Public Property Odeslat As Boolean
		<ToExport(SQLIgnore:=True)>
		Public Property ZaverkaVsym As Boolean

	End Class
End Namespace
