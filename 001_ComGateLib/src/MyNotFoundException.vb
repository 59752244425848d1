''' <summary>
''' Carries only a message, with no constructor for an inner exception.
''' </summary>
Public Class MyNotFoundException
    Inherits Exception

    ' Constructor to initialize the exception with a custom message
    Public Sub New(ByVal p_Message As String)
        MyBase.New(p_Message)
    End Sub
End Class
