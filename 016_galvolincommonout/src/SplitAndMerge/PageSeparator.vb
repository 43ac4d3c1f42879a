' Classifies page images as separator pages by how much of each image is black or white, and uses
' those classifiers to split a multi-page document into several output documents.
' BlackAndWhitePart measures the black share whenever its image is assigned. BlackPageSeparator
' and WhitePageSeparator compare that share, or its white complement, against a percentage
' tolerance. GenericFileSplitter walks the pages of its source document and asks an optional
' remove-separator and an optional split-separator about each page's thumbnail. It collects the
' finished output documents in itself. A split runs as startSplit, then continueSplit again for
' any further source document that should keep filling the open output, then finalizeSplit.
Option Strict On
Imports System.IO
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging
Imports galvolin.common.xptrace

Namespace SplitAndMerge

#Region "class BlackAndWhitePart"
    ''' <summary>
    ''' Keeps an image together with its black and white shares. The shares are refreshed only
    ''' through the bitmapObj setter, so changing the image's pixels in place leaves them stale.
    ''' </summary>
    Public Class BlackAndWhitePart

#Region "members"

#Region "Public 'static' Member Variables "
        Protected Shared _xpTracer As xptrace.XPTrace = New xptrace.XPTrace("BlackAndWhitePart", contracts.XPtraceAssemblyDebug.debug_logOut)
#End Region
#Region "Public 'member' Variables"
        Private _theBitmapObj As Image = Nothing
        ''' <summary>
        ''' Fractions of the image area, set together by actualizeBW. White is always 1 minus black,
        ''' so every non-black colour counts as white.
        ''' </summary>
        Private _dRelWhitePart As Double = 0.0
        Private _dRelBlackPart As Double = 0.0
#End Region

#End Region

#Region "construction"
        Public Sub New()
        End Sub
#End Region

