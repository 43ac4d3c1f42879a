' Reports on and embeds the fonts of PDF documents through the PDFNet library.
' getFontEmbeddingInfo reads every page's content with an ElementReader, descending into form
' XObjects, and keeps one FontEmbeddingInfo per distinct font key. embedFonts opens a file, picks
' a strategy from runtime option flags, and saves the result. The strategies either replace
' entries in each page's Font resource dictionary with substitutes from a FontCache, or rebuild
' text elements so they use the substitute, or do both in sequence. A FontCache is created for
' each run and disposed when that strategy ends, so substitutes are shared across the pages of one
' document only.
Imports pdftron
Imports pdftron.PDF
Imports pdftron.SDF
Imports galvolin.common.[out].Logging
Imports galvolin.common.[out].General
Imports galvolin.common.ramain

Namespace PDFTronLib
Public Class PDFFontEmbedding
	Implements IDisposable

	''' <summary>
	''' Shared by all instances; used for phase entry and exit tracing and for error logging.
	''' </summary>
	Private Shared _tracer As Tracer = New Tracer("PDFFontEmbedding")

    ''' <summary>
    ''' Created lazily and filled only while a debugger is attached; it accumulates the decoded text
    ''' of every e_text element ProcessElements_changeFonts sees, across all calls on this instance.
    ''' </summary>
    Private _sb As System.Text.StringBuilder = Nothing

#Region "Ctor"
    ''' <summary>
    ''' Each substitute flag comes from a numeric runtime option where any nonzero value means True;
    ''' callers can still change the properties before calling embedFonts.
    ''' </summary>
    Sub New()
        Me.UseDefaultFontSubtitutes = (COutputRuntimeOption.UseDefaultFontSubtitutes <> 0)
        Me.UseType1FontSubtitutes = (COutputRuntimeOption.UseType1FontSubtitutes <> 0)
        Me.UseWindowsFontSubtitutes = (COutputRuntimeOption.UseWindowsFontSubtitutes <> 0)

        ' Direct Type1 embedding is enabled only when runtime data entry 684 contains the marker
        ' "#T1F#"; the two-phase strategies forward it to their FontCache.
        TryType1FontDirectEmbedding = RARuntime.Instance.RADat(684).Contains("#T1F#")
    End Sub
#End Region


    ''' <summary>
    ''' One row of the font report: the font as found in the document and, for an unembedded font,
    ''' the substitute the cache would use.
    ''' </summary>
    Public Class FontEmbeddingInfo
        Sub New()
        End Sub
        Public Property Name As String = String.Empty
        Public Property EmbeddedName As String = String.Empty
        Public Property Type As String = String.Empty
        Public Property IsEmbedded As Boolean = False
        Public Property Embedable As Boolean = False
        Public Property EmbeddedSubFontName As String = String.Empty
        Public Property OriginSubFontName As String = String.Empty

        Public Overrides Function ToString() As String
            Dim sName As String = Me.Name
            ' A blank name, or one containing "+", falls back to EmbeddedName, the key produced by
            ' FontCache.FontInfo.getValidFontName.
            If String.IsNullOrWhiteSpace(sName) OrElse sName.Contains("+") Then
                sName = Me.EmbeddedName
            End If

            ' The German suffixes mark three states: embedded, not embedded but a substitute
            ' exists (Embedable), and not embeddable.
            If Me.IsEmbedded Then
                Return String.Format("{0} (eingebettet)", sName)
            Else
                If Me.Embedable Then
                    Return String.Format("{0} (nicht eingebettet)", sName)
                Else
                    Return String.Format("{0} (nicht einbettbar)", sName)
                End If
            End If
        End Function
    End Class


    ''' <summary>
    ''' The document is disposed on return; the returned list holds only strings and flags, so it
    ''' stays usable afterwards.
    ''' </summary>
    Public Function getFontEmbeddingInfo(pdffile As String) As List(Of FontEmbeddingInfo)

        Using pdfdoc As New PDFDoc(pdffile)
            Return getFontEmbeddingInfo(pdfdoc)
        End Using
    End Function
    ''' <summary>
    ''' Fonts are keyed by getValidFontName, so a font used on several pages or inside nested forms
    ''' is reported once, with the attributes of its first occurrence.
    ''' </summary>
    Friend Function getFontEmbeddingInfo(pdfdoc As PDFDoc) As List(Of FontEmbeddingInfo)
        Dim dic As New Dictionary(Of String, FontEmbeddingInfo)

        ' Begin and End bracket each page because one reader serves all pages in turn.
        Using elrd As New ElementReader, pgitr = pdfdoc.GetPageIterator
            While pgitr.HasNext
                Dim pg = pgitr.Current
                elrd.Begin(pg)
                _getFontInfos(elrd, dic)
                elrd.End()
                pgitr.Next()
            End While
        End Using
        Dim plist = dic.Values.ToList
        dic.Clear()

        ' Sort orders rows by key, then OrderBy on Not IsEmbedded puts False (embedded) before
        ' True; OrderBy is stable, so each group keeps its alphabetical order. Example: B
        ' unembedded, A embedded, C embedded gives A, C, B.
        plist.Sort(Function(x, y) x.EmbeddedName.CompareTo(y.EmbeddedName))
        Return plist.OrderBy(Function(x) Not x.IsEmbedded).ToList
    End Function

    Public Sub embedFonts(sPDFFile As String, destfile As String)
        Using docEmbed As New PDFDoc(sPDFFile)
            Try
                ' The security handler is initialized before any content is read, so encrypted
                ' input can be processed.
                docEmbed.InitSecurityHandler()
                Me.embedFonts(docEmbed)

                ' e_remove_unused drops objects no longer referenced, such as font dictionaries
                ' whose resource entries were replaced; e_linearized writes a linearized file.
                docEmbed.Save(destfile, SDFDoc.SaveOptions.e_remove_unused Or SDFDoc.SaveOptions.e_linearized)
            Finally
                ' Runs even when embedding or saving throws, so the input file is released in
                ' either case.
                docEmbed.Close()
                docEmbed.Dispose()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Forwarded to the FontCache by every embedding strategy.
    ''' </summary>
    Public Property UseDefaultFontSubtitutes As Boolean

    Public Property UseType1FontSubtitutes As Boolean

    Public Property UseWindowsFontSubtitutes As Boolean

    ''' <summary>
    ''' Forwarded to the FontCache only by the two-phase strategies, not by rawEmbedFonts or the
    ''' text-only strategy.
    ''' </summary>
    Public Property TryType1FontDirectEmbedding As Boolean

    ''' <summary>
    ''' plain text font runs aufzeichnung mit 2-phasen encoding
    ''' </summary>
    Friend Sub embedFonts2PhasesNew(doc As PDFDoc)
        ' Phase 1 replaces Font resource entries page by page without refreshing pages; phase 2
        ' rebuilds text runs with the same cache, so substitutes created in phase 1 are reused.
        _tracer.funcIn()

        'Do not cache embedded fonts, let PDFTron library to maintain cache
        Using fc As New FontCache(doc)
            fc.TryType1FontDirectEmbedding = Me.TryType1FontDirectEmbedding
            fc.UseDefaultFontSubtitutes = Me.UseDefaultFontSubtitutes

            'PDFNet link: https://www.pdftron.com/api/ref/?page=PDFNet&function=EmbedFont&language=CSharp

            Me.rawEmbedFontsFast(doc, fc, False, 1)
            ' Phase 2 catches what phase 1 leaves alone: unembedded Type0 and CIDType0 fonts, and
            ' Type3 fonts, which the text rewrite handles even when embedded.
            Me.embedFontsUponTextRuns(doc, fc, 2)
        End Using
        _tracer.funcOut()
    End Sub

    Friend Sub embedFonts(doc As PDFDoc)
        ' Strategy choice: the option set and no "#2p0#" marker gives the two-phase route; the
        ' option set with the marker gives text rewriting first and resource replacement second;
        ' the third test can only succeed through the "testout.exe" comparison, since the option
        ' case is already taken; otherwise only text is rewritten.
        If COutputRuntimeOption.UseSelvoLioFastFontEmbeddingRoutine <> 0 AndAlso
                Not RARuntime.Instance.RADat(684).Contains("#2p0#") Then

            Me.embedFonts2PhasesNew(doc)

        ElseIf COutputRuntimeOption.UseSelvoLioFastFontEmbeddingRoutine <> 0 Then
            _tracer.funcIn("1. Phase")

            'Do not cache embedded fonts, let PDFTron library to maintain cache
            Using fc As New FontCache(doc)
                fc.UseDefaultFontSubtitutes = Me.UseDefaultFontSubtitutes
                fc.TryType1FontDirectEmbedding = Me.TryType1FontDirectEmbedding
                ' Reader and writer work on the same page at once; replacement mode rebuilds the
                ' page's content stream from exactly what ProcessElements_changeFonts writes.
                Using elwriter As New ElementWriter, elbuilder As New ElementBuilder, elreader As New ElementReader, pgitr = doc.GetPageIterator
                    While pgitr.HasNext
                        Dim pg = pgitr.Current
                        elreader.Begin(pg)

                        elwriter.Begin(pg, ElementWriter.WriteMode.e_replacement, False)

                        ProcessElements_changeFonts(doc, pg, elreader, elwriter, elbuilder, fc)

                        elwriter.End()
                        elreader.End()
                        pgitr.Next()
                    End While
                End Using

                _tracer.funcOut("1. Phase")
                ' The second phase gets the same cache, so the resource dictionaries receive the
                ' very substitute objects the rewritten text runs already use.
                Me.rawEmbedFontsPhase2(doc, fc)
            End Using
        ElseIf COutputRuntimeOption.UseSelvoLioFastFontEmbeddingRoutine <> 0 OrElse
                COutputRuntimeOption.RegisterApplicationPrivilege.RANoNothing.ToLower.Equals("testout.exe") Then
            ' Resource-dictionary replacement only, with its own cache and page refresh.
            Me.rawEmbedFonts(doc)
        Else
            _tracer.funcIn()

            'Do not cache embedded fonts, let PDFTron library to maintain cache
            Using fc As New FontCache(doc)
                fc.UseDefaultFontSubtitutes = Me.UseDefaultFontSubtitutes
                ' Text rewriting only; this branch does not forward TryType1FontDirectEmbedding.
                Using elwriter As New ElementWriter, elbuilder As New ElementBuilder, elreader As New ElementReader, pgitr = doc.GetPageIterator
                    While pgitr.HasNext
                        Dim pg = pgitr.Current
                        elreader.Begin(pg)

                        elwriter.Begin(pg, ElementWriter.WriteMode.e_replacement, False)

                        ProcessElements_changeFonts(doc, pg, elreader, elwriter, elbuilder, fc)

                        elwriter.End()
                        elreader.End()
                        pgitr.Next()
                    End While
                End Using
            End Using

            _tracer.funcOut()

        End If
    End Sub


    ''' <summary>
    ''' bWithRefreshPage decides whether refreshPages runs after the loop; iPhase only labels the
    ''' trace.
    ''' </summary>
    Private Sub rawEmbedFontsFast(doc As PDFDoc, fontCache As FontCache, bWithRefreshPage As Boolean, iPhase As Short)
        _tracer.funcIn("{0}. Phase", iPhase)
        Using pgitr = doc.GetPageIterator
            While pgitr.HasNext
                Dim pg = pgitr.Current
                processFontDicts(doc, pg, fontCache)

                pgitr.Next()
            End While

            If bWithRefreshPage Then refreshPages(doc, fontCache)
        End Using
        _tracer.funcOut("{0}. Phase", iPhase)
    End Sub


    ''' <summary>
    ''' Same loop as rawEmbedFontsFast but always followed by refreshPages.
    ''' </summary>
    Private Sub rawEmbedFontsPhase2(doc As PDFDoc, fontCache As FontCache)
        _tracer.funcIn("2. Phase")
        Using pgitr = doc.GetPageIterator
            While pgitr.HasNext
                Dim pg = pgitr.Current
                processFontDicts(doc, pg, fontCache)

                pgitr.Next()
            End While

            refreshPages(doc, fontCache)
        End Using
        _tracer.funcOut("2. Phase")
    End Sub

    Private Sub rawEmbedFonts(doc As PDFDoc)
        _tracer.funcIn()
        'Do not cache embedded fonts, let PDFTron library to maintain cache
        Using fc As New FontCache(doc)
            fc.UseDefaultFontSubtitutes = Me.UseDefaultFontSubtitutes
            Using pgitr = doc.GetPageIterator
                While pgitr.HasNext
                    Dim pg = pgitr.Current
                    processFontDicts(doc, pg, fc)

                    pgitr.Next()
                End While
            End Using
            refreshPages(doc, fc)
        End Using
        _tracer.funcOut()
    End Sub


    ''' <summary>
    ''' Each source page is replayed through refreshPage into the single page object created by
    ''' PageCreate; the writer is begun and ended once per source page.
    ''' </summary>
    Private Sub refreshPages(doc As PDFDoc, fntcache As FontCache)
        Using wt As New ElementWriter,
               rd As New ElementReader,
               pgitr = doc.GetPageIterator

            Dim pgnew = doc.PageCreate

            While pgitr.HasNext
                Dim pg = pgitr.Current
                rd.Begin(pg)

                wt.Begin(pgnew)
                refreshPage(doc, rd, wt, fntcache)
                wt.End()

                rd.End()
                pgitr.Next()
            End While
        End Using
    End Sub

    ''' <summary>
    ''' Replays the reader's elements into the writer. Text elements whose font is unembedded get
    ''' the substitute set on their graphics state first; every other element is written unchanged.
    ''' </summary>
    Private Sub refreshPage(doc As PDFDoc,
                            reader As ElementReader,
                            writer As ElementWriter,
                            fntcache As FontCache)

        Dim elem As Element = reader.Next()
        While Not IsNothing(elem)
            Select Case elem.GetType()
                Case Element.Type.e_text_begin, Element.Type.e_text, Element.Type.e_text_new_line, Element.Type.e_text_end
                    Dim gs As GState = elem.GetGState
                    Dim usefont = gs.GetFont

                    ' Elements whose font has no SDF object, or is already embedded, pass through
                    ' as they are.
                    If Not IsNothing(usefont.GetSDFObj) AndAlso Not usefont.IsEmbedded Then
                        Dim fontRP = fntcache.GetFontSubstitute(usefont)
                        If Not IsNothing(fontRP) Then
                            gs.SetFont(fontRP, gs.GetFontSize())
                        End If
                        writer.WriteElement(elem)
                    Else
                        writer.WriteElement(elem)
                    End If
                Case Element.Type.e_form
                    writer.WriteElement(elem)

                    ' Recursively process the sub-list of Elements. 
                    reader.FormBegin()
                    ' FormBegin moves the reader into the form's own content; a separate writer on
                    ' the form XObject receives the replayed elements, and reader.End returns to
                    ' the enclosing content so the loop continues after the form.
                    Using writerform As New ElementWriter
                        writerform.Begin(elem.GetXObject(), False)
                        refreshPage(doc, reader, writerform, fntcache)
                        writerform.End()
                    End Using
                    reader.End()
                Case Else
                    writer.WriteElement(elem)
            End Select
            elem = reader.Next()
        End While

    End Sub

    ''' <summary>
    ''' Replacements are collected first and applied after the iterator finishes, so the Font
    ''' dictionary isn't modified while it is being iterated.
    ''' </summary>
    Private Sub processFontDicts(doc As PDFDoc, pg As Page, fntcache As FontCache)
        Dim fntdicts As New Dictionary(Of String, Obj)
        Dim resdict = pg.GetResourceDict
        If Not IsNothing(resdict) Then
            Dim fontobj = resdict.FindObj("Font")
            If Not IsNothing(fontobj) Then
                Dim fntditr = fontobj.GetDictIterator

                While fntditr.HasNext
                    Dim fntdict = fntditr.Value
                    Dim fnt = New Font(fntdict)
                    Dim fntTp = fnt.GetType

                    ' Only unembedded simple fonts are replaced here; embedded fonts and the
                    ' composite Type0 and CIDType0 fonts keep their entries.
                    If Not fnt.IsEmbedded AndAlso Not (fntTp = Font.Type.e_Type0 OrElse fntTp = Font.Type.e_CIDType0) Then
                        'mit PDFTron Lib kann man keine Type0 eig. Attribute vergeben
                        Dim fontRP = fntcache.GetFontSubstitute(fnt)
                        ' The key is the resource name that content operators refer to, for
                        ' example F1.
                        Dim sfntkey = fntditr.Key.GetName
                        ' Keys within one dictionary are unique, so the guard mainly keeps Add
                        ' from throwing; a Nothing substitute leaves the entry untouched.
                        If Not IsNothing(fontRP) AndAlso Not fntdicts.ContainsKey(sfntkey) Then
                            fntdicts.Add(sfntkey, fontRP.GetSDFObj)
                        End If
                    End If
                    fntditr.Next()
                End While

                ' Put stores the substitute's object under the same resource name, so content that
                ' selects that name now resolves to the substitute.
                For Each kvpr In fntdicts
                    'Add weicht das Subobjekt (Font) nur auf und raeumt alten Eintrag auf!
                    fontobj.Put(kvpr.Key, kvpr.Value)
                Next

            End If
        End If
    End Sub


    ''' <summary>
    ''' Swaps the object numbers of the substitute and the original font in the SDF document, so
    ''' every indirect reference to the original now reaches the substitute. Type3 fonts are swapped
    ''' even when embedded.
    ''' </summary>
    Private Sub processFontDictUponSwapping(doc As PDFDoc, fntdict As Obj, fntcache As FontCache)
        If Not IsNothing(fntdict) Then
            Dim fnt = New Font(fntdict)
            If Not fnt.IsEmbedded OrElse fnt.GetType = Font.Type.e_Type3 Then

                Dim fontRP = fntcache.GetFontSubstitute(fnt)
                If Not IsNothing(fontRP) Then
                    doc.GetSDFDoc.Swap(fontRP.GetSDFObj.GetObjNum, fnt.GetSDFObj.GetObjNum)
                Else
                    Stop
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rewrites every page in replacement mode with ProcessElements_changeFonts; iPhase only labels
    ''' the trace.
    ''' </summary>
    Friend Sub embedFontsUponTextRuns(doc As PDFDoc, fontCache As FontCache, iPhase As Short)
        _tracer.funcIn("{0}. Phase", iPhase)
        Using pgwrt As New ElementWriter, elbuilder As New ElementBuilder, elreader As New ElementReader

            Using pgitr As PageIterator = doc.GetPageIterator
                While pgitr.HasNext
                    Dim pg As Page = pgitr.Current
                    elreader.Begin(pg)

                    pgwrt.Begin(pg, ElementWriter.WriteMode.e_replacement, False)

                    ProcessElements_changeFonts(doc, pg, elreader, pgwrt, elbuilder, fontCache)

                    pgwrt.End()
                    elreader.End()

                    pgitr.Next()
                End While
            End Using
        End Using
        _tracer.funcOut("{0}. Phase", iPhase)
    End Sub

    ''' <summary>
    ''' Text runs whose font is unembedded or Type3 are rebuilt with the substitute font; other
    ''' element kinds keep their content, but their graphics state font is switched when a
    ''' substitute exists.
    ''' </summary>
    Private Sub ProcessElements_changeFonts(doc As PDFDoc, pg As Page,
                                            reader As ElementReader,
                                            writer As ElementWriter,
                                            eb As ElementBuilder,
                                            fontCache As FontCache)

        Dim elem As Element = reader.Next()
        While Not IsNothing(elem)
            Dim eType As Element.Type = elem.GetType()
            Dim gs As GState = elem.GetGState
            Select Case eType
                Case Element.Type.e_text
                    'https://www.pdftron.com/pdfnet/cookbook/changefonts/
                    ' gleich zu Beginn: . A simple way to change font encoding is to decode the original textstring into Unicode and re-encode it using the replacement font encoding

                    Dim usefont = gs.GetFont

                    If System.Diagnostics.Debugger.IsAttached Then
                        If IsNothing(_sb) Then _sb = New System.Text.StringBuilder
                        Dim ss = elem.GetTextString()
                        _sb.Append(ss)
                    End If

                    If (usefont.GetType() = Font.Type.e_Type3) Then
                        Stop
                    End If
                    If Not IsNothing(usefont.GetSDFObj) Then
                        If Not usefont.IsEmbedded OrElse usefont.GetType() = Font.Type.e_Type3 Then

                            ' When no substitute is found, the original element is written
                            ' unchanged.
                            Dim fontRP = fontCache.GetFontSubstitute(usefont)

                            If IsNothing(fontRP) Then
                                Stop
                                writer.WriteElement(elem)
                            Else
                                ' GetTextString decodes through the original font's encoding; the
                                ' new run carries only text, font and size, so
                                ' copyElementAttributes must transfer the graphics state, text
                                ' matrix and positioning or the run would draw with default
                                ' placement and colors.
                                Dim sTextToShow = elem.GetTextString
                                Dim newTextRun = eb.CreateTextRun(sTextToShow, fontRP, gs.GetFontSize)
                                copyElementAttributes(elem, newTextRun, fontRP, gs.GetFontSize)
                                writer.WriteElement(newTextRun)
                            End If
                        Else
                            writer.WriteElement(elem)
                        End If
                    Else
                        writer.WriteElement(elem)
                    End If
                ' Path elements never carry text, so they are written as read.
                Case Element.Type.e_path
                    writer.WriteElement(elem)
                Case Element.Type.e_form
                    '>> #pdfform# hat sich als nicht benoetigt herausgestellt
                    If RARuntime.Instance.RADat(684).Contains("#pdfform#") Then
                        _tracer.LogInfo("form nicht recursiv behandelt")
                        writer.WriteElement(elem)
                    Else
                        _tracer.LogInfo("form recursiv behandelt")
                        writer.WriteElement(elem)
                        _tracer.LogInfo("Begin form recursion")

                        ' Recursively process the sub-list of Elements. 
                        reader.FormBegin()
                        Using writerform As New ElementWriter

                            writerform.Begin(elem.GetXObject(), False)

                            ProcessElements_changeFonts(doc, pg, reader, writerform, eb, fontCache)

                            writerform.End()
                        End Using
                        reader.End()
                        _tracer.LogInfo("End form recursion")
                    End If
                    '<< #pdfform# hat sich als nicht benoetigt herausgestellt
                Case Else
                    ' For elements other than text, paths and forms, the font in the graphics
                    ' state is switched when possible; a failure is logged with the element type,
                    ' and the element is still written.
                    Dim fnt As Font = gs.GetFont()

                    If Not IsNothing(fnt) AndAlso Not IsNothing(fnt.GetSDFObj) Then
                        If Not fnt.IsEmbedded OrElse fnt.GetType() = Font.Type.e_Type3 Then

                            Dim fontRP = fontCache.GetFontSubstitute(fnt)
                            If Not IsNothing(fontRP) Then
                                Try
                                    gs.SetFont(fontRP, gs.GetFontSize())
                                Catch ex As Exception
                                    _tracer.LogErr("bei e_Type: {0}", eType.ToString)
                                    _tracer.LogError(ex)
                                End Try
                            End If
                        End If
                    End If

                    writer.WriteElement(elem)
            End Select

            elem = reader.Next()
        End While

    End Sub

    ''' <summary>
    ''' Copies the source text element's state onto the rebuilt run; any exception is logged and
    ''' dest keeps whatever was copied before the failure.
    ''' </summary>
    Private Sub copyElementAttributes(ByVal src As Element, dest As Element, usefont As Font, fontsz As Double)
        Try
            With dest
                'copy GState

                Dim destGS As GState = .GetGState()
                Dim srcGS As GState = src.GetGState()

                copyGStates(srcGS, destGS, usefont, fontsz)

                'https://www.pdftron.com/documentation/samples/cpp/ContentReplacerTest_8cpp.htm
                .SetPathStroke(src.IsStroked())
                .SetClipWindingFill(src.IsClipWindingFill())
                .SetWindingFill(src.IsWindingFill())
                .SetPathFill(src.IsFilled())
                .SetPathClip(src.IsClippingPath())

                'copy Path segments
                Dim pdata = src.GetPathData
                If Not IsNothing(pdata) AndAlso pdata.operators.Length > 0 Then
                    Stop
                    .SetPathData(pdata)                         'sets pathdata to an element object
                End If
                ' UpdateTextMetrics runs after the matrix is set so the run's metrics reflect the
                ' new matrix and substitute font.
                If src.HasTextMatrix() Then
                    Try
                        .SetTextMatrix(src.GetTextMatrix())
                        .UpdateTextMetrics()
                    Catch ex As Exception
                        _tracer.LogError(ex)
                        Stop
                    End Try
                End If
                ' Position adjustment and new-line offset carry over the source's placement
                ' between text operators.
                .SetPosAdjustment(src.GetPosAdjustment())

                Dim nto_x As Double = 0.0
                Dim nto_y As Double = 0.0
                src.GetNewTextLineOffset(nto_x, nto_y)
                .SetNewTextLineOffset(nto_x, nto_y)
            End With
        Catch ex As Exception
            _tracer.LogError(ex)
            Stop
        End Try
    End Sub

    ''' <summary>
    ''' The font comes from the parameters, not from gsSrc, so the substitute replaces the original
    ''' while everything else is copied.
    ''' </summary>
    Private Sub copyGStates(gsSrc As GState, gsDest As GState, usefont As Font, fontsz As Double)
        With gsDest
            .SetFont(usefont, fontsz)
            .SetAISFlag(gsSrc.GetAISFlag())
            ' Color spaces are set before the colors, since the fill and stroke colors are
            ' interpreted in the current color space.
            .SetFillColorSpace(gsSrc.GetFillColorSpace())
            .SetStrokeColorSpace(gsSrc.GetStrokeColorSpace())
            Dim m2d = gsSrc.GetSoftMaskTransform
            ' The six coefficients are summed: an identity transform gives 1+0+0+1+0+0 = 2, so it
            ' is concatenated; an all-zero transform gives 0 and is skipped.
            If m2d.m_a + m2d.m_b + m2d.m_c + m2d.m_d + m2d.m_h + m2d.m_v > 0 Then
                Stop
                .Concat(m2d)
            End If
            .SetTransform(gsSrc.GetTransform())
            .SetHalftone(gsSrc.GetHalftone())
            .SetTransferFunct(gsSrc.GetTransferFunct())
            .SetUCRFunct(gsSrc.GetUCRFunct())
            .SetBlackGenFunct(gsSrc.GetBlackGenFunct())
            .SetSmoothnessTolerance(gsSrc.GetSmoothnessTolerance())
            .SetAutoStrokeAdjust(gsSrc.GetAutoStrokeAdjust())
            .SetOverprintMode(gsSrc.GetOverprintMode())
            .SetFillOverprint(gsSrc.GetFillOverprint())
            .SetStrokeOverprint(gsSrc.GetStrokeOverprint())
            .SetSoftMask(gsSrc.GetSoftMask())
            .SetStrokeOpacity(gsSrc.GetStrokeOpacity())
            .SetStrokeColor(gsSrc.GetStrokePattern(), gsSrc.GetStrokeColor())
            .SetBlendMode(gsSrc.GetBlendMode())
            .SetFillColor(gsSrc.GetFillPattern(), gsSrc.GetFillColor())
            .SetRenderingIntent(gsSrc.GetRenderingIntent())
            .SetTextKnockout(gsSrc.IsTextKnockout())
            .SetTextRise(gsSrc.GetTextRise())
            .SetTextRenderMode(gsSrc.GetTextRenderMode())
            .SetLeading(gsSrc.GetLeading())
            .SetHorizontalScale(gsSrc.GetHorizontalScale())
            .SetWordSpacing(gsSrc.GetWordSpacing())
            .SetCharSpacing(gsSrc.GetCharSpacing())
            .SetMiterLimit(gsSrc.GetMiterLimit())
            .SetLineWidth(gsSrc.GetLineWidth())
            .SetLineJoin(gsSrc.GetLineJoin())
            .SetLineCap(gsSrc.GetLineCap())
            .SetFlatness(gsSrc.GetFlatness())
            .SetDashPattern(gsSrc.GetDashes(), gsSrc.GetPhase())
            .SetFillOpacity(gsSrc.GetFillOpacity())
        End With
    End Sub

    ''' <summary>
    ''' Recursive collector for getFontEmbeddingInfo; only the first element seen with a given key
    ''' creates an entry.
    ''' </summary>
    Private Sub _getFontInfos(reader As ElementReader, ByVal dic As Dictionary(Of String, FontEmbeddingInfo))

        Dim elem As Element = reader.Next()
        While Not IsNothing(elem)
            Select Case elem.GetType()
                Case Element.Type.e_text_begin, Element.Type.e_text, Element.Type.e_text_new_line, Element.Type.e_text_end
                    Dim gs As GState = elem.GetGState
                    Dim fnt = gs.GetFont

                    If Not IsNothing(fnt.GetSDFObj) Then
                        Dim sFontKey = FontCache.FontInfo.getValidFontName(fnt)

                        If Not dic.ContainsKey(sFontKey) Then
                            Dim eFInfo = New FontEmbeddingInfo
                            eFInfo.Name = fnt.GetName
                            eFInfo.EmbeddedName = sFontKey
                            eFInfo.IsEmbedded = fnt.IsEmbedded
                            eFInfo.Type = fnt.GetType.ToString()

                            If Not eFInfo.IsEmbedded Then
                                ' Asks the cache which font would replace this one; a Nothing
                                ' result leaves Embedable False.
                                Dim fntInfo = FontCache.getEmbeddingFontInfo(fnt)
                                If Not IsNothing(fntInfo) Then
                                    eFInfo.Embedable = True
                                    eFInfo.EmbeddedSubFontName = fntInfo.Name
                                    ' OriginSubFontName uses the referenced font's name when there
                                    ' is one, otherwise the substitute's own name.
                                    If Not IsNothing(fntInfo.RefFontInfo) Then
                                        eFInfo.OriginSubFontName = fntInfo.RefFontInfo.Name
                                    Else
                                        eFInfo.OriginSubFontName = fntInfo.Name
                                    End If
                                End If
                            End If
                            dic.Add(sFontKey, eFInfo)
                        End If
                    End If
                Case Element.Type.e_form
                    ' Recursively process the sub-list of Elements. 
                    reader.FormBegin()
                    _getFontInfos(reader, dic)
                    reader.End()
            End Select
            elem = reader.Next()
        End While

    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean

    ''' <summary>
    ''' No resources are held, so disposing only records that Dispose was called.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
    End Sub
#End Region

End Class
End Namespace
