Imports PridaTra
Imports Newtonsoft.Json
Imports System.Threading

''' <summary>
''' Sends secure-string-signed requests to a payment terminal at the given IP and port, and keeps a
''' 30-second background health check running.
''' </summary>
Public Class TerminalHelper

	Private ReadOnly IP As String
	Private ReadOnly Port As String
	Private ReadOnly SecureString As String


	Public ReadOnly Property TerminalUri As String
		Get
			Return $"http://{IP}:{Port}"
		End Get
	End Property
	Private cts As CancellationTokenSource
	Private _Data As DataSource
	Private Property Data As DataSource
		Set(value As DataSource)
			_Data = value
		End Set
		Get
			Return _Data
		End Get
	End Property

	Sub New(p_ip As String, p_port As Int32?, p_secureString As String)
		If p_secureString Is Nothing Then Throw New ArgumentNullException(NameOf(p_secureString))
		If IsNullString(p_ip) Then Throw New Exception("Chybí IP adresa terminálu")
		Dim ipaddr As String() = p_ip.Split(".")
		If ipaddr.Count = 4 Then
			For Each item As String In ipaddr
				Dim i As Int32 = 0
				If Int32.TryParse(item, i) Then
					If i > 255 Then Throw New Exception("IP adresa má chybný formát")
				Else
					Throw New Exception("IP adresa má chybný formát")
				End If
			Next
		Else
			Throw New Exception("IP adresa má chybný formát")
		End If
		If Not p_port.HasValue Then Throw New Exception("Chybí číslo portu")

		IP = p_ip
		Port = CStr(p_port.Value)
		SecureString = p_secureString
		' Data must exist before ConnectionCheck, whose first pass runs synchronously up to its
		' first Await.
		Data = New DataSource(Me)
		cts = New CancellationTokenSource
		' Fire-and-forget: control returns here at the first Await while the loop keeps running
		' for the object's lifetime.
		ConnectionCheck()
	End Sub

	Public Event StatusChanged As EventHandler

	Private m_TerminalInfo As Info
	Public ReadOnly Property TerminalInfo As Info
		Get
			Return m_TerminalInfo
		End Get
	End Property
	Private m_TerminalStatus As TerminalResponse
	Public ReadOnly Property TerminalStatus As TerminalResponse
		Get
			Return m_TerminalStatus
		End Get
	End Property

	''' <summary>
	''' StartTransaction replaces cts for each transaction, so this reaches only the most recently
	''' started transaction's polling loop.
	''' </summary>
	Public Sub Cancel()
		cts.Cancel()
	End Sub

	''' <summary>
	''' Both values are cleared together when a background check fails, so a false here means the
	''' last check failed or none has finished yet.
	''' </summary>
	Public ReadOnly Property Connected As Boolean
		Get
			Return TerminalInfo IsNot Nothing And TerminalStatus IsNot Nothing
		End Get
	End Property

	''' <summary>
	''' CInt rounds the cent value half-to-even: 12.345 becomes 1234.5 and then 1234. Anything under
	''' half a cent, such as 0.004, becomes 0 and is rejected.
	''' </summary>
	Private Function GetAmount(Amount As Decimal) As Int32
		Dim bankAmount As Int32 = CInt(Amount * 100)
		If bankAmount <= 0 Then Throw New Exception("Částka musí být větší než 0")
		Return bankAmount
	End Function
	''' <summary>
	''' Maps the ISO 4217 alphabetic code to its numeric code. The lookup is case-sensitive, so
	''' "czk" is rejected.
	''' </summary>
	Private Function GetCurrency(CurrencyIso As String) As Int32
		Dim currencyDictionary As New Dictionary(Of String, Int32) From {
			{"CZK", 203},
			{"EUR", 978}
		}
		If currencyDictionary.ContainsKey(CurrencyIso) Then
			Return currencyDictionary(CurrencyIso)
		Else
			Throw New Exception("Podporované jsou pouze měny: " & ListToArrayString(currencyDictionary.Keys, "|"))
		End If
	End Function


	Public Async Function CheckConnection() As Task
		Await CheckExe(True)
	End Function

	''' <summary>
	''' Async Sub so the constructor can start it without awaiting. With first = False, failures
	''' never escape and only clear the cached state before StatusChanged fires.
	''' </summary>
	Private Async Sub ConnectionCheck()
		While True
			Await CheckExe(False)
			RaiseEvent StatusChanged(Me, New EventArgs)
			Await Task.Delay(30000)
		End While
	End Sub

	Private Async Function CheckExe(first As Boolean) As Task
		' The info this call fetched: the background check may clear m_TerminalInfo meanwhile.
		Dim info As Info = Nothing
		Try
			info = Await Data.GetDataAsyncExe(Of ComGateLib.Info)(Nothing)
			m_TerminalInfo = info
			m_TerminalStatus = Await Data.PostDataAsyncExe(Of ComGateLib.TerminalResponse)(New ComGateLib.Terminal With {.CheckOnline = first, .SecureString = SecureString}, Nothing)
		Catch ex As Exception
			' With first = True, info tells which request failed. Nothing means the GET to the
			' terminal address got no answer. A value means the signed POST with SecureString was
			' refused.
			If first Then
				If info Is Nothing Then
					Throw New Exception("Terminál neodpovídá, pravděpodobně je chybně zadána adresa terminálu: " & Environment.NewLine & ex.Message)
				Else
					Throw New Exception("Heslo k terminálu je pravděpodobně chybné: " & Environment.NewLine & ex.Message)
				End If
			Else
				m_TerminalInfo = Nothing
				m_TerminalStatus = Nothing
			End If
		End Try
	End Function

	Private Async Function CancelTrasaction(TransactionId As String) As Task(Of CancelResponse)
		If IsNullString(TransactionId) Then Throw New ArgumentNullException(NameOf(TransactionId))
		Return Await Data.PostDataAsyncExe(Of CancelResponse)(New Cancel With {.SecureString = SecureString, .TransactionId = TransactionId}, Nothing)
	End Function


	''' <summary>
	''' Any ResponseCode other than "OK" becomes an exception carrying the terminal's message.
	''' </summary>
	Public Async Function GetTransactionResult(TransactionId As String) As Task(Of PaymentInProgress)
		Dim s As New Status With {.SecureString = SecureString, .TransactionId = TransactionId}
		Dim r As PaymentInProgress = Await Data.PostDataAsyncExe(Of PaymentInProgress)(s, "result")
		If r.ResponseCode = "OK" Then
			Return r
		Else
			Throw New Exception(r.ResponseMessage)
		End If
	End Function


	Public Async Function StartPayment(Amount As Decimal, CurrencyIso As String, InvoiceNumber As String, Optional IsRefund As Boolean = False) As Task(Of PaymentInProgress)
		Dim p As New Payment With {.Request = New Payment.RequestData With {.Amount = GetAmount(Amount), .CurrencyCode = GetCurrency(CurrencyIso), .InvoiceNumber = InvoiceNumber, .TransactionId = System.Guid.NewGuid.ToString, .DaughterCompanyId = ""}, .SecureString = SecureString}
		' The request type's name, lower-cased, is the endpoint, unless this is a refund, which
		' uses "refund". The generated GUID is the id later used to fetch the result.
		Dim path As String = p.GetType.Name.ToLower
		If IsRefund Then path = "refund"
		Dim statusResponse = Await StartTransaction(p, path)
		Return Await GetTransactionResult(p.Request.TransactionId)
	End Function

	Public Async Function StartReverse(TransactionId As String) As Task(Of PaymentInProgress)
		If IsNullString(TransactionId) Then Throw New ArgumentNullException(NameOf(TransactionId))
		Dim r As New Reverse With {
			.Request = New Reverse.RequestData With {
				.TransactionId = System.Guid.NewGuid.ToString,
				.OriginalTransactionId = TransactionId,
				.DaughterCompanyId = ""
			},
			.SecureString = SecureString
		}
		Dim statusResponse As StatusResponse = Await StartTransaction(r)

		' Reads the result for the id returned by the last status poll.
		Dim originalStatus As PaymentInProgress = Await GetTransactionResult(statusResponse.TransactionId)

		Dim iteration As Int32 = 0
		' Polls IsReversed every 3 seconds. The count is tested after each read, so there are
		' seven reads and six waits, about 18 seconds, before it gives up.
		While True

			Dim reversePayment As PaymentInProgress = Await GetTransactionResult(TransactionId)
			If reversePayment.IsReversed Then Return originalStatus
			If iteration > 5 Then Throw New Exception("Transakci se nepodařilo zrušit")
			iteration += 1
			Await Task.Delay(3000)
		End While
	End Function

	Private Async Function StartTransaction(request As Object, Optional Path As String = Nothing) As Task(Of StatusResponse)
		If request Is Nothing Then Throw New ArgumentNullException(NameOf(request))
		' A fresh source per transaction means a Cancel call before this point cannot abort the
		' new transaction.
		cts = New CancellationTokenSource
		Dim cancelToken = cts.Token
		Try
			Dim response = Await Data.PostDataAsyncExe(Of TransactionResponse)(request, Path)
			If Not response.IsStarted Then Throw New Exception("Transakce nebyla zahájena: " & response.Status)
			Dim exitCode = New Status With {.SecureString = SecureString, .TransactionId = response.TransactionId}
			Dim statusResponse As New StatusResponse With {.TransactionId = "", .Status = "WaitForCard"}
			' Polls every 3 seconds until the terminal reports "Finished". A cancellation is only
			' seen between polls, so it can take up to one delay plus one request to react.
			While statusResponse.Status <> "Finished" And Not cancelToken.IsCancellationRequested
				statusResponse = Await Data.PostDataAsyncExe(Of StatusResponse)(exitCode, Nothing)
				Await Task.Delay(3000)
			End While
			' On cancellation the terminal is told to cancel the transaction first, and only then
			' is OperationCanceledException thrown to the caller.
			If cancelToken.IsCancellationRequested Then
				Await CancelTrasaction(response.TransactionId)
				cancelToken.ThrowIfCancellationRequested()
			End If
			Return statusResponse
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	Public Async Function ConfirmTransaction(TransactionId As String, IsOK As Boolean) As Task
		If IsNullString(TransactionId) Then Throw New ArgumentNullException(NameOf(TransactionId))
		' IsOK is sent in the ct field, so the same request either accepts or rejects the
		' transaction. Any unconfirmed reply throws.
		Dim c = New Confirm With {.SecureString = SecureString, .TransactionId = TransactionId, .ct = IsOK}
		Dim r = Await Data.PostDataAsyncExe(Of ComGateLib.ConfirmResponse)(c, Nothing)
		If r.IsConfirmed Then
			Return
		Else
			Throw New Exception("Transakci se nepodařilo potvrdit")
		End If
	End Function

End Class
