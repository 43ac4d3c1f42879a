' Declares PDF output settings for font embedding, specification level and default page
' orientation.
Imports galvolin.common.contracts

Namespace FileConversionTypes
    Public Interface IFileConversionPDFOptions

        Property EmbedFonts As Boolean
        Property PDFSpecification As PDFSpecification
        Property DefaultPageOrientation As PageOrientation

    End Interface


    Public Enum PageOrientation
        Auto
        Landscape
        Portrait
        Predefined
        ''' <summary>
        ''' Brackets let the reserved word Default serve as a member name.
        ''' </summary>
        [Default]
    End Enum
End Namespace
