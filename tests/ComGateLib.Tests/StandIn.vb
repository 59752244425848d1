Imports System.Net
Imports System.Net.Sockets
Imports TerminalStandIn

''' <summary>One terminal stand-in on a free local port for all tests; one WaitForCard poll before Finished.</summary>
Module StandIn
    Public ReadOnly Secure As String = Guid.NewGuid().ToString()
    Public ReadOnly Port As Integer = FreePort()
    Public ReadOnly Terminal As TerminalStandIn.TerminalStandIn = TerminalStandIn.TerminalStandIn.Start(Port, Secure, 1)

    Public Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        FreePort = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function

    Public Function NewHelper() As TerminalHelper
        Dim unused = Terminal
        Return New TerminalHelper("127.0.0.1", Port, Secure)
    End Function
End Module
