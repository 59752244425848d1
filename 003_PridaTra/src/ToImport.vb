''' <summary>
''' Attribute usable only on properties, holding import settings; every Boolean defaults to False
''' and IsKeyForProperty to Nothing.
''' </summary>
<AttributeUsage(AttributeTargets.Property)>
Public Class ToImport

    Inherits Attribute

    Public Property IsKeyForProperty As String

    Public Property IsKeyColumn As Boolean

    Public Property BindToParameter As Boolean

    Public Property Hide As Boolean

    Public Property IsVisible As Boolean

End Class
