''' <summary>
''' Attribute usable only on properties, holding export settings; by default SerialNumber is 100,
''' every Boolean is False, and RFECancelProperty is Nothing.
''' </summary>
<AttributeUsage(AttributeTargets.Property)>
Public Class ToExport
	Inherits Attribute

	Public Property SerialNumber As Integer = 100

	Public Property Hide As Boolean = False

	Public Property OnlyDate As Boolean = False

	Public Property NotRound As Boolean = False
	Public Property RequiredForExport As Boolean = False
	Public Property RFECancelProperty As String
	Public Property SQLIgnore As Boolean = False

End Class
