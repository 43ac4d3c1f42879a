' Handles EingangAusgangModi values, stored as "$" followed by a one-letter code. The shared
' constructor fills the shared tables once. These are the four choices in cycle order, their
' description texts, and an image cache preloaded with resource images under keys built from the
' intern code. Only intern has pictures, so for the other values the base class draws the letter
' code as text. getTheDisplayImage removes the screen zoom factor from the requested size before
' choosing one of the preloaded sizes. Disposing the private _lifeCycleObj instance empties every
' shared table and disposes the cached images.
Imports galvolin.common.ramain

Namespace Data
''' <summary>
''' Objekt, das ein- bzw ausgehende Dokumente richtungsmäßig beschreibt..
''' </summary>
Public Class CDKSRichtung
  Inherits CDKSPrefixBase(Of EingangAusgangModi)

#Region "Singleton"
  ''' <summary>
  ''' Screen zoom as a factor, read once on the first getTheDisplayImage call; 0.0 means it has not
  ''' been read yet.
  ''' </summary>
  Private Shared _dZoom As Double = 0.0
  Private Shared _generalLock As Object = New Object()
  ''' <summary>
  ''' Shared field initializers run in order before the Shared Sub New body, so this instance exists
  ''' before the tables do. Its constructor only sets the value and colours, so it does not touch
  ''' them.
  ''' </summary>
  Private Shared _lifeCycleObj As CDKSRichtung = New CDKSRichtung()
#End Region ' Singleton

#Region "class variables for storing purposes"
  ''' <summary>
  ''' One character long, which is what the Substring(1) in makeValid strips.
  ''' </summary>
  Private Const C_STORING_PREFIX As String = "$"
  ''' <summary>
  ''' translateI returns String.Empty for keine, so keine is stored as just "$".
  ''' </summary>
  Private Const C_DKS_NONE As String = ""
  Private Const C_DKS_VON As String = "v"
  Private Const C_DKS_AN As String = "a"
  Private Const C_DKS_INT As String = "x"
#End Region ' class variables for storing purposes

#Region "class variables"
  Private Shared _lst4DisplayLock As Object = New Object()
  Private Shared _lst4Display As List(Of CDKSPrefixBase(Of EingangAusgangModi))
  Private Shared _dicDescriptionsLock As Object = New Object()
  Private Shared _dicDescriptions As Dictionary(Of EingangAusgangModi, String)
  Private Shared _dicImageCacheLock As Object = New Object()
  Private Shared _dicImageCache As Dictionary(Of String, Image)
  ''' <summary>
  ''' Set by its initializer before the shared constructor body runs, which initImageCache depends
  ''' on; its size also serves as the minimum image size.
  ''' </summary>
  Private Shared _imgIntern As Image = My.Resources.hut_16_img ' default: hut_16_img
#End Region ' class variables

