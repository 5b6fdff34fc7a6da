Imports System.Net

''' <summary>
''' One trading server stand-in for the tests that need it, reached as the HTTP proxy.
''' </summary>
Public Class TradingServer
    Implements IDisposable

    Public Const FeedPort As Integer = 7010
    Private ReadOnly m_Server As New StandIn("trading_server.py", FeedPort.ToString())

    Public Sub New()
        WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", m_Server.Port)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Server.Dispose()
    End Sub
End Class

<CollectionDefinition("Trading server")>
Public Class TradingServerCollection
    Implements ICollectionFixture(Of TradingServer)
End Class
