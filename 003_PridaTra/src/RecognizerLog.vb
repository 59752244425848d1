''' <summary>
''' Log entry for one recognizer run, tied to a company, user and document, with results and
''' warnings kept as strings. Its Summary is computed from the document number or, failing that,
''' from user name and insert date.
''' </summary>
Public Class RecognizerLog
    Inherits ApiDataBase

    Public Overrides Property Id As String
    ''' <summary>
    ''' Read-only in effect: the setter discards any assigned value.
    ''' </summary>
    Public Overrides Property Summary As String
        Set(value As String)
        End Set
        Get
            Dim docNrVal As String
            ' DocumentNr 42 yields "42"; with no number but an insert date, the result is
            ' UserName, a space and the date as d.M. yyyy; with both missing, Nothing.
            If Me.DocumentNr Is Nothing And Me.InsertDate IsNot Nothing Then
                docNrVal = Me.UserName & " " & String.Format("{0:d.M. yyyy}", Me.InsertDate)
            Else
                docNrVal = If(Me.DocumentNr.HasValue, CStr(Me.DocumentNr.Value), Nothing)
            End If
            Return docNrVal
        End Get
    End Property
    Public Overrides Property RowVersion As String
    Public Property InsertDate As DateTimeOffset?
    Public Property CompanyId As Integer
    Public Property CompanyName As String
    Public Property UserId As Integer
    Public Property UserName As String
    Public Property Document As String
    Public Property DocumentNr As Integer?
    Public Property ItemsInserted As Boolean
    Public Property ResultString As String
    Public Property RecognizerWarnings As String
End Class
