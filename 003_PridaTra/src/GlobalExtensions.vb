Imports System.Runtime.CompilerServices

''' <summary>
''' Extension forms of GlobalFunctions members, for callers that write x.IsNullString() and the like.
''' </summary>
Public Module GlobalExtensions
    <Extension>
    Public Function IsNullString(value As String) As Boolean
        Return GlobalFunctions.IsNullString(value)
    End Function

    <Extension>
    Public Function ConvertToLong(value As String) As Long?
        Return GlobalFunctions.ConvertToLong(value)
    End Function

    <Extension>
    Public Function GetEnumString(enm As [Enum]) As String
        Return GlobalFunctions.GetEnumString(enm)
    End Function
End Module
