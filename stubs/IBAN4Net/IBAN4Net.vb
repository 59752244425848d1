' Stand-in for the IBAN library that IbanHelper names (SinKien.IBAN4Net, not served here): only the
' members IbanHelper calls, handing the work on to the served IbanNet package.
Imports IbanNet
Imports IbanNet.Registry

Namespace SinKien.IBAN4Net
    Public Class CountryCode
        Public ReadOnly Property Country As IbanCountry

        Private Sub New(country As IbanCountry)
            Me.Country = country
        End Sub

        Public Shared Function GetCountryCode(code As String) As CountryCode
            Dim country As IbanCountry = Nothing
            If IbanRegistry.Default.TryGetValue(code, country) Then Return New CountryCode(country)
            Return Nothing
        End Function
    End Class

    Public Enum IbanFormatViolation
        NoViolation
        Invalid
    End Enum

    Public Class IbanUtils
        Public Shared Function IsValid(iban As String, ByRef violation As IbanFormatViolation) As Boolean
            Dim result = New IbanValidator().Validate(iban)
            ' Any failure comes back as Invalid, while IBAN4Net reports the particular violation,
            ' such as a wrong length or wrong check digits.
            violation = If(result.IsValid, IbanFormatViolation.NoViolation, IbanFormatViolation.Invalid)
            Return result.IsValid
        End Function
    End Class

    Public Class Iban
        Private ReadOnly _iban As IbanNet.Iban

        Private Sub New(iban As IbanNet.Iban)
            _iban = iban
        End Sub

        Public ReadOnly Property Value As String
            Get
                Return _iban.ToString()
            End Get
        End Property

        Public Shared Function CreateInstance(iban As String) As Iban
            Return New Iban(New IbanParser(IbanRegistry.Default).Parse(iban))
        End Function

        Public Function GetBankCode() As String
            Return _iban.BankIdentifier
        End Function

        ' A Czech BBAN is the bank code (4), the account prefix (6) and the account number (10).
        Public Function GetAccountNumberPrefix() As String
            Return _iban.Bban.Substring(4, 6)
        End Function

        Public Function GetAccountNumber() As String
            ' Both cuts use fixed Czech offsets for every country, whereas IBAN4Net takes the
            ' account number from each country's BBAN structure.
            Return _iban.Bban.Substring(10, 10)
        End Function
    End Class

    Public Class IbanBuilder
        Private _country As CountryCode
        Private _bankCode As String
        Private _prefix As String = ""
        Private _number As String = ""

        Public Function CountryCode(code As CountryCode) As IbanBuilder
            _country = code
            Return Me
        End Function

        Public Function BankCode(code As String) As IbanBuilder
            _bankCode = code
            Return Me
        End Function

        Public Function AccountNumberPrefix(prefix As String) As IbanBuilder
            _prefix = prefix
            Return Me
        End Function

        Public Function AccountNumber(number As String) As IbanBuilder
            _number = number
            Return Me
        End Function

        Public Function Build() As Iban
            Dim text = New IbanNet.Builders.IbanBuilder() _
                .WithCountry(_country.Country) _
                .WithBankIdentifier(_bankCode) _
                .WithBankAccountNumber(_prefix.PadLeft(6, "0"c) & _number.PadLeft(10, "0"c)) _
                .Build()
            Return Iban.CreateInstance(text)
        End Function
    End Class
End Namespace
