Namespace My.Resources
    ''' <summary>
    ''' The part's .resx is absent. Log4NetDebug is the suite's log4net template (embedded in
    ''' galvolin.common.out.interfaces), which Logger.CreateLogger configures and clones its appender
    ''' from; White is the plain white background of the variable tabs.
    ''' </summary>
    Friend Module Resources
        Friend ReadOnly Property Log4NetDebug As String
            Get
                Using s = GetType(galvolin.common.out.Logging.Tracer).Assembly.GetManifestResourceStream("galvolin.common.out.Log4NetDebug.config"),
                      r As New IO.StreamReader(s)
                    Return r.ReadToEnd()
                End Using
            End Get
        End Property

        Friend ReadOnly Property White As Bitmap
            Get
                Dim b As New Bitmap(1, 1)
                b.SetPixel(0, 0, Color.White)
                Return b
            End Get
        End Property
    End Module
End Namespace
