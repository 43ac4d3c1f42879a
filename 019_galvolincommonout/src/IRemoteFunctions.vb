' Declares a WCF service contract. The PDF, TIFF and text conversions each take a parameter object
' and return a string, and IsAlive answers a liveness check.
Imports System.ServiceModel

<ServiceContract>
Public Interface IRemoteFunctions

    <OperationContract>
    Function ConvertToPDF(parameters As PDFFileConversionParameters) As String

    <OperationContract>
    Function ConvertToTiff(parameters As TiffFileConversionParameters) As String

    <OperationContract>
    Function IsAlive() As Boolean

    <OperationContract>
    Function ConvertTextTo(parameters As ConvertTextToParameters) As String

End Interface
