Imports System.Collections.Concurrent
Imports System.Threading
Imports TaltaLor.SharedServices.Integration

Public Class MDFAdapterTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test gets its own feed server from
    ''' feed_server.py, which Dispose releases.
    ''' </summary>
    Private ReadOnly m_Feed As New StandIn("feed_server.py")

    ''' <summary>
    ''' Line mode with a line-feed end character is used. Only the password varies, letting one
    ''' helper build both accepted and refused logins.
    ''' </summary>
    Private Function Settings(ByVal password As String) As MDFAdapterSettings
        Return New MDFAdapterSettings With {.ServerURL = "127.0.0.1", .ServerPort = m_Feed.Port.ToString(), .UserName = "trader", .Password = password,
                                            .UserType = "Client", .EOLChar = ChrW(10), .PacketSize = 4096, .LineMode = True, .LanguageID = Languages.English}
    End Function

    ''' <summary>
    ''' An adapter logged in as trader, whose quotes are collected in quotes.
    ''' </summary>
    Private Function LoggedIn(ByVal quotes As BlockingCollection(Of MDFReceivedDataArgs)) As MDFAdapter
        Dim adapter As New MDFAdapter(False)
        Assert.True(adapter.Initialize(Settings("secret")))
        ' The handler is added after login, so only messages that arrive after Initialize returns
        ' are collected.
        AddHandler adapter.ReceiveMDFMessage, Sub(sender, e) quotes.Add(e)
        Return adapter
    End Function

    <Fact>
    Public Sub LoginIsAcceptedOrRefusedByTheServer()
        Dim adapter As New MDFAdapter(False)
        Dim connected As New ManualResetEventSlim()
        AddHandler adapter.Connected, Sub() connected.Set()
        Assert.True(adapter.Initialize(Settings("secret")))
        Assert.True(adapter.Initialized)
        ' Connected may be raised after Initialize returns, so the test waits up to three seconds.
        Assert.True(connected.Wait(3000))

        Dim refused As New MDFAdapter(False)
        Dim answers As New List(Of Boolean)
        AddHandler refused.MDFAuthenticationSucceed, Sub(sender, ok) answers.Add(ok)
        Assert.False(refused.Initialize(Settings("wrong")))
        Assert.False(refused.Initialized)
        ' After the refused login, Authenticate raises MDFAuthenticationSucceed exactly once, with
        ' False.
        refused.Authenticate()
        Assert.Equal({False}, answers)

        Assert.False(New MDFAdapter(False).Initialize(Nothing))
        Dim noServer As New MDFAdapter(False)
        Dim unreachable = Settings("secret")
        ' No server listens on port 1, so Initialize reports failure instead of throwing.
        unreachable.ServerPort = "1"
        Assert.False(noServer.Initialize(unreachable))
    End Sub

    <Fact>
    Public Sub QuotesArriveForAWatchedSymbolUntilItIsRemoved()
        Dim quotes As New BlockingCollection(Of MDFReceivedDataArgs)
        Dim adapter = LoggedIn(quotes)
        Assert.True(adapter.AddSymbolToWatchList("COMI", ""))
        Dim first, second As MDFReceivedDataArgs
        Assert.True(quotes.TryTake(first, 3000))
        Assert.True(quotes.TryTake(second, 3000))
        Assert.Equal("COMI", second.Symbol)
        Assert.Equal("EGX", second.Market)
        ' The second quote's total volume must be higher, showing that successive quotes carry a
        ' growing total.
        Assert.True(second.TotalVolume > first.TotalVolume)

        Assert.True(adapter.RemoveSymbolFromWatchList("COMI"))
        ' The pause lets quotes already sent arrive. The loop drains them, and then nothing may
        ' come for two seconds.
        Thread.Sleep(1500)
        While quotes.TryTake(first)
        End While
        Assert.False(quotes.TryTake(first, 2000))
    End Sub

    <Fact>
    Public Sub APriceRequestIsAnswered()
        Dim quotes As New BlockingCollection(Of MDFReceivedDataArgs)
        Dim adapter = LoggedIn(quotes)
        Assert.True(adapter.MarketDepthRequest("ETEL"))
        Dim answer As MDFReceivedDataArgs
        Assert.True(quotes.TryTake(answer, 3000))
        Assert.Equal("ETEL", answer.Symbol)
        ' The feed server answers the request for ETEL with the price 12.25.
        Assert.Equal(12.25, answer.CurrentPrice)
    End Sub

    <Fact>
    Public Sub FinalizeEndsTheConnection()
        Dim adapter = LoggedIn(New BlockingCollection(Of MDFReceivedDataArgs))
        Dim disconnected As New ManualResetEventSlim()
        AddHandler adapter.Disconnected, Sub() disconnected.Set()
        ' Finalize is the adapter's own method here, called directly. It must raise Disconnected,
        ' and a later watch request must fail.
        adapter.Finalize()
        Assert.True(disconnected.Wait(3000))
        Assert.False(adapter.AddSymbolToWatchList("COMI", ""))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Feed.Dispose()
    End Sub
End Class
