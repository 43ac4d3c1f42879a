' Declares a disposable remote conversion object with trace settings and two Convert overloads
' that take a page range. Both return an Integer and hand results back through a ByRef list,
' either of byte arrays or of metafiles.
Imports galvolin.common.contracts
Imports System.ServiceModel


Public Interface IRemoteFileConversion
    Inherits IRemoteObject

    Property TraceOutputOption As Integer

    Property TraceOnlySysDebug As Integer

    Property TraceOutputFile As String


    Property TraceShareOutputFileWithOtherProcesses As Boolean

    Function Convert(SourceFile As String, DestFile As String, FromPage As Integer, ToPage As Integer,
          StreamType As Integer, PDFSpec As Integer, ByRef PagesBytes As List(Of Byte())) As Integer

    Function Convert(SourceFile As String, DestFile As String, FromPage As Integer, ToPage As Integer, StreamType As Integer, PDFSpec As Integer, ByRef metafiles As List(Of System.Drawing.Imaging.Metafile)) As Integer

End Interface
