Option Explicit On

Imports System.Net
Imports System.Text
Imports System.IO
Imports System.IO.Compression
Imports vbXMLRPC
Imports System.Configuration
Imports System.Threading
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Xml

Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Partial Public Class APIAdapter
    Implements ISystemAdapter

    ''' <summary>
    ''' OrderFilled is raised from three places: ExecuteDummyOrder on the caller's thread, and the
    ''' polling loops CheckOrdersStatus and CheckForexOrdersStatus on their worker threads. Handlers
    ''' must therefore cope with being called off the thread that submitted the order.
    ''' </summary>
    Public Event OrderFilled As OrderFilledEventHandler Implements ISystemAdapter.OrderFilled
    ''' <summary>
    ''' OrderRejected is raised only by the two polling loops. It covers API orders that ended with
    ''' no filled quantity and forex orders whose status code or closed-order check signals failure.
    ''' </summary>
    Public Event OrderRejected As OrderRejectedEventHandler Implements ISystemAdapter.OrderRejected
    Public Event OrderCancelled As OrderCancelledEventHandler Implements ISystemAdapter.OrderCancelled
    Public Event OrderStatusChanged As OrderStatusChangedEventHandler Implements ISystemAdapter.OrderStatusChanged
    ''' <summary>
    ''' ForexConnecting is raised by AuthenticateForexServer with the forex login URL. The handler
    ''' is expected to fill SessionID on the event arguments, and any non-empty value becomes the
    ''' cookie sent with every later forex request.
    ''' </summary>
    Public Event ForexConnecting As ForexConnectingEventHandler Implements ISystemAdapter.ForexConnecting
    ''' <summary>
    ''' SynchThreads is raised by SubmitOrder once per wait pass while an earlier forex order for
    ''' the same symbol is still pending. The wait loop has no sleep of its own, so the handler
    ''' decides how long each pass lasts.
    ''' </summary>
    Public Event SynchThreads As SynchThreadsEventHandler Implements ISystemAdapter.SynchThreads


    Private Const PM_NOREMOVE As Int32 = 2

    Private Declare Function GetMessage Lib "user32" Alias "GetMessageA" (ByRef lpMsg As MSG, ByVal hWnd As Int32, ByVal wMsgFilterMin As UInt32, ByVal wMsgFilterMax As UInt32) As Int64
    Private Declare Function TranslateMessage Lib "user32" (ByRef lpMsg As MSG) As Int64
    Private Declare Function DispatchMessage Lib "user32" Alias "DispatchMessageA" (ByRef lpMsg As MSG) As Int64
    Public Declare Function AllocConsole Lib "kernel32" () As Integer

    Private Structure POINTAPI
        Dim x As Int64
        Dim y As Int64
    End Structure

    Private Structure MSG
        Dim hwnd As Int64
        Dim message As Int64
        Dim wParam As Int64
        Dim lParam As Int64
        Dim time As Int64
        Dim pt As POINTAPI
    End Structure

    Private Sub MyDoEvents()
        Dim msgCurrent As MSG
        If GetMessage(msgCurrent, 0, 0, 0) <> 0 Then
            TranslateMessage(msgCurrent)
            DispatchMessage(msgCurrent)
        End If
    End Sub

    ''' <summary>
    ''' These are filled from appSettings in New. Authenticate sends the user name and an XOR-coded,
    ''' URL-encoded form of the password. GetMDFAdapterSettings copies all three values into the
    ''' settings it returns.
    ''' </summary>
    Private m_UserName, m_Password, m_UserType As String
    Public Property UserName() As String Implements ISystemAdapter.UserName
        Get
            Return m_UserName
        End Get
        Set(ByVal Value As String)
            m_UserName = Value
        End Set
    End Property
    Public Property Password() As String Implements ISystemAdapter.Password
        Get
            Return m_Password
        End Get
        Set(ByVal Value As String)
            m_Password = Value
        End Set
    End Property
    Public Property UserType() As String Implements ISystemAdapter.UserType
        Get
            Return m_UserType
        End Get
        Set(ByVal Value As String)
            m_UserType = Value
        End Set
    End Property

    ''' <summary>
    ''' m_ServerPath is derived, never set directly: the ServerIP setter rebuilds it, and every page
    ''' request to the API server is built by appending a path to it.
    ''' </summary>
    Private m_ServerIP As String
    Private m_ServerPort As String
    Private m_ServerPath As String
    ''' <summary>
    ''' m_ForexServerPath is resolved lazily: each forex call checks it for Nothing and calls
    ''' GetForexServerPath. Changing ServerIP resets it, so the forex address is looked up again
    ''' against the new server.
    ''' </summary>
    Dim m_ForexServerPath As String = Nothing
    Public Property ServerIP() As String Implements ISystemAdapter.ServerIP
        Get
            Return m_ServerIP
        End Get
        Set(ByVal Value As String)
            m_ServerIP = Value
            m_ServerPath = "http://" & ServerIP
            m_ForexServerPath = Nothing
        End Set
    End Property

    ''' <summary>
    ''' The port is kept as text. The XML-RPC builders convert it with Val, so a non-numeric value
    ''' becomes port 0, and exactly 443 switches those requests to the library's SSL mode.
    ''' </summary>
    Public Property ServerPort() As String Implements ISystemAdapter.ServerPort
        Get
            Return m_ServerPort
        End Get
        Set(ByVal Value As String)
            m_ServerPort = Value
        End Set
    End Property

    ''' <summary>
    ''' The value is read lazily: the first read calls getTime, which queries the server clock. If
    ''' that fails, ServerTimeVisited stays False and the next read tries again. The value is server
    ''' time minus local time in whole minutes; a server clock at 10:07:40 against a local 10:00:00
    ''' gives 7.67 minutes, rounded to 8.
    ''' </summary>
    Public Property MDFDiff() As Integer Implements ISystemAdapter.MDFDiff
        Get
            If Not ServerTimeVisited Then
                getTime()
            End If
            Return DiffTime
        End Get
        Set(ByVal Value As Integer)
            ' The setter does not set ServerTimeVisited. A later read therefore still triggers
            ' getTime, which overwrites the assigned value whenever the server answers.
            DiffTime = Value
        End Set
    End Property

    ''' <summary>
    ''' Expiration and Instructions are sent verbatim as apiExpiryId and apiInstructionId on every
    ''' API order. New defaults them to "0" and "-1" when the settings are missing or empty.
    ''' </summary>
    Dim Expiration As String
    Dim Instructions As String
    ''' <summary>
    ''' When True, SubmitOrder never calls the servers. ExecuteDummyOrder prices orders from the
    ''' locally known bid and ask, logs them to SQL and to the order file, and reports them filled
    ''' at once.
    ''' </summary>
    Private m_DummyModeSendOrders As Boolean
    Private m_OrderLogFile As String
    Private m_SqlConnection As SqlConnection
    ''' <summary>
    ''' This is only set in dummy mode; LogOrderToDB throws if it is still empty.
    ''' </summary>
    Dim m_SqlOrderLogTableName As String = ""
    ''' <summary>
    ''' This is the upper bound of SubmitOrder's forex wait loop. The loop counts from 0, so the
    ''' default 10 allows up to 11 passes.
    ''' </summary>
    Dim m_WaitForexOrderToBeFilled As Integer = 10
    ''' <summary>
    ''' This lock guards m_orderList and m_ForexOrderList: SubmitOrder appends to them while the
    ''' polling threads read and remove entries. Apart from the Count checks, every access to either
    ''' list goes through this lock, and readers work on a copy taken under it.
    ''' </summary>
    Dim m_socketSyncObj As New Object

    ''' <summary>
    ''' These are filled by getTime. serverTime is the parsed server timestamp, DiffTime is the
    ''' rounded minute offset, and ServerTimeVisited marks that both hold a server answer.
    ''' </summary>
    Public serverTime As DateTime
    Public DiffTime As Integer
    Public ServerTimeVisited As Boolean = False

    ''' <summary>
    ''' The constructor reads all settings before anything is sent. Any parse error or missing SQL
    ''' setting is logged as critical and rethrown, so a misconfigured adapter is never constructed.
    ''' No connection is made here: the first server contact comes through Connect or the first page
    ''' request.
    ''' </summary>
    Public Sub New()
        Try
            Console.WriteLine("Starting ..........")
            m_orderList = New List(Of String)
            m_ForexOrderList = New List(Of PendingForexOrder)
            ' In Visual Basic, comparing a String to Nothing with = also matches the empty string,
            ' so an empty setting is treated like a missing one throughout this constructor. The
            ' log file name is appended straight to the application base directory, so it is read
            ' as relative to it.
            If Not ConfigurationManager.AppSettings.Item("TaltaLorAPIOrdersLogFile") = Nothing Then
                m_OrderLogFile = ConfigurationManager.AppSettings.Item("TaltaLorAPIOrdersLogFile")
                m_OrderLogFile = AppDomain.CurrentDomain.BaseDirectory & m_OrderLogFile
            Else
                m_OrderLogFile = ""
            End If


            ' Boolean.Parse accepts only "True" or "False", in any case. Any other text throws and
            ' aborts construction through the Catch below.
            If Not ConfigurationManager.AppSettings.Item("DummyModeSendOrders") = Nothing Then
                m_DummyModeSendOrders = Boolean.Parse(ConfigurationManager.AppSettings.Item("DummyModeSendOrders"))
            Else
                m_DummyModeSendOrders = False
            End If

            ' Integer.Parse throws on non-numeric text, which also aborts construction.
            If Not ConfigurationManager.AppSettings("WaitForexOrderToBeFilled") = Nothing Then
                m_WaitForexOrderToBeFilled = Integer.Parse(ConfigurationManager.AppSettings.Item("WaitForexOrderToBeFilled"))
            Else
                m_WaitForexOrderToBeFilled = 10
            End If

            ' Dummy mode needs both SQL settings up front. The connection object is created here
            ' but not opened; LogOrderToDB opens it on first use.
            If m_DummyModeSendOrders Then
                If ConfigurationManager.AppSettings.Item("SQLConnectionString") = Nothing Then
                    Throw New ArgumentException("SQL Connection String Setting not found")
                End If
                If ConfigurationManager.AppSettings.Item("SQLOrderLogTableName") = Nothing Then
                    Throw New ArgumentException("'SQLOrderLogTableName' Setting not found")
                End If
                Dim SQLConnectionString As String = ConfigurationManager.AppSettings.Item("SQLConnectionString")
                m_SqlConnection = New SqlConnection(SQLConnectionString)
                m_SqlOrderLogTableName = ConfigurationManager.AppSettings.Item("SQLOrderLogTableName")
            End If


            Expiration = ConfigurationManager.AppSettings("TaltaLorAPIExpiration")
            If Expiration = Nothing Then
                Expiration = "0"
            End If

            Instructions = ConfigurationManager.AppSettings("TaltaLorAPIInstructions")
            If Instructions = Nothing Then
                Instructions = "-1"
            End If
            UserName = ConfigurationManager.AppSettings("TaltaLorAPIServerUserName")
            Password = ConfigurationManager.AppSettings("TaltaLorAPIServerPassword")
            UserType = ConfigurationManager.AppSettings("TaltaLorAPIServerUserType")
            ' The check is case-insensitive, so "CLIENT" or "client" pass unchanged. Any other
            ' value is replaced by "Client" with an informational log line, and a missing value is
            ' replaced silently.
            If Not UserType = Nothing Then
                If Not UserType.ToUpper = "client".ToUpper Then
                    Logger.Instance.TraceData(TraceEventType.Information, "Supported MDF user type is only""Client""" & vbLf & vbCr & "MDF user type is forced to be""Client""")
                    UserType = "Client"
                End If
            Else
                UserType = "Client"
            End If

            ' ServerIP is assigned through the property so that the setter also builds
            ' m_ServerPath and clears the cached forex path.
            ServerIP = ConfigurationManager.AppSettings("TaltaLorAPIServerIP")
            ServerPort = ConfigurationManager.AppSettings("TaltaLorAPIServerPort")

            ' The polling threads are only created here. SubmitOrder starts them when the first
            ' order of each kind is queued, and recreates them once they have run to completion.
            m_orderThread = New System.Threading.Thread(AddressOf Me.CheckOrdersStatus)
            m_ForexorderThread = New System.Threading.Thread(AddressOf Me.CheckForexOrdersStatus)
        Catch ex As Exception
            Logger.Instance.TraceData(TraceEventType.Critical, ex.ToString)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Authenticate returns the server's reply and also stores it as the user id when it does not
    ''' begin with "0". An empty or Nothing reply returns "0"; the empty string equals Nothing here,
    ''' so Chars(0) is never reached on it. A reply beginning with "0" also returns "0", and
    ''' anything else, such as "1234", is returned unchanged as success.
    ''' </summary>
    Function Connect() As String Implements ISystemAdapter.Connect
        Dim returnstring As String = Authenticate()
        If returnstring = Nothing Then
            Return "0"
        ElseIf returnstring.Chars(0) = "0" Then
            Return "0"
        Else
            Return returnstring
        End If
    End Function

    ''' <summary>
    ''' Logout clears ThreadInfiniteLoop on success, so both polling threads leave their loops at
    ''' their next check.
    ''' </summary>
    Function DisConnect() As Boolean Implements ISystemAdapter.DisConnect
        Return Logout()
    End Function

    ''' <summary>
    ''' TimeSpan.MinValue marks "not measured yet". CalculateClientServerTimeDifference sets the
    ''' value once, from the first historical-data header, and keeps it for the life of the adapter.
    ''' </summary>
    Dim m_ZagServerTimeDifference As TimeSpan = TimeSpan.MinValue

    ReadOnly Property ZagServerTimeDifference() As TimeSpan Implements ISystemAdapter.ZagServerTimeDifference
        Get
            Return m_ZagServerTimeDifference
        End Get
    End Property

    ''' <summary>
    ''' getTime uses the chart-data request only to read the timestamp in the reply's first row.
    ''' Ticker "0" skips the symbol lookup, period is "1", and bar interval 0 falls back to the M1
    ''' resolution. Exceptions are logged and swallowed, leaving ServerTimeVisited False.
    ''' </summary>
    Private Sub getTime()
        Try
            Dim returnstring As String = GetSymbolData("", "0", "1", 0)
            If returnstring = Nothing Then Exit Sub
            ' The timestamp is the second comma-separated field of the first CR-separated row.
            ' CalculateServerDateTime accepts either a numeric OLE Automation date or
            ' "year-month-day hour:minute:second" text there.
            serverTime = CalculateServerDateTime(returnstring.Split(Chr(13))(0).Split(","c)(1))
            ' The result is positive when the server clock is ahead of the local one.
            DiffTime = CInt(Math.Round((serverTime - Date.Now).TotalMinutes))
            ServerTimeVisited = True
        Catch ex As Exception
            Logger.Instance.TraceData(TraceEventType.Critical, "getTime Exception:{0}", ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' A Nothing reply from GetSymbolData makes ConvertCSVMatrixToDoubleArray throw when it splits
    ''' the text. The Catch only rethrows, so the caller sees that exception.
    ''' </summary>
    Function GetSymbolHistoricalData(ByVal Market As String, ByVal TickerSymbol As String, ByVal Period As String, ByVal barinterval As Integer) As Double() Implements ISystemAdapter.GetSymbolHistoricalData
        Dim historicalData As Double()
        Try

            Dim returnstring As String = GetSymbolData(Market, TickerSymbol, Period, barinterval)
            historicalData = Me.ConvertCSVMatrixToDoubleArray(returnstring)
        Catch ex As Exception
            Throw ex
        End Try
        Return historicalData
    End Function
    ''' <summary>
    ''' Returns the server order id on success, "Dummy" in dummy mode, "-1" when the forex server
    ''' rejects the session twice, and otherwise a message prefixed "Assert!" rather than throwing.
    ''' A positive ticker id goes to the API server's place-order page. Zero or negative ids go to
    ''' the forex server as an open or close command chosen from the user's current position.
    ''' Accepted ids are queued for the matching polling thread, which later raises OrderFilled or
    ''' OrderRejected.
    ''' </summary>
    Function SubmitOrder(ByVal OrderAction As Order, ByVal Market As String, ByVal TickerSymbol As String, ByVal Quantity As Integer, Optional ByVal DummyOrderID As String = "", Optional ByVal AdditionalInfo As String = "") As String Implements ISystemAdapter.SubmitOrder
        'Wrapper for the actual API routine
        Try
            Dim str_PostParamURL As String
            Dim HTTPStatus As String
            Dim strOrderId As String = ""
            ' A Nothing or empty id from the ticker table stops the order before anything is sent.
            Dim tickerId As String = TickerInfo.GetTickerInfo.GetTickerID(Market, TickerSymbol)
            If tickerId = Nothing Then
                Return String.Format("Assert!Symbol '{0}' not found", TickerSymbol)
            End If
            ' Dummy mode returns before any server call, and DummyOrderID becomes the order id in
            ' the OrderFilled event.
            If m_DummyModeSendOrders Then
                Return ExecuteDummyOrder(tickerId, TickerSymbol, DummyOrderID, OrderAction, Quantity)
            End If

            str_PostParamURL = "?apiTickerId=" & tickerId
            Dim Path As String = m_ServerPath & "/api/TickerInformationAPI.php" & str_PostParamURL

            ' The ticker-information reply is used only as the market-status text for the order
            ' log. An empty reply triggers one re-authentication and retry; a second empty reply
            ' is logged but does not stop the order.
            HTTPStatus = GetHTMLPage(Path)
            If HTTPStatus = Nothing Then
                Authenticate()
                HTTPStatus = GetHTMLPage(Path)
                If HTTPStatus = Nothing Then
                    Logger.Instance.TraceData(TraceEventType.Error, "Unknown ticker prices")
                End If
            End If
            LogOrderToFile(AdditionalInfo, Quantity.ToString(), HTTPStatus)
            Dim ie_order_action As String = ""
            ' order_id starts at Integer.MaxValue so that the close-order search below keeps the
            ' smallest id it sees. order_price and closed_orders_count are only filled on the
            ' close path.
            Dim order_id As Integer = Integer.MaxValue
            Dim order_price As String = "0"
            Dim closed_orders_count As Integer = 0
            If Not m_DummyModeSendOrders Then
                ' The four actions collapse to two API order types: LongBuy and ShortBuy are sent
                ' as LongBuy, and LongSell and ShortSell as LongSell. The enum's integer value is
                ' what goes into apiOrderType.
                Dim orderType As Order = Order.LongBuy
                If OrderAction = Order.LongSell Or OrderAction = Order.ShortSell Then orderType = Order.LongSell

                'Forex order will be 'run'  otherwise will be api order
                Dim CGIFOREX As Boolean = False
                Dim HTTPMethod As String = "GET"
                ' CDbl throws on a non-numeric id, which the outer Catch turns into the generic
                ' "Unexpected error" reply.
                If CDbl(tickerId) > 0 Then
                    ' The query is built by plain concatenation without URL encoding, so every
                    ' value placed here must already be URL-safe. The fixed parts include
                    ' apiExpiryDays=1 and empty min-quantity and max-floor fields.
                    str_PostParamURL = "?apiOrderType=" & CInt(orderType).ToString() & "&apiTickerId=" & tickerId & "&apiUserId=" & m_UserID.ToString & "&apiExpiryDays=1&apiQuantity=" & Quantity.ToString() & "&apiExpiryId=" & Expiration & "&apiInstructionId=" & Instructions & "&apiMinQuantity=&apiMaxFloor=&apiOrderSource=0&apiSubUserId=0"
                    Path = m_ServerPath & "/api/PlaceOrderAPI.php" & str_PostParamURL
                Else
                    CGIFOREX = True

                    'Waiting in order the previes order for this ticker to be filled 
                    ' this is a band aid solution to a prolem in the server or in the API
                    ' the server (and consequently the API) is not considering the last submitted order especially when sending forex orders
                    Dim ii As Integer
                    ' Each pass copies the pending forex list under the lock and raises
                    ' SynchThreads if any pending order has the same symbol, compared
                    ' case-insensitively. The loop ends early only when the pending list is empty;
                    ' a list holding orders for other symbols alone still runs every pass. After a
                    ' full run ii is one past the bound, so with the default 10 the log shows 11.
                    For ii = 0 To m_WaitForexOrderToBeFilled
                        If m_ForexOrderList.Count > 0 Then
                            Dim tmpPendOrder As PendingForexOrder
                            Dim tmplist As New List(Of PendingForexOrder)
                            Dim index As Integer
                            tmplist.Clear()
                            SyncLock m_socketSyncObj
                                tmplist.AddRange(m_ForexOrderList)
                            End SyncLock
                            For index = 0 To tmplist.Count - 1
                                tmpPendOrder = tmplist(index)
                                If tmpPendOrder.ForexOrderSymbol.ToUpper = TickerSymbol.ToUpper Then
                                    Dim str As String = "Wait the previous order to be filled, Wait time=" & ii.ToString()
                                    Logger.Instance.TraceData(TraceEventType.Verbose, str)
                                    RaiseEvent SynchThreads(Me)
                                    Exit For
                                End If
                            Next
                        Else
                            Exit For
                        End If
                    Next

                    Dim str2 As String = "Wait finished, Wait time=" & ii.ToString()
                    Logger.Instance.TraceData(TraceEventType.Verbose, str2)


                    ' GetForexSymbolTickerIDAndUserPosition returns the position as 1, -1 or 0.
                    ' Through its ByRef argument it also replaces tickerId with the forex server's
                    ' id for the symbol, and every later forex URL uses that id. CStr of that
                    ' Integer gives "1", "-1" or "0".
                    Dim forexTickerId As String = CStr(GetForexSymbolTickerIDAndUserPosition(TickerSymbol, tickerId)) 'This fucntion gets the ticker id too
                    Dim forexOrderType As String = ""
                    ' Buying with no position, or with an open type-1 order, opens a type-1 order;
                    ' buying against an open type-2 order closes it instead. Selling mirrors this:
                    ' no position or a type-2 order opens type 2, and an existing type-1 order is
                    ' closed. For example, a sell while the symbol's first open order has type 1
                    ' becomes close_order.
                    If OrderAction = Order.LongBuy Or OrderAction = Order.ShortBuy Then
                        If forexTickerId = "1" Or forexTickerId = "0" Then
                            ie_order_action = "ie_open"
                            forexOrderType = "1"
                        ElseIf forexTickerId = "-1" Then
                            ie_order_action = "close_order"
                        ElseIf forexTickerId = Nothing Then
                            Logger.Instance.TraceData(TraceEventType.Critical, "Unable to get user position for buy order")
                        End If
                    ElseIf OrderAction = Order.LongSell Or OrderAction = Order.ShortSell Then
                        If forexTickerId = "-1" Or forexTickerId = "0" Then
                            ie_order_action = "ie_open"
                            forexOrderType = "2"
                        ElseIf forexTickerId = "1" Then
                            ie_order_action = "close_order"
                        ElseIf forexTickerId = Nothing Then
                            Logger.Instance.TraceData(TraceEventType.Critical, "Unable to get user position for sell order")
                        End If
                    End If

                    'Place a dummy live request
                    str_PostParamURL = "?command=live_symbol&symbol_id=" & tickerId.ToString() & "&client_id=" & (m_UserID.ToString())
                    ' This live_symbol request is made only to read the current bid and ask from
                    ' its XML reply. A "-1" reply means the forex session is gone, so the session
                    ' is renewed and the request repeated once.
                    If m_ForexServerPath = Nothing Then GetForexServerPath()
                    Path = m_ForexServerPath & "/run/client" & str_PostParamURL
                    HTTPStatus = GetHTMLPage(Path, True)
                    If HTTPStatus = "-1" Then
                        AuthenticateForexServer()
                        HTTPStatus = GetHTMLPage(Path, True)
                    End If

                    Dim forex_bid2 As String = 0, forex_ask2 As String = 0
                    Dim xmlDocument As XmlDocument = New XmlDocument()
                    ' Setting XmlResolver to Nothing stops the parser from fetching any external
                    ' DTD or entity the reply refers to. The same document object is reused by the
                    ' close path below.
                    xmlDocument.XmlResolver = Nothing
                    Try
                        xmlDocument.LoadXml(HTTPStatus)
                        forex_bid2 = xmlDocument.SelectSingleNode("//bid").InnerText
                        forex_ask2 = xmlDocument.SelectSingleNode("//ask").InnerText
                        ' A missing node, unparsable XML or a zero bid or ask all land in the
                        ' Catch, which asks the API server for the prices instead. That reply is
                        ' read as comma-separated text with the bid at zero-based field 2 and the
                        ' ask at field 3. For example, "7,SYM,1.10,1.12" gives bid 1.10 and ask
                        ' 1.12.
                        If forex_bid2 = "0" Or forex_ask2 = "0" Then Throw New Exception
                    Catch ex As Exception
                        'Try the API server to get the price and send the order through the forex server due to problems in the forex server
                        str_PostParamURL = "?ticker_id=" & tickerId
                        Path = m_ServerPath & "/api/TickerInformationAPI.php" & str_PostParamURL

                        HTTPStatus = GetHTMLPage(Path)
                        If HTTPStatus = Nothing Then
                            Authenticate()
                            HTTPStatus = GetHTMLPage(Path)
                            If HTTPStatus = Nothing Then
                                Return String.Format("Assert!Unable to get Symbol '{0}' details from eBrokerage", TickerSymbol)
                            End If
                        End If
                        Try
                            forex_bid2 = HTTPStatus.Split(","c)(2)
                            forex_ask2 = HTTPStatus.Split(","c)(3)
                        Catch
                            Return String.Format("Assert!Unable to get bid & ask price for '{0}'", TickerSymbol)
                        End Try
                    End Try

                    ' Sells (type 2) are priced at the bid and buys (type 1) at the ask. The same
                    ' price goes into both amount and pending_price, with stop_loss and
                    ' take_profit left empty.
                    If ie_order_action = "ie_open" Then
                        If forexOrderType = "2" Then
                            str_PostParamURL = "?command=" & ie_order_action & "&symbol_id=" & tickerId.ToString() & "&client_id=" & m_UserID.ToString() & "&amount=" & forex_bid2 & "&type=" & forexOrderType & "&size=" & Quantity.ToString() & "&deviation=0&stop_loss=&take_profit=&p_type=0&pending_price=" & forex_bid2
                        ElseIf forexOrderType = "1" Then
                            str_PostParamURL = "?command=" & ie_order_action & "&symbol_id=" & tickerId.ToString() & "&client_id=" & m_UserID.ToString() & "&amount=" & forex_ask2 & "&type=" & forexOrderType & "&size=" & Quantity.ToString() & "&deviation=0&stop_loss=&take_profit=&p_type=0&pending_price=" & forex_ask2
                        Else
                            str_PostParamURL = String.Empty
                        End If
                    ElseIf ie_order_action = "close_order" Then
                        'get the first opened order
                        str_PostParamURL = "?command=all&output_format=xml"
                        ' Closing needs the id of an existing open order. The full account listing
                        ' is fetched, the open order for this symbol with the smallest id is
                        ' chosen, and its size and close_price are kept for the close command.
                        If m_ForexServerPath = Nothing Then GetForexServerPath()
                        Path = m_ForexServerPath & "/run/client" & str_PostParamURL
                        HTTPStatus = GetHTMLPage(Path, True)
                        If HTTPStatus = "-1" Then
                            AuthenticateForexServer()
                            HTTPStatus = GetHTMLPage(Path, True)
                        End If


                        Dim orders_size As Double

                        Try
                            xmlDocument.LoadXml(HTTPStatus)
                            ' The symbol match here is exact and case-sensitive, unlike the
                            ' case-insensitive matches in the wait loop and in
                            ' GetForexSymbolTickerIDAndUserPosition.
                            For Each node As XmlNode In xmlDocument.SelectNodes("//order")
                                If node.SelectSingleNode("symbol").InnerText = TickerSymbol Then
                                    Dim temp_order_id As Integer = Integer.MaxValue
                                    ' AndAlso keeps a failed parse, which leaves temp_order_id at
                                    ' 0, from being compared. With open orders 57 and 42 for the
                                    ' symbol, 57 is taken first and then replaced by 42.
                                    If Integer.TryParse(node.SelectSingleNode("id").InnerText, temp_order_id) AndAlso order_id > temp_order_id Then
                                        'get the firs opened order
                                        order_price = node.SelectSingleNode("close_price").InnerText
                                        Double.TryParse(node.SelectSingleNode("size").InnerText, orders_size)
                                        order_id = temp_order_id
                                    End If
                                End If
                            Next


                            ' If no open order matched, orders_size stays 0 and order_id stays
                            ' Integer.MaxValue, so any positive quantity returns the size error
                            ' with orderId=2147483647. Closing 5 units against an order of size 3
                            ' also stops here.
                            If orders_size < Quantity Then
                                Return String.Format("Assert!Opened order ({0}) size less than closing quantity ({1}) orderId={2}", orders_size, Quantity, order_id)
                            End If

                            ' This counts the closed-order records that already carry the chosen
                            ' id. The count is stored with the pending order so that
                            ' CheckForexClosedOrderFilled can tell a new close record from older
                            ' ones.
                            For Each node As XmlNode In xmlDocument.SelectNodes("//closed_order")
                                If node.SelectSingleNode("symbol").InnerText = TickerSymbol Then
                                    Dim temp_order_id As Integer = Integer.MaxValue
                                    If Integer.TryParse(node.SelectSingleNode("id").InnerText, temp_order_id) AndAlso order_id = temp_order_id Then
                                        closed_orders_count += 1
                                    End If
                                End If
                            Next


                        Catch ex As Exception
                            Logger.Instance.TraceData(TraceEventType.Critical, "Submit order fails: Unable to get opened orders to be closed. eB string: {0}: Exception:{1}", HTTPStatus, ex.ToString())
                            Return "Assert!Unable to fetch the position from the server"
                        End Try


                        ' The close command covers only Quantity units of the chosen order and
                        ' passes the close_price read above as order_price.
                        str_PostParamURL = "?command=" & ie_order_action & "&order_id=" & order_id.ToString() & "&size=" & Quantity.ToString() & "&deviation=0&order_price=" & order_price
                    End If


                    ' Every forex command goes to the same /run/client endpoint; only the query
                    ' string differs.
                    Path = m_ForexServerPath & "/run/client" & str_PostParamURL

                End If

                ' This single request serves both servers. CGIFOREX selects the forex cookie, and
                ' HTTPMethod stays "GET" on both paths.
                HTTPStatus = GetHTMLPage(Path, CGIFOREX, HTTPMethod)
                Logger.Instance.TraceData(TraceEventType.Verbose, "Submit order result from server={0}", HTTPStatus)
                ' For API orders an empty reply means no usable answer. If m_BusinessException
                ' holds text, that text is returned as the Assert message; otherwise the session
                ' is renewed and the request repeated once.
                If HTTPStatus = Nothing And Not CGIFOREX Then
                    If m_BusinessException.Length = 0 Then
                        Authenticate()
                        HTTPStatus = GetHTMLPage(Path)
                    Else
                        Return "Assert!" & m_BusinessException
                    End If
                End If
                ' For forex orders "-1" means the session was not found or the request failed.
                ' After one renewal and retry, a second "-1" is logged and returned as "-1"
                ' itself, not as an Assert message.
                If HTTPStatus = "-1" And CGIFOREX Then 'Re-authenticate in case the forex session is not found
                    AuthenticateForexServer()
                    HTTPStatus = GetHTMLPage(Path, CGIFOREX, HTTPMethod)
                    If HTTPStatus = "-1" Then
                        Logger.Instance.TraceData(TraceEventType.Critical, "Unable to authenticate to Forex server, UserName= {0}, UserType= {1}", m_UserName, m_UserType)
                        Return "-1"
                    End If
                End If
                ' Any remaining empty or "-1" reply, from either server, ends here.
                If HTTPStatus = Nothing Or HTTPStatus = "-1" Or HTTPStatus = "" Then
                    Return String.Format("Assert!Order submission to the server failed")
                End If

                Try
                    If CGIFOREX Then
                        Dim xmlDocumentorder As XmlDocument = New XmlDocument()
                        xmlDocumentorder.XmlResolver = Nothing
                        xmlDocumentorder.LoadXml(HTTPStatus)
                        ' The forex server reports its outcome in a code element. These four code
                        ' values are treated as a refusal, and the server's message text is
                        ' returned to the caller.
                        If xmlDocumentorder.SelectSingleNode("//code").InnerText = "2" Or xmlDocumentorder.SelectSingleNode("//code").InnerText = "5" _
                        Or xmlDocumentorder.SelectSingleNode("//code").InnerText = "6" Or xmlDocumentorder.SelectSingleNode("//code").InnerText = "4" Then
                            Logger.Instance.TraceData(TraceEventType.Critical, "Submit forex order failed. Returned Code = {0}, returned message: {1}", xmlDocumentorder.SelectSingleNode("//code").InnerText, xmlDocumentorder.SelectSingleNode("//message").InnerText)
                            Return String.Format("Assert!{0}", xmlDocumentorder.SelectSingleNode("//message").InnerText)
                        End If
                        ' An open order is tracked by the new id from the reply. A close is
                        ' tracked by the id of the order being closed, chosen above.
                        If ie_order_action = "ie_open" Then
                            strOrderId = xmlDocumentorder.SelectSingleNode("//id").InnerText
                        ElseIf ie_order_action = "close_order" Then
                            strOrderId = CStr(order_id)
                        End If
                    Else
                        ' The API reply is cut at commas, then the first field at its colon; the
                        ' part after the colon, with quotes removed, is the id. For
                        ' {"orderId":"123","status":1}, the first field {"orderId":"123" splits
                        ' into {"orderId" and "123", giving 123. A reply that does not fit this
                        ' shape throws into the Catch below.
                        Dim temp As String = HTTPStatus.Replace("{", "")
                        temp = HTTPStatus.Replace("}", "")
                        Dim OrderInfo As String() = temp.Split(","c)
                        Dim forTokenise As String = OrderInfo(0)
                        Dim tokenise As String() = forTokenise.Split(":"c)
                        strOrderId = tokenise(1).Replace("""", "")
                    End If
                Catch ex As Exception
                    Logger.Instance.TraceData(TraceEventType.Critical, "Unable to get opened submitted order ID to track its status. eB string: {0}. Exception:{1}", HTTPStatus, ex.ToString())
                    Dim str As String = "Assert!Invalid order submission response from Forex Server."
                    If ie_order_action = "ie_open" Then
                        str = "Assert!Invalid order (open) submission response from Forex Server."
                    ElseIf ie_order_action = "close_order" Then
                        str = "Assert!Invalid order (close) submission response from Forex Server."
                    End If
                    Return str
                End Try
                ' An empty id falls through every check and is returned as an empty string. A
                ' non-empty id must parse as an Integer before it is queued; text such as "A12" is
                ' refused with an Assert message.
                If Not strOrderId = Nothing Then
                    If Not CGIFOREX Then
                        Dim intOrderId As Integer = 0
                        If Integer.TryParse(strOrderId, intOrderId) Then
                            SyncLock m_socketSyncObj
                                m_orderList.Add(strOrderId)
                            End SyncLock
                            ' A Thread object can run only once. After its loop has ended, through
                            ' an empty list or ThreadInfiniteLoop False, Start throws
                            ' ThreadStateException, and the Catch discards the finished thread and
                            ' starts a fresh one on CheckOrdersStatus. A thread that is still
                            ' alive picks up the new id on its next pass.
                            If Not m_orderThread.IsAlive Then
                                Try
                                    m_orderThread.Start()
                                Catch ex As System.Threading.ThreadStateException
                                    Try
                                        m_orderThread.Abort()
                                        m_orderThread.Join()
                                    Catch ex2 As Exception
                                        Logger.Instance.TraceData(TraceEventType.Critical, "Exception aborting Order thread:{0}", ex2.ToString())
                                    End Try

                                    m_orderThread = Nothing
                                    m_orderThread = New System.Threading.Thread(AddressOf Me.CheckOrdersStatus)
                                    m_orderThread.Start()
                                Catch ex As Exception
                                    Logger.Instance.TraceData(TraceEventType.Critical, "Exception unable to start order msg processing thread:{0}", ex.ToString())
                                End Try
                            End If
                        Else
                            Logger.Instance.TraceData(TraceEventType.Critical, "No order number was returned from eB")
                            Return "Assert!Invalid order submission response from eBrokerage."
                        End If
                    Else
                        ' The pending record starts with iteration 0 and keeps the size, action,
                        ' symbol and the closed-order count seen before the close was sent. The
                        ' forex poller sends the iteration number as its counter and uses the rest
                        ' to decide between fill and rejection.
                        Dim intOrderId As Integer = 0
                        If Integer.TryParse(strOrderId, intOrderId) Then
                            Dim tmpPendingOrder As PendingForexOrder

                            tmpPendingOrder.ForexOrderID = strOrderId
                            tmpPendingOrder.ForexOrderIterationNumber = 0
                            tmpPendingOrder.OrderSize = Quantity
                            tmpPendingOrder.OrderAction = ie_order_action
                            tmpPendingOrder.ForexOrderSymbol = TickerSymbol
                            tmpPendingOrder.ClosedOrdersCount = closed_orders_count

                            SyncLock m_socketSyncObj
                                m_ForexOrderList.Add(tmpPendingOrder)
                            End SyncLock

                            ' The forex polling thread gets the same one-shot handling as the API
                            ' thread: it is started if idle, or replaced by a fresh thread once it
                            ' has finished.
                            If Not m_ForexorderThread.IsAlive Then
                                Try
                                    m_ForexorderThread.Start()
                                Catch ex As System.Threading.ThreadStateException
                                    Try
                                        m_ForexorderThread.Abort()
                                        m_ForexorderThread.Join()
                                    Catch ex2 As Exception
                                        Logger.Instance.TraceData(TraceEventType.Critical, "Exception aborting Forex Order thread:{0}", ex2.ToString())
                                    End Try

                                    m_ForexorderThread = Nothing
                                    m_ForexorderThread = New System.Threading.Thread(AddressOf Me.CheckForexOrdersStatus)
                                    m_ForexorderThread.Start()
                                Catch ex As Exception
                                    Logger.Instance.TraceData(TraceEventType.Critical, "Exception unable to start Forex order msg processing thread:{0}", ex.ToString())
                                End Try
                            End If

                        Else
                            Logger.Instance.TraceData(TraceEventType.Critical, "No order number was returned from Forex server")
                            Return "Assert!Cannot track the order status since order number was not returned from Forex server."
                        End If
                    End If
                End If
            End If
            Return strOrderId
        Catch ex As Exception
            ' Any unexpected exception on the submission path is logged with the order details and
            ' returned as a generic Assert message instead of reaching the caller.
            Logger.Instance.TraceData(TraceEventType.Critical, String.Format("Sending Order Error failed {0}. Order action = {1}, Order Quantity = {2}, Ticker Symbol = {3}, Market = {4}", ex.ToString(), OrderAction, Quantity, TickerSymbol, Market))
            Return String.Format("Assert!Unexpected error. Please check the log for more details.")
        End Try
    End Function

    ''' <summary>
    ''' Fills a simulated order in full at the locally stored price: buys at the ask, sells at the
    ''' bid. The order is written to the database first, and a failure there returns an Assert
    ''' without raising anything. It is then written to the order file, and only then is OrderFilled
    ''' raised with the caller's DummyOrderID and the whole quantity.
    ''' </summary>
    Private Function ExecuteDummyOrder(ByVal tickerId As String, ByVal tickerSymbol As String, ByVal orderId As String, ByVal OrderAction As Order, ByVal quantity As Integer) As String
        Try
            Logger.Instance.TraceData(TraceEventType.Verbose, "Executing Dummy Order")

            Dim bidPrice As String = String.Empty
            Dim askPrice As String = String.Empty
            ' Each price lookup is tried separately, so a missing bid blocks only sells and a
            ' missing ask blocks only buys.
            Try
                bidPrice = TickerInfo.GetTickerInfo.GetSymbolBidPrice(tickerSymbol)
            Catch ex As Exception
                Logger.Instance.TraceData(TraceEventType.Critical, "Unable to fetch best bid price.Exception:{0}", ex.ToString())
            End Try

            Try
                askPrice = TickerInfo.GetTickerInfo.GetSymbolAskPrice(tickerSymbol)
            Catch ex As Exception
                Logger.Instance.TraceData(TraceEventType.Critical, "Unable to fetch best ask price.Exception:{0}", ex.ToString())
            End Try

            ' The text has the shape "id,symbol,bid,ask". LogOrderToDB reads its zero-based fields
            ' 2 and 3, and LogOrderToFile writes it as the market-status columns.
            Dim tickerAssetStatus As String = tickerId & "," & tickerSymbol & "," & bidPrice & "," & askPrice

            Dim actionPrice As String = String.Empty
            If OrderAction = Order.LongBuy Or OrderAction = Order.ShortBuy Then
                If askPrice.Length = 0 Then
                    Return "Assert!Unable to fetch best ask price from database"
                End If
                actionPrice = askPrice
            ElseIf OrderAction = Order.LongSell Or OrderAction = Order.ShortSell Then
                If bidPrice.Length = 0 Then
                    Return "Assert!Unable to fetch best bid price from database"
                End If
                actionPrice = bidPrice
            Else
                ' Any other Order value is refused before anything is logged.
                Return "Assert!Unknown action"
            End If

            Try
                LogOrderToDB(OrderAction, quantity.ToString, tickerId, tickerAssetStatus)
            Catch ex As Exception
                Logger.Instance.TraceData(TraceEventType.Critical, "LogOrderToDB Exception:{0}", ex.ToString())
                Return "Assert!Unable to log order in the database"
            End Try

            LogOrderToFile(OrderAction.ToString, quantity.ToString, tickerAssetStatus)


            Dim orderStat As New OrderStatus
            orderStat.OrderID = orderId
            ' Double.Parse uses the current culture. A price it cannot read throws after the
            ' database and file rows were written, and the outer Catch then reports failure
            ' without raising OrderFilled.
            orderStat.AveragePrice = Double.Parse(actionPrice)
            orderStat.Completed = quantity
            orderStat.TotalVolume = quantity
            Logger.Instance.TraceData(TraceEventType.Verbose, "Raising OrderFilled Event.OrderId:{0}", orderId)
            RaiseEvent OrderFilled(Me, orderStat)
            ' "Dummy" is what SubmitOrder returns in dummy mode in place of a server order id.
            Return "Dummy"
        Catch ex As Exception
            Logger.Instance.TraceData(TraceEventType.Critical, "ExecuteDummyOrder Exception:{0}", ex.ToString())
            Return "Assert!Unable to execute the order."
        End Try
    End Function

    ''' <summary>
    ''' Asks the server over XML-RPC for one system setting and expects "url|port" back;
    ''' "feedhost|7000" gives ServerURL "feedhost" and ServerPort "7000". Any failure, including a
    ''' reply without a pipe, is logged and returns Nothing. On success the adapter's credentials
    ''' and the fixed defaults (packet size, end-of-line character, line mode, English) are added.
    ''' </summary>
    Function GetMDFAdapterSettings() As MDFAdapterSettings Implements ISystemAdapter.GetMDFAdapterSettings
        Dim MDFSettings As New MDFAdapterSettings
        Try
            Dim req As XMLRPCRequest = New XMLRPCRequestClass()

            req.HostName = m_ServerIP
            req.HostPort = Val(m_ServerPort) ' Standard HTTP port if connection is to a http(s) server. You can use other ports if connecting to SOAP servers.
            req.HostURI = "/RPC/XML/general.php"
            ' Port 443 alone selects the library's SSL mode, and the same test is repeated in
            ' every XML-RPC builder in this class.
            If Val(m_ServerPort) = 443 Then
                req.SSLFlags = CType(2, XMLRPC_SSLTypes)
            End If

            req.MethodName = "SKAExtreme.getGeneralSystemSettings"

            req.Params.AddString("STREAM_CLIENT_SERVER")

            Dim response As XMLRPCResponse = req.Submit()
            ' The value is read from response parameter item 1 as a string, the same read that
            ' xml_rpc_fetch and GetForexServerPath use.
            Dim MDFFullPath As String = CType(response.Params.Item(1), _XMLRPCValue).StringValue
            Dim MDFServerPath() As String = MDFFullPath.Split("|".ToCharArray())
            MDFSettings.ServerURL = MDFServerPath(0)
            MDFSettings.ServerPort = MDFServerPath(1)
        Catch ex As Exception
            Logger.Instance.TraceData(TraceEventType.Critical, "Unable to get MDF server URL. Error: {0}", ex.ToString())
            Return Nothing
        End Try

        Logger.Instance.TraceData(TraceEventType.Information, "MDF Server:{0}, MDF Port:{1}", MDFSettings.ServerURL, MDFSettings.ServerPort)
        'MDF User name
        MDFSettings.Password = m_Password
        MDFSettings.UserName = m_UserName
        MDFSettings.UserType = m_UserType
        'MDF packet size
        MDFSettings.PacketSize = DefaultMDFServerPacketSize
        'MDF endofline character
        MDFSettings.EOLChar = DefaultMDFEOLChar
        MDFSettings.LineMode = True
        'MDF language preference
        MDFSettings.LanguageID = Languages.English
        Return MDFSettings
    End Function

    ''' <summary>
    ''' Returns the raw ticker list text, or Nothing if an exception escapes. An empty reply
    ''' triggers one re-authentication and retry. Web errors come back from GetHTMLPage as "-1",
    ''' which is not empty and so is returned as is.
    ''' </summary>
    Function GetTickersIDs() As String Implements ISystemAdapter.GetTickersIDs
        Try
            Dim ResponseStr As String = ""
            Dim ResponseURL As String = ""

            ResponseURL = m_ServerPath & "/api/AllTickersAPI.php"
            Logger.Instance.TraceData(TraceEventType.Information, "Calling URL:{0}", ResponseURL)
            ResponseStr = GetHTMLPage(ResponseURL)
            'Unable to get ticker data, the first call should be for the market
            If ResponseStr = Nothing Then
                Call Authenticate()
                'Authenticate to get information about the tickers
                ResponseStr = GetHTMLPage(ResponseURL)
            End If

            Return ResponseStr
        Catch ex As Exception
            Logger.Instance.TraceData(TraceEventType.Critical, "Unable to get ticker IDs from eBrokerage. Error: {0}", ex.ToString())
            Return Nothing
        End Try
    End Function

    Function GetSymbolName(ByVal SymbolALias As String) As String Implements ISystemAdapter.GetSymbolName
        Return TickerInfo.GetTickerInfo.GetTickerSymbol(SymbolALias)
    End Function

    Private m_BusinessException As String = String.Empty
    ''' <summary>
    ''' Asks for ticker data changed since a timestamp stored in "Times.Stamp", a path resolved
    ''' against the current working directory. If the file cannot be read, the built-in default line
    ''' is used. Only the second comma-separated field is sent, so a file holding "TIMESTAMP,123.5"
    ''' sends 123.5.
    ''' </summary>
    Function GetTickersData() As String Implements ISystemAdapter.GetTickersData
        Try
            Dim RawDataString As String = ""
            Dim SingleLine() As String
            Dim lngStart As String = "TIMESTAMP,41342.5264382"
            Try
                lngStart = System.IO.File.ReadAllText("Times.Stamp")
            Catch ex As Exception
            End Try


            ' Content without a comma makes SingleLine(1) throw, which the outer Catch turns into
            ' Nothing.
            SingleLine = lngStart.Split(","c)


            If SingleLine.Length > 0 Then
                lngStart = SingleLine(1)
            End If

            Dim final_EBpath As String = m_ServerPath & "/api/MarketTickerInformationAPI.php?marketIndexOnly=0&timeStamp=" & lngStart & "&activeOnly=1"
            Logger.Instance.TraceData(TraceEventType.Verbose, "GetTickersData:Calling URL:{0}", final_EBpath)

            ' Exceptions from the first attempt are dropped so that the empty-reply retry below
            ' still runs after re-authenticating.
            Try
                RawDataString = GetHTMLPage(final_EBpath)
            Catch ex As Exception
                'Exception as a result of any connectivity problem.
            End Try

            If RawDataString = Nothing Then
                'Unable to get ticker data, the first call should be for the market
                Call Authenticate()
                'Authenticate to get information about the tickers
                RawDataString = GetHTMLPage(final_EBpath)
            End If

            Logger.Instance.TraceData(TraceEventType.Verbose, "GetTickersData Response:{0}", RawDataString)
            Return RawDataString
        Catch ex As Exception
            Logger.Instance.TraceData(TraceEventType.Critical, "Unable to get ticker data from eBrokerage. Error: {0}", ex.ToString())
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' There is no retry or exception handling here: the reply, or "-1" on a web error, is returned
    ''' directly, and other exceptions reach the caller.
    ''' </summary>
    Function GetMarketData() As String Implements ISystemAdapter.GetMarketData
        Dim HTMLPage As String
        Dim final_EBpath As String = m_ServerPath & "/api/MarketInformationAPI.php"
        HTMLPage = GetHTMLPage(final_EBpath)
        Return HTMLPage
    End Function


    ''' <summary>
    ''' These hold the pending API order ids and the pending forex order records. SubmitOrder adds
    ''' entries, the polling threads remove finished ones, and both sides use m_socketSyncObj.
    ''' </summary>
    Dim m_orderList As List(Of String)
    Dim m_ForexOrderList As List(Of PendingForexOrder)
    ''' <summary>
    ''' Runs on m_orderThread while ThreadInfiniteLoop is True and orders are pending, and ends the
    ''' thread as soon as the list is empty. Each pass copies the list under the lock, queries every
    ''' order's history and removes the orders it has reported. CheckOrderStatus sleeps a second per
    ''' order on top of the one-second pause per pass, so three pending orders are checked roughly
    ''' every four seconds.
    ''' </summary>
    Private Sub CheckOrdersStatus()
        Dim str_Status As String = ""
        While ThreadInfiniteLoop
            Try
                Dim CheckupFailList As New List(Of String)
                If (m_orderList.Count) > 0 Then
                    Dim tmpOrderList As New List(Of String)
                    Dim orderIndex As Integer 'save fetching the order status via the network
                    tmpOrderList.Clear()
                    SyncLock m_socketSyncObj
                        tmpOrderList.AddRange(m_orderList)
                    End SyncLock

                    For orderIndex = 0 To tmpOrderList.Count - 1
                        str_Status = CheckOrderStatus(tmpOrderList(orderIndex)).ToString()
                        If str_Status = Nothing Then Continue For
                        ' Every status reply is also appended to mylog.txt in the current working
                        ' directory.
                        System.IO.File.AppendAllText("mylog.txt", str_Status)
                        Dim statusRows As String() = str_Status.Split(Chr(13))
                        Dim Average As Double = 0
                        Dim completed As Double = 0
                        Dim cancelled As Object = 0
                        Dim rejected As Object = 0
                        Dim Expired As Object = 0
                        Dim Completed2 As Integer = 0
                        ' Fewer than two CR-separated rows means no usable order rows, and the
                        ' order stays queued for the next pass.
                        If statusRows.Length < 2 Then Continue For
                        Dim ind, ind2 As Integer
                        For ind = 0 To statusRows.Length - 1
                            Console.WriteLine(CStr(ind) & ":" & statusRows(ind))
                        Next

                        For ind = 0 To statusRows.Length - 1

                            Dim data1 As String() = statusRows(ind).Split(Chr(13))
                            If data1.Length > 0 Then
                                For ind2 = 0 To data1.Length - 1
                                    Dim tokenised2 As String
                                    tokenised2 = data1(ind2)
                                    ' "|*|" is the field separator: it is turned into "{"
                                    ' (Chr(123)) before splitting, so a row
                                    ' "Order|*|x|*|y|*|42|*|..." yields data2(3) = "42". Only rows
                                    ' whose first field contains "Order" and whose field 3 equals
                                    ' this order's id numerically are counted.
                                    tokenised2 = tokenised2.Replace("|*|", "{")
                                    Dim data2 As String() = tokenised2.Split(Chr(123))
                                    If InStr(data2(0), "Order") > 0 Then
                                        If Val(data2(3)) = Val(tmpOrderList(orderIndex)) Then
                                            ' Field 7 is the row's quantity. Flags in fields 13 to
                                            ' 16 decide which total it feeds: filled (priced from
                                            ' field 8), cancelled, rejected or expired. A row with
                                            ' none of these flags set adds to Completed2, which
                                            ' keeps the order pending.
                                            If data2(13) = "1" Then
                                                ' This keeps a running quantity-weighted average
                                                ' price. After 100 units at 10 the average is 10; a
                                                ' further 50 at 13 gives (10*100 + 50*13) / 150 =
                                                ' 11.
                                                Average = Average * completed + CDbl(data2(7)) * CDbl(data2(8))
                                                completed += Val(data2(7))
                                                Average = Average / completed
                                            ElseIf (data2(14) = "1") Then
                                                ' These totals are Object, so each addition is
                                                ' resolved at run time and converts the text
                                                ' quantity to a number.
                                                cancelled = cancelled + data2(7)
                                            ElseIf (data2(15) = "1") Then
                                                rejected = rejected + data2(7)
                                            ElseIf (data2(16) = "1") Then
                                                Expired = Expired + data2(7)
                                            Else
                                                Completed2 += Val(data2(7))
                                            End If
                                        End If
                                    End If

                                Next
                            End If
                        Next
                        ' The order is reported only once nothing is still pending and some
                        ' quantity has been resolved. Any filled quantity raises OrderFilled with
                        ' the weighted average price, and TotalVolume also counts cancelled,
                        ' rejected and expired units. With nothing filled, for example 30 units
                        ' all cancelled, OrderRejected is raised instead.
                        If Completed2 = 0 And completed + Expired + rejected + cancelled > 0 Then
                            Dim ordstatus As New OrderStatus
                            ordstatus.Completed = completed
                            ' Integer.Parse normalises the id, so "0042" is reported as "42".
                            ordstatus.OrderID = CStr(Integer.Parse(tmpOrderList(orderIndex)))
                            ordstatus.AveragePrice = Average
                            ordstatus.TotalVolume = completed + Expired + rejected + cancelled
                            If ordstatus.Completed > 0 Then
                                RaiseEvent OrderFilled(Me, ordstatus)
                            Else
                                Dim rejectionEventArgs As New OrderRejectedEventArgs(ordstatus.OrderID, "TaltaLor server rejected this order")
                                RaiseEvent OrderRejected(Me, rejectionEventArgs)
                            End If

                            CheckupFailList.Add(tmpOrderList(orderIndex))
                        End If
                    Next
                Else
                    Exit While
                End If
                ' Finished orders are removed after the pass, by value and under the lock, so ids
                ' that SubmitOrder queued during the pass stay in place.
                For checkupIndex As Integer = 0 To CheckupFailList.Count - 1
                    Dim indexToRemove As Integer
                    SyncLock m_socketSyncObj
                        indexToRemove = m_orderList.IndexOf(CheckupFailList(checkupIndex))
                        m_orderList.RemoveAt(indexToRemove)
                    End SyncLock
                Next
                Thread.Sleep(1000)
            Catch ex As Exception
                Logger.Instance.TraceData(TraceEventType.Critical, "Checking Order Error failed {0}. TaltaLor order status = {1}", ex.Message & ex.StackTrace, str_Status)
            End Try

        End While
    End Sub


    ''' <summary>
    ''' Runs on m_ForexorderThread with the same lifetime rules as CheckOrdersStatus: it loops while
    ''' ThreadInfiniteLoop is True and ends once the pending list is empty. Every pending order's
    ''' status is requested on each pass, with a one-second pause between passes.
    ''' </summary>
    Private Sub CheckForexOrdersStatus()
        Dim str_Status As String = ""
        While ThreadInfiniteLoop
            Try
                Dim CheckupFailList As New List(Of PendingForexOrder)
                If (m_ForexOrderList.Count) > 0 Then
                    Dim tmpOrderList As New List(Of PendingForexOrder)
                    Dim orderIndex As Integer 'save fetching the order status via the network
                    tmpOrderList.Clear()
                    SyncLock m_socketSyncObj
                        tmpOrderList.AddRange(m_ForexOrderList)
                    End SyncLock
                    Logger.Instance.TraceData(TraceEventType.Verbose, "checking Forex oreders status")
                    For orderIndex = 0 To tmpOrderList.Count - 1
                        ' The snapshot entry is passed ByRef, so Visual Basic copies it back into
                        ' the snapshot list after CheckForexOrderStatus raises its iteration
                        ' number. The lines below make the same increment on the shared entry, so
                        ' the counter sent to the server runs 1, 2, 3 over successive passes.
                        str_Status = CheckForexOrderStatus(tmpOrderList(orderIndex))
                        Dim tmpPendingOrder As PendingForexOrder
                        SyncLock m_socketSyncObj
                            tmpPendingOrder = m_ForexOrderList(orderIndex)
                            tmpPendingOrder.ForexOrderIterationNumber = tmpPendingOrder.ForexOrderIterationNumber + 1
                            m_ForexOrderList(orderIndex) = tmpPendingOrder
                        End SyncLock
                        ' An empty reply leaves the order queued. A "-1" reply is not empty, so it
                        ' goes on to the XML parse, whose failure is treated as code "5".
                        If str_Status = Nothing Then Continue For

                        Dim xmlDocumentorder As XmlDocument = New XmlDocument()
                        xmlDocumentorder.XmlResolver = Nothing
                        Dim orderCode As String
                        Try
                            xmlDocumentorder.LoadXml(str_Status)
                            orderCode = xmlDocumentorder.SelectSingleNode("//answer/code").InnerText
                        Catch ex As Exception
                            ' An unreadable reply is treated like code "5", so the order is
                            ' reported rejected and dropped.
                            orderCode = "5"
                            Logger.Instance.TraceData(TraceEventType.Critical, "Unable to get order code to track its status. eB string: {0}", str_Status)
                        End Try
                        ' Only these three codes finish an order; any other code leaves it queued
                        ' to be asked about again on the next pass.
                        If orderCode = "2" Or orderCode = "8" Or orderCode = "5" Then 'Order successful or rejected
                            If orderCode = "5" Then
                                tmpPendingOrder = tmpOrderList(orderIndex)
                                Dim rejectionEventArgs As New OrderRejectedEventArgs(tmpPendingOrder.ForexOrderID, "Forex server rejected this order. Code=5")
                                RaiseEvent OrderRejected(Me, rejectionEventArgs)
                                CheckupFailList.Add(tmpOrderList(orderIndex))
                            Else
                                Dim ForexPrice As String = ""
                                If orderCode = "8" Then 'close order
                                    tmpPendingOrder = tmpOrderList(orderIndex)
                                    If tmpPendingOrder.OrderAction = "close_order" Then
                                        Dim forex_size As Double
                                        ' A close counts as filled only when a new closed-order
                                        ' record has appeared for this id since submission. Its
                                        ' size becomes Completed and the reply's close_price the
                                        ' average price. No new record means OrderRejected.
                                        forex_size = CheckForexClosedOrderFilled(tmpPendingOrder.ForexOrderID, tmpPendingOrder.ClosedOrdersCount)
                                        If forex_size > 0 Then
                                            Dim ordstatus As New OrderStatus
                                            ordstatus.Completed = forex_size
                                            ordstatus.OrderID = CStr(Integer.Parse(tmpPendingOrder.ForexOrderID))
                                            ordstatus.AveragePrice = Double.Parse(xmlDocumentorder.SelectSingleNode("//answer/close_price").InnerText)
                                            ordstatus.TotalVolume = tmpPendingOrder.OrderSize
                                            RaiseEvent OrderFilled(Me, ordstatus)
                                            CheckupFailList.Add(tmpOrderList(orderIndex))

                                        Else
                                            Dim rejectionEventArgs As New OrderRejectedEventArgs(tmpPendingOrder.ForexOrderID, "Forex server rejected this order")
                                            RaiseEvent OrderRejected(Me, rejectionEventArgs)
                                            CheckupFailList.Add(tmpOrderList(orderIndex))
                                        End If
                                    ElseIf tmpPendingOrder.OrderAction = "ie_open" Then
                                        ' An open order is reported filled with the size and price
                                        ' from the status reply, while TotalVolume is the size
                                        ' originally requested.
                                        ForexPrice = xmlDocumentorder.SelectSingleNode("//answer/price").InnerText
                                        Dim tmpSize As String = xmlDocumentorder.SelectSingleNode("//answer/size").InnerText
                                        Dim ordstatus As New OrderStatus
                                        ordstatus.Completed = Double.Parse(tmpSize)
                                        ordstatus.OrderID = CStr(Integer.Parse(tmpPendingOrder.ForexOrderID))
                                        ordstatus.AveragePrice = Double.Parse(ForexPrice)
                                        ordstatus.TotalVolume = tmpPendingOrder.OrderSize
                                        RaiseEvent OrderFilled(Me, ordstatus)
                                        CheckupFailList.Add(tmpOrderList(orderIndex))
                                    End If

                                ElseIf orderCode = "2" Then 'The order status is deal in progress, price accepted
                                    tmpPendingOrder = tmpOrderList(orderIndex)
                                    ForexPrice = xmlDocumentorder.SelectSingleNode("//answer/close_price").InnerText
                                    Dim tmpSize As String = xmlDocumentorder.SelectSingleNode("//answer/size").InnerText
                                    Dim ordstatus As New OrderStatus
                                    ordstatus.Completed = Double.Parse(tmpSize)
                                    ordstatus.OrderID = CStr(Integer.Parse(tmpPendingOrder.ForexOrderID))
                                    ordstatus.AveragePrice = Double.Parse(ForexPrice)
                                    ordstatus.TotalVolume = tmpPendingOrder.OrderSize
                                    RaiseEvent OrderFilled(Me, ordstatus)
                                    CheckupFailList.Add(tmpOrderList(orderIndex))
                                End If

                            End If
                        End If
                    Next
                Else
                    Exit While
                End If

                ' Removal is by value through IndexOf, using the snapshot entries collected above,
                ' under the lock.
                For checkupIndex As Integer = 0 To CheckupFailList.Count - 1
                    Dim indexToRemove As Integer
                    SyncLock m_socketSyncObj
                        indexToRemove = m_ForexOrderList.IndexOf(CheckupFailList(checkupIndex))
                        m_ForexOrderList.RemoveAt(indexToRemove)
                    End SyncLock
                Next
                Thread.Sleep(1000)
            Catch ex As Exception
                Logger.Instance.TraceData(TraceEventType.Critical, "Check FOREX Order status failed {0}. eBrokerage order status = {1}", ex.ToString(), str_Status)
            End Try

        End While
    End Sub


    ''' <summary>
    ''' Asks the orders-list page about one order id. All date fields are 0, and the status flags
    ''' are appended as Boolean text, which renders as "True". The thread sleeps one second before
    ''' every request, which paces the polling loop, and an empty reply triggers one
    ''' re-authentication and retry.
    ''' </summary>
    Private Function CheckOrderStatus(ByVal OrderID As String) As String
        Dim str_PostParamURL As String = "?startDay=" & 0.ToString() & "&startMonth=" & 0.ToString() & "&startYear=" & 0.ToString() & "&endDay=" & 0.ToString() & "&endMonth=" & 0.ToString() & "&endYear=" & 0.ToString() & "&userId=" & m_UserID.ToString() & "&timeStamp=" & 0.ToString() & "&orderId=" & OrderID & "&orderby=" & 0.ToString() & "&selectedSymbol=" & 0 & "&selectedMarket=" & 0 & "&rejected=" & True & "&cancelled=" & True & "&expired=" & True & "&completed=" & True & "&allPending=" & True
        Dim HTMLPage As String = ""

        Dim Path As String = m_ServerPath & "/api/OrdersListAPI.php" & str_PostParamURL

        Threading.Thread.Sleep(1000)
        HTMLPage = GetHTMLPage(Path)

        If HTMLPage = Nothing Then
            Authenticate()
            HTMLPage = GetHTMLPage(Path)
        End If


        Return HTMLPage
    End Function

    ''' <summary>
    ''' The iteration number on the caller's copy is raised before the ie_status request is built,
    ''' so the first request for a new order carries counter=1. A "-1" reply renews the forex
    ''' session and repeats the request once.
    ''' </summary>
    Private Function CheckForexOrderStatus(ByRef ForexOrder As PendingForexOrder) As String
        Dim str_PostParamURL As String
        Dim HTMLPage As String = ""
        Dim Path As String
        ForexOrder.ForexOrderIterationNumber = ForexOrder.ForexOrderIterationNumber + 1
        str_PostParamURL = "?command=ie_status&deal_id=" & ForexOrder.ForexOrderID & "&counter=" & ForexOrder.ForexOrderIterationNumber.ToString()
        If m_ForexServerPath = Nothing Then GetForexServerPath()
        Path = m_ForexServerPath & "/run/client" & str_PostParamURL
        HTMLPage = GetHTMLPage(Path, True)
        If HTMLPage = "-1" Then
            AuthenticateForexServer()
            HTMLPage = GetHTMLPage(Path, True)
        End If

        Return HTMLPage
    End Function

    Private Function CheckLoginState() As String
        Dim AccountType As String = "b"
        If m_UserType = "client" Then
            AccountType = "c"
        End If
        Return GetHTMLPage(m_ServerPath & "/api/LoginStatusAPI?AccountType=c")
    End Function

    Private Function HandleWebException(ByVal rx As System.Net.WebException) As Boolean
        Dim HandledException As Boolean = False
        Try
            If rx.Status = WebExceptionStatus.ProtocolError Then
                Dim rp As WebResponse = rx.Response
                If Not rp Is Nothing Then
                    Dim rperror As HttpWebResponse = CType(rp, HttpWebResponse)
                    Dim Response As String = ""

                    If rperror.Headers.Item("Content-Encoding") = "gzip" Then
                        Dim decompressedStream As New GZipStream(rx.Response.GetResponseStream, CompressionMode.Decompress)
                        Dim reader As New StreamReader(decompressedStream)
                        Response = reader.ReadToEnd
                        reader.Close()
                    Else
                        Dim reader As New StreamReader(rx.Response.GetResponseStream)
                        Response = reader.ReadToEnd
                        reader.Close()
                    End If

                    If rperror.StatusCode = System.Net.HttpStatusCode.Forbidden Then
                        If Response = "Unauthorized Access by user" Then
                            Logger.Instance.TraceData(TraceEventType.Verbose, "WebException StatusCode:{0}:Url:{1}:Content:{2}", rperror.StatusCode.ToString(), rperror.ResponseUri.AbsolutePath, Response)
                            Authenticate()
                        Else
                            Logger.Instance.TraceData(TraceEventType.Warning, "WebException StatusCode:{0}:Url:{1}:Content:{2}", rperror.StatusCode.ToString(), rperror.ResponseUri.AbsolutePath, Response)
                            Throw New BusinessException(Response) 'In case the server returned an exception
                        End If
                        HandledException = True
                    Else
                        Logger.Instance.TraceData(TraceEventType.Critical, "WebException StatusCode:{0}:Url:{1}:Content:{2}", rperror.StatusCode.ToString(), _
                                  rperror.ResponseUri.AbsolutePath, Response)
                    End If
                End If
            End If
        Catch be As BusinessException
            Throw be
        Catch ex As Exception
            Logger.Instance.TraceData(TraceEventType.Critical, "Exception logging forbidden httpresponse:{0}", ex.ToString())
        End Try
        Return HandledException
    End Function

    ''' <summary>
    ''' This is the request routine for both servers. It first makes sure an API session id exists;
    ''' Authenticate fetches one through XML-RPC, never through this method, so the two cannot
    ''' recurse. It then sends the forex or API cookie, asks for gzip and returns the body. Web
    ''' errors return "-1", as do forex replies saying the session is gone, and other exceptions
    ''' reach the caller.
    ''' </summary>
    Public Function GetHTMLPage(ByVal URL As String, Optional ByVal ForexURL As Boolean = False, Optional ByVal HTTPMethod As String = "GET", Optional ByVal UseProxy As Boolean = False, Optional ByVal ProxyAddress As String = "", Optional ByVal ProxyPort As Integer = 0, Optional ByVal UserName As String = "", Optional ByVal PassWord As String = "", Optional ByVal Domain As String = "") As String Implements ISystemAdapter.GetHTMLPage
        Try
            If PHPSessionID Is Nothing Then Authenticate()
            If PHPSessionID = "" Then
                Authenticate()
            End If
            m_BusinessException = String.Empty
            Dim httpreq As WebRequest = WebRequest.Create(URL)

            ' The forex cookie is sent exactly as stored, so CGISessionID must already hold the
            ' "name=value" form. API requests always send PHPSESSID.
            If ForexURL Then
                If Not CGISessionID = Nothing Then
                    httpreq.Headers.Add(HttpRequestHeader.Cookie, CGISessionID)
                End If
            Else
                httpreq.Headers.Add(HttpRequestHeader.Cookie, "PHPSESSID=" & PHPSessionID)
            End If

            httpreq.Headers.Add(HttpRequestHeader.CacheControl, "no-cache")
            httpreq.Headers.Add("Accept-Encoding", "gzip")
            httpreq.AuthenticationLevel = AuthenticationLevel.None
            If UseProxy Then
                Dim ProxyToUse As New System.Net.WebProxy(ProxyAddress, ProxyPort)
                If Not Domain = "" Then
                    ProxyToUse.Credentials = New System.Net.NetworkCredential(UserName, PassWord, Domain)
                Else
                    ProxyToUse.Credentials = New System.Net.NetworkCredential(UserName, PassWord)
                End If
                httpreq.Proxy = ProxyToUse
            End If
            httpreq.Method = HTTPMethod
            ' 1,200,000 ms, or 20 minutes, is the limit on waiting for GetResponse.
            httpreq.Timeout = 1200000 'Give a longer time
            Dim httpResp As WebResponse = httpreq.GetResponse
            Dim Response As String = ""
            ' Gzip bodies are unpacked by UncompressedGzipResponse. Plain bodies are read with the
            ' system's default ANSI encoding, not a charset taken from the response.
            If httpResp.Headers.Item("Content-Encoding") = "gzip" Then
                Dim httpnewResp As New UncompressedGzipResponse(CType(httpResp, HttpWebResponse))
                Dim httpreader As New StreamReader(httpnewResp.GetResponseStream)
                Response = httpreader.ReadToEnd
                httpreader.Close()
            Else
                Dim httpreader As New StreamReader(httpResp.GetResponseStream, System.Text.Encoding.Default)
                Response = httpreader.ReadToEnd
                httpreader.Close()
            End If
            If ForexURL Then
                ' These two phrases in a forex reply are turned into "-1", which every forex
                ' caller treats as "renew the session and retry once".
                If Response.Contains("Session not found") Or Response.Contains("Please, relogin") Then
                    Return "-1"
                End If
            End If
            Return Response
        Catch ex As System.Net.WebException
            ' Handle any web exceptions such as a 404
            If ex.Response IsNot Nothing Then ex.Response.Close()
            ' A 403 is retried once per thread. The exact framework message is matched, the API
            ' session is renewed, and the call repeats with the flag set, so a second 403 returns
            ' "-1". Finally clears the flag even if the retry throws, and any other web error
            ' returns "-1" at once.
            If ex.Message = "The remote server returned an error: (403) Forbidden." And Not m_Retrying403 Then
                ' Try re-loggin on and re-retrieving the page, once
                Call Authenticate()
                m_Retrying403 = True
                Try
                    Return GetHTMLPage(URL, ForexURL, HTTPMethod, UseProxy, ProxyAddress, ProxyPort, UserName, PassWord, Domain)
                Finally
                    m_Retrying403 = False
                End Try
            End If
            Return "-1"
        End Try

    End Function

    ''' <summary>
    ''' Symmetric XOR coding: character i (counting from 0) is XORed with (length + i + 1) Mod 255,
    ''' so applying it twice restores the input. For "ab" the keys are 3 and 4, giving "bf". In a
    ''' 254-character text the first key is 255 Mod 255 = 0, which leaves that character unchanged.
    ''' </summary>
    Public Function Encrypt_Decrypt(ByVal Str_Message As String) As String
        'Function used to encrypt and decrypt string
        'Parameters:
        'Str_Message: string to encrypted or decrypted
        'return: encrypted or decrypted string
        Dim Len_Str_Message As Integer
        Dim Tmp_Str_Chr As String
        Dim Tmp_Asc_Chr As Integer
        Dim Tmp_Key_Chr As Integer
        Dim Tmp_Msg_Chr As Integer
        Dim Encrypted_Message As String
        Dim i As Integer
        Len_Str_Message = Len(Str_Message)
        Encrypted_Message = ""
        For i = 0 To Len_Str_Message - 1
            Tmp_Key_Chr = Len_Str_Message + i + 1
            ' Adding 255 before Mod does not change the result for the positive keys produced
            ' here; the key stays within 0 to 254.
            Tmp_Key_Chr = (255 + Tmp_Key_Chr) Mod 255
            Tmp_Str_Chr = Mid(Str_Message, i + 1, 1)
            Tmp_Asc_Chr = Asc(Tmp_Str_Chr)
            Tmp_Msg_Chr = Tmp_Asc_Chr Xor Tmp_Key_Chr
            Tmp_Str_Chr = Chr(Tmp_Msg_Chr)
            Encrypted_Message = Encrypted_Message + Tmp_Str_Chr
        Next
        Return Encrypted_Message
    End Function


    ''' <summary>
    ''' Every Authenticate call sets this True and a successful Logout sets it False; both polling
    ''' loops run only while it is True.
    ''' </summary>
    Dim ThreadInfiniteLoop As Boolean
    ''' <summary>
    ''' The flag is ThreadStatic and Shared, so each thread has its own copy, shared by all adapter
    ''' instances on that thread. A 403 retry on a polling thread therefore does not block one on
    ''' the caller's thread.
    ''' </summary>
    <ThreadStatic()> Private Shared m_Retrying403 As Boolean
    Dim m_orderThread As System.Threading.Thread
    Dim m_ForexorderThread As System.Threading.Thread
    ''' <summary>
    ''' PHPSessionID comes from the XML-RPC response headers of each authenticate call, CGISessionID
    ''' from the ForexConnecting handler, and m_UserID from the authenticate reply. All three are
    ''' sent in later URLs or cookies.
    ''' </summary>
    Dim PHPSessionID, CGISessionID, m_UserID As String
    ''' <summary>
    ''' Sends the user name and the coded password as nine comma-separated parameters. User "u" with
    ''' coded password "E" gives "u, ,C,0,1, , , E,0", which xml_rpc_fetch trims into u, "", C, 0,
    ''' 1, "", "", E, 0. UrlEncode turns any comma produced by the coding into %2c, so only a comma
    ''' in the user name would shift the parameters.
    ''' </summary>
    Private Function Authenticate() As String
        Try
            ThreadInfiniteLoop = True
            Dim bod As String = m_Password
            'Password encrytion
            Dim enc As String = Encrypt_Decrypt(bod)
            enc = System.Web.HttpUtility.UrlEncode(enc)
            Dim str As String = m_UserName & ", ,C,0,1, , , " & enc & ",0"
            Dim str2 As String = ""
            str2 = xml_rpc_fetch("SKAExtreme.authenticate", str)
            If Not str2 = Nothing Then
                ' str2(0) is the first character. A leading "0" marks a failed login, and m_UserID
                ' then keeps its previous value.
                If Not str2(0) = "0" Then
                    m_UserID = str2
                End If
            End If
            ThreadInfiniteLoop = True
            Return str2


        Catch ex As Exception
            ' An error here shows three message boxes before logging, which holds the calling
            ' thread until they are dismissed; the method then returns Nothing.
            MsgBox(ex.Message)
            MsgBox(ex.ToString())
            If ex.InnerException IsNot Nothing Then
                MsgBox(ex.InnerException.Message)
            End If
            Logger.Instance.TraceData(TraceEventType.Critical, "eBrokerage server authentication fails: {0}, Username = {1},UserType = {2}", ex.ToString(), m_UserName, m_UserType)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' In dummy mode no request is sent and logout always succeeds. Otherwise an empty logout reply
    ''' returns False and leaves ThreadInfiniteLoop set, so the polling threads keep running.
    ''' </summary>
    Private Function Logout() As Boolean
        Try
            If Not m_DummyModeSendOrders Then
                Dim HTMLPage As String = ""

                Dim final_EBpath As String = m_ServerPath & "/clients/logout.php"
                Logger.Instance.TraceData(TraceEventType.Information, "Calling URL:{0}", final_EBpath)
                HTMLPage = GetHTMLPage(final_EBpath)
                If HTMLPage = Nothing Then
                    Logger.Instance.TraceData(TraceEventType.Information, "Logout failed")
                    Return False
                End If
            End If
            ThreadInfiniteLoop = False
            Return True
        Catch ex As Exception
            Logger.Instance.TraceData(TraceEventType.Critical, "eBrokerage server logout fails: {0}, Username = {1},UserType = {2}", ex.ToString(), m_UserName, m_UserType)
            Return False
        End Try
    End Function

    Private Function ForexLogout() As Boolean
        Try
            Dim HTMLPage As String = ""

            Dim final_EBpath As String
            If m_ForexServerPath = Nothing Then GetForexServerPath()
            final_EBpath = m_ForexServerPath & "/run/client?command=logout"
            Logger.Instance.TraceData(TraceEventType.Information, "Calling URL:{0}", final_EBpath)
            HTMLPage = GetHTMLPage(final_EBpath, True)
            If HTMLPage = Nothing Or HTMLPage = "-1" Then
                Logger.Instance.TraceData(TraceEventType.Information, "Logout failed")
                Return False
            End If
            Return True
        Catch ex As Exception
            Logger.Instance.TraceData(TraceEventType.Critical, "Forex server authentication fails: {0}, Username = {1},UserType = {2}", ex.ToString(), m_UserName, m_UserType)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Splits Parameter at each comma into trimmed string parameters, so "a, b ,c" becomes "a",
    ''' "b", "c", then submits the call. It reads the PHP session id from the raw response headers:
    ''' the text after "PHPSESSID=" up to the next ";". A response without that cookie throws on
    ''' ID(1), so the method returns Nothing and the old session id stays.
    ''' </summary>
    Private Function xml_rpc_fetch(ByVal Method As String, ByVal Parameter As String) As String
        Dim strParamPos As Integer
        Dim request As XMLRPCRequest = New XMLRPCRequestClass()
        Dim response As XMLRPCResponse
        Try
            request.HostName = (m_ServerIP)
            request.HostPort = Val(m_ServerPort) ' Standard HTTP port if connection is to a http(s) server. You can use other ports if connecting to SOAP servers.
            request.HostURI = "/RPC/XML/general.php"
            If Val(m_ServerPort) = 443 Then
                request.SSLFlags = CType(2, XMLRPC_SSLTypes)
            End If
            request.MethodName = (Method)

            strParamPos = 0
            Do
                ' InStr is 1-based and returns 0 once no comma is left, which ends the loop; the
                ' last piece is added after the loop.
                strParamPos = InStr(1, Parameter, ",", CompareMethod.Text)
                If strParamPos > 0 Then
                    request.Params.AddString(Trim(Left(Parameter, strParamPos - 1)))
                    Parameter = Mid(Parameter, strParamPos + 1)
                End If
            Loop Until strParamPos = 0
            request.Params.AddString(Trim(Parameter))

            response = request.Submit()
            Dim ID() As String = Split(response.HTTPHeaders, "PHPSESSID=")
            PHPSessionID = Split(ID(1), ";")(0)
            Return CType(response.Params.Item(1), _XMLRPCValue).StringValue
        Catch ex As Exception
            Logger.Instance.TraceData(TraceEventType.Critical, "eBrokerage authentication XMLRPC fails: {0},Request Method = {1}", ex.ToString(), Method)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Asks the server over XML-RPC for the forex endpoint and caches it in m_ForexServerPath. On
    ''' failure the field stays Nothing, so the next forex call asks again.
    ''' </summary>
    Private Sub GetForexServerPath()
        Try
            Dim request As XMLRPCRequest = New XMLRPCRequestClass()
            request.HostName = m_ServerIP
            request.HostPort = Val(m_ServerPort)  'Standard HTTP port if connection is to a http(s) server. You can use other ports if connecting to SOAP servers.
            request.HostURI = "/xml/xmlrpc-trade.php"
            If Val(m_ServerPort) = 443 Then
                request.SSLFlags = CType(2, XMLRPC_SSLTypes)
            End If


            request.MethodName = "eBrokerage.get_system_reg"
            request.Params.AddString("SOAP_URL")
            Dim response As XMLRPCResponse = request.Submit()
            m_ForexServerPath = CType(response.Params.Item(1), _XMLRPCValue).StringValue
            Logger.Instance.TraceData(TraceEventType.Information, "Forex Server path={0}", m_ForexServerPath)
        Catch ex As Exception
            Logger.Instance.TraceData(TraceEventType.Critical, "Unable to get get Forex Server path")
            Exit Sub
        End Try
        Logger.Instance.TraceData(TraceEventType.Information, "Forex Server Path:{0}", m_ForexServerPath)
    End Sub

    ''' <summary>
    ''' Forex login takes two steps. First, a POST to the API server's forex login page, using the
    ''' API session, returns a suffix that is appended to the forex /run/auth URL with group 1 and
    ''' the user id. That URL is then handed to the ForexConnecting handler, and a non-empty
    ''' SessionID it returns replaces CGISessionID.
    ''' </summary>
    Private Sub AuthenticateForexServer()
        Try
            Dim HTMLPage As String = ""
            Dim final_EBpath As String
            final_EBpath = m_ServerPath & "/forexlogin.php"
            Logger.Instance.TraceData(TraceEventType.Information, "Calling URL:{0}", final_EBpath)
            HTMLPage = GetHTMLPage(final_EBpath, False, "POST")
            If HTMLPage = Nothing Then
                Logger.Instance.TraceData(TraceEventType.Information, "Authenticate Forex Server failed")
                Exit Sub
            End If

            If m_ForexServerPath = Nothing Then GetForexServerPath()
            final_EBpath = m_ForexServerPath & "/run/auth?group=" & CStr(1) & "&userid=" & m_UserID.ToString & HTMLPage
            ' Raise the event so the connrcting form is opened and the autheicaiton url is called

            Dim forexSessionArgs As New ForexConnectionEventArgs(final_EBpath)
            RaiseEvent ForexConnecting(Me, forexSessionArgs)
            If forexSessionArgs.SessionID.Length > 0 Then CGISessionID = forexSessionArgs.SessionID

        Catch ex As Exception
            Logger.Instance.TraceData(TraceEventType.Critical, "Forex server authentication fails: {0}, Username = {1},UserType = {2}", ex.ToString(), m_UserName, m_UserType)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Reads the forex account listing once. The feed entry whose name matches the symbol
    ''' case-insensitively supplies the forex ticker id through the ByRef argument. The first open
    ''' order for the symbol gives the position: 1 for type "1", -1 for type "2" and 0 for any other
    ''' type. No matching order gives 0, and a reply that cannot be loaded as XML gives 0 with
    ''' TickerID unchanged.
    ''' </summary>
    Private Function GetForexSymbolTickerIDAndUserPosition(ByVal ForexSymbol As String, ByRef TickerID As String) As Integer
        If m_ForexServerPath = Nothing Then GetForexServerPath()
        Dim forextPath As String = m_ForexServerPath & "/run/client?command=all&output_format=xml"
        Dim returnMsg As String = GetHTMLPage(forextPath, True)
        If returnMsg = "-1" Then
            AuthenticateForexServer()
            returnMsg = GetHTMLPage(forextPath, True)
        End If
        Try
            Dim xmlDocument As XmlDocument = New XmlDocument()
            xmlDocument.XmlResolver = Nothing
            xmlDocument.LoadXml(returnMsg)
            Dim symbol_type As String
            For Each node As XmlNode In xmlDocument.SelectNodes("//feed/symbol")
                If node.SelectSingleNode("name").InnerText.ToUpper() = ForexSymbol.ToUpper Then
                    TickerID = node.SelectSingleNode("id").InnerText
                    Exit For
                End If
            Next

            For Each node As XmlNode In xmlDocument.SelectNodes("//order")
                If node.SelectSingleNode("symbol").InnerText.ToUpper = ForexSymbol.ToUpper Then
                    symbol_type = node.SelectSingleNode("type").InnerText
                    If symbol_type = "1" Then
                        Return 1
                    ElseIf symbol_type = "2" Then
                        Return -1
                    Else
                        Return 0
                    End If
                End If
            Next

        Catch ex As Exception
            Logger.Instance.TraceData(TraceEventType.Critical, "Unable to get user FOREX user position or Forex TickerID. Forex server string: {0}", returnMsg)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Returns the size of the most recent closed-order record for the id, by close_date, but only
    ''' when there are now more such records than the count taken at submission. Otherwise, or on
    ''' any parse error, it returns 0. With a stored count of 1 and two records now, the later
    ''' record's size is returned.
    ''' </summary>
    Private Function CheckForexClosedOrderFilled(ByVal OrderID As String, ByVal ClosedOrderCount As Integer) As Double
        If m_ForexServerPath = Nothing Then GetForexServerPath()
        Dim forextPath As String = m_ForexServerPath & "/run/client?command=all&output_format=xml"
        Dim returnMsg As String = GetHTMLPage(forextPath, True)
        If returnMsg = "-1" Then
            AuthenticateForexServer()
            returnMsg = GetHTMLPage(forextPath, True)
        End If

        Dim CloseDate As Date = Date.MinValue
        Dim CloseSize As Double = 0

        Try
            Dim xmlDocument As XmlDocument = New XmlDocument()
            xmlDocument.XmlResolver = Nothing
            xmlDocument.LoadXml(returnMsg)

            Dim count As Integer
            count = 0
            For Each node As XmlNode In xmlDocument.SelectNodes("//closed_order")
                If node.SelectSingleNode("id").InnerText = OrderID Then
                    count += 1
                    ' Date.Parse reads close_date with the current culture settings.
                    If CloseDate < Date.Parse(node.SelectSingleNode("close_date").InnerText) Then
                        CloseDate = Date.Parse(node.SelectSingleNode("close_date").InnerText)
                        Double.TryParse(node.SelectSingleNode("size").InnerText, CloseSize)
                    End If
                End If
            Next
            If count > ClosedOrderCount Then
                Return CloseSize
            Else
                Return 0
            End If
        Catch ex As Exception
            Logger.Instance.TraceData(TraceEventType.Critical, "Unable to get check if the last order was filled. OrderID= {0}, Old closed orders count= {1}, Forex server string: {2}", OrderID, ClosedOrderCount, returnMsg)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' The reply is split on CR into rows. Row 0 carries the server timestamp in its second field,
    ''' which is used once to measure the client-server clock difference. Rows 3 to the
    ''' second-to-last hold bars, stored in a flat array with six slots per bar: the bar time as an
    ''' OLE Automation date, then the row's numeric fields. For example, 7 rows give bars from rows
    ''' 3 to 5 and an 18-element array.
    ''' </summary>
    Private Function ConvertCSVMatrixToDoubleArray(ByRef Historicaldata As String) As Double()
        Dim tempStr As String = Historicaldata
        Dim historical_Rows() As String
        historical_Rows = tempStr.Split(Chr(13))
        Dim lngStart As String = ""
        Try
            If historical_Rows.Length > 2 Then
                Dim tmpFirstLine As String = historical_Rows(0)

                Dim tmpFirstLineColumns As String() = tmpFirstLine.Split(","c)
                If tmpFirstLineColumns.Length > 1 Then
                    lngStart = tmpFirstLineColumns(1)
                    CalculateClientServerTimeDifference(lngStart)
                End If
            End If
        Catch ex As Exception
            Logger.Instance.TraceData(TraceEventType.Critical, "CalculateClientServerTimeDifference Exception:{0}, Timestamp value= {1}", ex.ToString(), lngStart)
        End Try

        Dim DataMatrix(0 To ((historical_Rows.Length - 4) * 6 - 1)) As Double

        Dim tmpValue As String = ""
        Try
            Dim index_Stock As Integer = 0
            ' A row that fails to parse is skipped silently. The write position does not advance,
            ' so the next row overwrites whatever the failed row had already stored.
            For secondIndex As Integer = 3 To historical_Rows.Length - 2
                Try
                    Dim historical As String() = historical_Rows(secondIndex).Split(","c)
                    DataMatrix(index_Stock) = ConvertFromEBrokerageDateFormToSystemDate(historical(0)).ToOADate()

                    For i As Integer = 1 To historical.Length - 1
                        tmpValue = historical(i)
                        DataMatrix(index_Stock + i) = Double.Parse(tmpValue)
                    Next
                    ' The write position advances by the row's field count, so the six-per-bar
                    ' layout holds only while each row has exactly six fields.
                    index_Stock += historical.Length
                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception
            Logger.Instance.TraceData(TraceEventType.Critical, "ConvertCSVMatrixToDoubleArray Exception:{0}, eB returned double value = {1}", ex.ToString(), tmpValue)
        End Try
        Return DataMatrix
    End Function

    ''' <summary>
    ''' Accepts two layouts. When the text has fewer than three dot-separated parts it is read as
    ''' "year-month-day hour:minute", and any seconds are dropped; otherwise it is read as
    ''' "day.month.year" at midnight. CR and LF are removed first, since the rows arrive CR-split
    ''' and may still carry line-break characters.
    ''' </summary>
    Private Function ConvertFromEBrokerageDateFormToSystemDate(ByVal value As String) As Date
        value = value.Replace(Chr(13), "").Replace(Chr(10), "")
        Dim datedata As String() = Split(value, " ")
        Dim historic() As String = value.Split("."c)
        Dim year1, month, day, hour, minute, seconds As Integer
        Dim res As Date

        If historic.Length < 3 Then
            day = Split(datedata(0), "-")(2)
            month = Split(datedata(0), "-")(1)
            year1 = Split(datedata(0), "-")(0)
            hour = Split(datedata(1), ":")(0)
            minute = Split(datedata(1), ":")(1)
            seconds = 0
            res = New Date(year1, month, day, hour, minute, seconds)

        Else
            year1 = CInt(historic(2))
            month = CInt(historic(1))
            day = CInt(historic(0))
            hour = 0
            minute = 0
            seconds = 0
            res = New Date(year1, month, day, hour, minute, seconds)
        End If
        Return res
    End Function


    ''' <summary>
    ''' The value must be "year-month-day hour:minute:second"; a missing time or seconds part throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Private Function ConvertTimeStampToSystemDate(ByVal value As String) As Date
        Dim datedata As String() = Split(value, " ")
        Dim year1, month, day, hour, minute, seconds As Integer
        year1 = Split(datedata(0), "-")(0)
        month = Split(datedata(0), "-")(1)
        day = Split(datedata(0), "-")(2)

        hour = Split(datedata(1), ":")(0)
        minute = Split(datedata(1), ":")(1)
        seconds = Split(datedata(1), ":")(2)
        Dim tmp_date As Date
        tmp_date = New Date(year1, month, day, hour, minute, seconds)

        Return tmp_date
    End Function

    ''' <summary>
    ''' A numeric value is taken as an OLE Automation date and moved two days later, and a numeric
    ''' zero throws as invalid. Anything non-numeric is parsed by ConvertTimeStampToSystemDate.
    ''' </summary>
    Private Function CalculateServerDateTime(ByVal value As String) As Date
        Dim datedata As Double
        If Double.TryParse(value.Trim(), datedata) Then
            If datedata = 0 Then
                Throw New ArgumentException("Invalid Time Stamp from Server")
            End If
            Return Date.FromOADate(datedata).AddDays(2)
        End If
        Return ConvertTimeStampToSystemDate(value)
    End Function

    ''' <summary>
    ''' Only the first call measures, as local time minus server time, so a positive result means
    ''' the local clock is ahead; later calls just log the stored value.
    ''' </summary>
    Private Sub CalculateClientServerTimeDifference(ByVal value As String)
        If m_ZagServerTimeDifference = TimeSpan.MinValue Then
            Dim cltTime As DateTime = Date.Now
            Dim ebTime As DateTime = CalculateServerDateTime(value)
            m_ZagServerTimeDifference = cltTime - ebTime
            Logger.Instance.TraceData(TraceEventType.Information, "CalculateClientServerTimeDifference:Taking time difference:{0} milliseconds,Now:{1},ebTime:{2}", m_ZagServerTimeDifference.TotalMilliseconds, cltTime.ToString("dd MMM yyyy HH:mm:ss.ffff"), ebTime.ToString("dd MMM yyyy HH:mm:ss.ffff"))
        Else
            Logger.Instance.TraceData(TraceEventType.Verbose, "ClientServer Time Already calculated:{0} milliseconds", m_ZagServerTimeDifference.TotalMilliseconds)
        End If
    End Sub

    ''' <summary>
    ''' Builds a chart-data request. Period is normalised first: Val of "0", "-3" or "abc" is not
    ''' positive, so each becomes "1". barinterval arrives as negative minutes: -5 becomes M5, -60
    ''' H1 and -1440 D1, while 0 or an unlisted value falls back to M1. Ticker "0" skips the lookup
    ''' and is sent as id 0.
    ''' </summary>
    Private Function GetSymbolData(ByVal Market As String, ByVal TickerSymbol As String, ByVal Period As String, ByVal barinterval As Integer) As String
        If Val(Period) <= 0 Then Period = "1" 'seting period to one if zero or text
        Dim tickerId As String = "0"
        If Not TickerSymbol = "0" Then
            tickerId = TickerInfo.GetTickerInfo.GetTickerID(Market, TickerSymbol)
        End If
        If tickerId = Nothing Then
            Logger.Instance.TraceData(TraceEventType.Critical, "Cannot find ticker symbol in eb. TickerSymbol= {0}, Market= {1}", TickerSymbol, Market)
            Return Nothing
        End If
        Dim barMinutes As Integer = barinterval * (-1)
        Dim resolution As String
        Select Case barMinutes
            Case 1
                resolution = "M1"
            Case 5
                resolution = "M5"
            Case 15
                resolution = "M15"
            Case 30
                resolution = "M30"
            Case 60
                resolution = "H1"
            Case 240
                resolution = "H4"
            Case 1440
                resolution = "D1"
            Case Else
                resolution = "M1"
        End Select
        Dim post_string As String = "?ticker_id=" & tickerId & "&days=" & Period & "&resolution=" & resolution

        ' A fresh authentication, one XML-RPC round trip, precedes every chart request, before the
        ' usual retry on an empty reply.
        Authenticate()
        Dim returnstring As String = ""
        Dim Path As String = m_ServerPath & "/api/ChartDataAPI2.php" & post_string

        Logger.Instance.TraceData(TraceEventType.Information, "Calling URL:{0}", Path)
        returnstring = GetHTMLPage(Path)
        'Unable to get ticker data, the first call should be for the market
        If returnstring = Nothing Then
            Call Authenticate()
            'Authenticate to get information about the tickers
            returnstring = GetHTMLPage(Path)
        End If
        If returnstring = Nothing Then
            Return Nothing
        End If
        Return returnstring

    End Function


    ''' <summary>
    ''' Appends one line per order to the CSV file. A new file gets the header without a line break,
    ''' and each order line begins with one, so rows stay separate. The method returns Nothing in
    ''' every case, and failures are only logged.
    ''' </summary>
    Private Function LogOrderToFile(ByVal OrderAction As String, ByVal Quantity As String, ByVal TickerMarketStatus As String) As Object
        Try
            If m_OrderLogFile.Length = 0 Then
                Logger.Instance.TraceData(TraceEventType.Error, "Order Log FilePath not found")
                Return Nothing
            End If
            Dim lineToWrite As String
            If Not System.IO.File.Exists(m_OrderLogFile) Then
                Dim headerString As String = "Order action, Quantity, Symbol, Description, Last bid, Last ask , Last bid vol, Last ask vol, Last price, Last high price, Last low price, Max price, Min price,DummyMode"
                System.IO.File.AppendAllText(m_OrderLogFile, headerString)
            End If

            TickerMarketStatus = TickerMarketStatus.Trim(Chr(13))
            TickerMarketStatus = TickerMarketStatus.Trim(Chr(10))

            lineToWrite = Environment.NewLine & OrderAction & ", " & Quantity & ", " & TickerMarketStatus.Trim

            If m_DummyModeSendOrders Then
                ' In dummy mode the status text has four fields (id, symbol, bid, ask), so with
                ' action and quantity the line has six. The eight commas add seven empty columns
                ' and put the flag in column 14, under the header's DummyMode column.
                lineToWrite = lineToWrite & ",,,,,,,," & m_DummyModeSendOrders.ToString()
            Else
                lineToWrite = lineToWrite & "," & m_DummyModeSendOrders.ToString()
            End If
            System.IO.File.AppendAllText(m_OrderLogFile, lineToWrite)
        Catch ex As Exception
            Dim errMsg As String = String.Format("Error logging orders in file {0}.Order action = {1}, Order Quantity = {2}, TickerMarketStatus = {3}", ex.ToString(), OrderAction, Quantity, TickerMarketStatus)
            Logger.Instance.TraceData(TraceEventType.Critical, errMsg)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Writes one row with the ticker id, the Order value as an integer, and the price for its
    ''' side: the ask for buys, the bid for sells, from zero-based fields 3 and 2 of
    ''' "id,symbol,bid,ask". Errors are logged and rethrown so that ExecuteDummyOrder can report the
    ''' order as not executed.
    ''' </summary>
    Private Function LogOrderToDB(ByVal OrderAction As Order, ByVal Quantity As String, ByVal TickerID As String, ByVal TickerMarketStatus As String) As Object
        Try

            Dim lastBidPrice As Object = 0
            Dim lastAskPrice As Object = 0

            Dim txts() As String = TickerMarketStatus.Split(","c)
            If txts Is Nothing Then
                Dim tmpError As String = String.Format("Error logging orders in DB.Unable to get the last bid and ask prices for ticker ID = {0}", TickerID)
                Logger.Instance.TraceData(TraceEventType.Error, tmpError)
            Else
                lastBidPrice = txts(2)
                lastAskPrice = txts(3)
            End If

            Dim orderValue As Integer = CInt(OrderAction)
            Dim actionPrice As String = ""

            If OrderAction = Order.LongBuy Or OrderAction = Order.ShortBuy Then
                actionPrice = CStr(lastAskPrice)
            ElseIf OrderAction = Order.LongSell Or OrderAction = Order.ShortSell Then
                actionPrice = CStr(lastBidPrice)
            End If
            If m_SqlOrderLogTableName.Length = 0 Then
                Throw New ArgumentException("Uninitialised Database Paramaters")

            End If
            Dim selectClause As String = " VALUES (@TickerID, @Action, @Price) "
            ' The table name comes from configuration and is placed in the command text, while the
            ' three values travel as parameters.
            Dim sqlCommandString As String = "INSERT INTO " & m_SqlOrderLogTableName & " (TickerID, Action, Price) " & selectClause
            Dim sqlCommand As New SqlCommand(sqlCommandString)
            sqlCommand.Parameters.AddWithValue("@TickerID", TickerID)
            sqlCommand.Parameters.AddWithValue("@Action", orderValue)
            sqlCommand.Parameters.AddWithValue("@Price", actionPrice)
            sqlCommand.Connection = m_SqlConnection
            ' The shared connection is opened on first use and left open for later orders.
            If Not m_SqlConnection.State = ConnectionState.Open Then
                m_SqlConnection.Open()
            End If
            Dim reader As Integer = sqlCommand.ExecuteNonQuery()
            ' ExecuteNonQuery returns the affected row count; fewer than one means nothing was
            ' inserted, and that is raised as an error.
            If reader < 1 Then
                Throw New Exception("Unable to log orders in database")
            End If
        Catch ex As Exception
            Dim errMsg As String = String.Format("Error logging orders in DB {0}.Order action = {1}, Order Quantity = {2}, TickerMarketStatus = {3}TickerID = {4}", ex.ToString(), OrderAction, Quantity, TickerMarketStatus, TickerID)
            Logger.Instance.TraceData(TraceEventType.Critical, errMsg)
            Throw
        End Try
        Return Nothing
    End Function

    Private Function compute(ByVal jd2cdform As Object) As Date
        'This function computes some of the outputs given the julian day number that is
        'input into the function.
        Dim jd, julian_day_number As Object
        julian_day_number = jd2cdform
        jd = Math.Floor(julian_day_number)
        Dim fraction_of_day As Object
        fraction_of_day = julian_day_number - jd
        Dim adjustedJd, alpha As Object
        adjustedJd = 0.0
        alpha = 0.0
        If jd < 2299161 Then
            adjustedJd = jd
        Else
            alpha = Math.Floor((jd - 1867216.25) / 36524.25)
            adjustedJd = jd + 1 + alpha - Math.Floor(alpha / 4)
        End If
        Dim shiftedJd, yearTerm, daysInYears, monthTerm, dayWithFraction As Object
        shiftedJd = adjustedJd + 1524
        yearTerm = Math.Floor((shiftedJd - 122.1) / 365.25)
        daysInYears = Math.Floor(365.25 * yearTerm)
        monthTerm = Math.Floor((shiftedJd - daysInYears) / 30.6001)
        dayWithFraction = shiftedJd - daysInYears - Math.Floor(30.6001 * monthTerm) + fraction_of_day
        Dim returnmonth, returnyear As Object
        returnmonth = 0
        If monthTerm < 13.5 Then
            returnmonth = monthTerm - 1
        Else
            returnmonth = monthTerm - 13
        End If
        returnyear = 0
        If returnmonth > 2.5 Then
            returnyear = yearTerm - 4716
        Else
            returnyear = yearTerm - 4715
        End If
        Dim returnhour, returnminutes, returnseconds As Object
        returnhour = Math.Floor(24 * (dayWithFraction - Math.Floor(dayWithFraction)))
        returnminutes = Math.Floor(1440 * (dayWithFraction - Math.Floor(dayWithFraction) - returnhour / 24))
        returnseconds = 86400 * (dayWithFraction - Math.Floor(dayWithFraction) - returnhour / 24 - returnminutes / 1440)
        Return New Date(CInt(returnyear), CInt(returnmonth), CInt(dayWithFraction), CInt(returnhour), CInt(returnminutes), CInt(returnseconds))
    End Function

End Class
