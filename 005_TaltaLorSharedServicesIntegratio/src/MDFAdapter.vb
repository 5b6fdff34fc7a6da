Imports System.Configuration
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

''' <summary>
''' Market data feed client. It speaks a line-based text protocol over TCP:
''' to the server LOGIN,user,password,usertype,language; ADD,symbol; REMOVE,symbol;
''' PRICE,symbol,option; from the server LOGIN,OK or LOGIN,FAIL and
''' QUOTE,market,symbol,price,trades,totalvolume, where totalvolume is the day's running total.
''' </summary>
Public Class MDFAdapter
    Implements IMDFAdapter

    ''' <summary>
    ''' Connected is raised only when the state changes from logged out to logged in, so a repeated
    ''' LOGIN,OK does not raise it again; Disconnected is raised by the reader thread each time its
    ''' connection ends.
    ''' </summary>
    Public Event MDFAuthenticationSucceed As AuthenticationSucceedEventHandler Implements IMDFAdapter.MDFAuthenticationSucceed
    Public Event ReceiveMDFMessage As ReceiveFeedEventHandler Implements IMDFAdapter.ReceiveMDFMessage
    Public Event Connected() Implements IMDFAdapter.Connected
    Public Event Disconnected() Implements IMDFAdapter.Disconnected

    ''' <summary>
    ''' Login waits this long for the server's LOGIN answer. After a timeout it returns False, even
    ''' if an answer arrives later and sets m_LoggedIn.
    ''' </summary>
    Private Const LOGIN_TIMEOUT_MILLISECONDS As Integer = 5000

    ''' <summary>
    ''' The settings stay Nothing until Initialize runs. Until then SendLine returns False because
    ''' no client exists, and Authenticate reports False without touching the network.
    ''' </summary>
    Private m_Settings As MDFAdapterSettings
    Private m_Initialized As Boolean
    Private m_Client As TcpClient
    Private m_Stream As NetworkStream
    ''' <summary>
    ''' Written by the reader thread in HandleLine and ReadLines. Login reads it only after
    ''' m_LoginAnswer has been signalled or has timed out.
    ''' </summary>
    Private m_LoggedIn As Boolean
    ''' <summary>
    ''' Signalled by HandleLine on a LOGIN answer, and by ReadLines when the connection ends. Either
    ''' way, a waiting Login wakes up.
    ''' </summary>
    Private m_LoginAnswer As New AutoResetEvent(False)
    ''' <summary>
    ''' Guards m_Client and m_Stream, so connecting, detaching and writing happen one thread at a
    ''' time.
    ''' </summary>
    Private m_SyncObj As New Object
    ''' <summary>
    ''' Connected reaches its handlers through the creating thread's synchronization context, so a
    ''' caller that attaches its handlers after the adapter has logged in still hears it.
    ''' </summary>
    Private ReadOnly m_Context As SynchronizationContext = SynchronizationContext.Current

    Public Sub New()
        ' A missing or empty value reads as False, because VB compares a Nothing string as empty.
        ' In that case no settings are loaded and Initialize must be called later. Text that is
        ' not True or False makes Boolean.Parse throw.
        Me.New(ConfigurationManager.AppSettings(LoadMDFSettingsFromConfigFile) <> Nothing AndAlso Boolean.Parse(ConfigurationManager.AppSettings(LoadMDFSettingsFromConfigFile)))
    End Sub

    Public Sub New(ByVal LoadMDFSettingsFromConfigFile As Boolean)
        If LoadMDFSettingsFromConfigFile Then
            Dim Settings As New MDFAdapterSettings
            Settings.ServerURL = ConfigurationManager.AppSettings(MDFServerURL)
            Settings.ServerPort = ConfigurationManager.AppSettings(MDFServerPort)
            Settings.UserName = ConfigurationManager.AppSettings(MDFServerUserName)
            Settings.Password = ConfigurationManager.AppSettings(MDFServerPassword)
            Settings.UserType = ConfigurationManager.AppSettings(MDFServerUserType)
            ' The optional settings fall back to their defaults through AppSetting. The required
            ' ones above have no default. If they are missing, the TcpClient constructor in Login
            ' fails, and Initialize returns False.
            Settings.LanguageID = CType(AppSetting(MDFLangugeID, DefaultMDFLanguageID), Languages)
            Settings.EOLChar = CChar(AppSetting(MDFEndOfLineChar, DefaultMDFEOLChar))
            Settings.PacketSize = CInt(AppSetting(MDFPacketSize, DefaultMDFServerPacketSize))
            Settings.LineMode = CBool(AppSetting(MDFLineMode, DefaultMDFLineMode))
            Initialize(Settings)
        End If
    End Sub

    ''' <summary>
    ''' Returns the raw string, or the default when the key is missing or empty. The caller converts
    ''' the result to the type it needs.
    ''' </summary>
    Private Shared Function AppSetting(ByVal Key As String, ByVal DefaultValue As Object) As Object
        Dim value As String = ConfigurationManager.AppSettings(Key)
        If value = Nothing Then Return DefaultValue
        Return value
    End Function

    ''' <summary>
    ''' Logs in synchronously and may block for up to LOGIN_TIMEOUT_MILLISECONDS. The result is also
    ''' kept for the Initialized property.
    ''' </summary>
    Public Function Initialize(ByRef Settings As MDFAdapterSettings) As Boolean Implements IMDFAdapter.Initialize
        If Settings Is Nothing Then Return False
        m_Settings = Settings
        m_Initialized = Login()
        Return m_Initialized
    End Function

    Public ReadOnly Property Initialized() As Boolean Implements IMDFAdapter.Initialized
        Get
            Return m_Initialized
        End Get
    End Property

    Public Sub Authenticate() Implements IMDFAdapter.Authenticate
        ' The result goes out through the event, not a return value. If the connection is still
        ' open, Login reuses it and only sends LOGIN again.
        RaiseEvent MDFAuthenticationSucceed(Me, m_Settings IsNot Nothing AndAlso Login())
    End Sub

    Public Function AddSymbolToWatchList(ByVal Symbol As String, ByVal Tid As String) As Boolean Implements IMDFAdapter.AddSymbolToWatchList
        ' True means only that the line was written. The server's reply is not awaited, and prices
        ' arrive later as QUOTE lines through ReceiveMDFMessage.
        Return SendLine("ADD," & Symbol)
    End Function

    Public Function RemoveSymbolFromWatchList(ByVal Symbol As String) As Boolean Implements IMDFAdapter.RemoveSymbolFromWatchList
        Return SendLine("REMOVE," & Symbol)
    End Function

    Public Function MarketDepthRequest(ByVal Symbol As String, Optional ByVal MarketByOrder As Boolean = True) As Boolean Implements IMDFAdapter.MarketDepthRequest
        ' The option goes out as the enum's integer value.
        Return SendLine("PRICE," & Symbol & "," & CInt(Options.CurrentPriceRequest))
    End Function

    ''' <summary>
    ''' The client is detached under the lock but closed outside it. Closing ends the reader
    ''' thread's Read, which then clears up and raises Disconnected. Because m_Client is already
    ''' Nothing, that thread leaves any newer connection alone.
    ''' </summary>
    Public Shadows Sub Finalize() Implements IMDFAdapter.Finalize
        Dim client As TcpClient
        SyncLock m_SyncObj
            client = m_Client
            m_Client = Nothing
        End SyncLock
        If client IsNot Nothing Then client.Close()
    End Sub

    ''' <summary>
    ''' Connects where needed, sends the login and waits for the server's answer.
    ''' </summary>
    Private Function Login() As Boolean
        Try
            SyncLock m_SyncObj
                If m_Client Is Nothing Then
                    m_Client = New TcpClient(m_Settings.ServerURL, CInt(m_Settings.ServerPort))
                    m_Stream = m_Client.GetStream()
                    m_LoggedIn = False
                    ' The reader thread is handed this client object, so that when it ends it can
                    ' tell whether m_Client still refers to its own connection.
                    Dim reader As New Thread(AddressOf ReadLines)
                    reader.IsBackground = True
                    reader.Start(m_Client)
                End If
            End SyncLock
            ' Resetting before sending stops an earlier answer or disconnect signal from ending
            ' this wait at once.
            m_LoginAnswer.Reset()
            If Not SendLine(String.Join(",", New String() {"LOGIN", m_Settings.UserName, m_Settings.Password, m_Settings.UserType, CInt(m_Settings.LanguageID).ToString()})) Then Return False
            ' If the connection drops during the wait, ReadLines clears m_LoggedIn and signals, so
            ' Login returns False without waiting out the full timeout.
            Return m_LoginAnswer.WaitOne(LOGIN_TIMEOUT_MILLISECONDS) AndAlso m_LoggedIn
        Catch ex As Exception
            Logger.Instance.TraceData(TraceEventType.Critical, "MDF server connection failed: {0}", ex.ToString())
            Return False
        End Try
    End Function

    Private Function SendLine(ByVal Line As String) As Boolean
        Try
            SyncLock m_SyncObj
                If m_Client Is Nothing Then Return False
                ' ChrW(0) is the Char default when no end-of-line character was set, so the
                ' default is used instead. For example, "ADD,COMI" goes out as "ADD,COMI" followed
                ' by that character, in ASCII.
                Dim eol As Char = If(m_Settings.EOLChar = ChrW(0), DefaultMDFEOLChar, m_Settings.EOLChar)
                Dim data As Byte() = Encoding.ASCII.GetBytes(Line & eol)
                ' Writing inside the lock stops lines from different threads from interleaving on
                ' the stream. A failed write is logged and gives False, but the connection is not
                ' dropped here.
                m_Stream.Write(data, 0, data.Length)
            End SyncLock
            Return True
        Catch ex As Exception
            Logger.Instance.TraceData(TraceEventType.Critical, "MDF send failed: {0}", ex.ToString())
            Return False
        End Try
    End Function

    Private Sub ReadLines(ByVal Client As Object)
        Dim stream As NetworkStream = CType(Client, TcpClient).GetStream()
        ' A packet size of zero or less falls back to the default buffer size.
        Dim buffer(If(m_Settings.PacketSize > 0, m_Settings.PacketSize, DefaultMDFServerPacketSize) - 1) As Byte
        Dim eol As Char = If(m_Settings.EOLChar = ChrW(0), DefaultMDFEOLChar, m_Settings.EOLChar)
        Dim pending As String = ""
        Try
            Do
                Dim count As Integer = stream.Read(buffer, 0, buffer.Length)
                ' A read of zero bytes means the server closed the connection.
                If count = 0 Then Exit Do
                pending &= Encoding.ASCII.GetString(buffer, 0, count)
                If m_Settings.LineMode Then
                    ' The last piece is an unfinished line, or empty when the chunk ended on the
                    ' end-of-line character, and it waits for the next read. For example, with a
                    ' newline end-of-line character, "QUOTE,...\nLOGIN,O" handles the QUOTE line
                    ' and keeps "LOGIN,O". Trim also strips a carriage return left before the
                    ' character.
                    Dim lines As String() = pending.Split(eol)
                    pending = lines(lines.Length - 1)
                    For i As Integer = 0 To lines.Length - 2
                        HandleLine(lines(i).Trim())
                    Next
                Else
                    ' Without line mode, each read is taken as exactly one message. Two messages
                    ' in one read, or one message split over two reads, are parsed as a single
                    ' line.
                    HandleLine(pending.Trim())
                    pending = ""
                End If
            Loop
        Catch ex As Exception
            ' This is reached when the stream is closed under the Read, for example by Finalize,
            ' or when HandleLine throws.
            Logger.Instance.TraceData(TraceEventType.Information, "MDF connection ended: {0}", ex.Message)
        End Try
        SyncLock m_SyncObj
            ' The field is cleared only if it still holds this connection, so that the next Login
            ' opens a new one.
            If m_Client Is Client Then m_Client = Nothing
        End SyncLock
        CType(Client, TcpClient).Close()
        m_LoggedIn = False
        ' Wakes any Login still waiting; it then sees m_LoggedIn as False.
        m_LoginAnswer.Set()
        RaiseEvent Disconnected()
    End Sub

    Private Sub HandleLine(ByVal Line As String)
        Dim fields As String() = Line.Split(","c)
        ' An empty line splits into a single empty field and falls to Case Else.
        Select Case fields(0)
            Case "LOGIN"
                Dim wasLoggedIn As Boolean = m_LoggedIn
                ' Any answer other than OK, including LOGIN,FAIL or a bare LOGIN, counts as logged
                ' out.
                m_LoggedIn = fields.Length > 1 AndAlso fields(1) = "OK"
                If m_LoggedIn And Not wasLoggedIn Then
                    If m_Context Is Nothing Then
                        RaiseEvent Connected()
                    Else
                        ' Post queues the event without blocking the reader thread.
                        m_Context.Post(Sub(state) RaiseEvent Connected(), Nothing)
                    End If
                End If
                ' This is set after m_LoggedIn is updated, so Login reads the new value.
                m_LoginAnswer.Set()
            Case "QUOTE"
                ' QUOTE lines with fewer than six fields are dropped without a log entry.
                If fields.Length < 6 Then Exit Select
                Dim culture As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
                ' The invariant culture makes "45.5" parse with a dot on any machine. A malformed
                ' number throws out of ReadLines' loop, which ends the connection and raises
                ' Disconnected.
                RaiseEvent ReceiveMDFMessage(Me, New MDFReceivedDataArgs(fields(1), fields(2), Double.Parse(fields(3), culture), Integer.Parse(fields(4), culture), Double.Parse(fields(5), culture)))
            Case Else
                Logger.Instance.TraceData(TraceEventType.Warning, "MDF line not understood: {0}", Line)
        End Select
    End Sub
End Class
