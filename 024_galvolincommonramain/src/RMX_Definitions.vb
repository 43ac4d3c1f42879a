''' <summary>
''' Holds the shared RMX status, starting as RARMXStatus.None.
''' </summary>
Friend Module RMX_Definitions
    Public glRMX As RARMXStatus = RARMXStatus.None
End Module
