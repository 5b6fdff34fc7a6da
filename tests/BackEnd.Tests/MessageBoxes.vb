Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' Answers the message boxes that a form shows on this thread, and keeps their texts.
''' </summary>
Friend Class MessageBoxes
    Implements IDisposable

    Public ReadOnly Texts As New List(Of String)
    Public Answer As DialogResult = DialogResult.OK
    Private WithEvents m_Timer As New Timer With {.Interval = 50}

    Public Sub New()
        m_Timer.Start()
    End Sub

    Private Sub Answering(ByVal sender As Object, ByVal e As EventArgs) Handles m_Timer.Tick
        For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
            Texts.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
            box.DialogResult = Answer
        Next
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
