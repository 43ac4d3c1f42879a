' Wraps one value of TPrefixType chosen from a fixed set that each subclass supplies through
' shared tables: the list of all choices, a description per value and an image cache, each guarded
' by its own lock object. A value has three forms. There is the raw value, the short display code
' from translateI, and the stored form, which is TheStoringPrefix followed by that code; makeValid
' and translateII parse text back into a value. getImageI measures the font to size the bitmap,
' then calls getImageII, which reuses a cached image or draws one through CDKSHelper and caches
' it. getNext steps through the value list in its order and wraps around at the end.
Imports System.ComponentModel
Imports galvolin.common.ramain

Namespace Data
''' <summary>
''' Values are compared with Equals, and that comparison decides the list position, isNone and the
''' description lookup.
''' </summary>
Public MustInherit Class CDKSPrefixBase(Of TPrefixType)
  Implements IDisposable, INotifyPropertyChanged

  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

  ''' <summary>
  ''' Protected, so subclasses can set it without raising PropertyChanged; both constructors assign
  ''' it directly.
  ''' </summary>
  Protected _theValue As TPrefixType
  Private disposedValue As Boolean

#Region "abstract declarations"
  Friend MustOverride ReadOnly Property TheWidestValueText() As String
  Friend MustOverride ReadOnly Property TheMinWidthInPixel() As Integer
  Friend MustOverride ReadOnly Property TheMinHeightInPixel() As Integer
  ''' <summary>
  ''' Put in front of the display code to build TheStoringValue; makeValid strips one leading
  ''' character when the first token starts with it.
  ''' </summary>
  Protected MustOverride ReadOnly Property TheStoringPrefix() As String
  ''' <summary>
  ''' translateI gives the display code for a value; translateII receives the first token from
  ''' makeValid with the prefix already removed.
  ''' </summary>
  Protected MustOverride Function translateI(ByVal eaValue As TPrefixType) As String
  Protected MustOverride Function translateII(ByVal sValue As String) As TPrefixType
  Public MustOverride ReadOnly Property TheNoneValue() As TPrefixType
  ''' <summary>
  ''' Each shared table has a matching lock, and the base class holds it around its list and
  ''' description lookups.
  ''' </summary>
  Protected MustOverride ReadOnly Property TheValueListLock() As Object
  Protected MustOverride ReadOnly Property TheValueList() As List(Of CDKSPrefixBase(Of TPrefixType))
  Protected MustOverride ReadOnly Property TheDicDescriptionsLock() As Object
  Protected MustOverride ReadOnly Property TheDicDescriptions() As Dictionary(Of TPrefixType, String)
  Protected MustOverride ReadOnly Property TheImageCacheLock() As Object
  Protected MustOverride ReadOnly Property TheImageCache() As Dictionary(Of String, Image)
#End Region ' abstract declarations

