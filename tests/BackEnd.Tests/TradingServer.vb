Imports System.Net

''' <summary>
''' The trading server stand-in, reached as the HTTP proxy, and the feed server stand-in that it
''' announces.
''' </summary>
Public Class TradingServer
    Implements IDisposable

    Private ReadOnly m_Feed As New StandIn("feed_server.py")
    Private ReadOnly m_Server As StandIn

    Public Sub New()
        Me.New(Nothing)
    End Sub

    Friend Sub New(ByVal dataFile As String)
        m_Server = New StandIn("trading_server.py", m_Feed.Port.ToString(), dataFile)
        Use()
    End Sub

    ''' <summary>
    ''' Points WebRequest at this server.
    ''' </summary>
    Public Sub Use()
        WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", Port)
    End Sub

    Public ReadOnly Property Port As Integer
        Get
            Return m_Server.Port
        End Get
    End Property

    Public ReadOnly Property FeedPort As Integer
        Get
            Return m_Feed.Port
        End Get
    End Property

    Public Sub StopFeed()
        m_Feed.Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Server.Dispose()
        m_Feed.Dispose()
    End Sub
End Class

<CollectionDefinition("Trading server")>
Public Class TradingServerCollection
    Implements ICollectionFixture(Of TradingServer)
End Class
