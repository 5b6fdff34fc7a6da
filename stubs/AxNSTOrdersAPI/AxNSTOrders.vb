' Plain stand-in for the charting host's ActiveX orders control (AxNSTOrders), which can't be had
' here: a blank control with only what the designer code sets.
Imports System.ComponentModel
Imports System.Windows.Forms

Public Class AxNSTOrders
    Inherits Control
    Implements ISupportInitialize

    Public Property OcxState As AxHost.State

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
    End Sub
End Class