#Region "Constructors"
  Public Sub New(ByVal eaValue As TPrefixType)
    TheDisplayForeColor = Color.Black
    TheDisplayBackColor = Color.White
    _theValue = eaValue
  End Sub

  ''' <summary>
  ''' The string goes through makeValid, so Nothing or an empty string yields TheNoneValue.
  ''' </summary>
  Public Sub New(ByVal sValue As String)
    TheDisplayForeColor = Color.Black
    TheDisplayBackColor = Color.White
    _theValue = makeValid(sValue)
  End Sub
#End Region ' Constructors

#Region "properties"
  Public Overridable Property TheValue() As TPrefixType
    Get
      Return _theValue
    End Get
    Set(ByVal value As TPrefixType)
      _theValue = value
      ' The event argument is the name of the new value's runtime type, read after the assignment.
      raisePropertyChanged(TheValue.GetType().Name)
    End Set
  End Property

  Public Overridable ReadOnly Property TheDisplayValue() As String
    Get
      Return translateI(TheValue)
    End Get
  End Property

  Public Overridable Property TheDisplayForeColor() As Color

  Public Overridable Property TheDisplayBackColor() As Color

  ''' <summary>
  ''' The base returns no image, so getImageII draws TheDisplayValue as text instead.
  ''' </summary>
  Public Overridable ReadOnly Property TheDisplayImage() As Image
    Get
      Return Nothing
    End Get
  End Property

  Public Overridable ReadOnly Property TheDescription() As String
    Get
      ' Returns the description registered for the current value, or an empty string when the
      ' dictionary has no entry for it.
      SyncLock TheDicDescriptionsLock
        If TheDicDescriptions.ContainsKey(TheValue) Then
          Return TheDicDescriptions.Item(TheValue)
        End If
      End SyncLock

      Return String.Empty
    End Get
  End Property

  Public Overridable ReadOnly Property TheStoringValue() As String
    Get
      ' For example, prefix "$" with code "a" gives "$a", and makeValid turns that back into the
      ' same value.
      Return TheStoringPrefix & TheDisplayValue
    End Get
  End Property

  Public Overridable ReadOnly Property isNone() As Boolean
    Get
      Return TheValue.Equals(TheNoneValue)
    End Get
  End Property

  Public Overridable ReadOnly Property TheValueIndex() As Integer
    Get
      Dim iResult As Integer = -1

      SyncLock TheValueListLock
        ' Index of the first list entry whose value equals the current one, or -1 when there is
        ' none; getNext treats -1 as starting from the first entry.
        iResult = TheValueList.FindIndex(Function(it As CDKSPrefixBase(Of TPrefixType)) TheValue.Equals(it.TheValue))
      End SyncLock

      Return iResult
    End Get
  End Property

  Public Overridable ReadOnly Property TheValueCount() As Integer
    Get
      Return TheValueList.Count
    End Get
  End Property
#End Region ' properties

