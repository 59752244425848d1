' Pays 12.50 CZK on the card terminal, then reverses the payment.
' Run: dotnet run --project 001_ComGateLib/example -- <ip> <port> <secureString>
Imports ComGateLib

Module Program

    Sub Main(args As String())
        If args.Length < 3 Then
            Console.WriteLine("Usage: ComGateLibExample <ip> <port> <secureString>")
            Return
        End If
        Try
            Run(args(0), CInt(args(1)), args(2)).GetAwaiter().GetResult()
        Catch ex As Exception
            ' The library tells a wrong address, secure string or amount by the exception's message.
            Console.WriteLine(ex.Message)
            Environment.ExitCode = 1
        End Try
    End Sub

    Private Async Function Run(ip As String, port As Integer, secureString As String) As Task
        Dim terminal As New TerminalHelper(ip, port, secureString)
        Await terminal.CheckConnection()
        Console.WriteLine($"Terminal {terminal.TerminalInfo.TerminalId}: {terminal.TerminalStatus.OnlineStatus}")

        Dim payment = Await terminal.StartPayment(12.5D, "CZK", "INV-0001")
        Print("Payment", payment)

        Dim reverse = Await terminal.StartReverse(payment.TransactionId)
        Print("Reverse", reverse)
        Print("Payment now", Await terminal.GetTransactionResult(payment.TransactionId))
    End Function

    Private Sub Print(title As String, r As PaymentInProgress)
        Console.WriteLine($"{title}: {r.TransactionType} {r.TransactionId}, amount {r.Amount / 100:0.00} (currency {r.Currency}), invoice {r.InvoiceNumber}, {r.ResponseCode} {r.ResponseMessage}, reversed: {r.IsReversed}")
    End Sub

End Module
