''' <summary>
''' Holds the permission name strings as shared constants.
''' </summary>
Public Class LibPermissions
    Public Const ApiAnalysis As String = "LightSwitchApplication:ApiAnalysis"
    Public Const Podani As String = "LightSwitchApplication:Podani"
End Class
