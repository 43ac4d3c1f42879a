' Holds one value made of three parts (Weg, Richtung and Kuerzel), each kept in its own component
' object whose PropertyChanged events are forwarded as this object's PropertyChanged after an
' auto-correction step. Values round-trip through a string: the storing form joins the three
' parts' storing values with ";". Parsing accepts either that form, recognised by ";@", or an
' older key format decoded through DKSDefinition. getImageI measures a bitmap size from the font
' and the parts' minimum sizes, then getImageII draws the parts' images or text centred into it.
' Bitmaps are cached in one shared, lock-guarded dictionary that is emptied when the shared
' DKSKeyCollection raises Changed or when the shared life-cycle instance is disposed.
Imports System.ComponentModel
Imports System.Drawing

Imports galvolin.common.ramain


Namespace Data


  Public Class CDKSVonAnValue
    Implements INotifyPropertyChanged, IDisposable

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As ComponentModel.PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Evaluated once at type initialisation; true when the reported zoom factor exceeds 100.
    ''' getImageII uses it to decide whether the Richtung image is centred or drawn at the top edge.
    ''' </summary>
    Private Shared _bNot100PercentZoom As Boolean = Val(getScreenZoomFactor()) > 100

    ''' <summary>
    ''' isNewFormat treats any string containing this sequence as the new format. TheStoringValue
    ''' joins its parts with a plain ";", so the sequence appears in a stored value only when a
    ''' following part's storing value begins with "@".
    ''' </summary>
    Private Const C_VALUE_DELIMITER As String = ";@"
    Private Const C_STORING_PREFIX As String = "@"

    ''' <summary>
    ''' Shared WithEvents reference, so _dksKeyCol_Changed runs for the singleton's Changed event no
    ''' matter how many instances exist.
    ''' </summary>
    Private Shared WithEvents _dksKeyCol As DKSKeyCollection = DKSKeyCollection.Instance

    ''' <summary>
    ''' The component fields are WithEvents, so each time one is replaced (reset, setValue, the
    ''' parsers), the handlers at the end of the class move to the new object.
    ''' </summary>
    Protected WithEvents _theRichtung As CDKSRichtung
    Protected WithEvents _theWeg As CDKSWeg
    Protected WithEvents _theKuerzel As CDKSKuerzel

    ''' <summary>
    ''' A single lock object serialises every read and write of the shared image cache across all
    ''' instances.
    ''' </summary>
    Private Shared _dicImageCacheLock As Object = New Object
    Private Shared _dicImageCache As Dictionary(Of String, Image) = New Dictionary(Of String, Image)


#Region "Public Props and Methods"


    ''' <summary>
    ''' Every part starts from its parameterless constructor; isNone compares against exactly this
    ''' state.
    ''' </summary>
    Public Sub New()
      reset()

    End Sub

    Public Sub New(eWeg As TEnumDKSWeg, eEingangAusgang As EingangAusgangModi, sKuerzel As String)
      _theRichtung = New CDKSRichtung(eEingangAusgang)
      _theWeg = New CDKSWeg(eWeg)
      _theKuerzel = New CDKSKuerzel(sKuerzel)

    End Sub

    Public Sub New(sInternalformat As String)
      setValueAsString(sInternalformat)

    End Sub

    ''' <summary>
    ''' New component objects are built from the passed values, so this instance never shares
    ''' components, or their events, with the caller; a Nothing argument raises
    ''' NullReferenceException.
    ''' </summary>
    Public Sub New(oWeg As CDKSWeg, oRichtung As CDKSRichtung, oKuerzel As CDKSKuerzel)
      _theWeg = New CDKSWeg(oWeg.TheValue)
      _theRichtung = New CDKSRichtung(oRichtung.TheValue)
      _theKuerzel = New CDKSKuerzel(oKuerzel.TheValue)

    End Sub

    ''' <summary>
    ''' Copy constructor: Nothing gives the default state instead of failing.
    ''' </summary>
    Public Sub New(oValue As CDKSVonAnValue)
      If oValue IsNot Nothing Then
        _theWeg = New CDKSWeg(oValue.TheWeg.TheValue)
        _theRichtung = New CDKSRichtung(oValue.TheRichtung.TheValue)
        _theKuerzel = New CDKSKuerzel(oValue.TheKuerzel.TheValue)

      Else
        reset()
      End If
    End Sub

    ''' <summary>
    ''' The setter re-parses the string and may replace the component objects; the getter returns
    ''' the same text as TheStoringValue.
    ''' </summary>
    Public Property TheValue() As String
      Get
        Return TheStoringValue

      End Get
      Set(value As String)
        setValueAsString(value)

      End Set
    End Property

    ''' <summary>
    ''' The setter copies the value into the existing component rather than replacing the reference,
    ''' so references obtained from the getter stay current; Nothing is ignored.
    ''' </summary>
    Public Property TheWeg() As CDKSWeg
      Get
        Return _theWeg
      End Get
      Set(value As CDKSWeg)
        If value IsNot Nothing Then
          _theWeg.TheValue = value.TheValue
        End If

      End Set
    End Property

    Public Property TheRichtung() As CDKSRichtung
      Get
        Return _theRichtung
      End Get
      Set(value As CDKSRichtung)
        If value IsNot Nothing Then
          _theRichtung.TheValue = value.TheValue
        End If

      End Set
    End Property

    Public Property TheKuerzel() As CDKSKuerzel
      Get
        Return _theKuerzel
      End Get
      Set(value As CDKSKuerzel)
        If value IsNot Nothing Then
          _theKuerzel.TheValue = value.TheValue
        End If

      End Set
    End Property

    Public ReadOnly Property TheDisplayValue() As String
      Get
        Return ToString()

      End Get
    End Property

    ''' <summary>
    ''' Always Nothing; rendered images come from getImageI and getImageII instead.
    ''' </summary>
    Public ReadOnly Property TheDisplayImage() As Image
      Get
        Return Nothing

      End Get
    End Property

    ''' <summary>
    ''' A Richtung description equal to the Kuerzel description (ignoring case) is dropped, and
    ''' blanks are inserted only between non-empty pieces. Example: Weg "A", Richtung "x", Kuerzel
    ''' "X" gives "A X", and all-empty parts give "".
    ''' </summary>
    Public ReadOnly Property TheDescription() As String
      Get
        Dim sRichtung As String = TheRichtung.TheDescription
        Dim sKuerzel As String = TheKuerzel.TheDescription

        If sRichtung.ToLower().Equals(sKuerzel.ToLower()) Then
          sRichtung = String.Empty
        End If

        Dim sBlank As String = String.Empty
        Dim sWeg As String = TheWeg.TheDescription
        If sWeg.Length > 0 AndAlso sRichtung.Length > 0 Then sBlank = " "

        Dim sDKSVon As String = sWeg & sBlank & sRichtung

        sBlank = String.Empty
        If sDKSVon.Length > 0 AndAlso sKuerzel.Length > 0 Then sBlank = " "

        Return sDKSVon & sBlank & sKuerzel
      End Get
    End Property

    Public ReadOnly Property TheStoringValue() As String
      Get
        Return TheWeg.TheStoringValue & ";" & TheRichtung.TheStoringValue & ";" & TheKuerzel.TheStoringValue
      End Get
    End Property


    ''' <summary>
    ''' Both colours are stored on the Kuerzel part, and they feed the image cache key as well as
    ''' the drawing in getImageII.
    ''' </summary>
    Public Property TheDisplayForeColor() As Color
      Get
        Return TheKuerzel.TheDisplayForeColor
      End Get
      Set(value As Color)
        TheKuerzel.TheDisplayForeColor = value
      End Set
    End Property

    Public Property TheDisplayBackColor() As Color
      Get
        Return TheKuerzel.TheDisplayBackColor
      End Get
      Set(value As Color)
        TheKuerzel.TheDisplayBackColor = value
      End Set
    End Property

    ''' <summary>
    ''' Builds a fresh default instance on each call and compares storing strings, so the result
    ''' follows whatever the parts' default constructors produce.
    ''' </summary>
    Public ReadOnly Property isNone() As Boolean
      Get
        Dim oNone As New CDKSVonAnValue
        Return TheValue.Equals(oNone.TheValue)
      End Get
    End Property


#Region "Internals"


    ''' <summary>
    ''' Concatenated widest texts; getImageI measures this string to find the bitmap width.
    ''' </summary>
    Friend ReadOnly Property TheWidestValueText() As String
      Get
        Return TheWeg.TheWidestValueText & TheRichtung.TheWidestValueText & TheKuerzel.TheWidestValueText
      End Get
    End Property


    ''' <summary>
    ''' Widths add up because the parts sit side by side, while the height below is the largest of
    ''' the three.
    ''' </summary>
    Friend ReadOnly Property TheMinWidthInPixel() As Integer
      Get
        Return TheWeg.TheMinWidthInPixel + TheRichtung.TheMinWidthInPixel + TheKuerzel.TheMinWidthInPixel
      End Get
    End Property

    Friend ReadOnly Property TheMinHeightInPixel() As Integer
      Get
        Dim iMinHeight As Integer = TheWeg.TheMinHeightInPixel

        iMinHeight = CInt(RARuntime.Instance.RAMaximum(iMinHeight, TheRichtung.TheMinHeightInPixel))
        iMinHeight = CInt(RARuntime.Instance.RAMaximum(iMinHeight, TheKuerzel.TheMinHeightInPixel))

        Return iMinHeight
      End Get
    End Property

