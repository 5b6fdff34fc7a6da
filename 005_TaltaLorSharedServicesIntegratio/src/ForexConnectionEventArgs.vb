''' <summary>
''' Delegate and event data for a Forex connection attempt. The URL is fixed when the object is
''' built. SessionID starts as an empty string and stays writable, so it can be filled in
''' afterwards.
''' </summary>
Public Delegate Sub ForexConnectingEventHandler(ByVal sender As Object, ByVal args As ForexConnectionEventArgs)

Public Class ForexConnectionEventArgs
    Inherits EventArgs
    Private m_Url As String
    Private m_SessionID As String

    Public Sub New(ByVal url As String)
        m_Url = url
        m_SessionID = String.Empty
    End Sub
    Public ReadOnly Property Url() As String
        Get
            Return m_Url
        End Get
    End Property
    Public Property SessionID() As String
        Get
            Return m_SessionID
        End Get
        Set(ByVal value As String)
            m_SessionID = value
        End Set
    End Property
End Class
