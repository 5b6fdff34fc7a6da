''' <summary>
''' Passes a Boolean instead of EventArgs, so success and failure both arrive through the one event.
''' </summary>
Public Delegate Sub AuthenticationSucceedEventHandler(ByVal sender As Object, ByVal AuthenticationSucceed As Boolean)

''' <summary>
''' This interface sets the defination of the IMDFAdapter
''' </summary>
Public Interface IMDFAdapter
    ''' <summary>
    ''' Event raised when connection to MDF server.. 
    ''' Authenticated successfully or failed
    ''' </summary>
    ''' <remarks></remarks>
    Event MDFAuthenticationSucceed As AuthenticationSucceedEventHandler
    Event ReceiveMDFMessage As ReceiveFeedEventHandler
    ''' <summary>
    ''' Connected and Disconnected carry no arguments, so a handler has to ask the adapter for any
    ''' state.
    ''' </summary>
    Event Connected()
    Event Disconnected()

    ''' <summary>
    ''' Added the new symbol to be registered with the watchlist to get its datafeed
    ''' </summary>
    ''' <param name="Symbol"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function AddSymbolToWatchList(ByVal Symbol As String, ByVal Tid As String) As Boolean


    ''' <summary>
    ''' Delete the symbol name from the Remove list (remove from watchlist)
    ''' </summary>
    ''' <param name="Symbol"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function RemoveSymbolFromWatchList(ByVal Symbol As String) As Boolean

    ''' <summary>
    ''' Initializing the MDF Server by receiving the server settings
    ''' </summary>
    ''' <param name="Settings"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function Initialize(ByRef Settings As MDFAdapterSettings) As Boolean

    ReadOnly Property Initialized() As Boolean

    ''' <summary>
    ''' Sends a Request to receive the last price of the Market order for that symbol.. Once every one second..
    ''' </summary>
    ''' <param name="Symbol"></param>
    ''' <param name="MarketByOrder">If true == Market by Order, False==by Price(Market Maker Order), Default true)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function MarketDepthRequest(ByVal Symbol As String, Optional ByVal MarketByOrder As Boolean = True) As Boolean
    ''' <summary>
    ''' Returns nothing; the outcome is reported through MDFAuthenticationSucceed.
    ''' </summary>
    Sub Authenticate()

    ''' <summary>
    ''' Closes the connection to the MDF server.
    ''' </summary>
    Sub Finalize()


End Interface