#Region "Class initialization"
  Shared Sub New()
    ' Checked and set under _generalLock, so init runs at most once.
    Static bInitialized As Boolean = False

    SyncLock _generalLock
      If bInitialized Then Exit Sub
      bInitialized = True
      init()
    End SyncLock
  End Sub

  Private Shared Sub init()
                SyncLock _generalLock
                    ' reset runs first, so init always starts from empty tables.
                    reset()
                    init4Display()
                    initDescriptions()
                    initImageCache()
                End SyncLock
    End Sub

    Private Shared Sub reset()
        ' The three locks are always taken in the same order: list, descriptions, image cache.
        SyncLock _lst4DisplayLock
            SyncLock _dicDescriptionsLock
                SyncLock _dicImageCacheLock
                    If _lst4Display IsNot Nothing Then _lst4Display.Clear()
                    _lst4Display = Nothing

                    If _dicDescriptions IsNot Nothing Then _dicDescriptions.Clear()
                    _dicDescriptions = Nothing

                    If _dicImageCache IsNot Nothing Then
                        For Each img In _dicImageCache
                            ' Disposes every cached image, both the preloaded resources and images
                            ' added later by getImageII; the dictionary itself is then dropped.
                            img.Value.Dispose()
                        Next
                    End If
                    _dicImageCache = Nothing
                End SyncLock
            End SyncLock
        End SyncLock
    End Sub

    Private Shared Sub init4Display()
                    SyncLock _lst4DisplayLock
                        _lst4Display = New List(Of CDKSPrefixBase(Of EingangAusgangModi))
                        With _lst4Display
                            ' The order fixes the getNext cycle: keine, intern, an, von, then back
                            ' to keine.
                            .Add(New CDKSRichtung(EingangAusgangModi.keine))
                            .Add(New CDKSRichtung(EingangAusgangModi.intern))
                            .Add(New CDKSRichtung(EingangAusgangModi.an))
                            .Add(New CDKSRichtung(EingangAusgangModi.von))
                        End With
                    End SyncLock
    End Sub

    Private Shared Sub initDescriptions()

                    SyncLock _dicDescriptionsLock
                        _dicDescriptions = New Dictionary(Of EingangAusgangModi, String)

                        With _dicDescriptions
                            ' Maps keine to empty, so TheDescription returns "" for it, the same
                            ' as for a missing entry.
                            .Add(EingangAusgangModi.keine, String.Empty)
                            .Add(EingangAusgangModi.von, "von")
                            .Add(EingangAusgangModi.an, "an")
                            .Add(EingangAusgangModi.intern, "intern")
                        End With
                    End SyncLock

    End Sub

    Private Shared Sub initImageCache()
                    SyncLock _dicImageCacheLock
                        _dicImageCache = New Dictionary(Of String, Image)

                        With _dicImageCache
                            ' Keys start with "x", the intern display code. TheDisplayImage finds
                            ' the plain key by display value, and getTheDisplayImage adds a size
                            ' suffix. Images rendered later share this dictionary under
                            ' semicolon-separated keys.
                            .Add(C_DKS_INT, _imgIntern)
                            .Add(C_DKS_INT & "20", My.Resources.hut_20_img)
                            .Add(C_DKS_INT & "24", My.Resources.hut_24_img)
                            .Add(C_DKS_INT & "32", My.Resources.hut_32_img)
                        End With
                    End SyncLock
    End Sub
#End Region ' Class initialization

#Region "Constructors"
  Public Sub New()
    MyBase.New(EingangAusgangModi.keine)
  End Sub

  Public Sub New(ByVal eaValue As EingangAusgangModi)
    MyBase.New(eaValue)
  End Sub

  Public Sub New(ByVal sValue As String)
    MyBase.New(sValue)
  End Sub
#End Region ' Constructors

