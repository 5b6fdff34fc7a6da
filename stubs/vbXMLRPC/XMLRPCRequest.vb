' Stand-in for the outside vbXMLRPC client component, which no registry serves. It holds only the
' members that APIAdapter calls and does real XML-RPC over HTTP through WebRequest, so proxy
' settings apply. A fault answer or an HTTP error throws.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml

Public Enum XMLRPC_SSLTypes
    XMLRPC_SSL_NONE = 0
    XMLRPC_SSL_HTTPS = 2
End Enum

Public Class _XMLRPCValue
    Public StringValue As String
End Class

''' <summary>
''' The parameters of a call or of an answer; Item counts from 1.
''' </summary>
Public Class XMLRPCParams
    Friend ReadOnly Values As New List(Of _XMLRPCValue)

    Public Sub AddString(ByVal Value As String)
        Values.Add(New _XMLRPCValue With {.StringValue = Value})
    End Sub

    Public ReadOnly Property Item(ByVal Index As Integer) As Object
        Get
            Return Values(Index - 1)
        End Get
    End Property
End Class

Public Class XMLRPCResponse
    Public Params As New XMLRPCParams
    ''' <summary>
    ''' The raw response headers, one "Name: value" line each.
    ''' </summary>
    Public HTTPHeaders As String = ""
End Class

Public Class XMLRPCRequest
    Public HostName As String
    Public HostPort As Integer = 80
    Public HostURI As String = "/"
    Public SSLFlags As XMLRPC_SSLTypes = XMLRPC_SSLTypes.XMLRPC_SSL_NONE
    Public MethodName As String
    Public Params As New XMLRPCParams

    Public Function Submit() As XMLRPCResponse
        Dim call_ As New XmlDocument()
        Dim methodCall As XmlElement = call_.CreateElement("methodCall")
        call_.AppendChild(methodCall)
        methodCall.AppendChild(call_.CreateElement("methodName")).InnerText = MethodName
        Dim paramList As XmlElement = call_.CreateElement("params")
        methodCall.AppendChild(paramList)
        For Each value As _XMLRPCValue In Params.Values
            paramList.AppendChild(call_.CreateElement("param")).AppendChild(call_.CreateElement("value")).AppendChild(call_.CreateElement("string")).InnerText = value.StringValue
        Next

        Dim scheme As String = If(SSLFlags = XMLRPC_SSLTypes.XMLRPC_SSL_HTTPS, "https", "http")
        Dim request As WebRequest = WebRequest.Create(String.Format("{0}://{1}:{2}{3}", scheme, HostName, HostPort, HostURI))
        request.Method = "POST"
        request.ContentType = "text/xml"
        Dim body As Byte() = Encoding.UTF8.GetBytes("<?xml version=""1.0""?>" & call_.DocumentElement.OuterXml)
        Using stream As Stream = request.GetRequestStream()
            stream.Write(body, 0, body.Length)
        End Using

        Dim response As New XMLRPCResponse()
        Dim answer As New XmlDocument()
        Using httpResponse As WebResponse = request.GetResponse()
            For Each name As String In httpResponse.Headers.AllKeys
                response.HTTPHeaders &= name & ": " & httpResponse.Headers(name) & vbCrLf
            Next
            Using reader As New StreamReader(httpResponse.GetResponseStream())
                answer.LoadXml(reader.ReadToEnd())
            End Using
        End Using

        Dim fault As XmlNode = answer.SelectSingleNode("/methodResponse/fault")
        If fault IsNot Nothing Then
            Throw New WebException("XML-RPC fault: " & fault.InnerText)
        End If
        ' Each answer value keeps only the text of its nodes, so an int, boolean, array or struct,
        ' which XML-RPC sends typed, arrives here as one flat string, and parameters likewise
        ' always go out as strings.
        For Each value As XmlNode In answer.SelectNodes("/methodResponse/params/param/value")
            response.Params.AddString(value.InnerText)
        Next
        Return response
    End Function
End Class

Public Class XMLRPCRequestClass
    Inherits XMLRPCRequest
End Class
