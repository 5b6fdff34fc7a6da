Imports System.Net

''' <summary>
''' The trading server stand-in, reached as the HTTP proxy, and the feed server stand-in that it
''' announces, shared by the tests that need them.
''' </summary>
Public Class TradingServer
    Implements IDisposable

    Private ReadOnly m_Feed As New StandIn("feed_server.py")
    Private ReadOnly m_Server As StandIn

    Public Sub New()
        m_Server = New StandIn("trading_server.py", m_Feed.Port.ToString())
        WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", m_Server.Port)
    End Sub

    Public ReadOnly Property FeedPort As Integer
        Get
            Return m_Feed.Port
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Server.Dispose()
        m_Feed.Dispose()
    End Sub
End Class

<CollectionDefinition("Trading server")>
Public Class TradingServerCollection
    Implements ICollectionFixture(Of TradingServer)
End Class
