Imports System.Drawing
Imports Leadtools
Imports Leadtools.Drawing
Imports Leadtools.ImageProcessing.Color
Imports Leadtools.ImageProcessing.Core
Public Interface IImageProcessing
    Inherits IDisposable
    ReadOnly Property ImplementationName As String
    Function process2NoiseReductionBW(ByVal imgIn As System.Drawing.Bitmap) As System.Drawing.Bitmap
    Function calculateColorArea(ByVal imgIn As System.Drawing.Bitmap, color As System.Drawing.Color) As Double
End Interface
Public Class clsDefaultImageProcessing
    Implements IImageProcessing


    Public ReadOnly Property ImplementationName As String Implements IImageProcessing.ImplementationName
        Get
            Return "DefaultImageProcessing"
        End Get
    End Property
    ''' <summary>
    ''' Counts pixels whose R, G and B match clr exactly; alpha is ignored. The result is a
    ''' pixel count, not a fraction of the image. Set replaces any existing region.
    ''' </summary>
    Function calculateColorArea(ByVal imgIn As Bitmap, clr As System.Drawing.Color) As Double Implements IImageProcessing.calculateColorArea
        Dim Result As Double = 0.0

        Using rasterImg As RasterImage = RasterImageConverter.ConvertFromImage(imgIn, ConvertFromImageOptions.None)
            rasterImg.AddColorToRegion(New RasterColor(clr.R, clr.G, clr.B), RasterRegionCombineMode.[Set])
            Result = rasterImg.CalculateRegionArea()
        End Using

        Return Result
    End Function

    ''' <summary>
    ''' The image is binarized first so the median filter works on two levels and removes
    ''' isolated specks. Returns a new Bitmap that the caller must dispose.
    ''' </summary>
    Public Function process2NoiseReductionBW(ByVal imgIn As Bitmap) As Bitmap Implements IImageProcessing.process2NoiseReductionBW
        Dim Result As Bitmap = Nothing

        Using rasterImg As RasterImage = RasterImageConverter.ConvertFromImage(imgIn, ConvertFromImageOptions.None)

            ' Apply Dynamic Binary command
            Dim binaryCommand As DynamicBinaryCommand = New DynamicBinaryCommand()
            binaryCommand.Dimension = 2
            binaryCommand.LocalContrast = 20
            binaryCommand.Run(rasterImg)

            ' Apply Median command
            Dim medCommand As MedianCommand = New MedianCommand()
            ' A 3-pixel median window drops single-pixel noise while keeping edges.
            medCommand.Dimension = 3
            medCommand.Run(rasterImg)

            Result = RasterImageConverter.ConvertToImage(rasterImg, ConvertToImageOptions.None)
        End Using

        Return Result
    End Function
#Region " IDisposable Support "
    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Private disposedValue As Boolean ' Ermittelt, ob Objekt bereits freigegeben

    ' IDisposable
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' This class holds no resources, so disposing does nothing.
        If Not Me.disposedValue Then
            If disposing Then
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