#End Region


#Region "Methods"


    ''' <summary>
    ''' A part equal to its none value contributes one blank; for example, all parts none gives
    ''' three blanks.
    ''' </summary>
    Public Overrides Function ToString() As String
      Dim sConc As String = String.Empty

      If TheWeg.TheValue = TheWeg.TheNoneValue Then
        sConc = " "
      Else
        sConc = TheWeg.TheDisplayValue
      End If

      If TheRichtung.TheValue = TheRichtung.TheNoneValue Then
        sConc &= " "
      Else
        sConc &= TheRichtung.TheDisplayValue
      End If

      If TheKuerzel.TheValue = TheKuerzel.TheNoneValue Then
        sConc &= " "
      Else
        sConc &= TheKuerzel.TheDisplayValue
      End If

      Return sConc
    End Function

    ''' <summary>
    ''' Two values are equal when all three component TheValues match; any other type or Nothing
    ''' gives False.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
      Dim bEquals As Boolean

      Dim oVon As CDKSVonAnValue = TryCast(obj, CDKSVonAnValue)

      If oVon Is Nothing Then
        bEquals = False
      Else
        bEquals = (TheWeg.TheValue = oVon.TheWeg.TheValue) AndAlso
                  (TheRichtung.TheValue = oVon.TheRichtung.TheValue) AndAlso
                  (TheKuerzel.TheValue = oVon.TheKuerzel.TheValue)
      End If

      Return bEquals
    End Function

    Public Overridable Sub reset()
      _theRichtung = New CDKSRichtung
      _theWeg = New CDKSWeg
      _theKuerzel = New CDKSKuerzel
    End Sub

    Public Sub setValue(oValue As CDKSVonAnValue)
      If oValue IsNot Nothing Then
        _theWeg = New CDKSWeg(oValue.TheWeg.TheValue)
        _theRichtung = New CDKSRichtung(oValue.TheRichtung.TheValue)
        _theKuerzel = New CDKSKuerzel(oValue.TheKuerzel.TheValue)

      Else
        reset()
      End If
    End Sub

    Overridable Sub setValueAsString(sInternalFormat As String)
      If isNewFormat(sInternalFormat) Then
        setValueAsStringNew(sInternalFormat)

      Else
        setValueAsStringOld(sInternalFormat)

      End If
    End Sub

    ''' <summary>
    ''' Fills only the parts that are still none from oValue and keeps the rest. Example: Weg set
    ''' and Richtung none takes only oValue's Richtung and Kuerzel where those are none here; a
    ''' Nothing oValue raises NullReferenceException.
    ''' </summary>
    Public Sub combineValue(oValue As CDKSVonAnValue)
      If TheWeg.isNone Then
        TheWeg.TheValue = oValue.TheWeg.TheValue
      End If
      If TheRichtung.isNone Then
        TheRichtung.TheValue = oValue.TheRichtung.TheValue
      End If
      If TheKuerzel.isNone Then
        TheKuerzel.TheValue = oValue.TheKuerzel.TheValue
      End If

    End Sub

    ''' <summary>
    ''' DKSDefinition decides whether the Richtung/Kuerzel pair needs correcting. When it reports a
    ''' correction, the values held in the locals after the call are copied into the existing
    ''' components through the property setters.
    ''' </summary>
    Public Overridable Function autoCorrectAssigment() As Boolean
      Dim bCorrected As Boolean

      Dim eRichtung As EingangAusgangModi = TheRichtung.TheValue
      Dim sKuerzel As String = TheKuerzel.TheValue
      bCorrected = DKSDefinition.autoCorrectAssignment(eRichtung, sKuerzel)

      If bCorrected Then
        TheRichtung = New CDKSRichtung(eRichtung)
        TheKuerzel = New CDKSKuerzel(sKuerzel)
      End If

      Return bCorrected
    End Function

    Public Overridable Function isFullSet() As Boolean
      Return True
    End Function

    ''' <summary>
    ''' provides backward compatibility!!! (if possible)
    ''' </summary>
    Public Overridable Function getImageI(sFontname As String, _
                                          dFontSize As Single, _
                                          iStyle As Integer, _
                                         bCaching As Boolean) _
                                      As Image


      ' Works out a bitmap size from the font and the parts' minimum sizes, then delegates all
      ' drawing and caching to getImageII.
      Dim oImage As Image = Nothing
      Dim oGraphics As Graphics = Nothing
      Dim oFont As Font = Nothing
      Dim oBitmap As Image = Nothing

      Try

        Dim sizeF As Single = dFontSize
        Dim sFontn As String = "MS Sans Serif"
        Dim fStyle As FontStyle = CType(iStyle, FontStyle)

        If Not String.IsNullOrEmpty(sFontname) Then
          sFontn = sFontname
        End If

        oFont = New Font(sFontn, sizeF, fStyle)

        Dim iDimHeight As Integer
        Dim iDimWidth As Integer

        ' This small bitmap exists only to obtain a Graphics for measuring, and it is disposed in
        ' Finally.
        oBitmap = New Bitmap(10, 10)
        oGraphics = Graphics.FromImage(oBitmap)
        oGraphics.PageUnit = GraphicsUnit.Pixel

        ' The sample string contains glyphs that reach both above and below the line, so its
        ' height covers any text. Adding 0.5 before CInt rounds the result: a height of 13.4
        ' becomes 14.
        iDimHeight = CInt(oGraphics.MeasureString("jÄ|Ü", oFont).Height + 0.5F)
        iDimWidth = CInt(oGraphics.MeasureString(TheWidestValueText, oFont).Width + 0.5F)
        ' The measured size never falls below the parts' own minimum sizes.
        iDimHeight = CInt(RARuntime.Instance.RAMaximum(iDimHeight, TheMinHeightInPixel))
        iDimWidth = CInt(RARuntime.Instance.RAMaximum(iDimWidth, TheMinWidthInPixel))

        iDimHeight += 0
        ' Two pixels of extra width; the height is left unchanged.
        iDimWidth += 2

        oImage = getImageII(iDimWidth, iDimHeight, sFontn, sizeF, CInt(fStyle), bCaching)

      Catch exp As System.Exception
        ' On failure the error is reported and Nothing is returned.
        ErrorMessage(exp, True)

      Finally
        If oGraphics IsNot Nothing Then oGraphics.Dispose()
        If oFont IsNot Nothing Then oFont.Dispose()
        If oBitmap IsNot Nothing Then oBitmap.Dispose()
      End Try

      Return oImage

    End Function

    ''' <summary>
    ''' Returns a cached bitmap when caching is on and the key is present. Otherwise it measures
    ''' each part as its own image or as text, centres the whole row, draws it and caches the
    ''' result.
    ''' </summary>
    Public Overridable Function getImageII(xDim As Integer, yDim As Integer, sFontname As String, dFontSize As Single, iStyle As Integer, bCaching As Boolean) As Image
      Dim oImageHit As Image = Nothing
      Dim oImage As Image = Nothing
      Dim oGraphics As Graphics = Nothing
      Dim oFont As Font = Nothing
      Dim oBrush As Brush = Nothing
      Dim oBitmap As Image = Nothing
      Dim sTextHit As String = String.Empty
      Dim bCacheKey As Boolean = False

      Try

        Dim sFontn As String = "MS Sans Serif"

        If Not String.IsNullOrEmpty(sFontname) Then
          sFontn = sFontname
        End If

        ' The key contains TheDisplayValue rather than the storing value, so values that display
        ' the same with the same colours, size and font share one image.
        Dim sImageKey As String = createImageKey(TheDisplayForeColor, TheDisplayBackColor, xDim, yDim, sFontn, dFontSize, iStyle)

        ' A hit returns the cached object itself, which resetImageCache later disposes, so callers
        ' must not dispose it. Returning inside SyncLock releases the lock.
        SyncLock _dicImageCacheLock
          If _dicImageCache IsNot Nothing Then
            If bCaching Then
              If _dicImageCache.ContainsKey(sImageKey) Then
                oImageHit = _dicImageCache(sImageKey)
                Return oImageHit
              End If
            End If

            ' Set only when the dictionary existed at lookup; the insertion below requires it.
            bCacheKey = True
          End If
        End SyncLock

        Dim sizeF As Single = dFontSize
        Dim fStyle As FontStyle = CType(iStyle, FontStyle)
        oFont = New Font(sFontn, sizeF, fStyle)

        oBitmap = New Bitmap(xDim, yDim)
        oGraphics = Graphics.FromImage(oBitmap)
        oGraphics.PageUnit = GraphicsUnit.Pixel

        oGraphics.Clear(TheDisplayBackColor)

        Dim sizeO As SizeF

        Dim iWidth As Integer = 0
        Dim iDimHeight As Integer = 0

        Dim iKuerzelDimWidth As Integer

        Dim imgWegKlein As Image
        Dim imgRichtungKlein As Image

        Dim iWegKleinDimWidth As Integer
        Dim iRichtungKleinDimWidth As Integer

        imgWegKlein = Nothing
        imgRichtungKlein = Nothing

        iKuerzelDimWidth = 0

        Dim sKuerzel As String

        Dim iTextDimWidth As Integer
        Dim xPosDraw As Integer
        Dim sFulltext As String

        'first we will meassure the whole string
        iKuerzelDimWidth = 0

        iWegKleinDimWidth = 0
        iRichtungKleinDimWidth = 0

        iTextDimWidth = 0

        'WEG
        imgWegKlein = TheWeg.getTheDisplayImage(CInt(RARuntime.Instance.RAMinimum(xDim, yDim)))

        If imgWegKlein IsNot Nothing Then
          iWegKleinDimWidth = imgWegKlein.Width
          iDimHeight = CInt(RARuntime.Instance.RAMaximum(imgWegKlein.Height, iDimHeight))
        Else
          ' getValueForDrawing turns empty text into a blank, so even an empty part gets a
          ' measurable width.
          sizeO = oGraphics.MeasureString(getValueForDrawing(TheWeg.TheDisplayValue), oFont)
          iWegKleinDimWidth = CInt(sizeO.Width + 0.5F)
          iDimHeight = CInt(RARuntime.Instance.RAMaximum(CInt(sizeO.Height + 0.5F), iDimHeight))
        End If

        iTextDimWidth += iWegKleinDimWidth


        'RICHTUNG
        imgRichtungKlein = TheRichtung.getTheDisplayImage(CInt(RARuntime.Instance.RAMinimum(xDim, yDim)))

        If imgRichtungKlein IsNot Nothing Then
          iRichtungKleinDimWidth = imgRichtungKlein.Width
          iDimHeight = CInt(RARuntime.Instance.RAMaximum(imgRichtungKlein.Height, iDimHeight))
        Else
          sizeO = oGraphics.MeasureString(getValueForDrawing(TheRichtung.TheDisplayValue), oFont)
          iRichtungKleinDimWidth = CInt(sizeO.Width + 0.5F)
          iDimHeight = CInt(RARuntime.Instance.RAMaximum(CInt(sizeO.Height + 0.5F), iDimHeight))
        End If

        iTextDimWidth += iRichtungKleinDimWidth


        'KUERZEL
        If TheRichtung.TheValue = EingangAusgangModi.Ausgang Then
          sKuerzel = getValueForDrawing(String.Empty)
        Else
          sKuerzel = getValueForDrawing(TheKuerzel.TheDisplayValue)
        End If

        sizeO = oGraphics.MeasureString(sKuerzel, oFont)
        iKuerzelDimWidth = CInt(sizeO.Width + 0.5F)
        iDimHeight = CInt(RARuntime.Instance.RAMaximum(CInt(sizeO.Height + 0.5F), iDimHeight))

        iTextDimWidth += iKuerzelDimWidth

        'now we will assign the strings to pieces, while paiting them
        'first we will paint the units, then the text
        iWidth = CInt(xDim - iTextDimWidth) \ 2
        iDimHeight = CInt(yDim - iDimHeight) \ 2
        xPosDraw = 0

        sFulltext = String.Empty

        oBrush = New SolidBrush(TheDisplayForeColor)

        oGraphics.TextRenderingHint = Drawing.Text.TextRenderingHint.SingleBitPerPixelGridFit
        ' Text contrast is raised from its current value; for example, 4 becomes 9.
        oGraphics.TextContrast = oGraphics.TextContrast * 2 + 1


        'WEG
        If imgWegKlein IsNot Nothing Then
          oGraphics.DrawImage(imgWegKlein, iWidth, CInt(yDim - imgWegKlein.Height) \ 2)
          iWidth += iWegKleinDimWidth

        Else
          sFulltext &= getValueForDrawing(TheWeg.TheDisplayValue)
          xPosDraw += iWegKleinDimWidth
        End If


        'RICHTUNG
        If imgRichtungKlein IsNot Nothing Then
          ' Pending Weg text is drawn before the Richtung image so that it appears to the left of
          ' it.
          If sFulltext.Length > 0 Then
            oGraphics.DrawString(sFulltext, oFont, oBrush, iWidth, iDimHeight)
            iWidth += xPosDraw
            xPosDraw = 0
            sFulltext = String.Empty
          End If

          ' At a zoom other than 100, the whole Richtung image is drawn at y 0 via a pixel source
          ' rectangle instead of being centred vertically.
          If _bNot100PercentZoom Then
            Dim oRect As New Rectangle(0, 0, imgRichtungKlein.Width, imgRichtungKlein.Height)
            oGraphics.DrawImage(imgRichtungKlein, iWidth, 0, oRect, GraphicsUnit.Pixel)
          Else
            oGraphics.DrawImage(imgRichtungKlein, iWidth, CInt(yDim - imgRichtungKlein.Height) \ 2)
          End If

          iWidth += iRichtungKleinDimWidth

        Else
          sFulltext &= getValueForDrawing(TheRichtung.TheDisplayValue)
          xPosDraw += iRichtungKleinDimWidth
        End If


        'KUERZEL
        If Not String.IsNullOrEmpty(sKuerzel) Then
          sFulltext &= sKuerzel
          xPosDraw += iKuerzelDimWidth
        End If

        If sFulltext.Length > 0 Then
          oGraphics.DrawString(sFulltext, oFont, oBrush, iWidth, iDimHeight)
        End If
        iWidth += xPosDraw
        xPosDraw = 0

        ' Once assigned, the bitmap is the result and Finally no longer disposes it.
        oImage = oBitmap

        ' If another call cached the same key between the two locks, Add throws. The error is
        ' reported, but the freshly drawn bitmap is still returned, uncached.
        SyncLock _dicImageCacheLock
          If bCaching Then
            If bCacheKey Then
              _dicImageCache.Add(sImageKey, oImage)
            End If
          End If
        End SyncLock


      Catch exp As System.Exception
        ErrorMessage(exp, True)

      Finally
        If oGraphics IsNot Nothing Then oGraphics.Dispose()
        If oBrush IsNot Nothing Then oBrush.Dispose()
        If oFont IsNot Nothing Then oFont.Dispose()
        ' The bitmap is disposed only when no result was produced.
        If oImage Is Nothing And oBitmap IsNot Nothing Then oBitmap.Dispose()

      End Try

      Return oImage

    End Function

#End Region


#End Region


#Region "Prot. Props and Methods"


    ''' <summary>
    ''' Cached images are disposed before the entries are cleared, so any image handed out earlier
    ''' becomes unusable. Exceptions are swallowed.
    ''' </summary>
    Protected Shared Sub resetImageCache()
      Try
        SyncLock _dicImageCacheLock
          If _dicImageCache IsNot Nothing Then
            For Each oImg As Image In _dicImageCache.Values()
              oImg.Dispose()
            Next

            _dicImageCache.Clear()
          Else
            _dicImageCache = New Dictionary(Of String, Image)
          End If
        End SyncLock

      Catch exp As System.Exception

      End Try

    End Sub

    ''' <summary>
    ''' In an instance method, a Static local is kept per instance. It blocks re-entry while
    ''' autoCorrectDrb changes parts whose own PropertyChanged would call back here. The correction
    ''' runs first, so listeners see corrected values.
    ''' </summary>
    Protected Sub raisePropertyChanged(sender As Object, sPropName As String)
      Static bBlocked As Boolean = False
      If Not bBlocked Then
        bBlocked = True

        autoCorrectDrb()

        Dim args As New ComponentModel.PropertyChangedEventArgs(sPropName)
        Try
          RaiseEvent PropertyChanged(sender, args)

        Catch exp As System.Exception
          ErrorMessage(exp, True)

        End Try

        bBlocked = False

      End If
    End Sub

    ''' <summary>
    ''' Correction is attempted only when the direction is Ausgang.
    ''' </summary>
    Protected Sub autoCorrectDrb()
      If TheRichtung.TheValue = EingangAusgangModi.Ausgang Then
        autoCorrectAssigment()
      End If
    End Sub

    ''' <summary>
    ''' Nothing or an empty string counts as the old format and goes to setValueAsStringOld.
    ''' </summary>
    Protected Shared Function isNewFormat(sDKSKeyEx As String) As Boolean
      Dim bNewFormat As Boolean

      If String.IsNullOrEmpty(sDKSKeyEx) Then
        bNewFormat = False
      Else
        bNewFormat = sDKSKeyEx.IndexOf(C_VALUE_DELIMITER) >= 0
      End If

      Return bNewFormat

    End Function

    ''' <summary>
    ''' Maps Nothing or "" to a single blank so that measuring and drawing always work on non-empty
    ''' text.
    ''' </summary>
    Protected Function getValueForDrawing(sValue As String) As String
      Dim sValueToDraw As String

      If String.IsNullOrEmpty(sValue) Then
        sValueToDraw = " "
      Else
        sValueToDraw = sValue
      End If

      Return sValueToDraw

    End Function

    ''' <summary>
    ''' The key is normalised first; its prefix selects the Richtung, the stripped key becomes the
    ''' Kuerzel, and the Weg stays at its default.
    ''' </summary>
    Protected Overridable Sub setValueAsStringOld(sDKSKeyExOld As String)

      reset()

      Dim sDKSKeyEx As String = DKSDefinition.makeValidDKSKey(sDKSKeyExOld)
      Dim sPrefix As String = DKSDefinition.getDKSKeyPrefix(sDKSKeyEx)
      Dim sDKSKey As String = DKSDefinition.stripDKSKeyExToDKSKey(sDKSKeyEx)

      _theWeg = New CDKSWeg

      _theRichtung = New CDKSRichtung(sPrefix)

      _theKuerzel = New CDKSKuerzel(sDKSKey)

    End Sub

    Protected Overridable Sub setValueAsStringNew(sNewFormat As String)

      reset()

      Dim aArray() As String = sNewFormat.Split({";"c})

      If aArray.Length > 0 Then
        _theWeg.setValueAsString(aArray(0))
      End If

      If aArray.Length > 1 Then
        _theRichtung.setValueAsString(aArray(1))
      End If

      If aArray.Length > 2 Then
        _theKuerzel.setValueAsString(aArray(2))
      End If

    End Sub

