''' <summary>
''' Holds one payment account in either domestic or IBAN form and parses it from text. Create treats
''' input whose first two characters parse as an integer as domestic "prefix-number/bank". It keeps
''' only the parts that parse as Long, so "000-19/0800" yields prefix "0", number "19" and bank
''' "0800". When a bank code is present, Create also builds the IBAN, which is Nothing if the
''' checksum fails. A trailing slash with no bank sets SerialNr to -100. Any other input goes to
''' IbanHelper.ReadIban. Account formats the domestic parts back into text, and StringValue prefers
''' that text over IBAN.
''' </summary>
Public Class PaymentOption
    Public Property SerialNr As Integer

    Public ReadOnly Property Account As String
        Get
            If Not IsNullString(AccountNr) Then
                If Not IsNullString(BankNr) Then
                    If IsNothing(AccountNrPrefix) Then
                        Return AccountNr & "/" & BankNr
                    Else
                        Return AccountNrPrefix & "-" & AccountNr & "/" & BankNr
                    End If

                Else
                    Return AccountNr
                End If
            End If
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property StringValue As Object
        Get
            If Account IsNot Nothing Then Return Account
            If IBAN IsNot Nothing Then Return IBAN
            Return Nothing
        End Get
    End Property
    Public Property AccountNrPrefix As String

    Public Property AccountNr As String
    Public Property BankNr As String

    Public Property IBAN As String

    Public Property SWIFT As String
    Public Shared Function Create(accString As String) As PaymentOption

        If IsNullString(accString) Then Return Nothing

        Dim account = New PaymentOption

        Dim ccode As Integer = 0
        If Integer.TryParse(Left(accString, 2), ccode) Then

            Dim delimited = accString.Replace(" ", "").Split("/"c)
            If delimited.Length > 0 Then

                Dim accSplit = delimited(0).Split("-"c)
                If accSplit.Length > 1 Then
                    Dim accNrPrefix As Long
                    If Long.TryParse(accSplit(0), accNrPrefix) Then
                        account.AccountNrPrefix = accNrPrefix.ToString
                    End If
                    Dim accNr As Long
                    If Long.TryParse(accSplit(1), accNr) Then
                        account.AccountNr = accNr.ToString
                    End If
                Else
                    Dim accNr As Long
                    If accSplit.Length > 0 AndAlso Long.TryParse(accSplit(0), accNr) Then
                        account.AccountNr = accNr.ToString
                    End If
                End If

                If delimited.Length > 1 Then
                    account.BankNr = delimited(1)
                    If Not IsNullString(account.BankNr) Then
                        account.IBAN = IbanHelper.CreateCZIban(account)
                    Else
                        account.SerialNr = -100
                    End If
                End If


                Return account
            End If
        Else
            Return IbanHelper.ReadIban(accString)
        End If

        Return Nothing
    End Function
End Class
