''' <summary>
''' Checks that a Czech account written as prefix-number/bank turns into its IBAN and back, and that
''' account numbers pass the modulo 11 check. It also covers what PaymentOption.Create keeps for
''' other inputs. IBANs with wrong check digits read as Nothing, and a Czech IBAN without a bank
''' code throws ArgumentNullException.
''' </summary>
Public Class AccountTests
    <Fact>
    Public Sub CzechAccountBecomesIbanAndBack()
        Dim p = PaymentOption.Create("19-2000145399/0800")
        Assert.Equal("CZ6508000000192000145399", p.IBAN)
        Assert.Equal("19-2000145399/0800", CStr(p.StringValue))
        Dim back = IbanHelper.ReadIban("CZ65 0800 0000 1920 0014 5399")
        Assert.Equal(p.Account, back.Account)
    End Sub

    <Theory>
    <InlineData("2000145399", True)>
    <InlineData("2000145398", False)>
    <InlineData("19", True)>
    <InlineData("", True)>
    Public Sub AccountNumberPassesModulo11(accountNr As String, expected As Boolean)
        Assert.Equal(expected, IbanHelper.ValidateAccount(accountNr))
    End Sub

    ''' <summary>
    ''' A failing account keeps no IBAN and shows as typed. A zero prefix pads to 000000 in the IBAN
    ''' but shows as 0, and a foreign IBAN stays unchanged.
    ''' </summary>
    <Theory>
    <InlineData("2000145398/0800", Nothing, "2000145398/0800")>
    <InlineData("000000-2000145399/0800", "CZ7908000000002000145399", "0-2000145399/0800")>
    <InlineData("DE89370400440532013000", "DE89370400440532013000", "DE89370400440532013000")>
    Public Sub PaymentOptionKeepsWhatTheInputAllows(input As String, iban As String, shown As String)
        Dim p = PaymentOption.Create(input)
        Assert.Equal(iban, p.IBAN)
        Assert.Equal(shown, CStr(p.StringValue))
    End Sub

    <Fact>
    Public Sub InvalidIbanGivesNothingAndMissingBankIsMarked()
        Assert.Null(IbanHelper.ReadIban("CZ0008000000192000145399"))
        Assert.Equal(-100, PaymentOption.Create("2000145399/ ").SerialNr)
        Assert.Throws(Of ArgumentNullException)(Function() IbanHelper.CreateCZIban(New PaymentOption With {.AccountNr = "19"}))
    End Sub
End Class