#Region "properties"

        Public Property bitmapObj As Image
            Get
                Return _theBitmapObj
            End Get
            Set(value As Image)
                _theBitmapObj = value
                ' Assigning the image immediately recomputes both shares; isSeperator(img) relies
                ' on this to measure the page it is given.
                actualizeBW()
            End Set
        End Property

        ''' <summary>
        ''' Percent form of the black share, e.g. a share of 0.75 reads as 75.
        ''' </summary>
        Public ReadOnly Property blackPartInPercent() As [Double]
            Get
                Return (_dRelBlackPart * 100)
            End Get
        End Property

        Public ReadOnly Property whitePartInPercent() As [Double]
            Get
                Return (_dRelWhitePart * 100)
            End Get
        End Property
#End Region

#Region "methods"

#Region "Public Methods"

#End Region

#Region "Public Static Method"

#End Region

#Region "Private Methods"

#End Region

#Region "Protected Methods"
        ''' <summary>
        ''' Divides the colour area reported for Color.Black by width times height. For a 1000 x 800
        ''' image with a reported black area of 600000, black is 0.75 (75 %) and white is 0.25 (25
        ''' %). Any exception, such as a missing image or one that is not a Bitmap, is reported
        ''' through Helper.ErrorMessage and leaves the previous shares unchanged.
        ''' </summary>
        Protected Sub actualizeBW()

            Try

                ' The area is a Double, so a zero-sized image gives NaN or infinity on division
                ' instead of raising an exception.
                Dim dFlaeche As Double = bitmapObj.Width * bitmapObj.Height
                Dim dColor As Double

                ' The processing instance is created on each call and is disposed by Using as soon
                ' as the area is known.
                Using imgProc As IImageProcessing = GeneralImageLib.createImageProcessingInstance("")
                    dColor = imgProc.calculateColorArea(CType(_theBitmapObj, Bitmap), Color.Black)
                End Using
                _dRelBlackPart = dColor / dFlaeche
                _dRelWhitePart = 1.0 - _dRelBlackPart

                Helper.logInfo(_xpTracer, Me, String.Format("BlackPart: {0}", _dRelBlackPart))

            Catch ex As Exception
                Helper.ErrorMessage(ex, True)
            End Try
        End Sub
#End Region

#End Region

    End Class
#End Region

#Region "DEFINITION BlackPageSeparator"
    ''' <summary>
    ''' Treats a page as a separator when its black share reaches the tolerance. The tolerance lives
    ''' in the settings dictionary under BPS_TOLERANCEINPERCENT_STR, so it can be reached both
    ''' through toleranceInPercent and as text through settingDictionary.
    ''' </summary>
    Public Class BlackPageSeparator
        Inherits BlackAndWhitePart
        Implements IPageSeparator

#Region "Public Constants "
        Public Const BPS_TOLERANCEINPERCENT_STR As String = "ToleranceInPercent"
        Public Const BPS_DEFAULT_TOLERANCE As Double = 60.0
#End Region

#Region "members"
        ''' <summary>
        ''' Same value as the lower clamp in the toleranceInPercent setter, although that setter
        ''' uses the literal 50 rather than this constant.
        ''' </summary>
        Public Const BPS_DEFAULT_MIN_TOLERANCE As Double = 50.0

        Protected _theSettingDictionary As Dictionary(Of String, Double) = New Dictionary(Of String, Double)
#End Region

#Region "events"
#End Region

#Region "construction"

        Public Sub New()
            ' Seeds the key so the toleranceInPercent getter finds it; without this line that
            ' getter would throw KeyNotFoundException.
            _theSettingDictionary(BPS_TOLERANCEINPERCENT_STR) = BPS_DEFAULT_TOLERANCE
        End Sub
#End Region

#Region "Property"
        Public Overridable Property toleranceInPercent As Double
            Get
                Return CType(_theSettingDictionary(BPS_TOLERANCEINPERCENT_STR), Double)
            End Get
            Set(value As Double)
                ' Clamps to 50..100: setting 40 stores 50, setting 120 stores 100, and setting 75
                ' stores 75.
                If value < 50 Then value = 50
                If value > 100 Then value = 100
                _theSettingDictionary(BPS_TOLERANCEINPERCENT_STR) = value
            End Set
        End Property
#End Region

#Region "methods"
        Public Overridable Function stringName() As String Implements IPageSeparator.stringName
            Return "Black Page Recognition Class"
        End Function

        Public Overridable Function isSeperator(ByVal sFilename As String) As Boolean Implements IPageSeparator.isSeperator
            Dim result As Boolean = False
            Dim bmp As Image = Nothing
            Try
                ' Loads the file into a Bitmap only for this test and disposes it in Finally. A
                ' load failure is reported and yields False.
                bmp = New Bitmap(sFilename)
                ' Calls the Overridable image overload, so in WhitePageSeparator this file
                ' overload applies the white test.
                result = isSeperator(bmp)
            Catch ex As Exception
                Helper.ErrorMessage(ex)
            Finally
                If bmp IsNot Nothing Then
                    bmp.Dispose()
                    bmp = Nothing
                End If
            End Try
            Return result
        End Function

        Public Overridable Function isSeperator(ByRef img As Image) As Boolean Implements IPageSeparator.isSeperator
            Dim result As Boolean = False
            Try
                Dim dTolerance As Double = toleranceInPercent

                ' Assigning bitmapObj recomputes the shares for this image before the comparison.
                ' With tolerance 60, a page that is 75 % or exactly 60 % black returns True (>=),
                ' and one that is 59 % black returns False.
                bitmapObj = img
                result = (blackPartInPercent >= dTolerance)

            Catch ex As Exception
                Helper.ErrorMessage(ex, True)
            Finally
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Uses the shares already measured on another BlackAndWhitePart without recomputing them,
        ''' so one measured page can be checked by several separators. This instance's own shares
        ''' stay untouched.
        ''' </summary>
        Public Overridable Function isSeperator(ByRef bawp As BlackAndWhitePart) As Boolean Implements IPageSeparator.isSeperator
            Dim result As Boolean = False
            Try
                Dim dTolerance As Double = toleranceInPercent

                result = (bawp.blackPartInPercent >= dTolerance)

            Catch ex As Exception
                Helper.ErrorMessage(ex, True)
            Finally

            End Try
            Return result
        End Function

#End Region

#Region "IPageSeparator"
        ''' <summary>
        ''' Text access to the settings by key. Reading an unknown key throws KeyNotFoundException.
        ''' Writing accepts any key, stores 0 when the text does not parse as a Double (for example
        ''' "abc"), parses by the current culture, and bypasses the 50..100 clamp of
        ''' toleranceInPercent.
        ''' </summary>
        Public Overridable Property settingDictionary(ByVal sSettingName As String) As String
            Get
                Return _theSettingDictionary(sSettingName).ToString()
            End Get
            Set(ByVal value As String)

                Dim dValue As Double
                Double.TryParse(value, dValue)

                _theSettingDictionary(sSettingName) = dValue
            End Set
        End Property
#End Region
    End Class
#End Region

#Region "WHITE PAGE SEP"
    ''' <summary>
    ''' Applies the same comparisons to the white share instead of the black one. Its tolerance is
    ''' held in its own unclamped field, so the dictionary entry of 60 written by the base
    ''' constructor stays in place and is what settingDictionary reports, while the comparisons here
    ''' use the field.
    ''' </summary>
    Public Class WhitePageSeparator
        Inherits BlackPageSeparator

#Region "constants"
        Public Const WPS_DEFAULT_TOLERANCE As Double = 99.0
#End Region

#Region "members"
        ''' <summary>
        ''' The constructor replaces the initial value 95 with WPS_DEFAULT_TOLERANCE, so new
        ''' instances start at 99.
        ''' </summary>
        Private _dWhiteToleranceInPercent As Double = 95


#End Region

#Region "construction"
        Public Sub New()
            toleranceInPercent = WPS_DEFAULT_TOLERANCE
        End Sub
#End Region

#Region "methods"
        Public Overrides Function stringName() As String
            Return "White Page Recognition Class"
        End Function

        Public Overrides Function isSeperator(ByRef img As Image) As Boolean
            Dim result As Boolean = False

            Try
                Dim dTolerance As Double = toleranceInPercent

                bitmapObj = img
                ' With the default of 99, a page that is 99.5 % white is a separator and one that
                ' is 98 % white is not.
                result = (whitePartInPercent >= dTolerance)

            Catch ex As Exception
                Helper.ErrorMessage(ex, True)
            Finally
            End Try

            Return result
        End Function

        Public Overrides Function isSeperator(ByRef bawp As BlackAndWhitePart) As Boolean
            Dim result As Boolean = False
            Try
                Dim dTolerance As Double = toleranceInPercent

                result = (bawp.whitePartInPercent >= dTolerance)
            Catch ex As Exception
                Helper.ErrorMessage(ex, True)
            Finally
            End Try


            Return result
        End Function

#End Region

#Region "Property"
        Public Overrides Property toleranceInPercent As Double
            Get
                Return _dWhiteToleranceInPercent
            End Get
            Set(value As Double)
                _dWhiteToleranceInPercent = value
            End Set
        End Property
#End Region

    End Class
#End Region

#Region "splitter"
    ''' <summary>
    ''' Holds the output documents of a split. Each one is added when a split page or finalizeSplit
    ''' closes it.
    ''' </summary>
    Friend Class GenericFileSplitter
        Inherits List(Of FileDocument)
        Implements IDisposable

#Region "Public Constants "
        Public Const DASM_THUMBNAIL_SIZE_PERCENT As Double = 25
#End Region

#Region "members"
        Private _fileDocument As FileDocument
        Private _destinationPath As String
        Private _outFilenamePrefix As String
        Private _theSplitSeparatorObj As IPageSeparator
        Private _theRemoveSeparatorObj As IPageSeparator
        Private _thumbnailSizeFactor As Double

        Protected _theRemovePageSeparator As IPageSeparator = Nothing
        Protected _theSplitSeparator As IPageSeparator = Nothing
        Protected _theLastFileDoc As FileDocument = Nothing

#End Region

#Region "construction"
        ''' <summary>
        ''' Disposes every collected output before emptying the list. Because it Shadows rather than
        ''' overrides, a call made through a List(Of FileDocument) reference runs the base Clear and
        ''' disposes nothing.
        ''' </summary>
        Public Shadows Sub Clear()

            For Each fd As FileDocument In Me
                fd.Dispose()
            Next
            MyBase.Clear()
        End Sub
#End Region

#Region "properties"
        Public Overridable Property fileDocument As FileDocument
            Get
                Return _fileDocument
            End Get
            Set(ByVal value As FileDocument)
                _fileDocument = value
            End Set
        End Property

        Public Overridable Property destinationPath As String
            Get
                Return _destinationPath
            End Get
            Set(ByVal value As String)
                _destinationPath = value
            End Set
        End Property

        Public Overridable Property outFilenamePrefix As String
            Get
                Return _outFilenamePrefix
            End Get
            Set(ByVal value As String)
                _outFilenamePrefix = value
            End Set
        End Property

        Public Overridable Property theSplitSeparatorObj() As IPageSeparator
            Get
                Return _theSplitSeparatorObj
            End Get
            Set(ByVal value As IPageSeparator)
                _theSplitSeparatorObj = value
            End Set
        End Property

        Public Overridable Property theRemoveSeparatorObj() As IPageSeparator
            Get
                Return _theRemoveSeparatorObj
            End Get
            Set(ByVal value As IPageSeparator)
                _theRemoveSeparatorObj = value
            End Set
        End Property

        Public Overridable Property thumbnailSizeFactor() As [Double]
            Get
                Return _thumbnailSizeFactor
            End Get
            Set(ByVal value As Double)
                _thumbnailSizeFactor = value
            End Set
        End Property
#End Region

#Region "methods"
        Public Overridable Sub startSplit()
            ' Drops any output left open by an earlier run, so the first kept page starts a new
            ' document.
            _theLastFileDoc = Nothing
            continueSplit()
        End Sub

        ''' <summary>
        ''' Walks every page of fileDocument from the first, tests its thumbnail and routes the
        ''' page. Remove-separator pages are dropped. Split-separator pages close the open output
        ''' and are dropped as well. All other pages go into the open output, which is created when
        ''' needed. The open output survives the call. For pages A, split, B, C this yields a closed
        ''' document holding A, named from page number 1, and an open document holding B and C,
        ''' named from page number 3.
        ''' </summary>
        Public Overridable Sub continueSplit()
            Try

                Dim singlePage As SinglePageDoc
                Dim imgSP As Image

                For i As Integer = 0 To fileDocument.PageCount - 1
                    singlePage = fileDocument.Page(i)
                    imgSP = singlePage.getThumbnail(thumbnailSizeFactor)

                    ' The remove test comes first, so a page that both tests accept is only
                    ' removed and does not split.
                    If theRemoveSeparatorObj IsNot Nothing AndAlso theRemoveSeparatorObj.isSeperator(imgSP) Then

                    ElseIf theSplitSeparatorObj IsNot Nothing AndAlso theSplitSeparatorObj.isSeperator(imgSP) Then
                        ' A run of consecutive split pages closes only one output, because the
                        ' open output is Nothing after the first of them.
                        If _theLastFileDoc IsNot Nothing Then
                            Add(_theLastFileDoc)
                            _theLastFileDoc.saveToFile()
                        End If
                        _theLastFileDoc = Nothing
                    Else
                        If _theLastFileDoc Is Nothing Then
                            _theLastFileDoc = fileDocument.create()
                            ' The 1-based number of the first page placed in this output is passed
                            ' to makeXSplittedName.
                            _theLastFileDoc.Filename = _theLastFileDoc.makeXSplittedName(i + 1, Me.destinationPath, Me.outFilenamePrefix)
                        End If
                        _theLastFileDoc.appendPage(singlePage)
                    End If
                    ' Only the SinglePageDoc is appended, so its thumbnail can be disposed once
                    ' the page is routed.
                    imgSP.Dispose()
                    imgSP = Nothing
                Next

            Catch ex As Exception
                Helper.ErrorMessage(ex, True)
                ' After logging, the exception is rethrown so the caller learns the split stopped
                ' partway; pages handled so far stay in the open output or in the list.
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Saves and collects the output that is still open; without this call the pages after the
        ''' last split page are never written. Errors are reported but not rethrown.
        ''' </summary>
        Public Overridable Sub finalizeSplit()
            Try
                If _theLastFileDoc IsNot Nothing Then
                    _theLastFileDoc.saveToFile()
                    Add(_theLastFileDoc)
                    _theLastFileDoc = Nothing
                End If
            Catch ex As Exception
                Helper.ErrorMessage(ex)
            End Try
        End Sub

        Private Function thumbnailCallback() As Boolean
            Return False

        End Function
#End Region

#Region "construction"
        Public Sub New()
            ' Both protected fields are still Nothing here, so a new splitter has no separators,
            ' and with none set every page ends up in one output.
            theSplitSeparatorObj = _theSplitSeparator
            theRemoveSeparatorObj = _theRemovePageSeparator
            fileDocument = Nothing
            ' Thumbnails are requested with factor 25; getThumbnail decides what the factor means.
            thumbnailSizeFactor = DASM_THUMBNAIL_SIZE_PERCENT
        End Sub
#End Region

#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    ' Disposing the splitter also disposes every collected output document through
                    ' the shadowing Clear.
                    Clear()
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
#End Region

End Namespace
