Imports System.IO
Imports System.Globalization
Imports System.Windows.Forms
Imports TaltaLor.SharedServices.Integration

''' <summary>
''' xUnit runs the classes of one collection one after another, so these tests never overlap with
''' others that share the trading servers, the PATH variable or the working folder.
''' </summary>
<Collection("Trading server")>
Public Class BridgeTests
    ''' <summary>
    ''' Date.Today has a zero time, so this is yesterday at midnight; it is fixed for each test and
    ''' reused both in the command and in the expected timestamps.
    ''' </summary>
    Private ReadOnly m_Yesterday As Date = Date.Today.AddDays(-1)

    ''' <summary>
    ''' The "60" reappears as -60 in the logged NSTSETUPDATA and NSTSETLABEL calls, and the start
    ''' time goes in as minutes without seconds.
    ''' </summary>
    Private Function AddCommand() As String()
        Return {"COMI@EGX", "Equity", "Commercial Bank", "60", m_Yesterday.ToString("yyyy-MM-dd HH:mm"), "0"}
    End Function

    ''' <summary>
    ''' The values of the rows committed for that key, each as its columns 1 to 3.
    ''' </summary>
    Private Shared Function Rows(ByVal calls As String(), ByVal key As String) As List(Of Double())
        ' A committed row is the NSTCOMMITROW line plus the three log lines just before it; each
        ' of those lines ends in one value.
        Dim found As New List(Of Double())
        ' Starting at 3 keeps the three preceding lines inside the array. The trailing space in
        ' the prefix keeps the key "COMI" from matching "COMI@EGX" lines.
        For i As Integer = 3 To calls.Length - 1
            If calls(i).StartsWith("NSTCOMMITROW " & key & " ") Then
                Dim commit As Integer = i
                found.Add(Enumerable.Range(1, 3).Select(Function(back) Double.Parse(calls(commit - 4 + back).Split(" "c).Last(), CultureInfo.InvariantCulture)).ToArray())
            End If
        Next
        Return found
    End Function

    <Fact>
    Public Sub TheTrayIconShowsWhetherTheFeedIsConnected()
        Using bridge As New Bridge()
            ' The tray text is first waited on while connected. Stopping the feed must then flip
            ' both the text and the provider's StreamAvailable flag.
            Assert.True(Bridge.WaitFor(Function() CStr(bridge.Read("TrayIcon", "Text")) = "MDF Connected"))
            Assert.True(Bridge.WaitFor(Function() CBool(bridge.Read("EVTEDORDataFeed", "StreamAvailable"))))
            bridge.Servers.StopFeed()
            Assert.True(Bridge.WaitFor(Function() CStr(bridge.Read("TrayIcon", "Text")) = "MDF Disconnected"))
            Assert.True(Bridge.WaitFor(Function() Not CBool(bridge.Read("EVTEDORDataFeed", "StreamAvailable"))))
        End Using
    End Sub

    <Fact>
    Public Sub ANewerVersionIsOfferedAndDownloadedWithWget()
        Using bridge As New Bridge()
            ' With the unchanged server data, no message box appears within a second of starting.
            Threading.Thread.Sleep(1000)
            Assert.Empty(bridge.Messages)
        End Using

        ' Each process gets its own folder, so parallel runs do not share the fake wget or its
        ' output.
        Dim folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "BridgeUpdate" & Process.GetCurrentProcess().Id)).FullName
        Dim data As String = Path.Combine(folder, "server_data.json")
        ' The copied server data is given a higher version and another file name, which makes the
        ' bridge offer an update.
        File.WriteAllText(data, File.ReadAllText(Path.Combine(StandIn.StubsFolder, "server_data.json")).Replace("1.0.0.53;TaltaLorSetup.exe", "1.1.0.1;TaltaLorUpdate.exe"))
        ' This shell script stands in for wget: it writes its arguments to wget.args so the
        ' download command can be checked.
        File.WriteAllText(Path.Combine(folder, "wget"), "#!/bin/sh" & vbLf & "echo ""$@"" > """ & Path.Combine(folder, "wget.args") & """" & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(folder, "wget")).WaitForExit()
        Dim searchPath As String = Environment.GetEnvironmentVariable("PATH")
        ' Prepending the folder (":" separates Unix PATH entries) makes the bridge find this wget
        ' before any real one.
        Environment.SetEnvironmentVariable("PATH", folder & ":" & searchPath)
        Try
            Using bridge As New Bridge(data)
                Assert.True(Bridge.WaitFor(Function() File.Exists(Path.Combine(folder, "wget.args"))))
                Assert.Equal({"New version is available, download and restart?"}, bridge.Messages)
            End Using
        Finally
            ' PATH is restored in Finally so a failed assertion cannot leave the fake wget in
            ' place for later tests.
            Environment.SetEnvironmentVariable("PATH", searchPath)
        End Try
        ' Trim drops the newline that echo adds after the arguments.
        Assert.Equal("https://updates.example/development/Setup/publish.htm? -outfile TaltaLorUpdate.exe", File.ReadAllText(Path.Combine(folder, "wget.args")).Trim())
    End Sub

    <Fact>
    Public Sub AddingATickerSetsItUpWritesItsHistoryAndWatchesIt()
        Using bridge As New Bridge()
            bridge.Send(AddCommand())
            Dim calls As String() = bridge.Calls()
            ' Midnight's OLE date is a whole number of days, so the expected text ends in
            ' ".000000".
            Assert.Contains("NSTSETUPDATA COMI@EGX Equity -60 3 Commercial Bank " & m_Yesterday.ToOADate().ToString("0.000000", CultureInfo.InvariantCulture), calls)
            Assert.Equal({"volume", "totalvol", "lastsale"}, calls.Where(Function(c) c.StartsWith("NSTSETLABEL COMI@EGX -60 ")).Select(Function(c) c.Split(" "c).Last()))
            ' Hourly bars of the server, whose clock runs an hour ahead, later than the start time.
            Dim bars As List(Of Double()) = Rows(calls, "COMI@EGX")
            Dim serverNow As Date = Date.Now.AddMinutes(60)
            ' The first row is at 01:00 yesterday, giving 23 hours yesterday plus Hour+1 hours
            ' today on the server's clock, with four rows per hour. For a server hour of 10 that
            ' is 4 * 34 = 136 rows.
            Assert.Equal(4 * (23 + serverNow.Hour + 1), bars.Count)
            ' Both sides are compared in the short "g" format, so fractions of a minute in the OLE
            ' value do not matter.
            Assert.Equal(m_Yesterday.AddHours(1).ToString("g"), Date.FromOADate(bars(0)(0)).ToString("g"))
            ' Of the first four rows, each has its own price and only the fourth carries a volume.
            Assert.Equal({45.51, 45.46, 45.56, 45.52}, bars.Take(4).Select(Function(row) row(1)))
            Assert.Equal({0, 0, 0, 110}, bars.Take(4).Select(Function(row) row(2)))
            Assert.Contains("UpdatePercent 100", calls)
            ' The symbol maps to the id as the string "101", while the reverse table is keyed by
            ' the integer 101.
            Assert.Equal("101", CType(bridge.Read("EVTEDORDataFeed", "TickerIdsBySymbol"), Hashtable)("COMI"))
            Assert.Equal("COMI@EGX", CType(bridge.Read("EVTEDORDataFeed", "SymbolsByTickerId"), Hashtable)(101))
            ' The live rows that follow the history are committed under the bare symbol "COMI".
            Assert.True(Bridge.WaitFor(Function() Rows(bridge.Calls(), "COMI").Any()))
        End Using
    End Sub

    <Fact>
    Public Sub FeedQuotesBecomeRowsWithTheVolumeDelta()
        Using bridge As New Bridge()
            bridge.Send(AddCommand())
            ' The test waits for two rows so that at least one of them comes from a feed quote
            ' after the first.
            Assert.True(Bridge.WaitFor(Function() Rows(bridge.Calls(), "COMI").Count >= 2))
            Dim row As Double() = Rows(bridge.Calls(), "COMI").First()
            ' The row time lies within a minute of an hour ahead, which matches the server's
            ' clock.
            Assert.InRange(Date.FromOADate(row(0)), Date.Now.AddMinutes(59), Date.Now.AddMinutes(61))
            Assert.InRange(row(1), 44, 47)
            Assert.InRange(row(2), 100, 1000)
        End Using
    End Sub

    <Fact>
    Public Sub RemovingATickerStopsItsRows()
        Using bridge As New Bridge()
            bridge.Send(AddCommand())
            Assert.True(Bridge.WaitFor(Function() Rows(bridge.Calls(), "COMI").Any()))
            ' Sending ADDITEM again for a watched ticker removes it, as the empty WorkingList then
            ' shows.
            bridge.Send("ADDITEM", "COMI@EGX", "60")
            ' The first pause lets rows already under way be logged. The second pause must then
            ' add none.
            Threading.Thread.Sleep(2500)
            Dim count As Integer = Rows(bridge.Calls(), "COMI").Count
            Threading.Thread.Sleep(2500)
            Assert.Equal(count, Rows(bridge.Calls(), "COMI").Count)
            Assert.Equal(0, bridge.Read("EVTEDORDataFeed", "WorkingList", "Count"))
        End Using
    End Sub

    <Fact>
    Public Sub WithTheFeedDownTickersArePolledOverHttp()
        ' The server's quote rows here end after field 15, the raw message.
        Dim data As String = Path.Combine(Path.GetTempPath(), "ShortQuotes" & Process.GetCurrentProcess().Id & ".json")
        ' The copied data gets a "quote_fields" entry, inserted just before the fill_lot key.
        File.WriteAllText(data, File.ReadAllText(Path.Combine(StandIn.StubsFolder, "server_data.json")).Replace("""fill_lot""", """quote_fields"": 16, ""fill_lot"""))
        ' With the feed stopped, the bridge polls over HTTP, and its rows are keyed "COMIEGX".
        Using bridge As New Bridge(data, withFeed:=False)
            bridge.Send(AddCommand())
            ' The timeout is longer than the default 10 seconds to allow for the polling interval.
            Assert.True(Bridge.WaitFor(Function() Rows(bridge.Calls(), "COMIEGX").Any(), 15000))
            ' Skip(1) drops the time column, leaving price and volume.
            Assert.Equal({45.5, 5000}, Rows(bridge.Calls(), "COMIEGX").First().Skip(1))
            ' A poll replaces the timestamp's starting value.
            Assert.NotEqual("Thu Jan 01 02:00:00 EST 1970", bridge.Read("EVTEDORDataFeed", "HttpTimeStamp"))

            Dim count As Integer = Rows(bridge.Calls(), "COMIEGX").Count
            bridge.CallProvider("GetTickerWatchlist", ",101")
            ' The count is checked with no waiting, so calling GetTickerWatchlist directly commits
            ' exactly one row before it returns.
            Assert.Equal(count + 1, Rows(bridge.Calls(), "COMIEGX").Count)
        End Using
    End Sub

    <Fact>
    Public Sub TerminateUnregistersLogsOutAndCloses()
        Using bridge As New Bridge()
            bridge.Send("TERMINATE")
            Assert.True(Bridge.WaitFor(Function() Not bridge.Running))
            ' The last library call on the way out clears the registered window handle to 0.
            Assert.Equal("SetDataFeedhwnd 0", bridge.Calls().Last())
            ' The adapter's loop flag is read through its private field to show that its receive
            ' loop was told to stop.
            Assert.False(CBool(bridge.Read("EVTEDORDataFeed", "m_APIAdapterObj", "ThreadInfiniteLoop")))
        End Using
    End Sub
End Class
