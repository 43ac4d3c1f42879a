Option Strict On
Option Explicit On
Imports Selvolio.Common.AssemblyResolveHelper

''' <summary>
''' Class for creating instances of pdf processing objects.
''' Also some functions with generell functionality working with PDF-objects.
''' </summary>
Public Class GeneralPDFLib

    ''' <summary>
    ''' Registers the assembly resolver before any PDFTron or PDFXChange type is loaded by the
    ''' factory methods.
    ''' </summary>
    Shared Sub New()
        AssemblyResolver.Init()
    End Sub

    Public Shared Function CreateExistingPDFFileDocumentInstance() As IExistingPDFFileDocument
        Return New PDFTronLib.ExistingPDFFileDocument
    End Function

    ''' <summary>
    ''' The library name must match exactly, including case. Any other name returns Nothing.
    ''' </summary>
    Public Shared Function CreateExistingPDFFileDocInstFor(ByVal sPDFLibName As String) As IExistingPDFFileDocument
        Dim pdfObj As IExistingPDFFileDocument = Nothing
        If (sPDFLibName = "PDFTron") Then
            pdfObj = New PDFTronLib.ExistingPDFFileDocument
        ElseIf (sPDFLibName = "PDFXChange") Then
            pdfObj = New PDFXChange_ExistingFile
        End If
        Return pdfObj
    End Function
End Class
