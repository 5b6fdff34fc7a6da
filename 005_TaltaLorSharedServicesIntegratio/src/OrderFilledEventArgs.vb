''' <summary>
''' Fill event data. The order number goes to OrderStatusEventArgs, and the traded quantity and
''' price are stored alongside it. All three are fixed at construction; the quantity is a whole
''' number and the price is a Double.
''' </summary>
Public Class OrderFilledEventArgs
    Inherits OrderStatusEventArgs

    Private m_TradedQuantity As Integer
    Private m_TradedPrice As Double

    Public Sub New(ByVal orderNumber As String, _
                   ByVal tradedQty As Integer, _
                   ByVal tradedPrice As Double)
        MyBase.new(orderNumber)
        m_TradedQuantity = tradedQty
        m_TradedPrice = tradedPrice
    End Sub

    Public ReadOnly Property TradedQuantity() As Integer
        Get
            Return m_TradedQuantity
        End Get
    End Property
    Public ReadOnly Property TradedPrice() As Double
        Get
            Return m_TradedPrice
        End Get
    End Property
End Class
