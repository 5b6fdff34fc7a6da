Namespace SharedServices.Integration.Bridges
''' <summary>
''' One ticker that the charting host plays: its key, its column labels and the last price and
''' time stamp it was set up with.
''' </summary>
Public Class TickerDataItem
    Public TickerSymbol As String
    Public TickerMarket As String
    Public SymbolTradeType As String
    Public SymbolTextDescriber As String
    Public SymbolLastPrice As Single
    Public SymbolLastTimeStamp As Date
    Public TickerVolPriceDataCols As Collection
End Class
End Namespace
