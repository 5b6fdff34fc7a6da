' Enumerations for MDF error codes, MDF trace severity, payload kinds and MDF request options.
Imports System.Threading, System.Net.Sockets, System.Net

Public Enum MDFLastErrorCode
    ServerUnavailable
    TooManySymbolsInWatchList
    WrongLine
    UnknownOptionCode
    UnknownSymbol
End Enum

Public Enum MDFTraceLevel
    ''' <summary>
    ''' Severities are numbered 1, 2 and 4, powers of two rather than consecutive values.
    ''' </summary>
    Information = 1
    Warning = 2
    [Critical] = 4
End Enum

Public Enum PayloadTypeEnum
    [String] = 0
    ByteArray = 1
End Enum

Public Enum Options
    CurrentPriceRequest = 0 'Used by MDF
    Street = 1   'Used by MDF 
    CurrentPriceStatistics = 2 'Used by MDF
End Enum
