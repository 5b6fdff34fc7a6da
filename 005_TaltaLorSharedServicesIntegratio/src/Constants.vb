Imports System.Xml, System.IO, System.Net, System.Text, System.Security.Cryptography
''' <summary>
''' No access modifier, so this module is Friend: its constants are visible unqualified inside this
''' assembly only.
''' </summary>
Module Constants

#Region " Module level Constants "

#Region " API URLs"

    ''' <summary>
    ''' used to define the number of seconds in an hour, to calculate the time zone difference 
    ''' </summary>
    ''' <remarks>
    ''' The trading server deals with datetime info in terms of seconds, and the number of seconds during the daylight saving time compares 
    ''' with the date timein other time zones (south African time zone) differ by 1 hour.
    ''' also future use, in case we have dealing with datetime info using client's time zone info.
    ''' convenient way to refer to a constant number value (3600)
    ''' </remarks>
    Public Const HOUR_TO_SECONDS As Integer = 3600
    'Getting string representation for GetTickerInfo API URL(s)
    Public Const GetTickerInfo As String = "/api/TickerInformationAPI.php"

    'Getting string representation for ListOrdersFunction API URL(s)
    Public Const ListOrdersFunction As String = "/api/OrdersListAPI.php"

    'Getting string representation for SubmitOrderFunction API URL(s)
    Public Const SubmitOrderFunction As String = "/api/PlaceOrderAPI.php"


    'Getting string representation for GetSymbolDataFunction API URL(s)
    Public Const GetSymbolDataFunction As String = "/api/ChartDataAPI2.php"

    'Getting string representation for GetUserWatchlis API URL(s)
    Public Const GetUserWatchlist As String = "/api/StreamingAPI.php"

    'Getting string representation for LoginStatus API URL(s)
    Public Const LoginStatusFunction As String = "/api/LoginStatusAPI?AccountType="

    'authentication function name
    Public Const APIAuthenticationFunctionName As String = "SKAExtreme.authenticate"


    Public Const GetTickerIDsAPI As String = "/api/AllTickersAPI.php"
    Public Const GetTickerIDsData As String = "/api/MarketTickerInformationAPI.php" 'This lists data of all tickers

#End Region

#Region " Forex APIs URLs "
    Public Const Logout_php As String = "/clients/logout.php"
    ''' <summary>
    ''' Starts with "?", so it is a query string that follows a path such as Logout_php.
    ''' </summary>
    Public Const LogoutForex As String = "?command=logout"

    Public Const ForexFunction As String = "/run/client"
    Public Const ForexAuthneticate As String = "/run/auth"
    Public Const ForexLoginParam As String = "/forexlogin.php"

    'account type options
    Public Const AccountTypeBroker As String = "b"
    ''' <summary>
    ''' LoginStatusFunction ends in "AccountType=", so it needs a value such as these appended.
    ''' </summary>
    Public Const AccountTypeClient As String = "c"

    'order options
    Public Const Ordersource As String = "0"
    Public Const SubUserID As String = "0"
    Public Const Expiredate As String = "1"

#End Region

#Region " MDF Options "
    ''' <summary>
    ''' Defaults for the MDFAdapterSettings fields of the same names; the end-of-line char is a line
    ''' feed, ChrW(10).
    ''' </summary>
    Public Const DefaultMDFServerPacketSize As Integer = 4096
    Public Const DefaultMDFEOLChar As Char = ChrW(10)
    Public Const DefaultMDFLineMode As Boolean = True
    Public Const DefaultMDFLanguageID As Integer = 1
#End Region

    Public Const MSG_UNAUTHORIZED_ACCESS_BY_USER As String = "Unauthorized Access by user"

    ''' <summary>
    ''' These result codes are strings. "2" means MarketClosed here but ClosedOrderFilled below, so
    ''' compare a code only within its own group.
    ''' </summary>
    Public Const FOREXOreder_MarketClosed As String = "2"
    Public Const FOREXOreder_Rejected As String = "5"
    Public Const FOREXOreder_Failed As String = "6"
    Public Const FOREXOreder_WrongPrice As String = "4"

    Public Const FOREXOrederCode_OpenOrderFilled As String = "8"
    Public Const FOREXOrederCode_ClosedOrderFilled As String = "2"

    Public Const OrderShortPosition As String = "2"
    Public Const OrderLongPosition As String = "1"

#End Region

#Region "MDF Settings constants"
    ''' <summary>
    ''' These are appSettings key names, not values; the config file must use these exact strings.
    ''' </summary>
    Public Const LoadMDFSettingsFromConfigFile As String = "LoadMDFSettingsFromConfigFile"
    Public Const MDFServerURL As String = "MDFServerURL"
    Public Const MDFServerPort As String = "MDFServerPort"
    Public Const MDFServerUserName As String = "MDFServerUserName"
    Public Const MDFServerPassword As String = "MDFServerPassword"
    Public Const MDFServerUserType As String = "MDFServerUserType"
    Public Const MDFConnectionTimerPeriod As String = "MDFConnectionTimerPeriod"
    ''' <summary>
    ''' The key is spelled "MDFLangugeID", so a config entry spelled any other way won't be found.
    ''' </summary>
    Public Const MDFLangugeID As String = "MDFLangugeID"
    ''' <summary>
    ''' This key is "EndOfLineChar", without the MDF prefix the other keys have.
    ''' </summary>
    Public Const MDFEndOfLineChar As String = "EndOfLineChar"
    Public Const MDFPacketSize As String = "MDFPacketSize"
    Public Const MDFLineMode As String = "MDFLineMode"

#End Region

#Region "TaltaLor API Settings constants"
    Public Const TaltaLorAPIServerUrl As String = "TaltaLorAPIServerUrl"
    Public Const TaltaLorAPIServerIP As String = "TaltaLorAPIServerIP"
    Public Const TaltaLorAPIServerPort As String = "TaltaLorAPIServerPort"
    Public Const TaltaLorAPIServerUserName As String = "TaltaLorAPIServerUserName"
    Public Const TaltaLorAPIServerPassword As String = "TaltaLorAPIServerPassword"
    Public Const TaltaLorAPIServerUserType As String = "TaltaLorAPIServerUserType"
    Public Const ZagTickerDataFileName As String = "ZagTickerDataFileName"
    Public Const TaltaLorAPIExpiration As String = "TaltaLorAPIExpiration"
    Public Const TaltaLorAPIInstructions As String = "TaltaLorAPIInstructions"
    ''' <summary>
    ''' TickerInfo reads "DummyModeSendOrders", "SQLConnectionString" and "SQLTickerIDsTableName" as
    ''' literal strings, so renaming these keys here won't change what it reads.
    ''' </summary>
    Public Const DummyModeSendOrders As String = "DummyModeSendOrders"
    Public Const WaitForexOrderToBeFilled As String = "WaitForexOrderToBeFilled"


    ''' <summary>
    ''' The constant name differs from its key: the config must use "TaltaLorAPIOrdersLogFile".
    ''' </summary>
    Public Const ZagrokerageAPIOrdersLogFile As String = "TaltaLorAPIOrdersLogFile"
#End Region

#Region "SQL Server Connection String"
    Public Const SQLConnectionString As String = "SQLConnectionString"
    Public Const SQLOrderLogTableName As String = "SQLOrderLogTableName"
    Public Const SQLTickerIDsTableName As String = "SQLTickerIDsTableName"

#End Region

    Public Const ServiceID As String = "ServiceID"

End Module
