Imports System.Net

Public Class ConnectionTests
    <Fact>
    Public Async Function CheckConnectionReadsInfoAndOnlineStatus() As Task
        Dim t = NewHelper()
        Await t.CheckConnection()
        Assert.True(t.Connected)
        Assert.Equal("STANDIN", t.TerminalInfo.TerminalId)
        Assert.Equal(1, t.TerminalStatus.IsOnline)
    End Function

    <Theory>
    <InlineData(False, "Terminál neodpovídá")>
    <InlineData(True, "Heslo k terminálu je pravděpodobně chybné")>
    Public Async Function CheckConnectionTellsWrongAddressFromWrongSecureString(rightPort As Boolean, expected As String) As Task
        Dim unused = Terminal
        Dim t As New TerminalHelper("127.0.0.1", If(rightPort, Port, FreePort()), "wrong")
        ' xUnit's ThrowsAsync(Of Exception) passes only for exactly Exception, so the helper must
        ' not throw a derived type here or in the similar checks below.
        Dim ex = Await Assert.ThrowsAsync(Of Exception)(Function() t.CheckConnection())
        Assert.StartsWith(expected, ex.Message)
        Assert.False(t.Connected)
    End Function

    ''' <summary>
    ''' The constructor's background check is refused after this call has read the terminal's info and
    ''' before this call's own refusal, so it has cleared TerminalInfo by then.
    ''' </summary>
    <Fact>
    Public Async Function CheckConnectionBlamesTheSecureStringAlsoWhenTheBackgroundCheckFailsMeanwhile() As Task
        ' This test runs its own listener to fix the order of replies. GET requests get 200 at
        ' once. The request carrying checkOnline true lets every other POST go ahead, then waits
        ' for StatusChanged. Every POST ends in 401.
        Dim listener As New HttpListener()
        Dim localPort = FreePort()
        listener.Prefixes.Add($"http://127.0.0.1:{localPort}/")
        listener.Start()
        Dim callerAsked As New TaskCompletionSource()
        Dim backgroundDone As New TaskCompletionSource()
        Dim unused = Task.Run(
            Async Function()
                While listener.IsListening
                    Dim ctx = Await listener.GetContextAsync()
                    Dim reply = Task.Run(
                        Async Function()
                            Dim body = Await New IO.StreamReader(ctx.Request.InputStream).ReadToEndAsync()
                            ctx.Response.StatusCode = 200
                            ' The match is on the raw body text, so it relies on the request JSON
                            ' writing checkOnline with no spaces around the colon.
                            If body.Contains("""checkOnline"":true") Then
                                callerAsked.TrySetResult()
                                Await backgroundDone.Task
                                ctx.Response.StatusCode = 401
                            ElseIf ctx.Request.HttpMethod = "POST" Then
                                ' Any other POST is held until the checkOnline request has
                                ' arrived, so its refusal cannot come first.
                                Await callerAsked.Task
                                ctx.Response.StatusCode = 401
                            End If
                            Dim bytes = Text.Encoding.UTF8.GetBytes("{}")
                            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
                            ctx.Response.Close()
                        End Function)
                End While
            End Function)
        Try
            Dim t As New TerminalHelper("127.0.0.1", localPort, "wrong")
            ' The first StatusChanged releases the held checkOnline request; TrySetResult lets
            ' later raises pass without error.
            AddHandler t.StatusChanged, Sub() backgroundDone.TrySetResult()
            Dim ex = Await Assert.ThrowsAsync(Of Exception)(Function() t.CheckConnection())
            Assert.StartsWith("Heslo k terminálu je pravděpodobně chybné", ex.Message)
        Finally
            listener.Close()
        End Try
    End Function

    <Theory>
    <InlineData("", 80, "Chybí IP adresa terminálu")>
    <InlineData("127.0.1", 80, "IP adresa má chybný formát")>
    <InlineData("127.0.0.256", 80, "IP adresa má chybný formát")>
    <InlineData("127.0.0.x", 80, "IP adresa má chybný formát")>
    <InlineData("127.0.0.1", Nothing, "Chybí číslo portu")>
    Public Sub ConstructorRejectsMissingOrIllFormedAddressAndMissingPort(ip As String, port As Integer?, expected As String)
        Dim ex = Assert.Throws(Of Exception)(Function() New TerminalHelper(ip, port, Secure))
        Assert.Equal(expected, ex.Message)
    End Sub
End Class

Public Class PaymentTests
    <Theory>
    <InlineData(False, "CZK", 203, "payment")>
    <InlineData(True, "EUR", 978, "refund")>
    Public Async Function StartPaymentPaysOrRefundsAndReadsTheResult(isRefund As Boolean, currency As String, code As Integer, type As String) As Task
        Dim r = Await NewHelper().StartPayment(12.5D, currency, "INV-1", isRefund)
        Assert.Equal(type, r.TransactionType)
        Assert.Equal(1250D, r.Amount)
        Assert.Equal(code, r.Currency)
        Assert.Equal("INV-1", r.InvoiceNumber)
        Assert.Equal("OK", r.ResponseCode)
        Assert.False(r.IsReversed)
    End Function

    ''' <summary>
    ''' Amounts come in as Double because attribute arguments cannot be Decimal, and CDec turns them
    ''' back.
    ''' </summary>
    <Theory>
    <InlineData(0, "CZK", "Částka musí být větší než 0")>
    <InlineData(10, "USD", "Podporované jsou pouze měny: CZK|EUR")>
    Public Async Function StartPaymentRejectsAmountAndCurrency(amount As Double, currency As String, expected As String) As Task
        Dim ex = Await Assert.ThrowsAsync(Of Exception)(Function() NewHelper().StartPayment(CDec(amount), currency, "INV-2"))
        Assert.Equal(expected, ex.Message)
    End Function
End Class

Public Class ReverseTests
    <Fact>
    Public Async Function StartReverseVoidsThePaymentAndItsResultSaysSo() As Task
        Dim t = NewHelper()
        Dim payment = Await t.StartPayment(12.5D, "CZK", "INV-3")
        Dim reverse = Await t.StartReverse(payment.TransactionId)
        Assert.Equal("reverse", reverse.TransactionType)
        Assert.Equal("OK", reverse.ResponseCode)
        Assert.True((Await t.GetTransactionResult(payment.TransactionId)).IsReversed)
    End Function
End Class

Public Class CancelTests
    <Fact>
    Public Async Function CancelStopsTheRunningPaymentWhoseResultIsThenNotOK() As Task
        Dim t = NewHelper()
        Dim running = t.StartPayment(12.5D, "CZK", "INV-CANCEL")
        Await Task.Delay(500)
        t.Cancel()
        Await Assert.ThrowsAsync(Of OperationCanceledException)(Function() running)
        ' A second Cancel, with nothing running, is expected not to throw.
        t.Cancel()
        Dim id = Terminal.Transactions.Values.Single(Function(k) k.InvoiceNumber = "INV-CANCEL").Id
        Dim ex = Await Assert.ThrowsAsync(Of Exception)(Function() t.GetTransactionResult(id))
        Assert.Equal("Transaction cancelled", ex.Message)
    End Function
End Class

Public Class ConfirmTests
    <Fact>
    Public Async Function ConfirmTransactionConfirmsAFinishedPaymentOnly() As Task
        Dim t = NewHelper()
        Dim payment = Await t.StartPayment(12.5D, "CZK", "INV-4")
        Await t.ConfirmTransaction(payment.TransactionId, True)
        Assert.True(Terminal.Transactions(payment.TransactionId).Confirmed)
        Dim ex = Await Assert.ThrowsAsync(Of Exception)(Function() t.ConfirmTransaction(Guid.NewGuid().ToString(), True))
        Assert.Equal("Transakci se nepodařilo potvrdit", ex.Message)
    End Function
End Class