#Region "methods"
  ''' <summary>
  ''' The height comes from a fixed sample string and the width from TheWidestValueText, both
  ''' measured in pixels on a throwaway 10x10 bitmap that only supplies a Graphics object. Both are
  ''' disposed in Finally. On any exception the error is reported and Nothing is returned.
  ''' </summary>
  Public Overridable Function getImageI(ByVal fnt As Font, ByVal bCaching As Boolean, ByVal bWithAA As Boolean) As Image
    Dim imgResult As Image = Nothing
    Dim gr As Graphics = Nothing
    Dim imgMeasure As Image = Nothing

    Try
      imgMeasure = New Bitmap(10, 10)
      gr = Graphics.FromImage(imgMeasure)
      gr.PageUnit = GraphicsUnit.Pixel

      Dim iWidth As Integer
      ' Adding 0.5 before CInt moves most fractional sizes up to the next pixel, for example 13.4
      ' becomes 14.
      Dim iHeight As Integer = CInt(gr.MeasureString("jÄ|Ü", fnt).Height + 0.5)
      iWidth = CInt(gr.MeasureString(TheWidestValueText, fnt).Width + 0.5)

      ' RAMaximum sets the subclass minimum as the lower bound, so text-only images are not
      ' smaller than the subclass's image size.
      iHeight = CInt(RARuntime.Instance.RAMaximum(iHeight, TheMinHeightInPixel))
      iWidth = CInt(RARuntime.Instance.RAMaximum(iWidth, TheMinWidthInPixel))

      iHeight = iHeight + 0
      iWidth = iWidth + 0

      imgResult = getImageII(iWidth, iHeight, fnt, bCaching, bWithAA)
    Catch ex As Exception
      Tools.ErrorMessage(ex, True)
    Finally
      If gr IsNot Nothing Then gr.Dispose()
      If imgMeasure IsNot Nothing Then imgMeasure.Dispose()
    End Try

    Return imgResult
  End Function

  ''' <summary>
  ''' Falls back to "MS Sans Serif" when no name is given and casts the integer style to FontStyle.
  ''' The temporary font is disposed once rendering returns, and this overload never uses
  ''' anti-aliasing.
  ''' </summary>
  Public Overridable Function getImageI(ByVal sFontname As String, ByVal dFontSize As Single, ByVal iStyle As Integer, ByVal bCaching As Boolean) As Image
    Dim fnt As Font = Nothing
    Dim dSize As Single = dFontSize
    Dim sName As String = "MS Sans Serif"
    Dim fStyle As FontStyle = CType(iStyle, FontStyle)

    If Not String.IsNullOrEmpty(sFontname) Then sName = sFontname

    fnt = New Font(sName, dSize, fStyle)
    Dim imgResult As Image = getImageI(fnt, bCaching, False)
    fnt.Dispose()

    Return imgResult
  End Function

  ''' <summary>
  ''' The cache key holds the display value, both colours, the size and the font including its unit,
  ''' so all instances with the same value and settings share an entry. On a hit the Image object
  ''' stored in the cache is returned. When TheImageCache is Nothing nothing is stored.
  ''' </summary>
  Public Overridable Function getImageII(ByVal xDim As Integer, ByVal yDim As Integer, ByVal fnt As Font, ByVal bCaching As Boolean, ByVal bWithAA As Boolean) As Image
    Dim imgResult As Image = Nothing
    Dim sText As String = String.Empty
    Dim bAddToCache As Boolean = False
    Dim sKey As String = createImageKey(TheDisplayForeColor, TheDisplayBackColor, xDim, yDim, fnt.Name, fnt.Size, CInt(fnt.Style), fnt.Unit)

    If TheImageCache IsNot Nothing Then
      If bCaching AndAlso TheImageCache.ContainsKey(sKey) Then
        imgResult = TheImageCache.Item(sKey)
        Return imgResult
      End If
      bAddToCache = True
    End If

    ' Asks for a picture that fits the smaller side; the display code is drawn as text only when
    ' there is no picture.
    Dim imgDisplay As Image = getTheDisplayImage(CInt(RARuntime.Instance.RAMinimum(xDim, yDim)))
    If imgDisplay Is Nothing Then sText = TheDisplayValue

    imgResult = CDKSHelper.createImageI(imgDisplay, sText, TheDisplayForeColor, TheDisplayBackColor, xDim, yDim, fnt, bWithAA)

    If bCaching Then
      ' bAddToCache is set only when a cache exists and the lookup did not return early.
      If bAddToCache Then TheImageCache.Add(sKey, imgResult)
    End If

    Return imgResult
  End Function

  ''' <summary>
  ''' Passes the font to CDKSHelper as name, size and style. Its key has one field fewer, with no
  ''' unit, so its string differs from the keys of the Font overload.
  ''' </summary>
  Public Overridable Function getImageII(ByVal xDim As Integer, ByVal yDim As Integer, ByVal sFontname As String, ByVal dFontSize As Single, ByVal iStyle As Integer, ByVal bCaching As Boolean) As Image
    Dim imgResult As Image = Nothing
    Dim sText As String = String.Empty
    Dim bAddToCache As Boolean = False

    If String.IsNullOrEmpty(sFontname) Then sFontname = "MS Sans Serif"

    Dim sKey As String = createImageKey(TheDisplayForeColor, TheDisplayBackColor, xDim, yDim, sFontname, dFontSize, iStyle)

    If TheImageCache IsNot Nothing Then
      If bCaching AndAlso TheImageCache.ContainsKey(sKey) Then
        imgResult = TheImageCache.Item(sKey)
        Return imgResult
      End If
      bAddToCache = True
    End If

    Dim imgDisplay As Image = getTheDisplayImage(CInt(RARuntime.Instance.RAMinimum(xDim, yDim)))
    If imgDisplay Is Nothing Then sText = TheDisplayValue

    imgResult = CDKSHelper.createImageI(imgDisplay, sText, TheDisplayForeColor, TheDisplayBackColor, xDim, yDim, sFontname, dFontSize, iStyle)

    If bCaching Then
      If bAddToCache Then TheImageCache.Add(sKey, imgResult)
    End If

    Return imgResult
  End Function

  ''' <summary>
  ''' Assigns through the TheValue setter, so PropertyChanged is raised even when the parsed value
  ''' equals the current one.
  ''' </summary>
  Public Overridable Sub setValueAsString(ByVal sValueEx As String)
    TheValue = makeValid(sValueEx)
  End Sub

  Public Overridable Function getValueAt(ByVal idx As Integer) As CDKSPrefixBase(Of TPrefixType)
    SyncLock TheValueListLock
      ' Any index outside the list, including a negative one, gives Nothing.
      If idx >= 0 AndAlso idx < TheValueCount Then
        Return TheValueList.Item(idx)
      End If
    End SyncLock

    Return Nothing
  End Function

  Public Overridable Function getNext() As CDKSPrefixBase(Of TPrefixType)
    Dim nextValue As CDKSPrefixBase(Of TPrefixType) = Nothing

    Try
      SyncLock TheValueListLock
        Dim idx As Integer = TheValueIndex

        If idx < 0 Then
          nextValue = getValueAt(0)
        Else
          ' Wraps at the end: with four entries, index 3 goes to (3+1) Mod 4 = 0. The nested
          ' SyncLock in TheValueIndex and getValueAt re-enters the same monitor on this thread
          ' without blocking.
          idx = (idx + 1) Mod TheValueCount
          nextValue = getValueAt(idx)
        End If
      End SyncLock
    Catch ex As Exception
      Tools.ErrorMessage(ex, True)
    End Try

    Return nextValue
  End Function

  Protected Sub raisePropertyChanged(ByVal sPropName As String)
    Dim args As New PropertyChangedEventArgs(sPropName)
    RaiseEvent PropertyChanged(Me, args)
  End Sub

  Protected Overridable Function makeValid(ByVal sValueEx As String) As TPrefixType
    Dim result As TPrefixType = TheNoneValue

    If String.IsNullOrEmpty(sValueEx) Then
      Return result
    End If

    ' Only the first token counts, split at tabs and spaces, so "$a rest" gives "$a".
    Dim arrParts As String() = sValueEx.Split(New Char() {MainConstants.vbTab, " "c}, StringSplitOptions.RemoveEmptyEntries)

    If arrParts.Length > 0 Then
      Dim sPart As String = arrParts(0).RANoNothing().Trim()

      ' Substring(1) strips exactly one character, which matches a one-character prefix such as
      ' "$". "$a" becomes "a", while a lone "$" returns TheNoneValue.
      If sPart.StartsWith(TheStoringPrefix) Then
        If sPart.Length > 1 Then
          sPart = sPart.Substring(1)
        Else
          Return result
        End If
      End If

      result = translateII(sPart)
    End If

    Return result
  End Function

  Protected Function createImageKey(ByVal clFore As Color, ByVal clBack As Color, ByVal xDim As Integer, ByVal yDim As Integer, ByVal sFontname As String, ByVal dFontSize As Single, ByVal iStyle As Integer) As String
    ' The display value comes first, so each value gets its own entries; the colours enter the key
    ' through Color.ToString.
    Return String.Format("{0};{1};{2};{3};{4};{5};{6};{7}", TheDisplayValue, clFore, clBack, xDim, yDim, sFontname, dFontSize, iStyle)
  End Function

  Protected Function createImageKey(ByVal clFore As Color, ByVal clBack As Color, ByVal xDim As Integer, ByVal yDim As Integer, ByVal sFontname As String, ByVal dFontSize As Single, ByVal iStyle As Integer, ByVal fUnit As GraphicsUnit) As String
    Return String.Format("{0};{1};{2};{3};{4};{5};{6};{7};{8}", TheDisplayValue, clFore, clBack, xDim, yDim, sFontname, dFontSize, iStyle, fUnit)
  End Function

  ''' <summary>
  ''' Subclasses can pick a picture sized for iDim pixels; the base ignores iDim.
  ''' </summary>
  Friend Overridable Function getTheDisplayImage(ByVal iDim As Integer) As Image
    Return TheDisplayImage
  End Function
#End Region ' methods

#Region "IDisposable Support"
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    ' Only records that disposal happened; nothing is released here.
    disposedValue = True
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
#End Region ' IDisposable Support

End Class
End Namespace
