Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports TaltaLor.SharedServices.Integration.Bridges

''' <summary>
''' Runs the market data bridge (002) from its start against stand-in servers of its own, with
''' NSTFEED.DLL writing to a log file of its own. Like a fresh start of the program, each run has an
''' application domain of its own, where a BridgeProgram drives it.
''' </summary>
Friend Class Bridge
    Implements IDisposable

    Public ReadOnly Servers As TradingServer
    Private ReadOnly m_Log As String = Path.GetTempFileName()
    Private ReadOnly m_Program As BridgeProgram

    Public Sub New(Optional ByVal dataFile As String = Nothing, Optional ByVal withFeed As Boolean = True)
        Servers = New TradingServer(dataFile)
        If Not withFeed Then Servers.StopFeed()
        Environment.SetEnvironmentVariable("NSTFEED_LOG", m_Log)
        Dim domain As AppDomain = AppDomain.CreateDomain("Bridge" & Path.GetFileName(m_Log), Nothing, AppDomain.CurrentDomain.SetupInformation)
        m_Program = CType(domain.CreateInstanceAndUnwrap(GetType(BridgeProgram).Assembly.FullName, GetType(BridgeProgram).FullName), BridgeProgram)
        m_Program.Start(Servers.Port, withFeed)
    End Sub

    ''' <summary>
    ''' Sets a host command, its fields separated by tabs, as the text of the registered window.
    ''' </summary>
    Public Sub Send(ParamArray fields() As String)
        m_Program.Send(String.Join(vbTab, fields))
    End Sub

    ''' <summary>
    ''' A value reached from the bridge's Form1 through these member names.
    ''' </summary>
    Public Function Read(ParamArray path() As String) As Object
        Return m_Program.Read(path)
    End Function

    Public Sub CallProvider(ByVal method As String, ParamArray args() As Object)
        m_Program.CallProvider(method, args)
    End Sub

    Public ReadOnly Property Messages As List(Of String)
        Get
            Return m_Program.Messages
        End Get
    End Property

    Public ReadOnly Property Running As Boolean
        Get
            Return m_Program.Running
        End Get
    End Property

    ''' <summary>
    ''' The NSTFEED.DLL calls so far, one line each.
    ''' </summary>
    Public Function Calls() As String()
        Using reader As New StreamReader(New FileStream(m_Log, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Return reader.ReadToEnd().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
        End Using
    End Function

    Public Shared Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal milliseconds As Integer = 10000) As Boolean
        Dim watch As Stopwatch = Stopwatch.StartNew()
        While Not condition()
            If watch.ElapsedMilliseconds > milliseconds Then Return False
            Thread.Sleep(100)
        End While
        Return True
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Program.Stop()
        Servers.Dispose()
    End Sub
End Class

''' <summary>
''' Starts the bridge through its entry point on a UI thread, as the charting host does, and answers
''' its message boxes; lives in the bridge's application domain.
''' </summary>
Public Class BridgeProgram
    Inherits MarshalByRefObject

    Private m_Thread As Thread
    Private m_Failure As Exception
    Private m_Form As Form1
    Private m_Boxes As MessageBoxes

    ''' <summary>
    ''' Starts the bridge and waits until its start is done: with a feed server, until it has handled
    ''' the feed's login.
    ''' </summary>
    Public Sub Start(ByVal proxyPort As Integer, ByVal withFeed As Boolean)
        WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", proxyPort)
        m_Boxes = New MessageBoxes()
        m_Thread = New Thread(Sub()
                                  Try
                                      GetType(Form1).Assembly.EntryPoint.Invoke(Nothing, {New String() {}})
                                  Catch ex As Exception
                                      m_Failure = ex
                                  End Try
                              End Sub)
        m_Thread.SetApartmentState(ApartmentState.STA)
        m_Thread.Start()
        Bridge.WaitFor(Function() m_Failure IsNot Nothing OrElse Application.OpenForms.OfType(Of Form1)().Any(Function(f) Member(f, "EVTEDORDataFeed") IsNot Nothing))
        If m_Failure IsNot Nothing Then Throw New InvalidOperationException(m_Failure.ToString())
        m_Form = Application.OpenForms.OfType(Of Form1)().Single()
        If withFeed Then Bridge.WaitFor(Function() CBool(Read({"EVTEDORDataFeed", "StreamAvailable"})))
    End Sub

    Private Shared Function Member(ByVal target As Object, ByVal name As String) As Object
        Dim found As MemberInfo = target.GetType().GetMember(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).First()
        Return If(TypeOf found Is PropertyInfo, CType(found, PropertyInfo).GetValue(target), CType(found, FieldInfo).GetValue(target))
    End Function

    Public Function Read(ByVal path() As String) As Object
        Dim value As Object = m_Form
        For Each name As String In path
            value = Member(value, name)
        Next
        Return value
    End Function

    Public Sub Send(ByVal command As String)
        Dim window As TextBox = CType(Read({"EVTEDORDataFeed", "InputTextBox"}), TextBox)
        window.Invoke(Sub() window.Text = command)
    End Sub

    Public Sub CallProvider(ByVal method As String, ByVal args() As Object)
        Dim provider As Object = Read({"EVTEDORDataFeed"})
        provider.GetType().GetMethod(method).Invoke(provider, args)
    End Sub

    Public ReadOnly Property Messages As List(Of String)
        Get
            Return m_Boxes.Texts
        End Get
    End Property

    Public ReadOnly Property Running As Boolean
        Get
            Return m_Thread.IsAlive
        End Get
    End Property

    Public Sub [Stop]()
        CType(Read({"EVTEDORDataFeed"}), DataFeedProvider).MostActiveTickers.Dispose()
        Try
            If m_Thread.IsAlive Then m_Form.Invoke(Sub() m_Form.Close())
        Catch ex As InvalidOperationException
            ' The form closed meanwhile.
        End Try
        m_Thread.Join(10000)
        m_Boxes.Dispose()
    End Sub
End Class
