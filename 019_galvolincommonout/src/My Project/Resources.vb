Namespace My.Resources
    ''' <summary>
    ''' The assembly's resources: Log4NetDebug is the embedded log4net template (Log4NetDebug.config)
    ''' that Logging.Logger.CreateLogger configures and clones its appender from.
    ''' </summary>
    Friend Module Resources
        Friend ReadOnly Property Log4NetDebug As String
            Get
                Using s = GetType(Resources).Assembly.GetManifestResourceStream("galvolin.common.out.Log4NetDebug.config"),
                      r As New IO.StreamReader(s)
                    Return r.ReadToEnd()
                End Using
            End Get
        End Property
    End Module
End Namespace
