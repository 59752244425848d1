''' <summary>
''' Abstract base for the Api records, plus a company record built on it. The base constructor sets
''' Id to "new", which IsNew compares against; a subclass constructor that runs afterwards may
''' replace it. FillComboDetail gets strings from the overridable SetComboDetail and stores their
''' joined text in CoDet.
''' </summary>
Public Class ApiCompany
	Inherits ApiDataBase
	Public Overrides Property Id As String
	Property NewId As String
	''' <summary>
	''' Always returns CompanyName; assignments are ignored.
	''' </summary>
	Public Overrides Property Summary As String
		Get
			Return CompanyName
		End Get
		Set(value As String)

		End Set
	End Property
	Property UserName As String
	Property CompanyName As String
	Property ToSign As Boolean?


	Public Overrides Property RowVersion As String
End Class

Public MustInherit Class ApiDataBase

	Public MustOverride Property Id As String
	Public MustOverride Property Summary As String
	''' <summary>
	''' Always 3; the setter discards its value.
	''' </summary>
	Public Overridable Property FilterStringLength As Integer
		Get
			Return 3
		End Get
		Set(value As Integer)

		End Set
	End Property
	Public MustOverride Property RowVersion As String
	Property GrID As String
	Public Property IsNew As Boolean
		Get
			Return Id = "new"
		End Get
		Set(value As Boolean)
		End Set
	End Property


	Public Sub New()
		Me.Id = "new"
	End Sub

	Public Overridable Function ComboDetailDefaultOn() As Boolean
		Return True
	End Function

	Public Overridable Sub SetComboDetail(ByVal values As List(Of String))

	End Sub

	Public Property CoDet As String

	''' <summary>
	''' Joins the values that are not Nothing with ", ", so {"A", Nothing, "B"} gives "A, B". If
	''' SetComboDetail adds nothing, CoDet keeps its previous value.
	''' </summary>
	Public Sub FillComboDetail()
		Dim values As New List(Of String)
		Call SetComboDetail(values)
		If values.Any Then
			Dim s = ""
			For Each v In values
				If IsNothing(v) = False Then
					If s = "" Then
						s = v
					Else
						s = s + ", " + v
					End If
				End If
			Next
			CoDet = s
		End If

	End Sub

End Class
