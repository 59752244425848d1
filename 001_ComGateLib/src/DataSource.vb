' Sends JSON requests over HTTP to a terminal's payment API and turns the JSON replies into typed
' objects. Both public methods build an absolute URI from the terminal's base URI, a fixed API
' prefix and a path that defaults to a lowercased type name. They then pass the request to a
' shared sender, which throws on any non-success status and uses a distinct exception for 404.
' Callers therefore only get parsed bodies from successful replies.
Imports System.Net.Http
Imports System.Text
Imports Newtonsoft.Json
Imports PridaTra.GlobalFunctions
Imports PridaTra.ExtendedExceptions

Public Class DataSource

    ''' <summary>
    ''' Placed between the terminal URI and the path with no separator added, so it supplies both
    ''' slashes itself.
    ''' </summary>
    Private Const Api As String = "/api/switchio/pay/v2/"

    Private ReadOnly Terminal As TerminalHelper

    Public Sub New(p_Terminal As TerminalHelper)

        If p_Terminal Is Nothing Then Throw New ArgumentNullException(NameOf(p_Terminal))

        Terminal = p_Terminal

    End Sub

    ''' <summary>
    ''' Joins the parts as plain strings, so a path "info" yields the terminal URI followed by the
    ''' prefix and "info". A trailing slash on the terminal URI stays in the result.
    ''' </summary>
    Private Function GetFullPath(path As String) As String

        If IsNullString(path) Then
            Throw New ArgumentNullException(NameOf(path))
        End If

        Return $"{Terminal.TerminalUri}{Api}{path}"

    End Function

    Public Async Function PostDataAsyncExe(Of T)(value As Object, Optional path As String = Nothing) As Task(Of T)

        ' A missing body returns early without sending anything, giving the default of T.
        If value Is Nothing Then Return Nothing

        If path Is Nothing Then
            ' Without an explicit path, the endpoint is the lowercased runtime type name of the
            ' body, so an Info value posts to "info".
            path = value.GetType().Name.ToLower()
        End If

        Dim rawJson As String = JsonConvert.SerializeObject(value)

        Dim content As New StringContent(rawJson, Encoding.UTF8, "application/json")

        Dim result = Await SendRequest(New HttpRequestMessage With {
                .Method = New HttpMethod("POST"),
                .RequestUri = New Uri(GetFullPath(path)),
                .Content = content
        })

        Dim stringContent As String = Await result.Content.ReadAsStringAsync()

        Dim data As T = JsonConvert.DeserializeObject(Of T)(stringContent)

        ' Unlike GetDataAsyncExe, a reply that deserializes to Nothing is treated as an error
        ' here.
        If data Is Nothing Then Throw New Exception("No data from server")

        Return data

    End Function

    Public Async Function GetDataAsyncExe(Of T)(Optional path As String = Nothing) As Task(Of T)

        If path Is Nothing Then
            ' The default name comes from the requested result type, since a GET has no body to
            ' take it from.
            path = GetType(T).Name.ToLower()
        End If

        Dim result = Await SendRequest(New HttpRequestMessage With {
            .Method = New HttpMethod("GET"),
            .RequestUri = New Uri(GetFullPath(path))
        })

        Dim stringContent As String = Await result.Content.ReadAsStringAsync()

        ' A reply that deserializes to Nothing is returned as is, without an error.
        Return JsonConvert.DeserializeObject(Of T)(stringContent)

    End Function

    Private Shared Async Function SendRequest(httpRequestMessage As HttpRequestMessage) As Task(Of HttpResponseMessage)

        If httpRequestMessage Is Nothing Then Throw New Exception("HttpRequestMessage is missing")

        Dim response As HttpResponseMessage = Nothing

        Using httpClient As New HttpClient

            response = Await httpClient.SendAsync(httpRequestMessage)

            ' The error text gathers the reply body, the numeric status code and the request URI
            ' with its query string cut off, so ".../info?x=1" is reported as ".../info".
            If Not response.IsSuccessStatusCode Then

                Dim sb As New StringBuilder()

                Dim rawJson As String = Await response.Content.ReadAsStringAsync()

                sb.AppendLine($"Response: {rawJson}")

                Dim statusCode As Integer = response.StatusCode

                Dim requestUri() As String = If(httpRequestMessage.RequestUri?.ToString()?.Split("?"c), New String() {})

                sb.AppendLine($"Status code: {statusCode}")

                sb.AppendLine($"Request uri: {requestUri(0)}")

                ' A 404 gets its own exception type so callers can tell it apart, while every
                ' other failure throws a plain Exception.
                If response.StatusCode = Net.HttpStatusCode.NotFound Then

                    Throw New MyNotFoundException(sb.ToString)

                End If

                Throw New Exception(sb.ToString)

            End If

        End Using

        Return response

    End Function

End Class
