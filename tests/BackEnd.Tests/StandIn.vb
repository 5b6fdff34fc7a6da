Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Starts one of the Python stand-in servers in stubs/ on a free loopback port and stops it again.
''' </summary>
Friend Class StandIn
    Implements IDisposable

    ''' <summary>
    ''' Filled in the constructor by binding a listener to port 0, so the system picks a free
    ''' loopback port, then stopping it so the script can bind that port.
    ''' </summary>
    Public ReadOnly Port As Integer
    Private ReadOnly m_Process As Process

    Public Sub New(ByVal script As String, ParamArray args() As String)
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        ' Arguments are the script path, the port, then each non-null extra argument, joined by
        ' spaces, so a Nothing data file from TradingServer adds no argument.
        Dim info As New ProcessStartInfo("python3", String.Join(" ", {Path.Combine(StubsFolder, script), Port.ToString()}.Concat(args.Where(Function(arg) arg IsNot Nothing))))
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        m_Process = Process.Start(info)
        ' Polls up to 100 times with 100 ms pauses, about ten seconds, returning at the first
        ' successful connection.
        For attempt As Integer = 1 To 100
            Try
                Using client As New TcpClient("127.0.0.1", Port)
                End Using
                Return
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Throw New TimeoutException(script & " did not start")
    End Sub

    Public Shared ReadOnly Property StubsFolder As String
        Get
            ' Walks up parent folders from the test output folder until one containing stubs is
            ' found.
            Dim folder As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
            While Not Directory.Exists(Path.Combine(folder.FullName, "stubs"))
                folder = folder.Parent
            End While
            Return Path.Combine(folder.FullName, "stubs")
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Returns early for an exited process, so disposing the feed in StopFeed and again in
        ' TradingServer.Dispose does not kill twice.
        If m_Process.HasExited Then Return
        m_Process.Kill()
        m_Process.WaitForExit()
    End Sub
End Class
