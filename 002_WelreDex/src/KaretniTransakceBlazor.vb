' Represents a card transaction tied to a document. It exposes log fields so that each transaction
' is recorded under its parent document and is coloured by its type.
Imports System.ComponentModel.DataAnnotations
Imports PridaTra

Public Class KaretniTransakceBlazor
	Inherits ApiDataBase
	Implements ILogItem

	Public Overrides Property Id As String
	<Required>
	Public Property Doklad As String
	<Required>
	Public Property TransactionId As String
	<Required>
	Public Property Typ As String
	<Required>
	Public Property KaretniTerminal As String
	<Required>
	Public Property Amount As Integer?
	<Required>
	Public Property Currency As Integer?
	<Required>
	Public Property PAN As String
	<Required>
	Public Property TerminalDate As Date?
	Public Property SequenceNumber As String
	Public Property AuthCode As String
	Public Property AppLabel As String
	Public Property Aid As String
	Public Property CardInputType As String
	Public Property PuvodniTransakce As String
	Public Property TypNazev As String
	Public Property CisloDokladu As Integer
	Public Property KaretniTerminalNazev As String
	Public Overrides Property Summary As String
		Get
			Return TransactionId
		End Get
		Set(ByVal Value As String)
		End Set
	End Property
	Public Overrides Property RowVersion As String

#Region "ILogItem"

	''' <summary>
	''' Log entries are keyed to the owning document, not to the transaction's own Id. The setter
	''' discards values.
	''' </summary>
	Public Property EntityId As String Implements ILogItem.EntityId
		Set(ByVal Value As String)
		End Set
		Get
			Return Doklad
		End Get
	End Property

	''' <summary>
	''' This is a fixed entity name, so every transaction's log entry is filed under that document
	''' entity regardless of Typ.
	''' </summary>
	Public Property EntityName As String Implements ILogItem.EntityName
		Set(ByVal value As String)
		End Set
		Get
			Return "DokladES"
		End Get
	End Property

	''' <summary>
	''' The message is built from AppLabel and PAN. For example, "VISA" with "1234" gives "card VISA
	''' 1234".
	''' </summary>
	Public Property LogMessage As String Implements ILogItem.LogMessage
		Get
			Return "card " + AppLabel + " " + PAN
		End Get
		Set(value As String)
		End Set
	End Property

	''' <summary>
	''' The value is always True, and assignments are ignored.
	''' </summary>
	Public Property IsDependent As Boolean Implements ILogItem.IsDependent
		Set(ByVal value As Boolean)
			' do nothing
		End Set
		Get
			Return True
		End Get
	End Property

	''' <summary>
	''' ConvertToInt(Typ) selects the colour: 0 gives "blue", 1 gives "red", and any other value
	''' gives "black". The setter discards values.
	''' </summary>
	Public Property Barva As String
		Get
			Dim t = ConvertToInt(Typ)
			If t = 0 Then
				Return "blue"
			ElseIf t = 1 Then
				Return "red"
			Else
				Return "black"
			End If
		End Get
		Set(ByVal Value As String)
		End Set
	End Property

#End Region

End Class
