' Holds a JSON reply that reports a response code and message, a transaction type, and server and
' terminal timestamps, along with nested batch totals. The timestamps stay as raw strings, and
' nothing here parses or checks them. Fields absent from the JSON keep their defaults, which are
' Nothing for strings and the nested object and zero for numbers.
Imports Newtonsoft.Json

Public Class PaymentClosed

    <JsonProperty("batchTotals")>
    Public Property BatchTotals As BatchTotalClass

    <JsonProperty("dateTimeServer")>
    Public Property DateTimeServer As String

    <JsonProperty("dateTimeTerminal")>
    Public Property DateTimeTerminal As String

    <JsonProperty("responseCode")>
    Public Property ResponseCode As String

    <JsonProperty("responseMessage")>
    Public Property ResponseMessage As String

    <JsonProperty("transactionType")>
    Public Property TransactionType As String

    ''' <summary>
    ''' Counts and Decimal amounts for debits, credits and adjustments, each kept separately, plus
    ''' the batch and shift numbers they belong to.
    ''' </summary>
    Public Class BatchTotalClass

        <JsonProperty("adjsAmount")>
        Public Property AdjsAmount As Decimal

        <JsonProperty("adjsCount")>
        Public Property AdjsCount As Integer

        <JsonProperty("batchNumber")>
        Public Property BatchNumber As Integer

        <JsonProperty("creditsAmount")>
        Public Property CreditsAmount As Decimal

        <JsonProperty("creditsCount")>
        Public Property CreditsCount As Integer

        <JsonProperty("debitsAmount")>
        Public Property DebitsAmount As Decimal

        <JsonProperty("debitsCount")>
        Public Property DebitsCount As Integer

        <JsonProperty("shiftNumber")>
        Public Property ShiftNumber As Integer

    End Class

End Class
