' Declares a stamping contract, with one text-stamp overload taking a fromPage–toPage range and
' one without; both take a StampStyle value holding the text, font, border and background
' settings.
Imports pdftron.Pdf

Namespace Stamp
    Public Interface IPDFStamp
        Sub DeleteAllStamps()
        Overloads Sub AddTextStamp(ByVal stampStyle As StampStyle, ByVal fromPage As Integer, ByVal toPage As Integer)
        Overloads Sub AddTextStamp(ByVal stampStyle As StampStyle)
    End Interface


    ''' <summary>
    ''' Struct for stamp style definition.
    ''' </summary>
    Public Structure StampStyle
        Public TopMargin As Double
        Public BorderMargin As Double
        Public RightMargin As Boolean
        Public FontName As String
        Public FontSize As Integer
        Public FontStyle As Integer
        Public FontColor As Drawing.Color
        Public Text As String
        Public Border As Boolean
        Public BorderColor As Drawing.Color
        Public Background As Boolean
        Public BackgroundColor As Drawing.Color
    End Structure

End Namespace
