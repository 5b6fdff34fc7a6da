''' <summary>
''' Rejection event data that pairs the order number, kept by OrderStatusEventArgs, with a free-text
''' reason fixed at construction.
''' </summary>
Public Class OrderRejectedEventArgs
    Inherits OrderStatusEventArgs

    Private m_RejectedReason As String

    Public Sub New(ByVal orderNumber As String, ByVal reason As String)
        MyBase.new(orderNumber)
        m_RejectedReason = reason
    End Sub
    Public ReadOnly Property Reason() As String
        Get
            Return m_RejectedReason
        End Get
    End Property
End Class
