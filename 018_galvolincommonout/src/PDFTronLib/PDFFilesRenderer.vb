' Shows and rotates the pages of an existing PDF for a preview, through a document object obtained
' from GeneralPDFLib in the constructor. The file named by Filename is opened lazily with Password
' by LoadFile, CountPages or a save, and each opening allocates a fresh per-page rotation array.
' Rotations are only recorded in memory and turned into render flags, so the file is untouched
' until SaveChangedFile writes them into the document and saves it. RenderPage reads the rotation
' array, so a file must have been opened before the first render.
Imports IOClasses = System.IO

Imports System.Drawing
Imports System.Threading

Imports PDFTron.Common
Imports PDFTron
Imports PDFTron.SDFLib
Imports PDFTron.PDFA
Imports PDFTron.Filters

Imports talrevik.central.routines
Imports talrevik.central.trace.utility
Imports talrevik.central.global.definitions
Imports talrevik.central.generic.output.Interfaces
Imports talrevik.central.generic.output.fileconversion.exceptions
Imports galvolin.common.contracts
Imports galvolin.common.out.PFDFilesRenderer


Namespace PDFTronLib

    Public Class PDFFilesRenderer
        Inherits PDFTronBased
        Implements IPreviewRenderer, IDisposable

#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant calls

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' Guard against a second call, so the document is closed and disposed at most once.
            If Not disposedValue Then
                If disposing Then
                    If Not (_pdfDoc Is Nothing) Then
                        ClosePDF()
                        _pdfDoc.Dispose()
                    End If
                End If
            End If
            disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region


        Public Property RenderTarget As EnumRenderTarget
        Public Property RenderParametersFlags As EnumRenderParametersFlags

        ''' <summary>
        ''' Created in the constructor and kept for the life of this renderer, so it is never
        ''' Nothing during normal use.
        ''' </summary>
        Private _pdfDoc As IExistingPDFFileDocument
        ''' <summary>
        ''' Cached page count: -1 means it must be read from the document, while the initial 0 makes
        ''' CountPages report 0 without opening anything until Filename is set.
        ''' </summary>
        Private m_iPagesCount As Integer = 0
        Private m_sFileName As String
        Private m_sPassword As String

        Private _factory As PFDFilesRendererFactory

        ''' <summary>
        ''' One entry per page holding a quarter-turn count from 0 to 3, where RotatePage moves
        ''' clockwise by +1.
        ''' </summary>
        Private _pageRotation() As Byte
        ''' <summary>
        ''' Number of pages whose stored rotation is not 0, kept in step by RotatePage and read by
        ''' Changed.
        ''' </summary>
        Private _countChanges As Integer

        Private Sub ClosePDF()
            If _pdfDoc.IsLoaded() Then
                _pdfDoc.Close()
            End If
        End Sub

        Private Function OpenPDF() As Boolean
            ' Any document already open is closed first, so reopening starts clean.
            ClosePDF()
            Try

                _pdfDoc.Open(m_sFileName)

                ' An encrypted file is usable only after CheckPassword accepts the stored
                ' password, so Password has to be set before opening.
                If (_pdfDoc.IsEncrypted() AndAlso Not _pdfDoc.CheckPassword(m_sPassword)) Then
                    ' Password is incorrect or not provided.
                    _pdfDoc.Close()
                    Return False
                End If

                ' CountPages is still -1 here and the document is now loaded, so it reads the real
                ' count; the new array discards every earlier rotation.
                _pageRotation = Array.CreateInstance(GetType(Byte), CountPages)
                Return True
            Catch e As Exception
                ' Open errors are traced and reported as False rather than thrown.
                Trace.ErrorMessage(e, True)
            End Try
            Return False

        End Function

        Public ReadOnly Property CountPages As Integer Implements IPreviewRenderer.CountPages

            Get

                Dim iResult As Integer = m_iPagesCount

                ' Only a negative cache triggers a load, so after Filename is set the first call
                ' opens the file and later calls return the cached number.
                If iResult < 0 Then

                    iResult = 0
                    If Not _pdfDoc.IsLoaded Then
                        OpenPDF()
                    End If
                    If _pdfDoc.IsLoaded Then
                        m_iPagesCount = _pdfDoc.CountPages


                        iResult = m_iPagesCount
                    End If

                End If

                Return iResult

            End Get

        End Property

        Public Property Filename() As String Implements IPreviewRenderer.Filename
            Get
                Return m_sFileName
            End Get
            Set(ByVal Value As String)
                ' A different name closes the current document, and the page count is invalidated
                ' in every case so the next CountPages reopens the file.
                If Not String.IsNullOrEmpty(m_sFileName) Then
                    If Not m_sFileName.Equals(Value) Then
                        ClosePDF()
                    End If
                End If
                m_sFileName = Value
                m_iPagesCount = -1
            End Set
        End Property

        Public Function GetPageSizePoints(ByVal page As Integer) As Size Implements IPreviewRenderer.GetPageSizePoints

            If _pdfDoc Is Nothing Then
                OpenPDF()
            End If


            Try
                Dim result As Size = _pdfDoc.GetPageSizePoints(page)


                ' A quarter turn swaps the sides, so a 595 x 842 page rotated clockwise reports
                ' 842 x 595, while a half turn keeps the original size.
                Select Case _pageRotation(page)
                    Case EnumPageRotation.RotationCCW, EnumPageRotation.RotationCW
                        result = New Size(result.Height, result.Width)
                    Case EnumPageRotation.RotationNone
                    Case EnumPageRotation.RotationUpsideDown
                End Select


                Return result

            Catch ex As Exception
                ' After tracing, the function ends without a Return and so yields an empty Size.
                Trace.ErrorMessage(ex, True)
            End Try

        End Function

        Public Sub RenderPage(ByVal page As Integer, ByVal graphics As System.Drawing.Graphics, ByVal destinationRectangle As System.Drawing.Rectangle) Implements IPreviewRenderer.RenderPage

            Dim renderParameter As EnumRenderParametersFlags

            ' Translates the stored quarter turns into the matching render flag, which is combined
            ' with the vector renderer flag below.
            Select Case _pageRotation(page)
                Case EnumPageRotation.RotationNone
                    renderParameter = EnumRenderParametersFlags.eRenderParameter_None
                Case EnumPageRotation.RotationCW
                    renderParameter = EnumRenderParametersFlags.eRenderParameter_Rotate90CW
                Case EnumPageRotation.RotationUpsideDown
                    renderParameter = EnumRenderParametersFlags.eRenderParameter_Rotate180
                Case EnumPageRotation.RotationCCW
                    renderParameter = EnumRenderParametersFlags.eRenderParameter_Rotate90CCW
            End Select


            ' The property is overwritten on every call, so it always carries the flags of the
            ' page rendered last.
            RenderParametersFlags = DefaultFlags Or renderParameter

            _RenderPage_(page, graphics, destinationRectangle)
        End Sub

        Private Sub _RenderPage_(page As Integer, graphics As Graphics, destinationRectangle As Rectangle)

            If Trace.clsDebug.RADebugFlag(XPtraceSysDebug.enterFunction) Then Trace.clsDebug.Monitor("_RenderPage_")

            Try

                If _pdfDoc Is Nothing Then
                    OpenPDF()
                End If

                _pdfDoc.RenderPage(page, graphics, destinationRectangle, RenderParametersFlags, RenderTarget)

            Catch ex As Exception
                Trace.ErrorMessage(ex, True)
                ' Rendering failures are traced and then rethrown wrapped in RAOutputException, so
                ' callers see a single exception type.
                Throw New galvolin.common.contracts.Exceptions.RAOutputException(ex.Message, ex)
            Finally
                If Trace.clsDebug.RADebugFlag(XPtraceSysDebug.leaveFunction) Then Trace.clsDebug.Monitor("_RenderPage_")

            End Try

        End Sub

        Private ReadOnly Property DefaultFlags() As EnumRenderParametersFlags
            Get
                Return EnumRenderParametersFlags.eRenderParameter_UseVectorRenderer
            End Get
        End Property

        Public Sub New(factory As PFDFilesRendererFactory)
            _factory = factory
            RenderTarget = EnumRenderTarget.eRenderTarget_Viewing
            RenderParametersFlags = DefaultFlags Or EnumRenderParametersFlags.eRenderParameter_None

            _pdfDoc = GeneralPDFLib.CreateExistingPDFFileDocumentInstance()

        End Sub

        Public Function GetFactory() As IPreviewRendererFactory Implements IPreviewRenderer.GetFactory
            Return _factory
        End Function

        Public Sub ReleaseInstance() Implements IPreviewRenderer.ReleaseInstance

            ' Clearing the name closes the current document and invalidates the page count before
            ' the instance is handed back to its factory.
            Filename = Nothing
            _factory.ReleaseInstance(Me)
        End Sub


        Public Event ExtractFile As IPreviewRenderer.ExtractFileEventHandler Implements IPreviewRenderer.ExtractFile

        Public ReadOnly Property Changed As Boolean Implements IPreviewRenderer.Changed
            Get
                Return If(_countChanges = 0, False, True)
            End Get

        End Property

        ''' <summary>
        ''' The result of OpenPDF is ignored, so a wrong password or a failed open leaves the
        ''' document unloaded without an error.
        ''' </summary>
        Public Sub LoadFile() Implements IPreviewRenderer.LoadFile
            If Not _pdfDoc.IsLoaded Then
                OpenPDF()
            End If
        End Sub

        Public Sub RotatePage(page As Integer, clockWise As Boolean) Implements IPreviewRenderer.RotatePage

            Dim newrotation As Integer = _pageRotation(page)

            If (clockWise) Then
                newrotation += 1
                ' Wraps in both directions: clockwise from 3 gives 0, counter-clockwise from 0
                ' gives 3.
                If newrotation = 4 Then
                    newrotation = 0
                End If
            Else
                newrotation -= 1
                If newrotation < 0 Then
                    newrotation = 3
                End If
            End If

            ' The counter changes only when a page leaves or returns to 0, so rotating a page
            ' clockwise and then back again takes it from 0 to 1 and back to 0.
            If _pageRotation(page) = 0 And Not newrotation = 0 Then
                _countChanges += 1
            End If
            If Not _pageRotation(page) = 0 And newrotation = 0 Then
                _countChanges -= 1
            End If
            _pageRotation(page) = newrotation
        End Sub

        Public Function SaveChangedFile(path As String) As String Implements IPreviewRenderer.SaveChangedFile

            Dim result As String
            Dim success As Boolean = False
            Try
                ' An IOException on the requested path makes the save retry at a fresh temporary
                ' file, and that path is returned instead; any other exception, or a failure on
                ' the retry, propagates to the caller.
                SaveFile(path)
                success = True

            Catch ioex As IOClasses.IOException
                Trace.ErrorMessage(ioex)
                path = IOClasses.Path.GetTempFileName
                SaveFile(path)

                success = True
            End Try

            If success Then
                ' After a successful save the change count is cleared so Changed reports False.
                _countChanges = 0
                result = path
            Else
                result = Nothing
            End If

            Return result
        End Function

        Private Sub SaveFile(path As String)
            LoadFile()
            For i = 0 To CountPages - 1
                Dim iChanges = 0
                ' Converts quarter turns to degrees, 90 for clockwise, 180 for upside down and -90
                ' for counter-clockwise, which are added to the rotation the page already has in
                ' the document.
                Select Case _pageRotation(i)
                    Case EnumPageRotation.RotationCW
                        iChanges = 90
                    Case EnumPageRotation.RotationUpsideDown
                        iChanges = 180
                    Case EnumPageRotation.RotationCCW
                        iChanges = -90
                    Case EnumPageRotation.RotationNone

                End Select

                If (Not iChanges = 0) Then
                    Dim oldrotation As Integer = _pdfDoc.GetPageRotation(i)
                    ' A page already at 90 whose stored rotation is clockwise is set to 180.
                    _pdfDoc.SetPageRotation(i, oldrotation + iChanges)
                End If

            Next
            _pdfDoc.Save(path)

        End Sub

        Public ReadOnly Property SupportsRotation As Boolean Implements IPreviewRenderer.SupportsRotation
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Read only while opening, so changing it does not reopen a document that is already
        ''' loaded.
        ''' </summary>
        Public Property Password As String
            Get
                Return Me.m_sPassword
            End Get
            Set(value As String)
                Me.m_sPassword = value
            End Set
        End Property

    End Class
End Namespace
