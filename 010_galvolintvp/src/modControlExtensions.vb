#Region "Imports"

Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports galvolin

#End Region

''' <summary>
''' Grid helpers and twip/pixel conversions. 1440 twips make one inch.
''' </summary>
Module modControlExtensions

    ' 
    ' Gibt die Anzahl der fixierten Zeilen zurück 
    '
    Function FixedRows(grid As DataGridView) As Integer

        Dim rows As Integer

        ' Counts every frozen row over the whole grid. An empty grid gives 0.
        For Each row As DataGridViewRow In grid.Rows

            If row.Frozen Then

                rows = rows + 1

            End If

        Next

        Return rows

    End Function


    ' 
    ' Gibt die Anzahl der fixierten Spalten zurück 
    ' 
    Public Function FixedCols(grid As DataGridView) As Integer

        Dim cols As Integer

        For Each col As DataGridViewColumn In grid.Columns

            If col.Frozen Then

                cols = cols + 1

            End If

        Next

        Return cols

    End Function


    ' 
    ' Rechnet Twips in Pixel um 
    ' 
    Public Function TwipsToPixelX(twips As Integer) As Integer

        ' DPI is read from a new bitmap's graphics on every call. At 96 DPI one pixel is 15
        ' twips, so 1440 twips give 96 px. CInt rounds to even on .5.
        Return CInt(twips / (1440 / (Graphics.FromImage(New Bitmap(100, 100)).DpiX)))

    End Function


    ' 
    ' Rechnet Twips in Pixel um 
    ' 
    Public Function TwipsToPixelY(twips As Integer) As Integer

        Return CInt(twips / (1440 / (Graphics.FromImage(New Bitmap(100, 100)).DpiY)))

    End Function


    ' 
    ' Rechnet Pixel in Twips um 
    ' 
    Public Function PixelToTwipsX(pixel As Integer) As Integer

        ' At 96 DPI, 10 px give 150 twips.
        Return CInt(1440 / (Graphics.FromImage(New Bitmap(100, 100)).DpiX) * pixel)

    End Function


    ' 
    ' Rechnet Pixel in Twips um 
    ' 
    Public Function PixelToTwipsY(pixel As Integer) As Integer

        Return CInt(1440 / (Graphics.FromImage(New Bitmap(100, 100)).DpiY) * pixel)

    End Function

End Module
