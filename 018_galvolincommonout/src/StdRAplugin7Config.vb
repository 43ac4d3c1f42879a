''' <summary>
''' Path helper of the plug-in configuration: FontCache makes the registry's font file names
''' absolute against the fonts folder.
''' </summary>
Public Class StdRAplugin7Config

    ''' <summary>
    ''' A rooted path stays as it is; a relative one is combined with basePath.
    ''' </summary>
    Public Shared Function MakePathAbsolut(ByVal path As String, ByVal basePath As String) As String
        If String.IsNullOrEmpty(path) OrElse IO.Path.IsPathRooted(path) Then Return path
        Return IO.Path.Combine(basePath, path)
    End Function

End Class
