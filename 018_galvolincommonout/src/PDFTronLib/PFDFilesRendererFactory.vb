' Creates PDFTron preview renderers that keep a reference to this factory, and advertises PDF as
' the only supported file type.
Option Strict On
Namespace PDFTronLib
''' <summary>
''' Factory für den PDFTron-PreviewRenderer.
''' </summary>
Public Class PFDFilesRendererFactory
        Implements IPreviewRendererFactory

#Region "IPreviewRendererFactory implementation"

    ''' <summary>
    ''' Gibt eine neue Instanz des PDFTron PreviewRenderers zurück.
    ''' </summary>
    Public Function GetInstance() As IPreviewRenderer Implements IPreviewRendererFactory.GetInstance
        Extensions.Trace(Trace.clsDebug, "GetInstance", "PDFTronLib.PDFFilesRenderer")
        Return New PDFFilesRenderer(Me)
    End Function

    Friend Sub ReleaseInstance(ByVal renderer As IPreviewRenderer)
        ' Accepts only PDFFilesRenderer instances; any other implementation fails the cast.
        CType(renderer, PDFFilesRenderer).Dispose()
    End Sub

    ''' <summary>
    ''' Unterstützte Dateiformate
    ''' </summary>
    Private _SupportedTypes As galvolin.common.ramain.FileType()
    Private _SupportedTypes_Initialized_ As Boolean
    ''' <summary>
    ''' The array is created on the first call and the same instance is returned every time, so
    ''' changes a caller makes to it are seen by later callers.
    ''' </summary>
    Public Function SupportedTypes() As galvolin.common.ramain.FileType() Implements IPreviewRendererFactory.SupportedTypes
        If Not _SupportedTypes_Initialized_ Then
            _SupportedTypes = New galvolin.common.ramain.FileType() {ramain.FileType.PDF}
            _SupportedTypes_Initialized_ = true
        End If
        Return _SupportedTypes
    End Function

#End Region '"IPreviewRendererFactory implementation"

End Class
End Namespace
