''' <summary>
''' Public-field holder for MDF server connection and line-framing settings, passed by reference to
''' IMDFAdapter.Initialize.
''' </summary>
Public Class MDFAdapterSettings
    Public ServerURL As String
    Public ServerPort As String
    Public UserName As String
    Public Password As String
    Public UserType As String
    Public EOLChar As Char
    Public PacketSize As Integer
    Public LineMode As Boolean

    Public LanguageID As Languages
End Class
