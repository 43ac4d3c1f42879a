' Declares a factory that reports supported file type pairs and creates IFileConversion instances.
Imports galvolin.common.ramain
Imports galvolin.common.contracts
Namespace FileConversionTypes
    Public Interface IFileConversionFactory

        ReadOnly Property SupportedFileTypePairs As FileTypePair()

        Function CreateInstance() As IFileConversion

    End Interface
End Namespace
