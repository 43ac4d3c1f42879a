' Loads a whole image file through RasterCodecs and writes single pages out as LZW-compressed TIFF
' files. load must run before TotalPages or SavePageAsTiff, since both read the image information
' and raster image it stores. Calling load again disposes the previous image and replaces both.
' One RasterCodecs instance is created in the constructor and reused for every load and save until
' Dispose releases it together with the current image.
Imports System.ComponentModel
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.common.platformbase

Imports Leadtools.Codecs
Imports Leadtools

Public Interface IImageSplitter
    Inherits IDisposable

    ReadOnly Property ImplementationName As String

    ReadOnly Property TotalPages() As Integer
    ReadOnly Property Filename() As String

    Sub load(ByVal sFilename As String)

    Function SavePageAsTiff(ByVal sPageFilename As String, ByVal iPgNr As Integer) As Boolean
End Interface
Public Class clsDefaultImageSplitter
    Implements IImageSplitter

    Sub New()
        MyBase.New()
        Me._ltCodecs = New RasterCodecs
    End Sub

    Private _ltCodecs As RasterCodecs
    Private _rasterImg As RasterImage = Nothing
    Private _sFilename As String = String.Empty
    Private _imgInfo As CodecsImageInfo

    Public ReadOnly Property ImplementationName As String Implements IImageSplitter.ImplementationName
        Get
            Return "DefaultImageSplitter"
        End Get
    End Property

    ReadOnly Property Filename() As String Implements IImageSplitter.Filename
        Get
            Return _sFilename
        End Get
    End Property

    Public Sub load(ByVal sFilename As String) Implements IImageSplitter.load
        If Not Me._rasterImg Is Nothing Then
            Me._rasterImg.Dispose()
        End If
        Me._sFilename = sFilename

        ' The information is read separately from the image so TotalPages and the save bit depth
        ' come from the file itself.
        Me._imgInfo = Me._ltCodecs.GetInformation(sFilename, True)
        Me._rasterImg = Me._ltCodecs.Load(sFilename)
    End Sub


    ReadOnly Property TotalPages() As Integer Implements IImageSplitter.TotalPages
        Get
            Return Me._imgInfo.TotalPages
        End Get
    End Property

    Public Function SavePageAsTiff(ByVal sPageFilename As String,
                                   ByVal iPgNr As Integer) As Boolean Implements IImageSplitter.SavePageAsTiff
        ' The page number is passed as the first, last and target page with Insert mode, so one
        ' call writes exactly that page. The bit depth comes from the file's information rather
        ' than from the loaded image. The result is True whenever Save returns without throwing.
        Me._ltCodecs.Save(Me._rasterImg, sPageFilename, RasterImageFormat.TifLzw, Me._imgInfo.BitsPerPixel, iPgNr, iPgNr, iPgNr, CodecsSavePageMode.Insert)
        Return True
    End Function

#Region " IDisposable Support "
    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Private disposedValue As Boolean ' Ermittelt, ob Objekt bereits freigegeben

    ' IDisposable
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Anderen Zustand freigeben (verwaltete Objekte).
                If Not Me._ltCodecs Is Nothing Then
                    Me._ltCodecs.Dispose()
                End If
                Me._ltCodecs = Nothing

                ' The image is disposed after the codec, and both fields are cleared so no
                ' disposed object stays reachable.
                If Not Me._rasterImg Is Nothing Then
                    Me._rasterImg.Dispose()
                End If
                Me._rasterImg = Nothing
            End If

            ' Eigenen Zustand freigeben (nicht verwaltete Objekte).
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Löschen Sie diese Codezeile nicht. Fügen Sie oben Code zum Bereinigen ein.
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region


End Class