#Region "Internals"


    ''' <summary>
    ''' Example key: the display text, colours, 100, 20, font name, 8.25 and 0, joined by ";".
    ''' </summary>
    Protected Function createImageKey(clFore As Color, clBack As Color, xDim As Integer, yDim As Integer, sFontname As String, dFontSize As Single, iStyle As Integer) As String
      Return String.Format("{0};{1};{2};{3};{4};{5};{6};{7}", TheDisplayValue, clFore, clBack, xDim, yDim, sFontname, dFontSize, iStyle)
    End Function

#End Region


#End Region


#Region "IDisposable Support"

    ''' <summary>
    ''' Shared instance created at type initialisation; disposing it is the only path in Dispose
    ''' that empties the image cache.
    ''' </summary>
    Private Shared _lifeCycleObj As CDKSVonAnValue = New CDKSVonAnValue


    Private disposedValue As Boolean ' Dient zur Erkennung redundanter Aufrufe

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
      ' Other instances only mark themselves disposed; the shared cache is untouched.
      If Not Me.disposedValue Then
        If disposing Then

          If Object.ReferenceEquals(Me, _lifeCycleObj) Then
            resetImageCache()
          End If

        End If

      End If
      Me.disposedValue = True
    End Sub

    ' Diesen Code hinzufügen, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
      ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(disposing As Boolean) Bereinigungscode ein.
      Dispose(True)
      ' No finaliser is declared, so this only skips finalisation registered by the runtime.
      GC.SuppressFinalize(Me)
    End Sub

#End Region


#Region "Shared event handlers"

    ''' <summary>
    ''' In a Shared method the Static guard is shared by all instances and stops nested Changed
    ''' events from re-entering during the cache reset.
    ''' </summary>
    Private Shared Sub _dksKeyCol_Changed(sender As Object, e As EventArgs) Handles _dksKeyCol.Changed
      Static bBlocked As Boolean = False

      If Not bBlocked Then
        bBlocked = True

        resetImageCache()

        bBlocked = False

      End If
    End Sub

#End Region


#Region "Event Handlers"

    ''' <summary>
    ''' The forwarded name is the component's type name, not the property name, and the sender is
    ''' the component rather than this object.
    ''' </summary>
    Private Sub _theKuerzel_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _theKuerzel.PropertyChanged
      raisePropertyChanged(sender, TheKuerzel.GetType.Name)
    End Sub

    Private Sub _theRichtung_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _theRichtung.PropertyChanged
      raisePropertyChanged(sender, TheRichtung.GetType.Name)
    End Sub

    Private Sub _theWeg_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _theWeg.PropertyChanged
      raisePropertyChanged(sender, TheWeg.GetType.Name)
    End Sub

#End Region


  End Class

End Namespace
