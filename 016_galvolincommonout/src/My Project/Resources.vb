Namespace My.Resources
    ''' <summary>
    ''' The assembly's resources: emessageHeader is the HTML template of a mail header ({Tag}
    ''' placeholders inside &lt;!-- Tag --&gt; blocks, filled by EMessageWrapper.ReplaceItem);
    ''' EmptyHTML an empty HTML page.
    ''' </summary>
    Friend Module Resources
        Private Function Read(name As String) As String
            Using s = GetType(Resources).Assembly.GetManifestResourceStream("galvolin.common.out." & name),
                  r As New IO.StreamReader(s)
                Return r.ReadToEnd()
            End Using
        End Function

        Friend ReadOnly Property emessageHeader As String
            Get
                Return Read("emessageHeader.html")
            End Get
        End Property

        Friend ReadOnly Property EmptyHTML As String
            Get
                Return Read("EmptyHTML.html")
            End Get
        End Property
    End Module
End Namespace
