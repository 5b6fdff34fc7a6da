Imports System.Timers
Imports TaltaLor.Support

Namespace SharedServices.Integration.Bridges
''' <summary>
''' Creates a data feed provider when the form loads and shows its connect and disconnect events in
''' the tray icon. The form closes when the provider raises its terminate event. Load also starts a
''' five-second timer that re-arms itself after each run. It then asks the provider for a
''' "version;path" string and, if the version is newer than MyVersion and the user agrees, starts a
''' download named after the path's file name.
''' </summary>
Public Class Form1
    Public Declare Function AllocConsole Lib "kernel32" () As Integer
    Public Declare Function FreeConsole Lib "kernel32" () As Integer

    Private WithEvents EVTEDORDataFeed As DataFeedProvider
    Private WithEvents m_TerminationTimer As System.Timers.Timer
    Private Const m_TerminationTimerInterval As Double = 5000
    Public MyVersion As String = "1.0.0.53"

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_TerminationTimer = New System.Timers.Timer
            m_TerminationTimer.Interval = m_TerminationTimerInterval
            ' The timer fires once per Start; the Elapsed handler calls Start again on both its
            ' normal and error paths, so runs repeat without overlapping.
            m_TerminationTimer.AutoReset = False
            m_TerminationTimer.Start()
            EVTEDORDataFeed = New DataFeedProvider()
        Catch ex As Exception
            MsgBox(ex.Message + ex.StackTrace)
            Logger.Instance.TraceData(Diagnostics.TraceEventType.Critical, "!!", ex.ToString())
            Try

            Catch inner As Exception
                Logger.Instance.TraceData(Diagnostics.TraceEventType.Critical, "!!", inner.ToString())
            End Try
        End Try
        ' If creating the provider failed above, this call throws and the empty Catch skips the
        ' update check.
        Try
            Dim version = EVTEDORDataFeed.CheckCurrentVersion
            Console.WriteLine("Current Ver: " + version)
            Dim spl() = version.Split(";")
            Dim ver = spl(0)
            If New Version(ver) > New Version(Me.MyVersion) Then
                If MessageBox.Show("New version is available, download and restart?", "New version", MessageBoxButtons.OKCancel) = Windows.Forms.DialogResult.OK Then
                    Dim outFile = spl(1)
                    ' A quote would break the quoted -outfile argument, and a trailing backslash
                    ' leaves GetFileName with no name.
                    If outFile.IndexOf(""""c) < 0 AndAlso Not outFile.EndsWith("\") Then
                        Dim arguments = "https://updates.example/development/Setup/publish.htm? -outfile """ + IO.Path.GetFileName(outFile) + """"
                        Process.Start("wget", arguments)
                    End If

                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub MDFConnected() Handles EVTEDORDataFeed.MDFConnected
        Console.WriteLine("MDFConnected")
        TrayIcon.Icon = IconResources.Connect
        TrayIcon.Text = "MDF Connected"
        Application.DoEvents()
    End Sub
    Private Sub MDFDisconnected() Handles EVTEDORDataFeed.MDFDisconnected
        TrayIcon.Icon = IconResources.Diconnect
        TrayIcon.Text = "MDF Disconnected"
        Application.DoEvents()
    End Sub
    Private Sub EVTEDORTerminate() Handles EVTEDORDataFeed.NSTTerminate
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread, because no SynchronizingObject is set.
    ''' </summary>
    Private Sub m_TerminationTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles m_TerminationTimer.Elapsed
        Try
            If Process.GetProcessesByName("EVTEDOR-MetaStockFeed").Length = 0 Then

            End If
            m_TerminationTimer.Start()

        Catch ex As Exception
            Logger.Instance.TraceData(TraceEventType.Critical, "")
            m_TerminationTimer.Start()

        End Try
    End Sub

    Private Sub Form1_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub Form1_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown

    End Sub
End Class
End Namespace
