' Holds a named record with a required Nazev and a cost-account code with its name, and reports
' itself to logging through ILogItem. Summary and all ILogItem members are computed in their
' getters, and their setters discard any assigned value.
Imports System.ComponentModel.DataAnnotations
Imports PridaTra

Public Class DruhPohybuBlazor
	Inherits PridaTra.ApiDataBase
	Implements PridaTra.ILogItem

	Public Overrides Property Id As String

	<Required>
	Public Property Nazev As String

	<ToExport(Hide:=True)>
	Public Property KontoNakladu As String
	Public Property KontoNakladuNazev As String

	Public Overrides Property Summary As String
		Get
			' Summary always mirrors Nazev, so renaming the record changes its summary.
			Return Nazev
		End Get
		Set(value As String)
		End Set
	End Property

	Public Overrides Property RowVersion As String
	''' <inheritdoc />
	Public Property EntityId As String Implements PridaTra.ILogItem.EntityId
		Get
			' The log entity id is simply Id.
			Return Id
		End Get
		Set(value As String)
		End Set
	End Property
	''' <inheritdoc />
	Public Property EntityName As String Implements PridaTra.ILogItem.EntityName
		Get
			' A fixed entity name tags every log entry; LogMessage gives Nothing and IsDependent
			' gives False.
			Return "DruhPohybu"
		End Get
		Set(value As String)
		End Set
	End Property
	''' <inheritdoc />
	Public Property LogMessage As String Implements PridaTra.ILogItem.LogMessage
		Get
			Return Nothing
		End Get
		Set(value As String)
		End Set
	End Property
	''' <inheritdoc />
	Public Property IsDependent As Boolean Implements PridaTra.ILogItem.IsDependent
		Get
			Return False
		End Get
		Set(value As Boolean)
		End Set
	End Property
End Class
