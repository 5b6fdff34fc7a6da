''' <summary>
''' Tracing helper whose shared Instance lazily creates one Logger over a TraceSource named
''' LoggerTraceSource, although the public constructor also allows other sources. TraceData formats
''' the message with String.Format while holding a lock on the trace source. It sends a timestamped
''' copy to the source only when listeners are attached, then writes the unstamped text to Trace.
''' Any exception, whether from formatting or from a listener, is caught and discarded.
''' </summary>
Public Class Logger
    Public LogEnabled As String
    Public LogMdfData As String

    Private Const TRACE_SOURCE_NAME As String = "LoggerTraceSource"
    Private Shared traceSourceSingleton As Logger = Nothing
    Private traceSource As TraceSource


    Public Shared ReadOnly Property Instance() As Logger
        Get
            If traceSourceSingleton Is Nothing Then
                traceSourceSingleton = New Logger(TRACE_SOURCE_NAME)
            End If
            Return traceSourceSingleton
        End Get
    End Property

    Public Sub New(ByVal traceSourceName As String)
        traceSource = New TraceSource(traceSourceName)
    End Sub

    Public Sub TraceData(ByVal eventType As TraceEventType, ByVal message As String, ByVal ParamArray args() As Object)
        SyncLock (traceSource)
            Try
                Dim formattedMessage As String = String.Format(message, args)
                If traceSource.Listeners.Count > 0 Then
                    traceSource.TraceData(eventType, 1, DateTime.Now.ToString("dd-MMM-yyyy HH:mm:ss.ffff: ") + formattedMessage)
                End If
                Trace.WriteLine(formattedMessage)
            Catch ex As Exception

            End Try
        End SyncLock
    End Sub
End Class
