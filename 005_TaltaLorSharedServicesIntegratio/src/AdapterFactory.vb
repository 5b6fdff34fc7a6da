''' <summary>
''' Class used to create IAdapter Instance
''' </summary>
Public Class AdapterFactory
    ''' <summary>
    ''' Returns a new APIAdapter on every call, so nothing is cached and each caller gets its own
    ''' instance.
    ''' </summary>
    Public Shared Function GetSystemInstance() As ISystemAdapter
        Return New APIAdapter()
    End Function

    ''' <summary>
    ''' Passes the flag straight to the MDFAdapter constructor and builds a fresh adapter on each
    ''' call.
    ''' </summary>
    Public Shared Function GetMDFAdapter(ByVal LoadMDFSettingsFromConfigFile As Boolean) As IMDFAdapter
        Return New MDFAdapter(LoadMDFSettingsFromConfigFile)
    End Function
    Public Shared Function GetMDFAdapter() As IMDFAdapter
        Return New MDFAdapter()
    End Function
End Class
