' Stand-in for the card terminal's local HTTP API (http://{ip}:{port}/api/switchio/pay/v2/) that
' ComGateLib's TerminalHelper drives. It keeps the transactions it is sent and answers info, terminal,
' payment, refund, reverse, status, result, confirm and cancel in the shapes of ComGateLib's own
' request/response classes. Run: dotnet run --project stubs/Terminal -- <port> <secureString> [waitForCardPolls]
Imports System.IO
Imports System.Net
Imports System.Threading
Imports ComGateLib
Imports Newtonsoft.Json

Public Class TerminalStandIn

    Public Class KeptTransaction
        Public Property Id As String
        Public Property Type As String
        Public Property Amount As Integer
        Public Property Currency As Integer
        Public Property InvoiceNumber As String
        Public Property OriginalTransactionId As String
        Public Property Polls As Integer
        Public Property Finished As Boolean
        Public Property ResponseCode As String = "Pending"
        Public Property ResponseMessage As String = "Transaction in progress"
        Public Property IsReversed As Boolean
        Public Property Confirmed As Boolean
    End Class

    Public ReadOnly Property Transactions As New Dictionary(Of String, KeptTransaction)
    Private ReadOnly Listener As New HttpListener
    Private ReadOnly SecureString As String
    Private ReadOnly WaitForCardPolls As Integer

    Private Sub New(port As Integer, p_secureString As String, p_waitForCardPolls As Integer)
        SecureString = p_secureString
        WaitForCardPolls = p_waitForCardPolls
        Listener.Prefixes.Add($"http://127.0.0.1:{port}/api/switchio/pay/v2/")
    End Sub

    ''' <summary>Starts listening on 127.0.0.1:port; the terminal goes to Finished after waitForCardPolls WaitForCard polls.</summary>
    Public Shared Function Start(port As Integer, secureString As String, Optional waitForCardPolls As Integer = 2) As TerminalStandIn
        If String.IsNullOrEmpty(secureString) Then Throw New ArgumentException("A secure string is needed", NameOf(secureString))
        Dim t As New TerminalStandIn(port, secureString, waitForCardPolls)
        t.Listener.Start()
        Task.Run(AddressOf t.Serve)
        Return t
    End Function

    Public Sub [Stop]()
        Listener.Close()
    End Sub

    Private Async Function Serve() As Task
        While Listener.IsListening
            Dim ctx As HttpListenerContext
            Try
                ctx = Await Listener.GetContextAsync()
            Catch ex As Exception When Not Listener.IsListening
                Return
            End Try
            Dim unused = Task.Run(Sub() Handle(ctx))
        End While
    End Function

    Private Sub Handle(ctx As HttpListenerContext)
        Dim code As Integer = 200
        Dim answer As Object = Nothing
        Try
            Dim body As String
            Using reader As New StreamReader(ctx.Request.InputStream)
                body = reader.ReadToEnd()
            End Using
            Dim path As String = ctx.Request.Url.AbsolutePath.Substring("/api/switchio/pay/v2/".Length).ToLower()
            If path = "info" AndAlso ctx.Request.HttpMethod = "GET" Then
                answer = New Info With {.Protocol = "switchio pay", .Version = 2, .TerminalId = "STANDIN"}
            ElseIf ctx.Request.HttpMethod <> "POST" Then
                code = 404 : answer = New CancelResponse With {.Message = "Unknown call"}
            ElseIf JsonConvert.DeserializeObject(Of Terminal)(body)?.SecureString <> SecureString Then
                code = 401 : answer = New CancelResponse With {.Message = "Wrong secureString"}
            Else
                SyncLock Transactions
                    answer = Reply(path, body, code)
                End SyncLock
            End If
        Catch ex As Exception
            code = 400 : answer = New CancelResponse With {.Message = ex.Message}
        End Try
        Dim bytes = Text.Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(answer))
        ctx.Response.StatusCode = code
        ctx.Response.ContentType = "application/json"
        ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
        ctx.Response.Close()
    End Sub

    Private Function Find(id As String, ByRef code As Integer) As KeptTransaction
        Dim t As KeptTransaction = Nothing
        If id Is Nothing OrElse Not Transactions.TryGetValue(id, t) Then code = 404
        Return t
    End Function

    Private Function Reply(path As String, body As String, ByRef code As Integer) As Object
        Select Case path
            Case "terminal"
                Return New TerminalResponse With {.TerminalId = "STANDIN", .DateTime = DateTimeOffset.UtcNow.ToUnixTimeMilliseconds(), .IsOnline = 1, .OnlineStatus = "Online"}
            Case "payment", "refund"
                Dim r = JsonConvert.DeserializeObject(Of Payment)(body).Request
                Return Begin(New KeptTransaction With {.Id = r.TransactionId, .Type = path, .Amount = r.Amount, .Currency = r.CurrencyCode, .InvoiceNumber = r.InvoiceNumber})
            Case "reverse"
                Dim r = JsonConvert.DeserializeObject(Of Reverse)(body).Request
                Return Begin(New KeptTransaction With {.Id = r.TransactionId, .Type = path, .OriginalTransactionId = r.OriginalTransactionId})
            Case "status"
                Dim t = Find(JsonConvert.DeserializeObject(Of Status)(body).TransactionId, code)
                If t Is Nothing Then Return New CancelResponse With {.Message = "Unknown transaction"}
                If Not t.Finished Then
                    t.Polls += 1
                    If t.Polls > WaitForCardPolls Then Finish(t)
                End If
                Return New StatusResponse With {.TransactionId = t.Id, .Status = If(t.Finished, "Finished", "WaitForCard")}
            Case "result"
                Dim t = Find(JsonConvert.DeserializeObject(Of Status)(body).TransactionId, code)
                If t Is Nothing Then Return New CancelResponse With {.Message = "Unknown transaction"}
                Return New PaymentInProgress With {.TransactionId = t.Id, .TransactionType = t.Type, .Amount = t.Amount, .Currency = t.Currency,
                    .InvoiceNumber = t.InvoiceNumber, .ResponseCode = t.ResponseCode, .ResponseMessage = t.ResponseMessage, .IsReversed = t.IsReversed}
            Case "confirm"
                Dim c = JsonConvert.DeserializeObject(Of Confirm)(body)
                Dim t As KeptTransaction = Nothing
                Transactions.TryGetValue(If(c.TransactionId, ""), t)
                If t IsNot Nothing AndAlso t.Finished Then t.Confirmed = c.ct
                Return New ConfirmResponse With {.TransactionId = c.TransactionId, .IsConfirmed = t IsNot Nothing AndAlso t.Finished AndAlso c.ct}
            Case "cancel"
                Dim t = Find(JsonConvert.DeserializeObject(Of Cancel)(body).TransactionId, code)
                If t Is Nothing Then Return New CancelResponse With {.Message = "Unknown transaction"}
                If t.Finished Then Return New CancelResponse With {.Message = "Transaction already finished"}
                t.Finished = True
                t.ResponseCode = "Cancelled"
                t.ResponseMessage = "Transaction cancelled"
                Return New CancelResponse With {.Message = t.ResponseMessage}
        End Select
        code = 404
        Return New CancelResponse With {.Message = "Unknown call"}
    End Function

    Private Function Begin(t As KeptTransaction) As TransactionResponse
        If String.IsNullOrEmpty(t.Id) OrElse Transactions.ContainsKey(t.Id) Then
            Return New TransactionResponse With {.TransactionId = t.Id, .IsStarted = False, .Status = "Missing or repeated transactionId"}
        End If
        Transactions(t.Id) = t
        Return New TransactionResponse With {.TransactionId = t.Id, .IsStarted = True, .Status = "Started"}
    End Function

    Private Sub Finish(t As KeptTransaction)
        t.Finished = True
        t.ResponseCode = "OK"
        t.ResponseMessage = "Approved"
        If t.Type <> "reverse" Then Return
        Dim original As KeptTransaction = Nothing
        If Transactions.TryGetValue(If(t.OriginalTransactionId, ""), original) AndAlso original.ResponseCode = "OK" AndAlso Not original.IsReversed Then
            original.IsReversed = True
            t.Amount = original.Amount
            t.Currency = original.Currency
            t.InvoiceNumber = original.InvoiceNumber
        Else
            t.ResponseCode = "Declined"
            t.ResponseMessage = "Original transaction not found or already reversed"
        End If
    End Sub

    Public Shared Sub Main(args As String())
        If args.Length < 2 Then
            Console.WriteLine("Usage: Terminal <port> <secureString> [waitForCardPolls]")
            Return
        End If
        Dim t = Start(CInt(args(0)), args(1), If(args.Length > 2, CInt(args(2)), 2))
        Console.WriteLine($"Terminal stand-in listening on http://127.0.0.1:{args(0)}/api/switchio/pay/v2/")
        Thread.Sleep(Timeout.Infinite)
    End Sub

End Class
