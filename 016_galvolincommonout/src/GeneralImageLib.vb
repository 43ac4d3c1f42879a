''' <summary>
''' Creates the image helpers that splitting and separator detection use. The name selects an
''' implementation; empty or unknown names give the default one.
''' </summary>
Public Class GeneralImageLib

    Public Shared Function createImageProcessingInstance(ByVal sImplementationName As String) As IImageProcessing
        Return New clsDefaultImageProcessing()
    End Function

    Public Shared Function createImageSplitterInstance(ByVal sImplementationName As String) As IImageSplitter
        Return New clsDefaultImageSplitter()
    End Function

End Class
