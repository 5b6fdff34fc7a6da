' Bridges a native chart feed library to two market-data sources: a streaming MDF adapter and,
' while that stream is down, a 7-second HTTP poll. The native library posts text commands into a
' hidden TextBox whose handle it is given, and TextChanged parses them to add or remove ticker
' rows, keeping WorkingList, the watch list and the symbol maps in step. Streamed messages become
' volume deltas in a queue, and a one-shot timer drains that queue oldest first into
' PerformMDFDataReceived, which writes points through NSTSETVALUE and NSTCOMMITROW. HTTP rows skip
' the queue and call PerformMDFDataReceived directly. History loading sets exitRequested so that
' the drain pauses meanwhile.
Imports TaltaLor.Support

Namespace SharedServices.Integration.Bridges
Public Class DataFeedProvider



#Region "externals"
    ''' <summary>
    ''' Every native entry point is in NSTFEED.DLL. A chart point is built by setting columns with
    ''' NSTSETVALUE and then calling NSTCOMMITROW with the same symbol key and price; NSTSETUPDATA
    ''' and NSTSETLABEL prepare a row and name its columns first.
    ''' </summary>
    Private Declare Function NSTSETUPDATA Lib "NSTFEED.DLL" (ByVal symbol As String, ByVal Market As String, ByVal price As Single, ByVal numCol As Integer, ByVal retStr As String, ByVal TotalVolume As Double) As Integer
    Private Declare Function NSTSETLABEL Lib "NSTFEED.DLL" (ByVal symbol As String, ByVal price As Single, ByVal col As Integer, ByVal retstr As String) As Integer
    Private Declare Function NSTSETVALUE Lib "NSTFEED.DLL" (ByVal symbol As String, ByVal price As Single, ByVal col As Integer, ByVal retvalue As Double) As Integer
    Private Declare Function NSTCOMMITROW Lib "NSTFEED.DLL" (ByVal symbol As String, ByVal price As Single) As Integer
    ''' <summary>
    ''' Receives the window handle the native library writes its text commands to; passing 0 on
    ''' TERMINATE detaches it.
    ''' </summary>
    Private Declare Sub SetDataFeedhwnd Lib "NSTFEED.DLL" (ByVal hwnd As Long)
    ''' <summary>
    ''' Called with 100 after each add instruction and after history loading.
    ''' </summary>
    Private Declare Sub UpdatePercent Lib "NSTFEED.DLL" (ByVal old_value As Long)
#End Region

#Region "Constants"
    ''' <summary>
    ''' Number of Double values per bar in the historical array: date, price, low, high, close,
    ''' volume.
    ''' </summary>
    Private Const INTNUMOFCOL As Integer = 6
    ''' <summary>
    ''' AppSettings key for the dispatch timer period in milliseconds; the constructor raises it to
    ''' at least 1000.
    ''' </summary>
    Private Const KEY_MDF_TIMER_TICK_INTERVAL As String = "MDFMessageDispatchTimerPeriod"
    Private Const DEFAULT_TIMERTICK_DURATION As Single = 1440
    Private Const DEFAULT_UPDATE_PERCENT As Single = 5
    ''' <summary>
    ''' Used as the maximum length of the ticker type string passed to NSTSETUPDATA, not as a count
    ''' of tickers.
    ''' </summary>
    Private Const MAXNUMBEROFTICKERSONCHART As Integer = 40
#End Region

#Region "Events"
    ''' <summary>
    ''' Raised after a TERMINATE command has detached the handle and disconnected the system
    ''' adapter.
    ''' </summary>
    Public Event NSTTerminate()
    Public Event MDFConnected()
    Public Event MDFDisconnected()
#End Region

#Region "Data Members"
    ''' <summary>
    ''' Counts add instructions per bare symbol; HttpConnect builds a ticker list only while it has
    ''' keys, and an ADDITEM removal drops the symbol's entry outright instead of decrementing it.
    ''' </summary>
    Public HtPlayingSymbol As New Hashtable
    Public TickerIdsBySymbol As New Hashtable
    Public SymbolsByTickerId As New Hashtable
    ''' <summary>
    ''' Sent as the tstamp of each HTTP poll; ProcessHttpData replaces it with the numeric first
    ''' line of each response, so the next poll sends back the server's last timestamp.
    ''' </summary>
    Public HttpTimeStamp As String = "Thu Jan 01 02:00:00 EST 1970"
    ''' <summary>
    ''' True between the MDF adapter's Connected and Disconnected events; HttpConnect fetches only
    ''' while it is False.
    ''' </summary>
    Public StreamAvailable As Boolean

    Private WithEvents m_APIAdapterObj As ISystemAdapter
    Private WithEvents m_MDFAdapter As IMDFAdapter

    ''' <summary>
    ''' Fires once per Start because AutoReset is off; its Elapsed handler restarts it, so drains
    ''' never overlap.
    ''' </summary>
    Private WithEvents m_MDFMessageDispatchTimer As System.Timers.Timer

    ''' <summary>
    ''' Never displayed; it exists so its window handle can be handed to the native library, whose
    ''' writes to its text arrive as TextChanged.
    ''' </summary>
    Friend WithEvents InputTextBox As System.Windows.Forms.TextBox

#End Region

