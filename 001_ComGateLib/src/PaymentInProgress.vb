' Receives the JSON describing a card payment's state and outcome, with Json.NET filling each
' property from the key named in its attribute. Keys missing from the JSON leave properties at
' their defaults: Nothing for strings, lists and the nested object, zero for numbers and False for
' Booleans.
Imports Newtonsoft.json
''' <summary>
''' Payment Model
''' </summary>
Public Class PaymentInProgress
    <JsonProperty("aid")> Public Property Aid As String
    ''' <summary>
    ''' Read as Decimal, unlike the Integer amount in the payment request model, so fractional JSON
    ''' values are kept.
    ''' </summary>
    <JsonProperty("amount")> Public Property Amount As Decimal
    <JsonProperty("aosa")> Public Property Aosa As String
    <JsonProperty("appLabel")> Public Property AppLabel As String
    <JsonProperty("authCode")> Public Property AuthCode As String
    <JsonProperty("availableBalance")> Public Property AvailableBalance As String
    ''' <summary>
    ''' callReversal, isReversed and reversal are three separate JSON keys, each bound to its own
    ''' Boolean.
    ''' </summary>
    <JsonProperty("callReversal")> Public Property CallReversal As Boolean
    <JsonProperty("cardInputType")> Public Property CardInputType As String
    <JsonProperty("conto")> Public Property Conto As String
    <JsonProperty("currency")> Public Property Currency As Integer
    ''' <summary>
    ''' Filled from a JSON array of strings; it stays Nothing rather than empty when the key is
    ''' absent.
    ''' </summary>
    <JsonProperty("cvmTypeList")> Public Property CvmTypeList As List(Of String)
    ''' <summary>
    ''' Both timestamps are declared as String rather than Date, so this model does no date
    ''' conversion itself.
    ''' </summary>
    <JsonProperty("dateTimeServer")> Public Property DateTimeServer As String
    <JsonProperty("dateTimeTerminal")> Public Property DateTimeTerminal As String
    ''' <summary>
    ''' Maps the nested "emvResponseData" object; when that key is missing or null the property is
    ''' Nothing, so its members need a null check before use.
    ''' </summary>
    <JsonProperty("emvResponseData")> Public Property EmvResponseData As EmvResponseDataClass
    Public Class EmvResponseDataClass
        <JsonProperty("smartCardScheme")> Public Property SmartCardScheme As String
        <JsonProperty("authorisationResponseCode")> Public Property AuthorisationResponseCode As String
    End Class
    <JsonProperty("expiration")> Public Property Expiration As String
    <JsonProperty("invoiceNumber")> Public Property InvoiceNumber As String
    <JsonProperty("isReversed")> Public Property IsReversed As Boolean
    <JsonProperty("merchantIdAcquirer")> Public Property MerchantIdAcquirer As String
    <JsonProperty("merchantIdIssuer")> Public Property MerchantIdIssuer As String
    <JsonProperty("pan")> Public Property Pan As String
    <JsonProperty("panSequenceNumber")> Public Property PanSequenceNumber As String
    <JsonProperty("responseCode")> Public Property ResponseCode As String
    <JsonProperty("responseMessage")> Public Property ResponseMessage As String
    <JsonProperty("reversal")> Public Property Reversal As Boolean
    <JsonProperty("sequenceNumber")> Public Property SequenceNumber As String
    <JsonProperty("terminalIdAcquirer")> Public Property TerminalIdAcquirer As String
    <JsonProperty("terminalIdIssuer")> Public Property TerminalIdIssuer As String
    <JsonProperty("transactionId")> Public Property TransactionId As String
    <JsonProperty("transactionType")> Public Property TransactionType As String
End Class
