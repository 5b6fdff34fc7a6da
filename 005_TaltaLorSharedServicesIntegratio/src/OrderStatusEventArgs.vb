''' <summary>
''' Base event data for order updates, holding the order number passed to the constructor. The
''' constructor sets no status, so Status starts as the default OrderStatus structure.
''' </summary>
Public Class OrderStatusEventArgs
    Inherits EventArgs

    Private m_OrderNumber As String
    Private m_Status As OrderStatus

    Public Sub New(ByVal orderNumber As String)
        m_OrderNumber = orderNumber
    End Sub
    Public ReadOnly Property OrderNumber() As String
        Get
            Return m_OrderNumber
        End Get
    End Property
    Public ReadOnly Property Status() As OrderStatus
        Get
            Return m_Status
        End Get
    End Property
End Class
