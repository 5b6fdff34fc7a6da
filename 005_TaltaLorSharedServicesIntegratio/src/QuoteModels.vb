''' <summary>
''' Value types for order status. OrderStatus splits an order's volume into completed, expired,
''' rejected, cancelled and pending parts. Its constructor converts the volume text twice: "2.5"
''' gives TotalVolume 2.5 but Pending 2 because CInt rounds, and non-numeric text throws.
''' </summary>
Public Structure ExpiredShares
    Public Value As Integer
    Public Reason As String
End Structure

Public Structure OrderStatus
    Public OrderID As String
    Public TotalVolume As Double
    Public AveragePrice As Double
    Public Completed As Double
    Public Expired As ExpiredShares
    Public Rejected As Integer
    Public Cancelled As Integer
    Public Pending As Integer

    Public Sub New(ByVal Id As String, ByVal Volume As String)
        OrderID = Id
        TotalVolume = CDbl(Volume)
        Completed = 0
        Expired.Value = 0
        Rejected = 0
        Cancelled = 0
        Pending = CInt(Volume)
    End Sub
End Structure
