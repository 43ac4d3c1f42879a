Namespace SplitAndMerge
    ''' <summary>
    ''' Each overload answers the same question for a file name, an image or a BlackAndWhitePart;
    ''' ByRef lets an implementation replace the caller's object.
    ''' </summary>
    Public Interface IPageSeparator

        ''' <summary>
        ''' Erneute Fassung 01.02.2010 G04.0045
        ''' </summary>
        Function stringName() As String


        ''' <summary>
        ''' Trennerseite erkennen
        ''' </summary>
        ''' <returns>Trennerseite erkannt</returns>
        Overloads Function isSeperator(sFilename As String) As Boolean

        ''' <summary>
        ''' Trennerseite erkennen
        ''' </summary>
        ''' <returns>Trennerseite erkannt</returns>
        Overloads Function isSeperator(ByRef img As Drawing.Image) As Boolean

        ''' <summary>
        ''' Trennerseite erkennen
        ''' </summary>
        ''' <returns>Trennerseite erkannt</returns>
        Overloads Function isSeperator(ByRef bawp As BlackAndWhitePart) As Boolean

    End Interface
End Namespace
