' Declares the shared types for a trading-system adapter: a language enum, a pending forex order
' record, delegate signatures for feed, order and thread-sync events, and the ISystemAdapter
' interface. Implementers expose connection, HTTP page retrieval, symbol and market data, order
' submission and adapter settings, and they report order outcomes through the interface's events.
' Order direction is passed as the signed Order enum.
Option Strict On

Imports TaltaLor.SharedCore.CustomDataTypes
Imports TaltaLor.SharedCore
Imports TaltaLor.Web.VBSupport
Imports TaltaLor.SharedCore.Utility
Imports System.Web
#Region " Enumerations and Structures "
''' <summary>
''' The members are numbered from 1, so a Languages variable left at its default value 0 matches
''' neither member.
''' </summary>
Public Enum Languages
    English = 1
    Arabic = 2
End Enum

''' <summary>
''' Being a Structure, it is copied on assignment, so changing a copy's fields leaves the original
''' unchanged.
''' </summary>
Public Structure PendingForexOrder
    Public ForexOrderID As String
    Public ForexOrderSymbol As String
    Public ForexOrderIterationNumber As Integer
    Public OrderSize As Double
    Public OrderAction As String
    Public ClosedOrdersCount As Integer
End Structure
#End Region

#Region " Event Arguments "

#Region " Event ZagServerReceiveFeed "
Public Delegate Sub ReceiveFeedEventHandler(ByVal sender As Object, ByVal eventArgs As MDFReceivedDataArgs)
#End Region

#Region " Event OrderFilled "
Public Delegate Sub OrderFilledEventHandler(ByVal sender As Object, ByVal eventArgs As OrderStatus)
#End Region

#Region " Event OrderRejected "
Public Delegate Sub OrderRejectedEventHandler(ByVal sender As Object, ByVal eventArgs As OrderRejectedEventArgs)
#End Region

#Region " Event OrderCancelled "
''' <summary>
''' Unlike the fill and status-change events, this one passes only an Integer order ID rather than
''' an OrderStatus.
''' </summary>
Public Delegate Sub OrderCancelledEventHandler(ByVal sender As Object, ByVal OrderID As Integer)
#End Region

#Region " Event OrderStatusChanged "
Public Delegate Sub OrderStatusChangedEventHandler(ByVal sender As Object, ByVal eventArgs As OrderStatus)
#End Region


#End Region

#Region " Event SynchThreads "
Public Delegate Sub SynchThreadsEventHandler(ByVal sender As Object)
#End Region

Public Interface ISystemAdapter


#Region " Event Handlers "


    Event OrderFilled As OrderFilledEventHandler
    Event OrderRejected As OrderRejectedEventHandler
    Event OrderCancelled As OrderCancelledEventHandler
    Event OrderStatusChanged As OrderStatusChangedEventHandler
    Event ForexConnecting As ForexConnectingEventHandler
    Event SynchThreads As SynchThreadsEventHandler
#End Region

#Region " Public Methods "

    Function Connect() As String
    ''' <summary>
    ''' The defaults are compiled into each caller, so a call passing only URL sends a GET request
    ''' with UseProxy False, ProxyPort 0 and empty credential strings.
    ''' </summary>
    Function GetHTMLPage(ByVal URL As String, Optional ByVal ForexURL As Boolean = False, Optional ByVal HTTPMethod As String = "GET", Optional ByVal UseProxy As Boolean = False, Optional ByVal ProxyAddress As String = "", Optional ByVal ProxyPort As Integer = 0, Optional ByVal UserName As String = "", Optional ByVal PassWord As String = "", Optional ByVal Domain As String = "") As String
    Function DisConnect() As Boolean


    Property UserName() As String
    Property Password() As String
    Property UserType() As String
    Property ServerIP() As String
    Property ServerPort() As String
    Property MDFDiff() As Integer

    Function GetSymbolName(ByVal SymbolAlias As String) As String
    Function GetSymbolHistoricalData(ByVal Market As String, ByVal TickerSymbol As String, ByVal Period As String, ByVal barinterval As Integer) As Double()
    Function GetTickersIDs() As String
    Function GetTickersData() As String
    Function GetMarketData() As String
    Function SubmitOrder(ByVal OrderAction As Order, ByVal Market As String, ByVal TickerSymbol As String, ByVal Quantity As Integer, Optional ByVal DummyOrderID As String = "", Optional ByVal AdditionalInfo As String = "") As String
    Function GetMDFAdapterSettings() As MDFAdapterSettings

    ReadOnly Property ZagServerTimeDifference() As TimeSpan
#End Region

End Interface
''' <summary>
''' Each member's negation is its counterpart on the same side: LongBuy 1 and LongSell -1, ShortSell
''' 2 and ShortBuy -2. The magnitude separates long (1) from short (2).
''' </summary>
Public Enum Order
    LongSell = -1
    LongBuy = 1
    ShortSell = 2
    ShortBuy = -2
End Enum
