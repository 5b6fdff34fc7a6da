Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.TaltaLor.SharedServices.Integration.Bridges.Form1
        End Sub
    End Class
End Namespace
