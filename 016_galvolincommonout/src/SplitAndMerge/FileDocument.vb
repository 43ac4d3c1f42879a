Imports System.Drawing
Imports System.IO

Imports galvolin.common.contracts
Imports galvolin.common
Imports galvolin.fileConversion.image

Namespace SplitAndMerge

    ''' <summary>
    ''' This abstract class will define a common interface that will be used in the entire 
    ''' splitting process. This may be used for every bound documents (multipage-file).
    ''' </summary>
    Public MustInherit Class FileDocument
        Implements IDisposable

        Protected _lstSinglePages As New List(Of SinglePageDoc)

        Protected _theFilename As String = ""
        Protected _sFNameOnly As String = ""
        Protected _iPageCount As Integer = 0

#Region "Public properties"
        Public MustOverride ReadOnly Property DefaultExt As String
        Public MustOverride ReadOnly Property FileType As galvolin.common.contracts.PreviewType
        Public MustOverride ReadOnly Property PageCount() As Integer
        Default Public MustOverride ReadOnly Property Page(iPgNr As Integer) As SinglePageDoc
#End Region

#Region "Public functions"
        Public MustOverride Function create() As FileDocument
        Public MustOverride Sub saveToFile(ByVal iFromPgNr As Integer, ByVal iToPgNr As Integer, ByVal sFilename As String)
        Public MustOverride Sub saveToFile(ByVal sFilename As String)

#End Region

#Region "Public properties"
        ''' <summary>
        ''' Standard property used within all tagged objects of this library.
        ''' </summary>
        ''' <remarks>The setting of a new path/filename will erase the existing in memory content. 
        ''' DO NOT CHANGE THE SETTING DURING THE USAGE OF IT IN MEMORY!</remarks>
        Public Overridable Property Filename As String
            Get
                Return _theFilename
            End Get
            Set(ByVal sNewFilename As String)
                Call setFilename(sNewFilename)
            End Set
        End Property

        Public Overridable ReadOnly Property TheAppendedPages As List(Of SinglePageDoc)
            Get
                Return _lstSinglePages
            End Get
        End Property
#End Region

#Region "Public functions"
        ''' <summary>
        ''' This function will be used in case of the expected document output will be specified.
        ''' </summary>
        Public Shared Function create(ByVal fType As PreviewType) As FileDocument
            Dim theNewObj As FileDocument = Nothing
            Select Case fType
                Case PreviewType.Grafik
                    theNewObj = New TiffFileDocument

                Case PreviewType.Text
                    theNewObj = New PDFFileDocument

            End Select
            Return theNewObj
        End Function

        ''' <summary>
        ''' This function will generate a document object and assign the according filename. 
        ''' </summary>
        ''' <param name="sFilename">Full path and filename.</param>
        ''' <remarks>If the filetype could not be detected by the extension, a 'nothing' will be returned.</remarks>
        Public Shared Function create(ByVal sFilename As String) As FileDocument
            Dim theNewObj As FileDocument = Nothing
            Select Case Helper.getFileKind(sFilename)
                Case Helper.FileKind.Grafik
                    theNewObj = New TiffFileDocument

                Case Helper.FileKind.Text
                    theNewObj = New PDFFileDocument

                Case Else
                    theNewObj = Nothing
            End Select
            If theNewObj IsNot Nothing Then
                theNewObj.Filename = sFilename
            End If
            Return theNewObj
        End Function

        Public Overridable Sub setFilename(ByVal sNewFilename As String)
            _theFilename = sNewFilename
            _sFNameOnly = IO.Path.GetFileName(sNewFilename)
        End Sub

        Public Overridable Function makeXSplittedName(ByVal iIdx As Integer, _
                                                      ByVal sDestPathOnly As String, _
                                                      ByVal sPrefix As String) As String
            Dim sDocBasename As String = Path.Combine(sDestPathOnly, _
                                                      String.Format("{0}{1} ({2})", sPrefix, _sFNameOnly, iIdx))
            Dim sTotalFilename As String

            Dim iCounter As Integer = 0
            Do
                sTotalFilename = String.Format("{0} ({1}){2}", _
                                               sDocBasename, _
                                               IIf(iCounter = 0, "", iCounter.ToString), _
                                               DefaultExt)
                If Not File.Exists(sTotalFilename) Then Exit Do
                iCounter += 1
            Loop
            Return sTotalFilename
        End Function

        Public Overridable Sub appendPage(ByRef pgDoc As SinglePageDoc)
            Try
                _lstSinglePages.Add(pgDoc)
                _iPageCount += 1

            Catch ex As Exception
                Call Helper.ErrorMessage(ex, True)
                Throw
            End Try
        End Sub

        Public Overridable Sub saveToFile()
            Call saveToFile(Filename)
        End Sub

        Public Overridable Sub reset()
            _theFilename = ""
            _sFNameOnly = ""
            _iPageCount = 0

            For Each pgDoc In _lstSinglePages
                pgDoc.Dispose()
            Next

            _lstSinglePages.Clear()
        End Sub

#End Region

#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    reset()
                End If
            End If
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class

End Namespace