#Region "Variables"
    ''' <summary>
    ''' Pending streamed updates in arrival order, guarded by SyncLock on the list itself.
    ''' </summary>
    Private MDFDataReceivedQueue As New List(Of MDFReceivedDataArgs)
    ''' <summary>
    ''' One TickerDataItem per market, symbol and price row; each access locks the list because the
    ''' text box handler and both timer callbacks use it.
    ''' </summary>
    Private WorkingList As List(Of TickerDataItem)
    ''' <summary>
    ''' Last cumulative total volume seen per symbol from the stream; the next message's delta is
    ''' measured against it, and removing a symbol's last row clears its entry.
    ''' </summary>
    Private counterDict As Dictionary(Of String, Integer)
    ''' <summary>
    ''' Last price per key; the stream writes bare symbol keys and history loading writes
    ''' "symbol@market" keys.
    ''' </summary>
    Private lastPriceDict As New Dictionary(Of String, Double)
    ''' <summary>
    ''' Set while historical data is loaded, so the dispatch drain stops early and leaves the rest
    ''' of the queue for its next tick.
    ''' </summary>
    Dim exitRequested As Boolean = False
#End Region


    ''' <summary>
    ''' Order matters: the text box handle must exist before SetDataFeedhwnd, and the MDF adapter is
    ''' initialized from the system adapter's settings only when it is not yet initialized. A
    ''' failure in the first block is logged and rethrown, so construction fails; a failure enabling
    ''' the poll timer is ignored.
    ''' </summary>
    Sub New()
        Try
            WorkingList = New List(Of TickerDataItem)
            counterDict = New Dictionary(Of String, Integer)

            Me.InputTextBox = New System.Windows.Forms.TextBox
            SetDataFeedhwnd(Me.InputTextBox.Handle.ToInt32)
            Me.m_APIAdapterObj = AdapterFactory.GetSystemInstance()
            Me.m_MDFAdapter = AdapterFactory.GetMDFAdapter
            If Me.m_MDFAdapter.Initialized = False Then
                Me.m_MDFAdapter.Initialize(Me.m_APIAdapterObj.GetMDFAdapterSettings)
            End If

            Me.m_MDFMessageDispatchTimer = New System.Timers.Timer

            ' A missing or zero setting gives 1000 ms, anything up to 1000 is raised to 1000, and
            ' larger values are used as is; e.g. "500" gives 1000 and "2500" gives 2500. A
            ' non-numeric value makes CDbl throw, which fails construction.
            Dim timerIntervalDurationStr As String = System.Configuration.ConfigurationManager.AppSettings(KEY_MDF_TIMER_TICK_INTERVAL)
            If timerIntervalDurationStr <> Nothing Then
                Dim timerIntervalMilliseconds As Double = CDbl(timerIntervalDurationStr)
                If timerIntervalMilliseconds <> 0 Then
                    Select Case timerIntervalMilliseconds
                        Case Is > 1000
                            Me.m_MDFMessageDispatchTimer.Interval = timerIntervalMilliseconds
                        Case Else
                            Me.m_MDFMessageDispatchTimer.Interval = 1000
                    End Select
                Else
                    ' Defaulting to 1 second datafeed timer capture
                    Me.m_MDFMessageDispatchTimer.Interval = 1000
                End If
            Else
                ' Defaulting to 1 second datafeed timer capture
                Me.m_MDFMessageDispatchTimer.Interval = 1000
            End If
            ' Fires once; m_MDFMessageDispatchTimer_Elapsed restarts it after each drain.
            Me.m_MDFMessageDispatchTimer.AutoReset = False

            Me.m_MDFMessageDispatchTimer.Start()

        Catch ex As Exception
            Logger.Instance.TraceData(TraceEventType.Critical, "Error on DataFeedProvider.New: {0}", ex.ToString)
            Throw ex
        End Try
        Try

            ' Starts the 7000 ms HTTP poll; the field initializer has already created this timer
            ' before the constructor body runs.
            Me.MostActiveTickers.Enabled = True
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Polls over HTTP every 7 seconds through MostActiveTickers_Tick, which disables it during
    ''' each poll.
    ''' </summary>
    Public WithEvents MostActiveTickers As System.Timers.Timer = New System.Timers.Timer(7000)



#Region "Events"


    ''' <summary>
    ''' The event is raised before StreamAvailable changes, so handlers still see the previous
    ''' value.
    ''' </summary>
    Private Sub OnMDFConnected() Handles m_MDFAdapter.Connected
        RaiseEvent MDFConnected()
        Me.StreamAvailable = True
    End Sub

    Private Sub OnMDFDisconnected() Handles m_MDFAdapter.Disconnected
        RaiseEvent MDFDisconnected()
        Me.StreamAvailable = False
    End Sub


    ''' <summary>
    ''' Converts the stream's cumulative total volume into a per-message delta. The first message
    ''' for a symbol only records a baseline; later ones are queued only if the total grew. E.g.
    ''' stored 1000 and received 1250 queues 250; received 900 queues nothing but stores 900 as the
    ''' new baseline. A total beyond Integer range makes CInt throw, and the message is logged and
    ''' dropped.
    ''' </summary>
    Private Sub m_MDFAdapter_ReceiveMDFMessage(sender As Object, e As MDFReceivedDataArgs) Handles m_MDFAdapter.ReceiveMDFMessage
        Try

            Dim Symbol As String = e.Symbol
            'Change the total volume into the total volume from the price grabbing app start of the day

            Dim yestvol As Integer = CInt(e.TotalVolume)

            Dim yesterdaysvolume As Integer = 0

            Console.WriteLine(e.Symbol & "{##}" & e.CurrentPrice)
            SyncLock counterDict

                ' Reading the previous total and storing the new one under one lock keeps two
                ' messages for a symbol from measuring against the same baseline.
                If counterDict.ContainsKey(Symbol) Then
                    yesterdaysvolume = counterDict.Item(Symbol)
                End If
                counterDict.Item(Symbol) = yestvol
            End SyncLock

            SyncLock lastPriceDict

                lastPriceDict.Item(Symbol) = e.CurrentPrice

            End SyncLock


            Dim res As Integer

            ' A previous total of 0 means no baseline yet, either first sight or after removal
            ' cleared it, so nothing is queued.
            If yestvol > yesterdaysvolume And yesterdaysvolume > 0 Then
                res = yestvol - yesterdaysvolume

                Logger.Instance.TraceData(TraceEventType.Information, "Queing up MDF Update of {0} volume. Yesterday's volume: {1}. Total volume delta: {2}", yestvol, yesterdaysvolume, res)

                ' The queued item carries the delta where the total volume was.
                Dim NewDataArgsItem = New MDFReceivedDataArgs(e.Market, e.Symbol, e.CurrentPrice, e.TotalTrades, res)
                SyncLock MDFDataReceivedQueue
                    MDFDataReceivedQueue.Add(NewDataArgsItem)
                End SyncLock
            Else
                Logger.Instance.TraceData(TraceEventType.Information, "Not queueing a MDFAdapter.ReceiveMDFMessage, as received volume {0} is not greater than currently existing volume {1}", yestvol, yesterdaysvolume)
            End If

        Catch ex As Exception
            Logger.Instance.TraceData(TraceEventType.Critical, "Error: {0}", ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Drains the queue oldest first, taking each item under the lock but charting it outside, so
    ''' the stream handler can keep adding meanwhile. The loop also ends when exitRequested is set,
    ''' and remaining items wait for the next tick. The timer is restarted on both the normal and
    ''' the error path, since with AutoReset off nothing else fires it again.
    ''' </summary>
    Private Sub m_MDFMessageDispatchTimer_Elapsed(sender As Object, e As System.Timers.ElapsedEventArgs) Handles m_MDFMessageDispatchTimer.Elapsed

        Try
            Dim CurrentPendingItem As MDFReceivedDataArgs
            Try
                Logger.Instance.TraceData(TraceEventType.Verbose, "m_MDFMessageDispatchTimer_Elapsed fired and emptied pending queue with {0} items", Me.MDFDataReceivedQueue.Count)

                ' The count is read without the lock; only this handler removes items and it never
                ' overlaps itself, so a positive count still holds when the lock is taken.
                While Me.MDFDataReceivedQueue.Count > 0 And Not Me.exitRequested


                    SyncLock Me.MDFDataReceivedQueue
                        'Setup indices so we can grab the oldest item instead

                        CurrentPendingItem = Me.MDFDataReceivedQueue(0)
                        Me.MDFDataReceivedQueue.Remove(CurrentPendingItem)

                    End SyncLock
                    PerformMDFDataReceived(CurrentPendingItem)
                End While

                If Me.exitRequested Then
                    Logger.Instance.TraceData(TraceEventType.Information, "m_MDFMessageDispatchTimer_Elapsed was interrupted by exit request with {0} items remaining in pending queue", Me.MDFDataReceivedQueue.Count)
                End If

                Me.m_MDFMessageDispatchTimer.Start()
            Catch ex As Exception

                Logger.Instance.TraceData(TraceEventType.Critical, "Error in m_MDFMessageDispatchTimer_Elapsed(): {0}", ex.ToString)
                Me.m_MDFMessageDispatchTimer.Start()
            End Try

        Finally

        End Try

    End Sub
#End Region


    ''' <summary>
    ''' Dispatches text written by the native library, matched by substring in this order:
    ''' TERMINATE, UPDATE (ignored), ADDITEM, then any tab-separated text as an add instruction.
    ''' Text matching none of these does nothing, and all errors are logged and swallowed.
    ''' </summary>
    Private Sub InputTextBox_TextChanged(sender As Object, e As EventArgs) Handles InputTextBox.TextChanged

        Try

            Logger.Instance.TraceData(TraceEventType.Information, "InputTextBox_TextChanged() - {0}", Me.InputTextBox.Text)

            ' InStr returns a position, and any nonzero position converts to True.
            If InStr(Me.InputTextBox.Text, "TERMINATE") Then

                SetDataFeedhwnd(0)

                Me.m_APIAdapterObj.DisConnect()

                RaiseEvent NSTTerminate()

            ElseIf InStr(Me.InputTextBox.Text, "UPDATE") Then

                Exit Sub

            ElseIf InStr(Me.InputTextBox.Text, "ADDITEM") Then
                ' ADDITEM removes a row: field 1 holds the symbol before "@" and field 2 a price
                ' that is negated like add prices; e.g. fields "X", "ABC@MKT", "-12.5" target
                ' symbol ABC at price 12.5.
                Dim splitSymbol As String() = Split(Me.InputTextBox.Text, vbTab)
                Dim symbol As String = Split(splitSymbol(1), "@")(0)
                Dim market As String = ""
                Dim price As Single = Single.Parse(splitSymbol(2)) * -1

                Try
                    ' Drops the symbol's add count entirely, whatever it was.
                    HtPlayingSymbol.Remove(symbol)
                Catch ex As Exception


                End Try

                Dim foundItbySymbolMarketAndPrice As TickerDataItem = Nothing
                Dim symbolCount As Integer = 0
                Dim symbolPriceFound As Boolean = False

                ' Counts this symbol's rows before removing any, and picks the last row whose
                ' price matches exactly as the one to remove.
                SyncLock Me.WorkingList
                    For Each itt As TickerDataItem In Me.WorkingList
                        If itt.TickerSymbol = symbol Then
                            symbolCount += 1
                            If itt.SymbolLastPrice = price Then
                                foundItbySymbolMarketAndPrice = itt
                                symbolPriceFound = True
                            End If
                        End If
                    Next

                    If symbolPriceFound Then

                        Me.WorkingList.Remove(foundItbySymbolMarketAndPrice)
                        Logger.Instance.TraceData(TraceEventType.Verbose, "Host no longer needs ticker: {0}, Price: {1}, deleted from list. Remaining WorkingList.count: {2}", foundItbySymbolMarketAndPrice.TickerSymbol, foundItbySymbolMarketAndPrice.SymbolLastPrice, Me.WorkingList.Count)
                    Else
                        Logger.Instance.TraceData(TraceEventType.Critical, "Host symbol no longer needs ticker: {0}, Price: {1}, but not found in WorkingList - WorkingList.count: {2}", symbol, price, Me.WorkingList.Count)
                    End If

                End SyncLock

                ' A count of 1 means the removed row was the symbol's only one, and 0 means none
                ' was found; either way the symbol leaves the MDF watch list and its volume
                ' baseline is cleared, so a later add starts a fresh baseline.
                If symbolCount <= 1 Then
                    Logger.Instance.TraceData(TraceEventType.Verbose, "Removing last symbol: {0} on this axis. Total Symbol count was {1} (should be only 1)", symbol, symbolCount)
                    Me.m_MDFAdapter.RemoveSymbolFromWatchList(symbol)
                    SyncLock Me.counterDict
                        If Me.counterDict.ContainsKey(symbol) Then
                            counterDict.Remove(symbol)
                        End If
                    End SyncLock

                Else
                    Logger.Instance.TraceData(TraceEventType.Information, "Removing Symbol {0} on this axis. Total Symbol count is {1} (should be more than 1 as counter is not 0) Let's NOT delete this one totally!", symbol, symbolCount)
                End If
                Exit Sub


            ElseIf InStr(Me.InputTextBox.Text, vbTab) Then
                Try
                    ' Add instruction fields, tab-separated: 0 "symbol@market", 1 ticker type, 2
                    ' description, 3 negated price, 4 timestamp, 5 comma-separated volumes. Too
                    ' few fields, or a descriptor without "@", throw IndexOutOfRangeException,
                    ' which the Catch below logs.
                    Dim strSplitTickerAddInstruction As String() = Split(Me.InputTextBox.Text, vbTab)

                    Dim tickerDescriptorString As String = strSplitTickerAddInstruction(0)
                    Dim symbol As String = Split(tickerDescriptorString, "@")(0)
                    Dim market As String = Split(tickerDescriptorString, "@")(1)

                    Dim tickerType As String = strSplitTickerAddInstruction(1)
                    Dim tickerTradeDescription As String = strSplitTickerAddInstruction(2)
                    ' The price arrives negated; e.g. "-12.5" becomes 12.5, which is then the
                    ' price key for this row's native calls.
                    Dim tickerPrice As Single = Single.Parse(strSplitTickerAddInstruction(3)) * -1
                    Dim tickerTimeStamp As DateTime = CDate(strSplitTickerAddInstruction(4))
                    Dim tickerVolumeSplitsArr As String() = strSplitTickerAddInstruction(5).Split(","c)

                    ' Column labels for the native row in 1-based Collection order: 1 volume, 2
                    ' totalvol, 3 lastsale; their count is the column count given to NSTSETUPDATA.
                    Dim listCol As Collection = New Collection
                    listCol.Add("volume", Nothing, Nothing, Nothing)
                    listCol.Add("totalvol", Nothing, Nothing, Nothing)
                    listCol.Add("lastsale", Nothing, Nothing, Nothing)

                    Try
                        ' A matching row is reused; the KeyNotFoundException from the lookup is
                        ' the signal to create and add a new TickerDataItem.
                        Dim tickerData As TickerDataItem = GetTickerItemByMarketSymbolAndPrice(market, symbol, tickerPrice)
                        Logger.Instance.TraceData(TraceEventType.Information, "Found Ticker Data for Market: {0} Symbol: {1} Price: {2} LastTimestamp: {3} LastVolume: {4}", tickerData.TickerMarket, tickerData.TickerSymbol, tickerData.SymbolLastPrice, tickerTimeStamp.ToString("HH:mm:ss.fff"), tickerData.SymbolLastTimeStamp.ToString("HH:mm:ss.fff"))
                    Catch ex As KeyNotFoundException
                        Dim newTickerData As TickerDataItem = New TickerDataItem
                        newTickerData.SymbolLastPrice = tickerPrice
                        newTickerData.TickerSymbol = symbol
                        newTickerData.TickerMarket = market
                        newTickerData.SymbolTradeType = tickerType
                        newTickerData.TickerVolPriceDataCols = listCol
                        newTickerData.SymbolTextDescriber = tickerTradeDescription
                        newTickerData.SymbolLastTimeStamp = tickerTimeStamp
                        SyncLock Me.WorkingList
                            Me.WorkingList.Add(newTickerData)
                        End SyncLock

                        Logger.Instance.TraceData(TraceEventType.Information, "Add Ticker Data from feed: {1} @ {0}! Price: {2} Timestamp: {3}", newTickerData.TickerMarket, newTickerData.TickerSymbol, newTickerData.SymbolLastPrice, newTickerData.SymbolLastTimeStamp.ToString("HH:mm:ss.fff"))

                    End Try

                    ' The native row is set up and labelled even when the TickerDataItem already
                    ' existed.
                    Me.AddItemToTickerQueueAndChart(tickerDescriptorString, tickerType, tickerPrice, listCol, tickerTradeDescription, tickerTimeStamp.ToOADate)

                    Dim NumDays As Integer
                    Dim tdform As Date = DateTime.Today
                    Dim tdto As Date = tickerTimeStamp

                    ' Days of history to request, counting both ends: a timestamp from yesterday
                    ' gives 2, one from today gives 1.
                    NumDays = CInt(tdform.Subtract(tdto.Date).TotalDays) + 1
                    Dim MyHisData() As Double = Nothing

                    Try
                        ' The price goes through CInt, so a fractional price is rounded for this
                        ' request.
                        MyHisData = Me.m_APIAdapterObj.GetSymbolHistoricalData(market, symbol, NumDays.ToString(), CInt(tickerPrice))

                    Catch ex As Exception
                        Logger.Instance.TraceData(TraceEventType.Critical, "Failed to fetch historical data from server for Market {0} and Symbol {1}", symbol, market)
                        MyHisData = Nothing
                    End Try

                    If MyHisData IsNot Nothing AndAlso MyHisData.Length <> 0 Then

                        Try
                            ' Pauses the dispatch drain while history is written; Finally clears
                            ' the flag even if loading throws.
                            Me.exitRequested = True
                            Logger.Instance.TraceData(TraceEventType.Information, "Starting LoadHistoricalTickerDataIntoChart from HtPlayingSymbol_TextChanged()")

                            LoadHistoricalTickerDataIntoChart(market, symbol, tickerType, tickerTradeDescription, listCol, tickerTimeStamp, tickerPrice, MyHisData)

                            Me.UpdatePercent(100)

                        Finally
                            Me.exitRequested = False
                            Logger.Instance.TraceData(TraceEventType.Information, "Ends LoadHistoricalTickerDataIntoChart from HtPlayingSymbol_TextChanged()")

                        End Try

                    End If


                    ' Subscribes the bare symbol to the stream after any history has been loaded.
                    Me.m_MDFAdapter.AddSymbolToWatchList(symbol, "")

                    Console.WriteLine("AddSymbolToWatchList")
                    Logger.Instance.TraceData(TraceEventType.Information, "Request to add ticker to watchlist {0} on market {1}", symbol, market)
                    ' This id is the value HttpConnect lists in its polls.
                    Dim tickerID As String = TickerInfo.GetTickerInfo.GetTickerID(market, symbol)
                    Console.WriteLine("TickerID=" & tickerID)

                    ' HtPlayingSymbol counts adds per symbol. TickerIdsBySymbol maps symbol to ticker
                    ' id, and SymbolsByTickerId maps the numeric id to "symbol@market" for HTTP rows.
                    ' A duplicate Add throws and is swallowed, so the first mapping stays.
                    If HtPlayingSymbol.ContainsKey(symbol) Then
                        HtPlayingSymbol(symbol) += 1
                    Else
                        HtPlayingSymbol.Add(symbol, 1)
                        Try
                            TickerIdsBySymbol.Add(symbol, tickerID)
                            SymbolsByTickerId.Add(CInt(tickerID), symbol & "@" & market)

                        Catch ex As Exception
                        End Try

                    End If


                Catch ex As Exception
                    Console.WriteLine(ex.ToString)
                    Logger.Instance.TraceData(TraceEventType.Critical, "Error: {0}", ex.ToString)

                Finally

                    ' Runs on success and on failure, so each tab-separated instruction ends with
                    ' progress reported as 100.
                    Me.UpdatePercent(100)

                End Try
            End If

        Catch ex As Exception

            Logger.Instance.TraceData(TraceEventType.Critical, "Error: {0}", ex.ToString)
        End Try

    End Sub

#Region "Public API"
    ''' <summary>
    ''' Returns whatever the system adapter fetches by GET for a fixed remote file; no parsing
    ''' happens here.
    ''' </summary>
    Public Function CheckCurrentVersion() As String
        Dim address As String = "http://www.vendor.example/backup/v5/ChartWrapper.ini"
        Return Me.m_APIAdapterObj.GetHTMLPage(address, False, "GET", False, "", 0, "", "", "")
    End Function

    ''' <summary>
    ''' Polls over HTTP only while the stream is reported down. The ticker ids come from
    ''' TickerIdsBySymbol.
    ''' </summary>
    Public Sub HttpConnect()

        Console.WriteLine("HttpConnect called")

        Dim strResponse As String

        Dim symbolPeriod As String

        Dim request As String
        Dim tickerMapping As String
        ' When polling, the ticker list becomes "&tk=" followed by "," and the id for each entry
        ' of TickerIdsBySymbol; e.g. ids 12 and 34 give "&tk=,12,34". With no playing symbols the
        ' list stays empty.
        If Me.StreamAvailable = False Then

            Console.WriteLine("strResponse String is empty. Time to fetch data over HTTP")


            Try

                Console.WriteLine("htPlayingSymbols.keys.count=" & HtPlayingSymbol.Keys.Count)

                If HtPlayingSymbol.Keys.Count > 0 Then
                    symbolPeriod &= "&tk="

                    For Each strTickerMapping As String In TickerIdsBySymbol.Keys
                        Try
                            tickerMapping = CStr(TickerIdsBySymbol(strTickerMapping))
                            symbolPeriod = symbolPeriod & "," & tickerMapping

                        Catch ex As Exception

                        End Try

                    Next

                End If

            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            End Try

            Try
                ' Val reads only a leading number, so a non-numeric stored timestamp gives 0 and
                ' is kept; only a negative value is reset.
                If Val(Me.HttpTimeStamp) < 0 Then
                    Me.HttpTimeStamp = "Thu Jan 01 02:00:00 EST 1970"

                End If
                Dim Url As String = "http://vendor.example:8080/ObjectServer?cmd=tck2&tstamp=" & Me.HttpTimeStamp & "&tck=xx " & symbolPeriod & "&req=" & request & "&it=y"
                strResponse = Me.m_APIAdapterObj.GetHTMLPage(Url, False, "GET", False, "", 0, "", "", "")
                ' A response reading -1 or -2 ends the poll without touching HttpTimeStamp.
                If Val(strResponse) = -2 Or Val(strResponse) = -1 Then
                    Exit Sub
                End If

                ProcessHttpData(strResponse)
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try

        End If


    End Sub

    ''' <summary>
    ''' Fetches one snapshot for the given comma-separated ticker ids using a fixed starting
    ''' timestamp instead of HttpTimeStamp, then hands it to ProcessHttpData, which still updates
    ''' HttpTimeStamp. Errors are shown in a message box.
    ''' </summary>
    Public Sub GetTickerWatchlist(ByVal tickers As String)
        Try

            Dim symbolPeriod As String = ""
            Dim url As String = "http://vendor.example:8080/ObjectServer?cmd=tck2&tstamp=Thu%20Jan%2001%2002:00:00%20EST%201970&tk=" & tickers & "&it=y"
            Dim response As String = Me.m_APIAdapterObj.GetHTMLPage(url, False, "GET", False, "", 0, "", "", "")

            ProcessHttpData(response)
        Catch ex As Exception

            MsgBox(ex.ToString, MsgBoxStyle.OkOnly, Nothing)
        End Try

    End Sub

    Public Sub ProcessHttpData(ByVal data As String)
        Try
            Dim dataLines As String()

            dataLines = data.Split(ControlChars.Cr)
            Dim lineIndex As Integer

            ' Val keeps only the leading number; e.g. "12345 ok" is stored as "12345".
            HttpTimeStamp = CStr(Val(dataLines(0)))

            If dataLines.Length > 2 Then
                For lineIndex = 2 To dataLines.Length - 1
                    Dim MyArr As String() = dataLines(lineIndex).Split(","c)

                    Dim Lastclose As String
                    Dim Lastvol As String
                    Dim totalvol As String
                    Dim lastprice As String
                    Dim sequence As String
                    Dim rawmsg As String
                    Dim numtrades As String
                    Dim volume As String
                    Dim lastVolume As String
                    Dim timeticks As String
                    Dim LastSaleSize As String
                    Dim lastTime As String
                    Dim tmpIndex As String
                    Dim lasttick As String
                    Dim tmpSymbol As String
                    Dim ticktype As String
                    Dim askVal As String
                    Dim askPrice As String
                    Dim BidSize As String
                    Dim BidPrice As String

                    ' Rows of 16 fields or fewer are ignored; fields 16 to 19 are optional and
                    ' read only when present.
                    If MyArr.Length > 15 Then

                        Try


                            Dim arrSplit() As String
                            Dim tckprice As String

                            Dim DecPlace As Integer = 5

                            Dim tckid As String
                            ' Field 0 is the numeric ticker id. An id missing from SymbolsByTickerId
                            ' has no market part to take, so the row throws below and is skipped.
                            tckid = CStr(SymbolsByTickerId(CInt(MyArr(0))))


                            Lastvol = FormatNumber(Val(MyArr(5)), DecPlace)
                            lastprice = FormatNumber(Val(MyArr(3)), DecPlace)
                            tckprice = FormatNumber(Val(MyArr(4)), DecPlace)
                            Lastclose = FormatNumber(Val(MyArr(7)), DecPlace)
                            totalvol = FormatNumber(Val(MyArr(8)), 0)

                            numtrades = FormatNumber(Val(MyArr(9)), DecPlace)
                            volume = FormatNumber(Val(MyArr(10)), 0)
                            sequence = FormatNumber(Val(MyArr(1)), DecPlace)
                            ' Field 11 must be an integer string; CInt on anything else throws and
                            ' the row is skipped.
                            lastVolume = CStr(CInt(MyArr(11)))
                            rawmsg = MyArr(15)

                            timeticks = FormatNumber((CInt(MyArr(12))), 0)
                            LastSaleSize = FormatNumber((MyArr(13)), 0)
                            lastTime = FormatNumber(Val(MyArr(6)), DecPlace)
                            tmpIndex = MyArr(0)


                            lasttick = FormatNumber(Val(MyArr(14)), DecPlace)


                            ' tmpSymbol takes the part after "@" of the stored "symbol@market".
                            arrSplit = tckid.Split("@"c)
                            tmpSymbol = arrSplit(1)
                            ticktype = If(MyArr.Length > 17, MyArr(17), Nothing)

                            askVal = If(MyArr.Length > 16, MyArr(16), Nothing)

                            askPrice = FormatNumber(Val(MyArr(2)), DecPlace)


                            Try
                                If MyArr.Length > 17 Then
                                    BidSize = FormatNumber(Val(MyArr(18)), DecPlace)
                                    BidPrice = FormatNumber(Val(MyArr(19)), DecPlace)

                                End If
                            Catch ex As Exception

                            End Try
                            Try
                                ticktype = MyArr(17)

                                askVal = MyArr(16)

                            Catch ex As Exception

                            End Try

                            If Lastclose Is Nothing And numtrades Is Nothing And sequence Is Nothing Then
                                Exit Sub
                            End If


                            Console.WriteLine("Throw Data into Chart!")
                            ' In the argument order used by the stream handler (market, symbol,
                            ' price, trades, volume), this passes the part after "@", the full
                            ' "symbol@market", field 1, field 11 and field 12.
                            ' PerformMDFDataReceived strips the "@" from the symbol.
                            Dim TickerPrice As New MDFReceivedDataArgs(tmpSymbol, tckid, CDbl(sequence), CInt(lastVolume), CDbl(timeticks))

                            ' Charted at once, bypassing the queue; holding the queue lock only
                            ' keeps the drain from dequeuing meanwhile, while WorkingList's own
                            ' lock serializes the charting.
                            SyncLock MDFDataReceivedQueue
                                Me.PerformMDFDataReceived(TickerPrice)
                            End SyncLock

                            ' Pumps pending window messages between rows.
                            System.Windows.Forms.Application.DoEvents()
                        Catch ex As Exception
                            Logger.Instance.TraceData(TraceEventType.Error, "HTTP row skipped: {0} {1}", dataLines(lineIndex), ex.Message)
                        End Try
                    End If

                Next

            End If


        Catch exemdf As Exception
        End Try


    End Sub

#End Region

#Region "Private Content Generating Methods"
    ''' <summary>
    ''' Writes each bar newer than the adjusted ticker timestamp as four committed points under
    ''' "symbol@market" and the row's price, all at the bar's time: price, low and high with volume
    ''' 0, then close with the bar's volume. Older bars are logged and skipped, yet lastPriceDict
    ''' takes every bar's close, so it ends with the last bar's close.
    ''' </summary>
    Private Sub LoadHistoricalTickerDataIntoChart(ByVal SymbolMarketCode As String, ByVal SymbolBaseTicker As String, ByVal SymbolTradeType As String, ByVal SymbolNLPDescr As String, ByRef ViewDataCollection As Collection, ByVal SymbolTimestamp As Date, ByVal SymbolPrice As Single, ByVal HistDataArr() As Double)

        Dim HistoricalChartBarDate As Double
        Dim HistoricalChartBarVolume As Double
        Dim HistoricalChartBarLow As Double
        Dim HistoricalChartBarHigh As Double
        Dim HistoricalChartBarPrice As Double
        Dim HistoricalChartBarClose As Double
        Dim tickerKey As String = SymbolBaseTicker & "@" & SymbolMarketCode

        Dim currentArrayHistoryIndex As Integer = 0

        ' The ticker timestamp is moved back by the server time difference before bar times are
        ' compared with it.
        SymbolTimestamp = SymbolTimestamp - Me.m_APIAdapterObj.ZagServerTimeDifference

        ' HistDataArr is flat, six values per bar; e.g. 12 values give bars j = 0 and 1 at offsets
        ' 0 and 6.
        For j As Integer = 0 To CInt((HistDataArr.Length / INTNUMOFCOL) - 1)
            currentArrayHistoryIndex = j * INTNUMOFCOL

            HistoricalChartBarDate = HistDataArr(currentArrayHistoryIndex + 0)
            HistoricalChartBarPrice = HistDataArr(currentArrayHistoryIndex + 1)
            HistoricalChartBarLow = HistDataArr(currentArrayHistoryIndex + 2)
            HistoricalChartBarHigh = HistDataArr(currentArrayHistoryIndex + 3)
            HistoricalChartBarClose = HistDataArr(currentArrayHistoryIndex + 4)
            HistoricalChartBarVolume = HistDataArr(currentArrayHistoryIndex + 5)

            Dim HistoricalChartBarDateTime As Date = DateTime.FromOADate(HistoricalChartBarDate)
            Dim diff As TimeSpan = HistoricalChartBarDateTime - SymbolTimestamp
            ' Only bars strictly later than the adjusted timestamp are written; an equal time is
            ' skipped.
            If diff.TotalSeconds > 0 Then

                Try
                    Logger.Instance.TraceData(TraceEventType.Verbose, "Date OA: {1} Date: {2} 4: {3} 0: {4} 1: {5}", HistoricalChartBarClose, HistoricalChartBarPrice, HistoricalChartBarLow, HistoricalChartBarHigh, HistoricalChartBarVolume, DateTime.FromOADate(HistoricalChartBarDate).ToString("HH:mm:ss.fff"), j)

                Catch ex As Exception
                    ' Only the verbose log call sits inside this Try, so a logging failure shows a
                    ' message box and the bar is still written.
                    Logger.Instance.TraceData(TraceEventType.Error, "Failed to update NST column data.")
                    MsgBox(ex.Message, MsgBoxStyle.OkOnly, Nothing)
                End Try

                NSTSETVALUE(tickerKey, SymbolPrice, 1, HistoricalChartBarDate)
                NSTSETVALUE(tickerKey, SymbolPrice, 2, HistoricalChartBarPrice)
                NSTSETVALUE(tickerKey, SymbolPrice, 3, 0)

                NSTCOMMITROW(tickerKey, SymbolPrice)


                ' ------ LOW PRICE -----
                NSTSETVALUE(tickerKey, SymbolPrice, 1, HistoricalChartBarDate)
                NSTSETVALUE(tickerKey, SymbolPrice, 2, HistoricalChartBarLow)
                NSTSETVALUE(tickerKey, SymbolPrice, 3, 0)

                NSTCOMMITROW(tickerKey, SymbolPrice)


                ' ------ HIGH PRICE -----
                NSTSETVALUE(tickerKey, SymbolPrice, 1, HistoricalChartBarDate)
                NSTSETVALUE(tickerKey, SymbolPrice, 2, HistoricalChartBarHigh)
                NSTSETVALUE(tickerKey, SymbolPrice, 3, 0)

                NSTCOMMITROW(tickerKey, SymbolPrice)

                ' ------ CLOSE PRICE -----

                NSTSETVALUE(tickerKey, SymbolPrice, 1, HistoricalChartBarDate)
                NSTSETVALUE(tickerKey, SymbolPrice, 2, HistoricalChartBarClose)
                NSTSETVALUE(tickerKey, SymbolPrice, 3, HistoricalChartBarVolume)

                NSTCOMMITROW(tickerKey, SymbolPrice)

            Else
                Logger.Instance.TraceData(TraceEventType.Information, "Error. HistoricalChartBarDate is older (Hist {0} is older than Symbol {1}), Set to begin at latest timestamp instead for compatibility", HistoricalChartBarDateTime.ToString("HH:mm:ss"), SymbolTimestamp.ToString("HH:mm:ss"))

            End If

            SyncLock Me.lastPriceDict
                Me.lastPriceDict(tickerKey) = HistoricalChartBarClose
            End SyncLock

        Next

    End Sub

    ''' <summary>
    ''' For each WorkingList item, commits one point keyed by the update's symbol, with "@" removed
    ''' and trimmed, and that item's SymbolLastPrice. Column 1 is the received time shifted by
    ''' MDFDiff minutes as an OLE date, column 2 the price, column 3 the volume. The WorkingList
    ''' lock is held throughout, so adds and removals wait.
    ''' </summary>
    Private Sub PerformMDFDataReceived(ByVal aMDFArgsObj As MDFReceivedDataArgs)

        SyncLock Me.WorkingList
            For Each it As TickerDataItem In Me.WorkingList
                Dim symbolTickerStr As String = aMDFArgsObj.Symbol

                ' E.g. received at 10:00 with MDFDiff 60 gives 11:00.
                Dim symbolMDFTime As DateTime = aMDFArgsObj.ReceivedDateTime.AddMinutes(Me.m_APIAdapterObj.MDFDiff)
                Dim symbolTimestampDouble As Double = symbolMDFTime.ToOADate
                Dim Price As Double = aMDFArgsObj.CurrentPrice
                Dim volume As Double = aMDFArgsObj.TotalVolume

                symbolTickerStr = symbolTickerStr.Replace("@", "")
                symbolTickerStr = Trim(symbolTickerStr)


                ' Diagnostic output only; a failure here is logged and the point is still written.
                Try
                    Console.WriteLine("ZagServerTimeDifference=" & Me.m_APIAdapterObj.ZagServerTimeDifference.ToString)
                    Console.WriteLine("symbolTimeStampDouble=" & DateTime.FromOADate(symbolTimestampDouble).ToString("HH:mm:ss.fff"))
                    Console.WriteLine("symbol={0}, volume={1}, Price={2}, localSymbolHour={3}, vm={4}, vp={5} ArgTime={6}", DateTime.FromOADate(symbolTimestampDouble).ToString("HH:mm:ss"), Price, volume, symbolTickerStr, it.SymbolLastPrice, it.SymbolLastTimeStamp.ToString("HH:mm:ss"), aMDFArgsObj.ReceivedDateTime.ToString("HH:mm:ss"))

                    Logger.Instance.TraceData(TraceEventType.Information, "symbol={0}, volume={1}, Price={2}, localSymbolHour={3}, vm={4}, vp={5} ArgTime={6}", DateTime.FromOADate(symbolTimestampDouble).ToString("HH:mm:ss"), Price, volume, symbolTickerStr, it.SymbolLastPrice, it.SymbolLastTimeStamp.ToString("HH:mm:ss"), aMDFArgsObj.ReceivedDateTime.ToString("HH:mm:ss"))

                Catch ex As Exception

                    Logger.Instance.TraceData(TraceEventType.Error, "Error trying to update ticker history")


                End Try


                NSTSETVALUE(symbolTickerStr, it.SymbolLastPrice, 1, symbolTimestampDouble)
                NSTSETVALUE(symbolTickerStr, it.SymbolLastPrice, 2, Price)
                NSTSETVALUE(symbolTickerStr, it.SymbolLastPrice, 3, volume)
                NSTCOMMITROW(symbolTickerStr, it.SymbolLastPrice)

                Logger.Instance.TraceData(TraceEventType.Information, "Exiting 'for each TickerDataItem Case in WorkingList..' {0}", Me.exitRequested.ToString)


            Next
        End SyncLock

    End Sub

    ''' <summary>
    ''' Prepares a native row keyed by "symbol@market" and price: NSTSETUPDATA takes the ticker
    ''' type, column count, description and OLE timestamp, then each column is labelled from the
    ''' collection. NSTSETUPDATA is tried twice, and a second exception is logged and rethrown to
    ''' the caller's Catch.
    ''' </summary>
    Private Sub AddItemToTickerQueueAndChart(ByVal _TickerKey As String, ByVal _TickerType As String, ByVal _TickerPrice As Single, ByRef _TickerViewDataCollection As Collection, ByVal _TickerTextDescriber As String, ByVal _TickerPointDatetime As Double)

        ' A type string longer than 40 characters is cut; e.g. 45 characters keep the first 40.
        If _TickerType.Length > MAXNUMBEROFTICKERSONCHART Then

            Logger.Instance.TraceData(TraceEventType.Critical, "Error. Ticker history len was > MAXNUMBEROFTICKERSONCHART. Truncating.")

            _TickerType = _TickerType.Remove(MAXNUMBEROFTICKERSONCHART)

        End If


        ' Update the Chart.
        Dim i As Integer

        Try
            NSTSETUPDATA(_TickerKey, _TickerType, _TickerPrice, _TickerViewDataCollection.Count, _TickerTextDescriber, _TickerPointDatetime)
        Catch ex As Exception

            Logger.Instance.TraceData(TraceEventType.Error, "Error on NSTSETUPDATA: {0}", ex.ToString)

            Try
                NSTSETUPDATA(_TickerKey, _TickerType, _TickerPrice, _TickerViewDataCollection.Count, _TickerTextDescriber, _TickerPointDatetime)
            Catch ex1 As Exception
                Logger.Instance.TraceData(TraceEventType.Critical, "Error on NSTSETUPDATA retry: {0}", ex1.ToString)
                Throw ex1
            End Try

        End Try

        ' Collection indexes from 1, so labels go to columns 1 through Count.
        For i = 1 To _TickerViewDataCollection.Count
            NSTSETLABEL(_TickerKey, _TickerPrice, i, CStr(_TickerViewDataCollection(i)))
        Next i

    End Sub

    ''' <summary>
    ''' Linear search for the first row with the same market, symbol and exactly equal Single price;
    ''' no match throws KeyNotFoundException, which the add instruction takes as the cue to create a
    ''' row.
    ''' </summary>
    Private Function GetTickerItemByMarketSymbolAndPrice(ByVal symbolMarket As String, ByVal symbolCode As String, ByVal symbolLastTradePrice As Single) As TickerDataItem
        SyncLock Me.WorkingList
            For Each itt As TickerDataItem In Me.WorkingList
                If itt.TickerMarket = symbolMarket And itt.TickerSymbol = symbolCode And itt.SymbolLastPrice = symbolLastTradePrice Then
                    Return itt
                End If
            Next
        End SyncLock

        Throw New KeyNotFoundException(String.Format("Unable to find ticker data item by symbolMarket {0},symbolCode {1}, or price {2}", symbolMarket, symbolCode, symbolLastTradePrice))

    End Function

#End Region

    ''' <summary>
    ''' Disabling the timer during HttpConnect keeps a slow request from overlapping the next tick;
    ''' it is enabled again only when HttpConnect returns without throwing.
    ''' </summary>
    Private Sub MostActiveTickers_Tick(sender As Object, e As System.Timers.ElapsedEventArgs) Handles MostActiveTickers.Elapsed
        Try

            MostActiveTickers.Enabled = False

            HttpConnect()


            MostActiveTickers.Enabled = True


        Catch ex As Exception
            Console.WriteLine(ex.ToString)

        End Try

    End Sub

End Class
End Namespace
