Imports System.Collections.Concurrent
Imports System.IO
Imports TaltaLor.SharedServices.Integration

''' <summary>
''' The xUnit collection makes these tests share one TradingServer and run one after another. xUnit
''' builds a new instance of the class for each test, so Use runs before every test.
''' </summary>
<Collection("Trading server")>
Public Class APIAdapterTests
    Private ReadOnly m_Servers As TradingServer

    Public Sub New(ByVal servers As TradingServer)
        m_Servers = servers
        m_Servers.Use()
    End Sub

    <Fact>
    Public Sub ConnectGivesTheUsersIdAndDisConnectLogsOut()
        Dim adapter As ISystemAdapter = AdapterFactory.GetSystemInstance()
        ' Connect gives the user's id as text, and "0" when the login is refused.
        Assert.Equal("1001", adapter.Connect())
        Assert.True(adapter.DisConnect())
        ' A page asked after the logout is refused with 403, and the adapter logs in again.
        Assert.Contains("Equities", adapter.GetMarketData())

        Dim refused As ISystemAdapter = AdapterFactory.GetSystemInstance()
        refused.Password = "wrong"
        Assert.Equal("0", refused.Connect())
        ' Pages stay refused when the login fails: one new login, then the failure, at once.
        Dim watch As Stopwatch = Stopwatch.StartNew()
        ' The two-second bound checks that a failed login again gives "-1" at once, without
        ' retrying or waiting.
        Assert.Equal("-1", refused.GetMarketData())
        Assert.InRange(watch.Elapsed.TotalSeconds, 0, 2)

        ' A server on a port of its own is logged in to on that port.
        Net.WebRequest.DefaultWebProxy = Nothing
        ' The default proxy was cleared above because the XML-RPC client goes through WebRequest,
        ' so the request reaches the local port directly.
        Dim direct As ISystemAdapter = AdapterFactory.GetSystemInstance()
        direct.ServerIP = "127.0.0.1"
        direct.ServerPort = m_Servers.Port.ToString()
        Assert.Equal("1001", direct.Connect())
        m_Servers.Use()
    End Sub

    <Fact>
    Public Sub GetMDFAdapterSettingsGivesTheFeedServer()
        Dim adapter As ISystemAdapter = AdapterFactory.GetSystemInstance()
        Dim settings As MDFAdapterSettings = adapter.GetMDFAdapterSettings()
        Assert.Equal("127.0.0.1", settings.ServerURL)
        Assert.Equal(m_Servers.FeedPort.ToString(), settings.ServerPort)
        Assert.Equal("trader", settings.UserName)
        Assert.Equal("secret", settings.Password)
        Assert.Equal("Client", settings.UserType)
    End Sub

    <Fact>
    Public Sub MarketsAndTickersComeFromTheServerAndTickerInfoLooksThemUp()
        Dim adapter As ISystemAdapter = AdapterFactory.GetSystemInstance()
        ' Markets come back as one carriage-return-separated row each.
        Assert.Equal({"1,EGX,Equities,1,Active", "2,BND,Bonds,1,Active"}, adapter.GetMarketData().Split(ControlChars.Cr))
        Dim tickers As String = adapter.GetTickersData()
        Assert.Contains(",COMI,101,", tickers)

        Dim info As TickerInfo = TickerInfo.GetTickerInfo()
        ' Getting the TickerInfo is expected to write the ticker text unchanged to sData.txt in
        ' the working directory.
        Assert.Equal(tickers, File.ReadAllText("sData.txt"))
        Assert.Equal("101", info.GetTickerID("EGX", "COMI"))
        ' Lookups are by market and symbol together, so COMI under BND gives Nothing.
        Assert.Null(info.GetTickerID("BND", "COMI"))
        Assert.Equal("COMI", info.GetTickerSymbol("CIB"))
        Assert.Equal("ETEL", info.GetTickerSymbol(102))
        Assert.Equal("ETEL@EGX", info.GetTickerSymbolAlias(102))
        Assert.Equal("BND", info.GetSymbolMarket("TB26"))
        Assert.Throws(Of ArgumentException)(Function() info.GetTickerSymbolAlias(999))

        ' A short row in the cached data is passed over.
        Dim cache As String = Path.Combine(Path.GetTempPath(), "TickerCache" & Process.GetCurrentProcess().Id)
        ' The folder is per process, so parallel test runs don't share the cache files.
        Directory.CreateDirectory(cache)
        File.WriteAllText(Path.Combine(cache, "sData.txt"), "Market,EGX,Equities,Open" & vbCr & tickers)
        File.WriteAllText(Path.Combine(cache, "sDataEx.txt"), "")
        Dim folder As String = Environment.CurrentDirectory
        ' The cache files are read from the working directory. It is restored in Finally so that
        ' later tests see the original folder.
        Environment.CurrentDirectory = cache
        Try
            ' Calling the non-public constructor builds a new instance that reads only the cache,
            ' bypassing GetTickerInfo.
            Dim cached As TickerInfo = CType(Activator.CreateInstance(GetType(TickerInfo), True), TickerInfo)
            Assert.Equal("ETEL", cached.GetTickerSymbol(102))
        Finally
            Environment.CurrentDirectory = folder
        End Try
    End Sub

    <Fact>
    Public Sub HistoricalBarsAndTheServerTimeDifference()
        Dim adapter As ISystemAdapter = AdapterFactory.GetSystemInstance()
        ' MinValue means no historical request has measured the difference yet.
        Assert.Equal(TimeSpan.MinValue, adapter.ZagServerTimeDifference)
        Dim bars As Double() = adapter.GetSymbolHistoricalData("EGX", "COMI", "1", -60)
        ' The server's clock runs 60 minutes ahead; one bar an hour from its midnight.
        Dim serverNow As Date = Date.Now.AddMinutes(60)
        ' Each bar is six doubles: its time as an OLE Automation date, then five values. For
        ' example, at server time 14:30 there are 15 hourly bars, 00:00 to 14:00, giving 90
        ' doubles.
        Assert.Equal((serverNow.Hour + 1) * 6, bars.Length)
        Assert.Equal(serverNow.Date, Date.FromOADate(bars(0)))
        Assert.Equal({45.5, 45.45, 45.55, 45.51, 100}, bars.Skip(1).Take(5))
        Assert.Equal(serverNow.Date.AddHours(1), Date.FromOADate(bars(6)))
        ' The difference is local time minus server time, about -60 minutes, while MDFDiff gives
        ' the same gap as a positive 60.
        Assert.InRange(adapter.ZagServerTimeDifference.TotalMinutes, -61, -59)
        Assert.Equal(60, adapter.MDFDiff)

        ' Four-hour bars, and daily bars, which the server dates day.month.year.
        Dim fourHours As Double() = adapter.GetSymbolHistoricalData("EGX", "COMI", "2", -240)
        ' Index 6 is the time of the second bar.
        Assert.Equal(TimeSpan.FromHours(4), Date.FromOADate(fourHours(6)) - Date.FromOADate(fourHours(0)))
        Dim days As Double() = adapter.GetSymbolHistoricalData("EGX", "COMI", "3", -1440)
        ' Index 12 is the third daily bar, dated today on the server, two days after the first.
        Assert.Equal({serverNow.Date.AddDays(-2), serverNow.Date}, {Date.FromOADate(days(0)), Date.FromOADate(days(12))})
    End Sub

    <Fact>
    Public Sub SubmittedOrdersAreFilledOrRejected()
        Dim adapter As ISystemAdapter = AdapterFactory.GetSystemInstance()
        ' The events may be raised on other threads. The blocking collections hand them to the
        ' test thread, and TryTake waits the given milliseconds.
        Dim filled As New BlockingCollection(Of OrderStatus)
        Dim rejected As New BlockingCollection(Of OrderRejectedEventArgs)
        AddHandler adapter.OrderFilled, Sub(sender, e) filled.Add(e)
        AddHandler adapter.OrderRejected, Sub(sender, e) rejected.Add(e)

        Dim orderId As String = adapter.SubmitOrder(Order.LongBuy, "EGX", "COMI", 10, "", "Buy")
        Dim status As OrderStatus
        Assert.True(filled.TryTake(status, 10000))
        Assert.Equal(orderId, status.OrderID)
        Assert.Equal(10, status.Completed)
        Assert.Equal(45.5, status.AveragePrice)
        Assert.Contains("Buy, 10, COMI,Commercial Bank,45.45,45.55", File.ReadAllText(AppDomain.CurrentDomain.BaseDirectory & "TestOrders.log"))

        ' An order filled in several executions is reported once, in full.
        Dim large As String = adapter.SubmitOrder(Order.LongBuy, "EGX", "ETEL", 2500)
        Assert.True(filled.TryTake(status, 10000))
        Assert.Equal(large, status.OrderID)
        Assert.Equal(2500, status.Completed)
        ' No second fill arriving within 2.5 seconds shows the partial executions were not
        ' reported separately.
        Assert.False(filled.TryTake(status, 2500))

        Dim tooLarge As String = adapter.SubmitOrder(Order.LongSell, "EGX", "ETEL", 20000)
        Dim refusal As OrderRejectedEventArgs
        Assert.True(rejected.TryTake(refusal, 10000))
        Assert.Equal(tooLarge, refusal.OrderNumber)
        ' An unknown symbol makes SubmitOrder return text starting with "Assert!" instead of an
        ' order id.
        Assert.StartsWith("Assert!", adapter.SubmitOrder(Order.LongBuy, "EGX", "NONE", 1))
    End Sub
End Class
