' Stand-in for the charting host's own part, which can't be had here. It starts the bridge
' (TaltaLor.exe) through its start and then, for each command line it reads from the file named on
' its command line or from standard input, sets that command as the text of the window whose handle
' the bridge registered with NSTFEED.DLL, on the bridge's UI thread, as the host does. The fields of
' a command are separated by tabs. Commands from a file go out one a second, as a person would give
' them.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows.Forms

Module ChartingHost
    <DllImport("NSTFEED.DLL")>
    Private Function GetDataFeedhwnd() As Long
    End Function

    Sub Main(ByVal args As String())
        Dim bridge As New Thread(Sub() GetType(TaltaLor.SharedServices.Integration.Bridges.Form1).Assembly.EntryPoint.Invoke(Nothing, {New String() {}}))
        bridge.SetApartmentState(ApartmentState.STA)
        bridge.Start()
        While GetDataFeedhwnd() = 0 And bridge.IsAlive
            Thread.Sleep(100)
        End While

        Dim commands As TextReader = If(args.Length > 0, File.OpenText(args(0)), Console.In)
        Dim command As String = commands.ReadLine()
        While command IsNot Nothing And bridge.IsAlive
            Dim window As Control = Control.FromHandle(New IntPtr(GetDataFeedhwnd()))
            If window IsNot Nothing Then window.Invoke(Sub() window.Text = command)
            If args.Length > 0 Then Thread.Sleep(1000)
            command = commands.ReadLine()
        End While
        bridge.Join()
    End Sub
End Module
