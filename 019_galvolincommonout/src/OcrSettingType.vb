' Lists the kinds of value an OCR setting can hold or select.
Imports System.ServiceModel
Public Enum OcrSettingType
    FilePath
    DirectoryPath
    SingleValueFromList
    MultiValueFromList
    SimpleValue
End Enum
