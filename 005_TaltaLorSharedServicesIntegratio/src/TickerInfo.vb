''' <summary>
''' Process-wide ticker lookup created once by GetTickerInfo, whose data source depends on the
''' DummyModeSendOrders app setting. When that setting is false or absent, the constructor reads
''' comma-separated rows, split on carriage returns, from sData.txt plus sDataEx.txt. If sData.txt
''' is missing, it fetches the rows from the API instead and saves the reply to sData.txt. Lookups
''' then scan those rows, reading field 1 as the market, field 21 as the symbol and field 22 as the
''' ticker ID. When the setting is true, the constructor opens one shared SqlConnection, and lookups
''' run parameterized queries against the configured table; bid and ask prices are available only in
''' this mode. GetTickerID and GetTickerSymbol(String) return Nothing on failure, while the other
''' lookups throw.
''' </summary>
Public Class TickerInfo

    Private m_AllTickersMatrix() As String = Nothing
    Private Shared m_TickerInfo As TickerInfo
    Private m_DummyModeSendOrders As Boolean
    Private m_SqlTickerIDsTableName As String = ""
    Private m_SqlConnection As SqlClient.SqlConnection = Nothing


    Public Shared Function GetTickerInfo() As TickerInfo
        If m_TickerInfo Is Nothing Then
            m_TickerInfo = New TickerInfo
        End If
        Return m_TickerInfo
    End Function

    Private Sub New()
        Try
            If System.Configuration.ConfigurationManager.AppSettings("DummyModeSendOrders") <> Nothing Then m_DummyModeSendOrders = Boolean.Parse(System.Configuration.ConfigurationManager.AppSettings("DummyModeSendOrders")) Else m_DummyModeSendOrders = False
            Dim TickersData As String
            If Not m_DummyModeSendOrders Then
                Dim TaltaLorAPI As APIAdapter = AdapterFactory.GetSystemInstance
                If TaltaLorAPI Is Nothing Then Throw New Exception("Unable to create TaltaLor API object")
                Try

                    If IO.File.Exists("sData.txt") Then
                        TickersData = IO.File.ReadAllText("sData.txt")
                        TickersData &= IO.File.ReadAllText("sDataEx.txt")
                        Console.WriteLine("loading  Full data  ")
                    Else
                        'loads tickers on server 
                        TickersData = TaltaLorAPI.GetTickersData
                        IO.File.WriteAllText("sData.txt", TickersData)
                    End If

                Catch ex As Exception
                End Try
                If TickersData Is Nothing Then Throw New ApplicationException("Unable to get TickerIDs from server")
                m_AllTickersMatrix = TickersData.Trim().Trim(vbCr).Split(vbCr)
                If m_AllTickersMatrix Is Nothing Then Throw New ApplicationException("Unable to parse the TickerIDs received from the server")
            Else
                If System.Configuration.ConfigurationManager.AppSettings("SQLConnectionString") = Nothing Then Throw New ArgumentException("SQL Connection String Setting not found")
                If System.Configuration.ConfigurationManager.AppSettings("SQLTickerIDsTableName") = Nothing Then Throw New ArgumentException("'SQLTickerIDsTableName' Setting not found")

                Dim cnString = System.Configuration.ConfigurationManager.AppSettings("SQLConnectionString")
                m_SqlConnection = New SqlClient.SqlConnection(cnString)
                m_SqlConnection.Open()
                m_SqlTickerIDsTableName = System.Configuration.ConfigurationManager.AppSettings("SQLTickerIDsTableName")
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Function GetTickerID(ByVal Market As String, ByVal TickerSymbol As String) As String

        Try
            If Not m_DummyModeSendOrders Then
                For i As Integer = 0 To m_AllTickersMatrix.Length() - 1
                    Try
                        Dim Columns() As String = m_AllTickersMatrix(i).Split(",") ' total Columns
                        If Columns IsNot Nothing Then
                            If Columns(0).ToUpper().Trim <> "Market".ToUpper() And _
                               Columns(0).ToUpper().Trim <> "INDEX".ToUpper() Then

                                If Columns(21).Trim().ToUpper() = TickerSymbol.Trim.ToUpper() _
                                 AndAlso Columns(1).Trim().ToUpper() = Market.Trim.ToUpper() Then
                                    Console.WriteLine("Found")

                                    Return Columns(22).Trim
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        ' continue
                    End Try
                Next
                Console.WriteLine("Invalid market '{0}' or Symbol '{1}'", Market, TickerSymbol)
                If TickerSymbol = "0" Then Return TickerSymbol
                Throw New ArgumentException(String.Format("Invalid market '{0}' or Symbol '{1}'", Market, TickerSymbol))
            Else
                If m_SqlTickerIDsTableName.Length Then
                    Dim SqlComString As String = "SELECT TickerId FROM " + m_SqlTickerIDsTableName + " WHERE Symbol=@Symbol OR SymbolAlias=@Symbol"
                    Dim sqlComand As SqlClient.SqlCommand = New SqlClient.SqlCommand(SqlComString)
                    sqlComand.Parameters.AddWithValue("@Symbol", If(TickerSymbol, String.Empty))
                    sqlComand.Connection = m_SqlConnection

                    If m_SqlConnection.State <> ConnectionState.Open Then m_SqlConnection.Open()
                    Dim tickerID As String = CType(sqlComand.ExecuteScalar(), String)
                    If tickerID <> Nothing Then
                        Return tickerID
                    Else
                        Throw New Exception("Unable to get ticker ID from DB")
                    End If

                Else
                    Throw New ArgumentException("Uninitialised Database Paramaters")
                End If
            End If
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
            Logger.Instance.TraceData(Diagnostics.TraceEventType.Critical, "Unable to get ticker ID: {0}, Symbol={1}, Market={2}", ex.ToString, TickerSymbol, Market)
        End Try
        Return Nothing
    End Function

    Public Function GetTickerSymbol(ByVal TickerSymbol As String) As String
        Try
            If Not m_DummyModeSendOrders Then
                For i As Integer = 0 To m_AllTickersMatrix.Length() - 1
                    Dim Columns() As String = m_AllTickersMatrix(i).Split(",") ' total Columns

                    If Columns IsNot Nothing Then
                        If Columns(0).ToUpper().Trim <> "Market".ToUpper() And _
                           Columns(0).ToUpper().Trim <> "INDEX".ToUpper() Then

                            If Columns(2).Trim().ToUpper() = TickerSymbol.Trim.ToUpper() Then
                                Return Columns(21).Trim
                            End If
                        End If
                    End If
                Next
                If TickerSymbol = "0" Then Return TickerSymbol
            Else
                If m_SqlTickerIDsTableName.Length Then
                    ' In SQL mode this matches Symbol or SymbolAlias, as GetTickerID does, and
                    ' returns the Symbol.
                    Dim SqlComString As String = "SELECT Symbol FROM " + m_SqlTickerIDsTableName + " WHERE Symbol=@Symbol OR SymbolAlias=@Symbol"
                    Dim sqlComand As SqlClient.SqlCommand = New SqlClient.SqlCommand(SqlComString)
                    sqlComand.Parameters.AddWithValue("@Symbol", If(TickerSymbol, String.Empty))
                    sqlComand.Connection = m_SqlConnection

                    If m_SqlConnection.State <> ConnectionState.Open Then m_SqlConnection.Open()
                    Dim symbol As String = CType(sqlComand.ExecuteScalar(), String)

                    If symbol <> Nothing Then
                        Return symbol
                    Else
                        Throw New Exception("Unable to get symbol from DB")
                    End If

                Else
                    Throw New ArgumentException("Uninitialised Database Paramaters")
                End If
            End If
        Catch ex As Exception
            Logger.Instance.TraceData(Diagnostics.TraceEventType.Critical, "Unable to get ticker symbol: {0}, Symbol={1}", ex.ToString, TickerSymbol)
            Return Nothing
        End Try
        Return Nothing
    End Function

    Public Function GetTickerSymbolAlias(ByVal TickerID As Integer) As String

        If Not m_DummyModeSendOrders Then
            For i As Integer = 0 To m_AllTickersMatrix.Length() - 1
                Try
                    Dim Columns() As String = m_AllTickersMatrix(i).Split(",") ' total Columns
                    If Columns.Length >= 4 Then
                        If CInt(Columns(22).ToUpper()) = TickerID Then
                            Return Columns(21) + "@" + Columns(1)
                        End If

                    End If
                Catch ex As Exception
                End Try

            Next
            Throw New ArgumentException("Ticker Id not found")
        Else
            If m_SqlTickerIDsTableName.Length Then
                Dim SqlComString As String = "SELECT Symbol FROM " + m_SqlTickerIDsTableName + " WHERE TickerId=@TickerId"
                Dim sqlComand As SqlClient.SqlCommand = New SqlClient.SqlCommand(SqlComString)
                sqlComand.Parameters.AddWithValue("@TickerId", CStr(TickerID))
                sqlComand.Connection = m_SqlConnection

                If m_SqlConnection.State <> ConnectionState.Open Then m_SqlConnection.Open()
                Dim TickerSymbol As String = CType(sqlComand.ExecuteScalar(), String)

                If TickerSymbol <> Nothing Then
                    Return TickerSymbol
                Else
                    Throw New Exception("Unable to get symbol from DB")
                End If

            Else
                Throw New ArgumentException("Uninitialised Database Paramaters")
            End If
        End If
    End Function

    ''' <summary>
    ''' Field 22 is compared as text, so "007" never matches 7. Rows under 23 fields are skipped.
    ''' </summary>
    Public Function GetTickerSymbol(ByVal TickerID As Integer) As String

        If Not m_DummyModeSendOrders Then
            For i As Integer = 0 To m_AllTickersMatrix.Length() - 1
                Dim Columns() As String = m_AllTickersMatrix(i).Split(",") ' total Columns
                If Columns.Length >= 23 Then
                    If Columns(22).ToUpper() = TickerID.ToString.ToUpper() Then
                        Return Columns(21)
                    End If
                End If
            Next
            Throw New ArgumentException("Ticker Id not found")
        Else
            If m_SqlTickerIDsTableName.Length Then
                Dim SqlComString As String = "SELECT Symbol FROM " + m_SqlTickerIDsTableName + " WHERE TickerId=@TickerId"
                Dim sqlComand As SqlClient.SqlCommand = New SqlClient.SqlCommand(SqlComString)
                sqlComand.Parameters.AddWithValue("@TickerId", CStr(TickerID))
                sqlComand.Connection = m_SqlConnection

                If m_SqlConnection.State <> ConnectionState.Open Then m_SqlConnection.Open()
                Dim TickerSymbol As String = CType(sqlComand.ExecuteScalar(), String)

                If TickerSymbol <> Nothing Then
                    Return TickerSymbol
                Else
                    Throw New Exception("Unable to get symbol from DB")
                End If

            Else
                Throw New ArgumentException("Uninitialised Database Paramaters")
            End If
        End If
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' <summary>
    ''' function Gets market name correspoing to specific Symbol
    ''' </summary>
    ''' <param name="SymbolX"></param>
    ''' <returns></returns>
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function GetSymbolMarket(ByVal SymbolX As String) As String

        For i As Integer = 0 To m_AllTickersMatrix.Length() - 1
            Dim Columns() As String = m_AllTickersMatrix(i).Split(",") ' total Columns
            If Columns.Length >= 22 Then
                Dim rowSymbol As String = LTrim(RTrim(Columns(21).ToUpper()))
                If (rowSymbol = SymbolX.ToString.ToUpper()) Then
                    Return Columns(1)
                End If
            End If

        Next
        Throw New ArgumentException("Ticker Id not found")
    End Function
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' <summary>
    ''' Gets Symbol Bid Price
    ''' </summary>
    ''' <remarks></remarks>
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function GetSymbolBidPrice(ByVal Symbol As String) As String
        If m_DummyModeSendOrders Then

            If m_SqlTickerIDsTableName.Length Then
                Dim SqlComString As String = "SELECT BidPrice FROM " + m_SqlTickerIDsTableName + " WHERE Symbol=@Symbol OR SymbolAlias=@Symbol"
                Dim sqlComand As SqlClient.SqlCommand = New SqlClient.SqlCommand(SqlComString)
                sqlComand.Parameters.AddWithValue("@Symbol", If(Symbol, String.Empty))
                sqlComand.Connection = m_SqlConnection

                If m_SqlConnection.State <> ConnectionState.Open Then m_SqlConnection.Open()
                Dim SymbolBidPrice As String = CType(sqlComand.ExecuteScalar(), String)

                If SymbolBidPrice <> Nothing Then
                    Return SymbolBidPrice
                Else
                    Throw New Exception("Unable to get symbol bid price from DB")
                End If

            Else
                Throw New ArgumentException("Uninitialised Database Paramaters")
            End If
        Else
            Throw New Exception("Getting symbol bid price should be called from TaltaLor if available")
        End If

    End Function

    Public Function GetSymbolAskPrice(ByVal Symbol As String) As String
        If m_DummyModeSendOrders Then

            If m_SqlTickerIDsTableName.Length Then
                Dim SqlComString As String = "SELECT AskPrice FROM " + m_SqlTickerIDsTableName + " WHERE Symbol=@Symbol OR SymbolAlias=@Symbol"
                Dim sqlComand As SqlClient.SqlCommand = New SqlClient.SqlCommand(SqlComString)
                sqlComand.Parameters.AddWithValue("@Symbol", If(Symbol, String.Empty))
                sqlComand.Connection = m_SqlConnection

                If m_SqlConnection.State <> ConnectionState.Open Then m_SqlConnection.Open()
                Dim SymbolAskPrice As String = CType(sqlComand.ExecuteScalar(), String)

                If SymbolAskPrice <> Nothing Then
                    Return SymbolAskPrice
                Else
                    Throw New Exception("Unable to get symbol ask price from DB")
                End If

            Else
                Throw New ArgumentException("Uninitialised Database Paramaters")
            End If
        Else
            Throw New Exception("Getting symbol ask price should be called from TaltaLor if available")
        End If
    End Function


End Class
