' Links a folder to a currency and an account. Unlike the other records here, it derives from
' EntityChange, and its log entries are attributed to the folder rather than to itself.
Imports System.ComponentModel.DataAnnotations
Imports PridaTra

Public Class MenaSlozkyBlazor
	Inherits EntityChange
	Implements ILogItem

	Public Overrides Property Id As String
	<Required>
	Public Property Slozka As String
	<Required>
	Public Property Mena As String
	<Required>
	Public Property Konto As String
	Public Property SlozkaNazev As String
	Public Property MenaNazev As String
	Public Property KontoNazev As String

	''' <summary>
	''' Combines the display names, for example "Pokladna - EUR". Assigned values are ignored.
	''' </summary>
	Public Overrides Property Summary As String
		Get
			Return SlozkaNazev + " - " + MenaNazev
		End Get
		Set(ByVal Value As String)
		End Set
	End Property
	Public Overrides Property RowVersion As String

#Region "ILogItem"

	''' <summary>
	''' The log target is the Slozka value, with EntityName fixed to "Slozka", so currency changes
	''' appear in the folder's log.
	''' </summary>
	Public Property EntityId As String Implements ILogItem.EntityId
		Set(ByVal Value As String)
		End Set
		Get
			Return Slozka
		End Get
	End Property

	Public Property EntityName As String Implements ILogItem.EntityName
		Set(ByVal value As String)
		End Set
		Get
			Return "Slozka"
		End Get
	End Property

	Public Property LogMessage As String Implements ILogItem.LogMessage
		Get
			Return "currency: " + MenaNazev
		End Get
		Set(value As String)
		End Set
	End Property

	''' <summary>
	''' The value is always True, and the setter ignores its argument.
	''' </summary>
	Public Property IsDependent As Boolean Implements ILogItem.IsDependent
		Set(ByVal value As Boolean)
			' do nothing
		End Set
		Get
			Return True
		End Get
	End Property

#End Region

	''' <summary>
	''' This returns the runtime type name, so a derived class reports its own name rather than
	''' "MenaSlozkyBlazor". Assignments are discarded.
	''' </summary>
	Public Overrides Property BlazorEntityName As String
		Set(value As String)
		End Set
		Get
			Return Me.GetType.Name
		End Get
	End Property

End Class
