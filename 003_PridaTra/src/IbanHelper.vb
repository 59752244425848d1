' Converts between Czech domestic account fields in PaymentOption and IBAN strings using the
' IBAN4Net builder and parser. CreateCZIban checks the account number with ValidateAccount before
' it builds a CZ IBAN. ReadIban validates any IBAN but fills the domestic fields only for CZ ones.
Imports SinKien.IBAN4Net

Public Class IbanHelper
    Public Shared Function CreateCZIban(account As PaymentOption) As String
        If account Is Nothing Then Throw New ArgumentNullException("account")

        If IsNullString(account.AccountNr) Then Throw New ArgumentNullException("AccountNr")
        If IsNullString(account.BankNr) Then Throw New ArgumentNullException("BankNr")

        ' A failed checksum returns Nothing instead of throwing, so callers must expect a null
        ' IBAN.
        If Not ValidateAccount(account.AccountNr) Then Return Nothing

        Dim builder = New IbanBuilder()
        builder.CountryCode(CountryCode.GetCountryCode("CZ"))
        builder.BankCode(account.BankNr)
        If ConvertToInt(account.AccountNrPrefix) > 0 Then
            builder.AccountNumberPrefix(account.AccountNrPrefix)
        End If
        builder.AccountNumber(account.AccountNr)
        Return builder.Build.Value
    End Function
    Public Shared Function ReadIban(IBANString As String) As PaymentOption
        If IsNullString(IBANString) Then
            Throw New ArgumentNullException("IBANString")
        End If
        ' Spaces are stripped so IBANs written in groups still validate and are stored without
        ' gaps.
        IBANString = IBANString.Replace(" ", "")
        Dim violation As IbanFormatViolation = Nothing
        If IbanUtils.IsValid(IBANString, violation) Then
            Dim parsedIban As Iban = Iban.CreateInstance(IBANString)
            Dim acc As New PaymentOption With {
                .IBAN = IBANString
            }
            ' For non-CZ IBANs only the IBAN field is set; their account layout is not decoded.
            If Not Left(IBANString, 2) = "CZ" Then Return acc

            acc.AccountNr = ConvertToLong(parsedIban.GetAccountNumber)?.ToString
            acc.BankNr = parsedIban.GetBankCode

            Dim prefix = ConvertToLong(parsedIban.GetAccountNumberPrefix)
            If prefix > 0 Then
                acc.AccountNrPrefix = prefix.ToString
            End If
            Return acc
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Multiplies each of the last ten digits, counted from the right, by the dictionary weight for
    ''' its position, and accepts when the sum divides by 11. Positions beyond the string count as
    ''' zero, and a non-digit character makes Convert.ToInt32 throw. Example: "19" gives 9*1 + 1*2 =
    ''' 11, remainder 0, so True. Null or empty input is accepted.
    ''' </summary>
    Public Shared Function ValidateAccount(accountNr As String) As Boolean
        If IsNullString(accountNr) Then Return True


        Dim kontrCis As New Dictionary(Of Integer, Integer) From {
            {9, 6},
            {8, 3},
            {7, 7},
            {6, 9},
            {5, 10},
            {4, 5},
            {3, 8},
            {2, 4},
            {1, 2},
            {0, 1}
        }

        Dim ucet = accountNr
        Dim x As Decimal = 0

        For i = 0 To 9
            Dim aktCis As Integer = 0
            If ucet.Length > i Then
                aktCis = Convert.ToInt32(ucet.Substring(ucet.Length - i - 1, 1))
            End If
            Dim aktKC = kontrCis(i)
            x += aktCis * aktKC
        Next
        Dim zbytek = x Mod 11
        Return zbytek = 0
    End Function

End Class
