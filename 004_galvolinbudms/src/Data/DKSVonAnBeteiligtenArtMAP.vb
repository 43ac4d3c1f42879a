Option Explicit On
Option Strict On
Option Infer On

Imports galvolin.bu.dms.Data
Imports galvolin.common
Imports galvolin.common.ramain
Imports galvolin.stm
Imports galvolin.stm.clsAkte

Namespace Data
Public Class DKSVonAnBeteiligtenArtMAP
    Private Shared _dicLock As New Object
    Private Shared _initMapLock As New Object
    Private Shared _dicBeteiligterDKS As Generic.Dictionary(Of String, String)

    Private Const C_DEFAULT_BETEILIGTEN_ART As RABeteiligtenArt = CType(0, RABeteiligtenArt)
    Private Const C_DEFAULT_AKTENTYP As EnumAktentyp = CType(0, EnumAktentyp)
    ''' <summary>
    ''' Index in der KStg-Datei mit den Beteiligten-DKS-Keys und den zugeordneten Beteiligtenarten
    ''' </summary>
    Public Shared ReadOnly Property TheKuerzelMaskenNr As Integer
        Get
            Return 157
        End Get
    End Property
    ''' <summary>
    ''' Dateiname der Maske der DKS-Key-Collection
    ''' </summary>
    Public Shared ReadOnly Property TheKuerzelMaskenDatei As String
        Get
            Return _dksKeyCol.Filename
        End Get
    End Property

    ''' <summary>
    ''' Zugriff auf unsere DKSKeyCollection (wirft das Changed-Event der Underlying-DKSKeyCollection weiter)
    ''' </summary>
    Public Shared ReadOnly Property TheDKSKeyCollection As DKSKeyCollection
        Get
            Return DKSKeyCollection.Instance
        End Get
    End Property

    ''' <summary>
    ''' Derzeit wird die Prefix-spezifische DKSVonAnCollection durchgereicht
    ''' </summary>
    Public Shared ReadOnly Property TheDKSVonAnKeyCollection As DKSVonAnCollection
        Get
            Return DKSVonAnCollection.Instance
        End Get
    End Property
    ''' <summary>
    ''' Ausgabe der zu verwendenden KV-Liste zur Gewinnung der DKS-Key-Maskendaten
    ''' </summary>
    Public Shared ReadOnly Property TheDKSKeyMaskenData As String
        Get
            Return TheDKSKeyCollection.getMaskenData("")
        End Get
    End Property
    ''' <summary>
    ''' Generiert für Onlinespeicher-Zuordnungen den BetKey
    ''' </summary>
    ''' <remarks>Derzeit wird nur der DKS-Key des Beteiligten verwendet; Änderung der Art zieht NICHT eine Änderung der Daten nach sich!</remarks>
    Public Shared Function makeBeteiligtenDKSKey(ByVal eBeteiligtenArt As RABeteiligtenArt,
                                                 ByVal sBeteiligtenKennzeichen As String,
                                                 ByVal eAktenTyp As EnumAktentyp) As String
        ' The key always uses the default art and the default file type, so the result depends
        ' only on the identifier. For a normalized value "k12" it is "0#k12#0".
        sBeteiligtenKennzeichen = New CDKSKuerzel(sBeteiligtenKennzeichen).TheValue

        Dim sBetDKSKey As String = CInt(C_DEFAULT_BETEILIGTEN_ART).ToString() & "#" & sBeteiligtenKennzeichen.Trim() & "#" & CInt(C_DEFAULT_AKTENTYP).ToString()

        Return sBetDKSKey
    End Function
    ''' <summary>
    ''' Extrahiert aus einem DKS-Beteiligten-Key die DKS-Beteiligtenart und das Kennzeichen und den Aktentyp; versucht, die
    ''' übergebenen Parameter entsprechend zu füllen (Retourwert false, falls im Fehlerfall)!<br/>
    ''' Alte Form: ... Dim bRetour As Boolean = DKSVonAnBeteiligtenArtMAP.extractBeteiligtenDKSKey(sBetDKSKey, eBeteiligtenArt, sBeteiligtenKennzeichen)<br/>
    ''' Neue Form: ... Dim bRetour As Boolean = DKSVonAnBeteiligtenArtMAP.extractBeteiligtenDKSKey(sBetDKSKey, eBeteiligtenArt, sBeteiligtenKennzeichen, eAktenTyp)
    ''' </summary>
    ''' <param name="sBetDKSKey">Ein DKS-Key</param>
    ''' <param name="eBeteiligtenArt">Wird mit Beteiligtenart gefüllt</param>
    ''' <param name="sBeteiligtenKennzeichen">Wird mit Beteiligtenkennzeichen gefüllt</param>
    ''' <param name="eAktenTyp">Wird mit Aktentyp gefüllt</param>
    ''' <returns>Funktionsergebnis (wenn false, dann siehe die anderen Out-Parameter)</returns>
    Public Shared Function extractBeteiligtenDKSKey(ByVal sBetDKSKey As String,
                                                    ByRef eBeteiligtenArt As RABeteiligtenArt,
                                                    ByRef sBeteiligtenKennzeichen As String,
                                                    ByRef eAktenTyp As EnumAktentyp) As Boolean

        ' Outputs are reset first, so on a False return they may hold defaults or partly filled
        ' values.
        eBeteiligtenArt = C_DEFAULT_BETEILIGTEN_ART
        sBeteiligtenKennzeichen = String.Empty
        eAktenTyp = C_DEFAULT_AKTENTYP

        Try
            ' A Nothing key throws here and ends up as False. A key with no "#" yields a single
            ' part.
            Dim asKeyParts() As String = sBetDKSKey.Split(CChar("#"))
            If asKeyParts.Length > 0 Then
                ' A non-numeric first part, including the empty part of an empty key, throws in
                ' CInt and returns False. The identifier stays empty in that case.
                eBeteiligtenArt = CType(CInt(asKeyParts(0)), RABeteiligtenArt)
            End If
            If asKeyParts.Length > 1 Then
                sBeteiligtenKennzeichen = asKeyParts(1)
            End If
            If asKeyParts.Length > 2 Then
                ' Only the third part has a fallback value. The first part is converted strictly.
                eAktenTyp = CType(asKeyParts(2).RAToInteger(CInt(C_DEFAULT_AKTENTYP)), EnumAktentyp)
            End If
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function
    ''' <summary>
    ''' Übersetzung der kompletten DKS-Keys in 4-Spaltenform, siehe auch {createBetDKSKeys}, das die DKS-Keys bereits produziert!
    ''' </summary>
    ''' <param name="sBetDKSKey">Wird mit den zugeordneten DKS-Keys där Form 'Intern.k123gep' gefüllt</param>
    Public Shared Function BetKey2DKSKey(ByVal sBetDKSKey As String) As String
        ' Returns an empty string for unknown keys. A Nothing key throws ArgumentNullException
        ' from the dictionary.
        If TheDictionary.ContainsKey(sBetDKSKey) Then
            Return TheDictionary.Item(sBetDKSKey)
        End If
        Return String.Empty
    End Function

    <Obsolete("Nicht mehr unterstützt und korrekt, bitte siehe CDKSVonAnValue/CDKSRichtung...!")>
    Public Shared Function getDKSKeyPrefixImage(ByVal sDKSPrefix As String, Optional ByVal iDim As Integer = 16) As Image
        Dim sPrefix As String = DKSDefinition.getDKSKeyPrefix(sDKSPrefix)
        Dim img As Image = Nothing
        Try
            SyncLock _PrefixImgListLock
                ' Any prefix not in the cache falls back to the unknown-prefix entry, which is
                ' stored as Nothing, so callers must handle Nothing.
                If _dicDKSPrefixImages16.ContainsKey(sPrefix) Then
                    ' This is the shared cached instance. A caller that disposes it breaks every
                    ' later lookup of that prefix.
                    img = _dicDKSPrefixImages16.Item(sPrefix)
                Else
                    img = _dicDKSPrefixImages16.Item(DKSDefinition.TheUnknownDKSKeyPrefix)
                End If
            End SyncLock
        Catch ex As Exception
            Tools.ErrorMessage(ex, True)
        End Try
        Return img
    End Function

    ''' <summary>
    ''' Generierung eines optimal skalierten DKS-Keys (mit fixer Bildgröße)
    ''' </summary>
    ''' <param name="sDKSKeyEx">Ein DKS-Key (auch in EX-Form bedeutet 'Intern.k12345')</param>
    <Obsolete("Nicht mehr unterstützt und korrekt, bitte siehe CDKSVonAnValue...!")>
    Public Shared Function getDKSKeyExImage(ByVal sDKSKeyEx As String, Optional ByVal iDim As Integer = 16) As Image
        ' Always renders at 28x16 with an 8 pt font and the default font, whatever iDim holds.
        Return getDKSKeyExImageIII(sDKSKeyEx, 28, 16, "", 8, 0)
    End Function

    ''' <summary>
    ''' Generierung eines optimal skalierten DKS-Keys (mit fixer Bildgröße)
    ''' </summary>
    ''' <param name="sDKSKeyEx">Ein DKS-Key (auch in EX-Form bedeutet 'Intern.k12345')</param>
    <Obsolete("Nicht mehr unterstützt und korrekt, bitte siehe CDKSVonAnValue...!")>
    Public Shared Function getDKSKeyExImageIII(ByVal sDKSKeyEx As String,
                                               ByVal xDim As Integer, ByVal yDim As Integer,
                                               ByVal sFontname As String, ByVal dFontSize As Single,
                                               ByVal iStyle As Integer) As Image
        Return (New CDKSVonAnValue(sDKSKeyEx)).getImageII(xDim, yDim, sFontname, dFontSize, iStyle, True)
    End Function

    ''' <summary>
    ''' Ermittelt das Image für den übergebenen DKS-Key
    ''' </summary>
    ''' <param name="sDKSKeyEx">Ein DKS-Key im Intern.xyzdef-Format</param>
    ''' <param name="sFontname">Die Schriftart, mit der die Anzeige geplant ist (sie gibt die erwartete Pixelbreite/-höhe an!)</param>
    ''' <param name="dFontSize">Die Schriftgröße, mit denen die Anzeige geplant ist</param>
    ''' <param name="iStyle">Der Schriftstyl, mit denen die Anzeige geplant ist</param>
    <Obsolete("Nicht mehr unterstützt und korrekt, bitte siehe CDKSVonAnValue...!")>
    Public Shared Function getDKSKeyExImageII(ByVal sDKSKeyEx As String, ByVal sFontname As String, ByVal dFontSize As Single, ByVal iStyle As Integer) As Image
        Return (New CDKSVonAnValue(sDKSKeyEx)).getImageI(sFontname, dFontSize, iStyle, True)
    End Function
    ''' <summary>
    ''' Liefert die Farbe, die für Maskenanzeigen zu verwenden ist
    ''' </summary>
    ''' <param name="sDKSKey">Der DKS-Key ohne Prefix</param>
    <Obsolete("Nicht mehr unterstützt und korrekt, bitte siehe CDKSVonAnValue...!")>
    Public Shared Function getDKSKeyColor(ByVal sDKSKey As String) As Drawing.Color
        Dim oKV As New CDKSVonAnValue(sDKSKey)
        Return oKV.TheDisplayForeColor
    End Function
    ''' <summary>
    ''' Liefert den Kuerzel-Text zum DKS-Key (ohne PREFIX)
    ''' </summary>
    ''' <param name="sDKSKey">Der DKS-Key ohne Prefix</param>
    <Obsolete("Nicht mehr unterstützt und korrekt, bitte siehe CDKSVonAnValue...!")>
    Public Shared Function getDKSKeyText(ByVal sDKSKey As String) As String
        Dim oKV As New CDKSVonAnValue(sDKSKey)
        Return oKV.TheKuerzel.TheDescription
    End Function
    ''' <summary>
    ''' Liefert den Kuerzel-Text zum DKS-Key (inkl. PREFIX)
    ''' </summary>
    ''' <param name="sDKSKeyEx">Der DKS-Key mit Prefix</param>
    <Obsolete("Nicht mehr unterstützt und korrekt, bitte siehe CDKSVonAnValue...!")>
    Public Shared Function getDKSKeyExText(ByVal sDKSKeyEx As String) As String
        Dim oKV As New CDKSVonAnValue(sDKSKeyEx)
        Return oKV.TheDescription
    End Function

    Public Shared Function externMaskeHasChanged(ByVal sChangedMaskenData As String) As Boolean
        Return _dksKeyCol.externMaskeHasChanged(sChangedMaskenData)
    End Function

    Private Shared Property TheDictionary As Generic.Dictionary(Of String, String)
        Get
            SyncLock _dicLock
                Return _dicBeteiligterDKS
            End SyncLock
        End Get
        Set(value As Generic.Dictionary(Of String, String))
            SyncLock _dicLock
                ' The old dictionary is cleared before it is replaced. Anyone still holding a
                ' reference from the getter sees it become empty.
                If _dicBeteiligterDKS IsNot Nothing Then
                    _dicBeteiligterDKS.Clear()
                End If
                _dicBeteiligterDKS = Nothing
                _dicBeteiligterDKS = value
            End SyncLock
        End Set
    End Property

    Private Shared Sub initMap()
        Try
            Dim dicMap As Generic.Dictionary(Of String, String) = Nothing
            SyncLock _initMapLock
                ' The new map is built apart from the live one and swapped in with a single
                ' assignment. Readers never see a half-filled map.
                dicMap = New Generic.Dictionary(Of String, String)
                For Each entry As Generic.KeyValuePair(Of String, DKSKeyItem) In _dksKeyCol
                    Dim sKey As String = entry.Key
                    Dim sBetKey As String = makeBeteiligtenDKSKey(C_DEFAULT_BETEILIGTEN_ART, sKey, C_DEFAULT_AKTENTYP)
                    ' All keys share the same art and type parts, so two source keys collide only
                    ' if their identifiers normalize to the same value. The first one wins.
                    If Not dicMap.ContainsKey(sBetKey) Then
                        dicMap.Add(sBetKey, sKey)
                    End If
                Next
                TheDictionary = dicMap
                ' Prefix images are rebuilt together with the map, so a change of the key
                ' collection also refreshes the colors in them.
                initDKSPrefixImage()
            End SyncLock
        Catch ex As Exception
            ' On failure the previous dictionary and images stay in place.
            Tools.ErrorMessageWithMessagebox(ex)
        End Try
    End Sub


    Private Shared WithEvents _dksKeyCol As DKSKeyCollection

    Private Shared _PrefixImgListLock As New Object
    Private Shared _dicDKSPrefixImages16 As Generic.Dictionary(Of String, Image)
    Private Shared _DKSKeyImgListLock As New Object
    Private Shared _dicDKSKeyExImages16 As Generic.Dictionary(Of String, Image)

    Shared Sub New()
        SyncLock _initMapLock
            ' Assigning the WithEvents field wires the Changed handler, so later reloads rebuild
            ' the map automatically.
            _dksKeyCol = DKSKeyCollection.Instance
            ' The dictionaries must exist before initMap, because initMap and initDKSPrefixImage
            ' use them without null checks.
            _dicBeteiligterDKS = New Generic.Dictionary(Of String, String)
            SyncLock _PrefixImgListLock
                _dicDKSPrefixImages16 = New Generic.Dictionary(Of String, Image)
            End SyncLock
            SyncLock _DKSKeyImgListLock
                _dicDKSKeyExImages16 = New Generic.Dictionary(Of String, Image)
            End SyncLock
            initMap()
        End SyncLock
    End Sub

    Private Shared Sub _dksKeyCol_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles _dksKeyCol.Changed
        initMap()
        SyncLock _DKSKeyImgListLock
            ' The cache owns these images, so they are disposed before the entries are dropped.
            For Each oImg As Image In _dicDKSKeyExImages16.Values
                oImg.Dispose()
            Next
            _dicDKSKeyExImages16.Clear()
        End SyncLock
    End Sub

    Private Shared Sub initDKSPrefixImage()
        SyncLock _PrefixImgListLock
            ' Add throws on a duplicate key, so the prefix constants must all differ. The
            ' exception surfaces through initMap's handler.
            _dicDKSPrefixImages16.Clear()
            With _dicDKSPrefixImages16
                ' Stored as Nothing on purpose: unknown prefixes get no image.
                .Add(DKSDefinition.TheUnknownDKSKeyPrefix, Nothing)
                .Add(DKSDefinition.TheInternDKSKeyPrefix, createDKSPrefixImage(DKSDefinition.TheInternDKSKeyPrefix))
                .Add(DKSDefinition.TheAnDKSKeyPrefix, createDKSPrefixImage(DKSDefinition.TheAnDKSKeyPrefix))
                .Add(DKSDefinition.TheVonDKSKeyPrefix, createDKSPrefixImage(DKSDefinition.TheVonDKSKeyPrefix))
                .Add(DKSDefinition.TheAnWebAkteDKSKeyPrefix, createDKSPrefixImage(DKSDefinition.TheAnWebAkteDKSKeyPrefix))
            End With
        End SyncLock
    End Sub

    Private Shared Function createDKSPrefixImage(ByVal sDKSPrefix As String) As Image
        Return createDKSKeyExImage(sDKSPrefix, 16, 16, False)
    End Function

    Private Shared Function createDKSKeyExImage(ByVal sDKSKeyEx As String,
                                                ByVal iWidth As Integer, ByVal iHeight As Integer,
                                                Optional ByVal bBold As Boolean = True) As Image
        Dim oRetour As Image = Nothing
        Dim g As Graphics = Nothing
        Dim font As Font = Nothing
        Dim fontBrush As Brush = Nothing
        Dim imgShadow As Image = Nothing
        Dim imgOverlay As Image = Nothing
        Try
            Dim iDrawingWidth As Integer = iWidth
            'Liefert das Image für den übergebenen DKS-Key (im Intern.k123def-Prefix)
            Dim sPrefix As String = DKSDefinition.getDKSKeyPrefix(sDKSKeyEx)
            Dim sDKSKey As String = DKSDefinition.stripDKSKeyExToDKSKey(sDKSKeyEx)

            Dim sDrawText As String = sDKSKey

            Dim fDrawingStartPositionX As Single = 12.0!
            Dim fDrawingStartPositionY As Single = 0.0!

            ' Only the internal prefix is drawn as the bare key with the hat overlay. Every other
            ' prefix is written in front of the key text.
            If Not sPrefix = DKSDefinition.TheInternDKSKeyPrefix Then
                sDrawText = sPrefix & sDKSKey
            Else
                imgOverlay = My.Resources.hut_16_img
            End If

            ' The background is loaded once and shared by all calls. It is only drawn from and
            ' must never be disposed here.
            Static img As Image = My.Resources.empty_32x16_256_Farben

            'Etwas seltendere Auflösung: Die Überlagerungen!
            imgShadow = New Bitmap(iDrawingWidth, 16)

            ' The color is looked up with the prefix stripped, so all prefixes of one key share a
            ' color.
            fontBrush = New SolidBrush(getDKSKeyColor(sDKSKey))

            Dim dFontSize As Single = 11.0!
            Dim sFontname As String = "MS Sans Serif"
            Dim iStyle As FontStyle = FontStyle.Regular
            If bBold Then iStyle = FontStyle.Bold
            font = New Font(sFontname, dFontSize, iStyle)

            g = Graphics.FromImage(imgShadow)
            g.DrawImage(img, 0, 0)

            ' Shrinks the font in 0.05 pt steps, at most about 220 steps from 11 pt. If nothing
            ' fits before the size passes zero, the Font constructor throws and the method returns
            ' Nothing through the catch.
            Do While True And dFontSize > 0.0!
                Dim sizeF As SizeF = g.MeasureString(sDrawText, font)
                'Die Verschiebung des Textbereiches (in größer 16*16 Grafiken")
                Dim dOffsetOverlayBreite As Single = 0.0!
                If imgOverlay Is Nothing Then
                    ' Without an overlay the text is centered. For a width of 16 and a text width
                    ' of 10 the start is x = 3.
                    fDrawingStartPositionX = CType((iDrawingWidth - sizeF.Width) / 2.0, Single)
                Else
                    ' With the overlay the start stays at 12, leaving 16 - 12 - 0.5 = 3.5 px for
                    ' text in a 16-wide image.
                    dOffsetOverlayBreite = 0.5!
                End If

                If sizeF.Width <= (iDrawingWidth - fDrawingStartPositionX - dOffsetOverlayBreite) AndAlso _
                   sizeF.Height <= 17 Then
                    Exit Do
                End If
                font.Dispose()

                dFontSize = CSng(dFontSize - 0.05)

                font = New Font(sFontname, dFontSize, iStyle)
            Loop

            'Eine Überlagerung bei Überbreite ist egal (wir sind eh schon im "Notfallverfahren")
            If imgOverlay IsNot Nothing Then g.DrawImage(imgOverlay, -1, 0)

            Dim sizeFFull As SizeF = g.MeasureString(sDrawText, font)
            ' Centers vertically in 16 px. A text height of 13 gives y = 1.5.
            fDrawingStartPositionY = (16.0! - sizeFFull.Height) / 2.0!

            g.TextRenderingHint = Drawing.Text.TextRenderingHint.SingleBitPerPixelGridFit
            ' With the default contrast of 4 this gives 9, inside the allowed range of 0 to 12.
            g.TextContrast = g.TextContrast * 2 + 1

            g.DrawString(sDrawText, font, fontBrush, fDrawingStartPositionX, fDrawingStartPositionY)

            oRetour = imgShadow
        Catch ex As Exception
            Tools.ErrorMessage(ex, True)
        Finally
            If g IsNot Nothing Then g.Dispose() : g = Nothing
            If fontBrush IsNot Nothing Then fontBrush.Dispose() : fontBrush = Nothing
            If font IsNot Nothing Then font.Dispose() : font = Nothing
            ' The bitmap is kept only when it is returned, and then the caller owns it.
            If oRetour Is Nothing And imgShadow IsNot Nothing Then imgShadow.Dispose()
            If imgOverlay IsNot Nothing Then imgOverlay.Dispose() : imgOverlay = Nothing
        End Try
        Return oRetour
    End Function

End Class
End Namespace
