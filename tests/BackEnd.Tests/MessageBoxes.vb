Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' Answers the message boxes that the forms show, on whichever thread, and keeps their texts.
''' </summary>
Friend Class MessageBoxes
    Implements IDisposable

    Private ReadOnly m_Texts As New List(Of String)
    Private ReadOnly m_Answered As New HashSet(Of Form)
    Public Answer As DialogResult = DialogResult.OK
    Private ReadOnly m_Timer As Threading.Timer

    Public Sub New()
        m_Timer = New Threading.Timer(AddressOf Answering, Nothing, 50, 50)
    End Sub

    Public ReadOnly Property Texts As List(Of String)
        Get
            SyncLock m_Texts
                Return New List(Of String)(m_Texts)
            End SyncLock
        End Get
    End Property

    Private Sub Answering(ByVal state As Object)
        Try
            For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                SyncLock m_Texts
                    If Not m_Answered.Add(box) Then Continue For
                End SyncLock
                box.BeginInvoke(Sub()
                                    SyncLock m_Texts
                                        m_Texts.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                                    End SyncLock
                                    box.DialogResult = Answer
                                End Sub)
            Next
        Catch ex As InvalidOperationException
            ' The forms changed while they were read; the next tick reads them again.
        End Try
    End Sub

    ''' <summary>
    ''' The control of that name on the form.
    ''' </summary>
    Public Shared Function Find(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        Return CType(form.Controls.Find(name, True).Single(), T)
    End Function

    ''' <summary>
    ''' Raises a control's protected On... event method, as a key typed into it would.
    ''' </summary>
    Public Shared Sub Raise(ByVal target As Control, ByVal method As String, ByVal args As EventArgs)
        GetType(Control).GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {args})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Timer.Dispose()
    End Sub
End Class
