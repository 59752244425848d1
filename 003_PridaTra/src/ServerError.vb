''' <summary>
''' Error payload holding messages, stack trace and the affected property and entity; Code is a
''' plain Integer, so ErrorCodeType values are stored as their numbers.
''' </summary>
Public Class ServerError
    ''' <summary>
    ''' Values run consecutively from 551 to 558, one per exception kind.
    ''' </summary>
    Public Enum ErrorCodeType
        MyException = 551
        MyConcurrencyException = 552
        MyAccessDeniedException = 553
        MyClientIdException = 554
        MyValidationException = 555
        MyUnauthorizedException = 556
        MyNotFoundException = 557
        MyUserChangedException = 558
    End Enum

    Public Property ErrorMessage As String
    Public Property ValidationErrorMessage As String
    Public Property StackTrace As String
    Public Property PropertyName As String
    Public Property EntityName As String
    Public Property Code As Integer
End Class