#Region "abstract implementations"

  Public Overrides ReadOnly Property TheDisplayImage As System.Drawing.Image
            Get
                SyncLock _dicImageCacheLock
                    ' Looks up only the key without a suffix, which exists only for intern; an,
                    ' von and keine get Nothing here.
                    If _dicImageCache.ContainsKey(TheDisplayValue) Then
                        Return _dicImageCache.Item(TheDisplayValue)
                    Else
                        Return Nothing
                    End If
                End SyncLock
            End Get
  End Property

    Friend Overrides Function getTheDisplayImage(iDim As Integer) As System.Drawing.Image
        Dim imgResult As Image = Nothing
        Dim sKey As String = Nothing

        If (_dZoom = 0.0) Then
            ' The factor is read as a percentage and divided by 100, so "150" gives 1.5.
            Double.TryParse(Tools.getScreenZoomFactor(), _dZoom)
            _dZoom = _dZoom / 100.0

            ' A failed parse leaves 0, which becomes 0 after the division and is then replaced by
            ' 1.0; factors below 100% also become 1.0.
            If (_dZoom < 0.999) Then _dZoom = 1.0
        End If

        ' Converts the request back to unzoomed pixels, for example 36 at 1.5 gives 24.
        iDim = CInt(iDim / _dZoom)

        If (TheDisplayImage IsNot Nothing) Then
            sKey = TheDisplayValue.ToString()

            ' Requests of 17 or less use the plain key "x", 18 to 21 use "x20", 22 to 33 use
            ' "x24", and larger ones use "x32"; a 24-pixel request gives "x24". When the key is
            ' missing, TheDisplayImage is returned instead.
            If (iDim <= 17) Then
                sKey = TheDisplayValue
            ElseIf (iDim <= 21) Then
                sKey &= "20"
            ElseIf (iDim <= 33) Then
                sKey &= "24"
            Else
                sKey &= "32"
            End If

            SyncLock _dicImageCacheLock
                If _dicImageCache.ContainsKey(sKey) Then
                    Return _dicImageCache.Item(sKey)
                Else
                    imgResult = TheDisplayImage
                End If
            End SyncLock
        End If

        Return imgResult
    End Function

    Friend Overrides ReadOnly Property TheWidestValueText() As String
        Get
            ' getImageI measures this text to get the image width.
            Return "X "
        End Get
    End Property

    Friend Overrides ReadOnly Property TheMinWidthInPixel() As Integer
    Get
      ' The width of the intern image, so text-only images are at least as wide.
      Return _imgIntern.Width
    End Get
  End Property

  Friend Overrides ReadOnly Property TheMinHeightInPixel() As Integer
    Get
      Return _imgIntern.Height
    End Get
  End Property

  Protected Overrides ReadOnly Property TheDicDescriptions() As Dictionary(Of EingangAusgangModi, String)
    Get
      Return _dicDescriptions
    End Get
  End Property

  Protected Overrides ReadOnly Property TheDicDescriptionsLock() As Object
    Get
      Return _dicDescriptionsLock
    End Get
  End Property

  Protected Overrides ReadOnly Property TheStoringPrefix() As String
    Get
      Return C_STORING_PREFIX
    End Get
  End Property

  Protected Overrides ReadOnly Property TheValueList() As System.Collections.Generic.List(Of CDKSPrefixBase(Of EingangAusgangModi))
    Get
      Return _lst4Display
    End Get
  End Property

  Protected Overrides ReadOnly Property TheValueListLock() As Object
    Get
      Return _lst4DisplayLock
    End Get
  End Property

  Protected Overrides Function translateI(ByVal eaValue As EingangAusgangModi) As String
        Dim sResult As String = String.Empty

        ' keine, and any value not listed here, give an empty string.
        Select Case eaValue
            Case EingangAusgangModi.an
                sResult = C_DKS_AN

            Case EingangAusgangModi.von
                sResult = C_DKS_VON

            Case EingangAusgangModi.intern
                sResult = C_DKS_INT
        End Select

    Return sResult
  End Function

  Protected Overrides Function translateII(ByVal sValue As String) As EingangAusgangModi
        Dim eaResult As EingangAusgangModi = EingangAusgangModi.keine

        If (String.IsNullOrEmpty(sValue) = True) Then
            Return eaResult
        End If

        ' Only the first character is compared, so "an" and "a" both give an; any other character
        ' gives keine.
        Select Case sValue.Substring(0, 1)
            Case C_DKS_AN
                eaResult = EingangAusgangModi.an

            Case C_DKS_VON
                eaResult = EingangAusgangModi.von

            Case C_DKS_INT
                eaResult = EingangAusgangModi.intern
        End Select

        Return eaResult
    End Function

  Public Overrides ReadOnly Property TheNoneValue() As EingangAusgangModi
      Get
          Return EingangAusgangModi.keine
      End Get
  End Property

  Protected Overrides ReadOnly Property TheImageCacheLock() As Object
      Get
          Return _dicImageCacheLock
      End Get
  End Property

  Protected Overrides ReadOnly Property TheImageCache() As Dictionary(Of String, Image)
      Get
          Return _dicImageCache
      End Get
  End Property

#End Region ' abstract implementations

#Region "overloads"
  Protected Overrides Sub Dispose(disposing As Boolean)
    ' Only the shared _lifeCycleObj resets the shared tables; disposing any other instance leaves
    ' them untouched.
    If (Me Is _lifeCycleObj) Then reset()

    MyBase.Dispose(disposing)
  End Sub
#End Region ' overloads

End Class
End Namespace
