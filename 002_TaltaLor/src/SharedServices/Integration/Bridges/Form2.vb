Namespace SharedServices.Integration.Bridges
''' <summary>
''' Test form whose constructor creates the provider before InitializeComponent.
''' </summary>
Public Class Form2
    Public Sub New()
        EVTEDORDataFeed = New DataFeedProvider
        InitializeComponent()
    End Sub

    Private WithEvents m_TerminationTimer As System.Timers.Timer
    Private Const m_TerminationTimerInterval As Double = 5000

    Private WithEvents EVTEDORDataFeed As DataFeedProvider

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            ' Button1 shows the raw version string in a message box and on the console, and
            ' reports any exception the same way.
            Dim version = EVTEDORDataFeed.CheckCurrentVersion()
            Console.WriteLine("Current Ver: " + version)
            MsgBox(version)
        Catch ex As Exception
            MsgBox(ex.Message)
            Console.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

    End Sub
End Class
End Namespace
