''' <summary>
''' Read-only event data for one market-data update. The constructor takes market, symbol, current
''' price, trade count and volume, and no property can change afterwards. ReceivedDateTime does not
''' come from any argument: it is stamped with local DateTime.Now when the object is built, so it
''' marks the time of construction. It is local time, not UTC, so convert it before comparing across
''' time zones. The constructor takes market before symbol, so two swapped string arguments still
''' compile but mix up the fields. TotalTrades is an Integer while TotalVolume is a Double.
''' </summary>
Public Class MDFReceivedDataArgs
    Inherits EventArgs
#Region " Private Members "
    ''' <summary>
    ''' Requested Symbol
    ''' </summary>
    ''' <remarks></remarks>
    Private m_Symbol As String

    ''' <summary>
    ''' Requested Market
    ''' </summary>
    ''' <remarks></remarks>
    Private m_Market As String

    ''' <summary>
    ''' Current Price
    ''' </summary>
    ''' <remarks></remarks>
    Private m_CurrentPrice As Double

    ''' <summary>
    ''' Total Trades
    ''' </summary>
    ''' <remarks></remarks>
    Private m_TotalTrades As Integer

    ''' <summary>
    ''' Received date time
    ''' </summary>
    ''' <remarks></remarks>
    Private m_ReceivedDateTime As DateTime


    ''' <summary>
    ''' Total Volume 
    ''' </summary>
    ''' <remarks></remarks>
    Private m_TotalVolume As Double

#End Region

#Region " Constructors "

    Public Sub New(ByVal market As String, ByVal symbol As String, ByVal currentPrice As Double, ByVal totalTrades As Integer, ByVal totalVolume As Double)
        m_Market = market
        m_Symbol = symbol
        m_CurrentPrice = currentPrice
        m_TotalTrades = totalTrades
        m_TotalVolume = totalVolume
        m_ReceivedDateTime = DateTime.Now
    End Sub

#End Region

#Region " Public Properties "
    Public ReadOnly Property Symbol() As String
        Get
            Return m_Symbol
        End Get
    End Property

    Public ReadOnly Property Market() As String
        Get
            Return m_Market
        End Get
    End Property

    Public ReadOnly Property CurrentPrice() As Double
        Get
            Return m_CurrentPrice
        End Get
    End Property

    Public ReadOnly Property TotalTrades() As Integer
        Get
            Return m_TotalTrades
        End Get
    End Property

    Public ReadOnly Property ReceivedDateTime() As DateTime
        Get
            Return m_ReceivedDateTime
        End Get
    End Property

    Public ReadOnly Property TotalVolume() As Double
        Get
            Return m_TotalVolume
        End Get
    End Property

#End Region
End Class
