' Resolves the fonts a PDF document refers to into fonts that can be embedded in that document,
' using installed TrueType files, Windows font substitutes or a default font. The shared
' constructor builds three static lookup tables once per process from the registry: installed
' TrueType fonts, Windows substitute names mapped onto those fonts, and the standard Type1 fonts
' mapped onto installed equivalents. All tables and the per-instance cache use FontInfo keys,
' which are a normalized name followed by " Bold" and " Italic", or the enum member name for
' standard Type1 fonts. Each FontCache instance serves one PDFDoc, owns the fonts it creates there
' and disposes them with itself.
Imports System.IO
Imports pdftron.PDF
Imports galvolin.common.ramain
Imports Reg = Microsoft.Win32.Registry

Namespace PDFTronLib
    ''' <summary>
    ''' Per-document font resolver: GetFontSubstitute is the main entry point, and Add registers
    ''' fonts so that repeated requests for the same key return the font already created in the
    ''' document.
    ''' </summary>
    Friend Class FontCache
        Implements IDisposable

        ''' <summary>
        ''' Holds one font as a name, bold, italic and TrueType flags and an optional file path; Key
        ''' joins the normalized name with the style flags, so spellings that differ only in a
        ''' subset prefix, commas or the position of the style words give the same key.
        ''' </summary>
        Friend Class FontInfo
            Private _originalName As String = String.Empty
            Private _IsPDFFontSpecial As Boolean = False
            Private _RefFontInfo As FontInfo = Nothing
            ''' <summary>
            ''' Parses a registry-style or embedded font name; the style words are moved from the
            ''' name into the flags, so that Key can rebuild them in a fixed order.
            ''' </summary>
            Public Sub New(sFontNameInclAttr As String, sFontPath As String)
                _NormalizedName = normalizeFontName(sFontNameInclAttr, _originalName, _IsTrueType, _IsBold, _IsItalic)
                _FilePath = sFontPath
            End Sub
            ''' <summary>
            ''' Builds an alternative entry for an installed font by loading its file into the given
            ''' document and taking the name the PDF library reports for it. Bold and italic stay
            ''' False because that name already carries the style, so the key is not suffixed twice.
            ''' If loading fails the exception is swallowed and NormalizedName stays Nothing, which
            ''' gives an empty Key that callers skip; IsPDFFontSpecial and RefFontInfo are set
            ''' before the load and keep their values.
            ''' </summary>
            Public Sub New(refPDFDoc As PDFDoc, fromFI As FontInfo)
                Try
                    _IsPDFFontSpecial = True
                    ' spezielle System Font wurden erst durch die Stempelfuntion erwähnt.
                    Me._RefFontInfo = fromFI
                    ' The font object is only needed to read its name and is disposed at the end
                    ' of the block.
                    Using pdfFontSpezial = Font.CreateTrueTypeFont(refPDFDoc, fromFI.FilePath, True, True)
                        If Not pdfFontSpezial Is Nothing AndAlso Not pdfFontSpezial.GetSDFObj Is Nothing Then
                            Me._FilePath = fromFI.FilePath
                            Me._IsTrueType = fromFI.IsTrueType
                            Me._originalName = fromFI.Name
                            Me._NormalizedName = getValidFontName(pdfFontSpezial)
                            ' die special Font beinhaltet bereits alle Bold/Italic Attribute und
                            ' wir wollen hier kein Duplikate erzeugen! daher _IsItalic/_IsBold youmit False
                            Me._IsItalic = False
                            Me._IsBold = False
                        End If
                    End Using
                Catch ex As Exception
                    ' no special Font
                End Try
            End Sub

            Public ReadOnly Property Name As String
                Get
                    Return _originalName
                End Get
            End Property
            Public ReadOnly Property IsPDFFontSpecial As Boolean
                Get
                    Return _IsPDFFontSpecial
                End Get
            End Property
            Public ReadOnly Property RefFontInfo As FontInfo
                Get
                    Return Me._RefFontInfo
                End Get
            End Property

            Private _FilePath As String
            Public ReadOnly Property FilePath As String
                Get
                    Return _FilePath
                End Get
            End Property

            Private _IsTrueType As Boolean
            Public ReadOnly Property IsTrueType As Boolean
                Get
                    Return _IsTrueType
                End Get
            End Property
            Private _IsBold As Boolean
            Public ReadOnly Property IsBold As Boolean
                Get
                    Return _IsBold
                End Get
            End Property
            Private _IsItalic As Boolean
            Public ReadOnly Property IsItalic As Boolean
                Get
                    Return _IsItalic
                End Get
            End Property

            Private _NormalizedName As String
            Public ReadOnly Property NormalizedName As String
                Get
                    Return _NormalizedName
                End Get
            End Property
            ''' <summary>
            ''' The key used in every lookup table; it equals ToString, so it is empty when no
            ''' normalized name was set.
            ''' </summary>
            Public ReadOnly Property Key As String
                Get
                    Return ToString()
                End Get
            End Property

            ''' <summary>
            ''' Strips attributes from a font name and reports them through the ByRef flags;
            ''' sOrigFontName receives the cleaned readable name and the return value is the
            ''' normalized one. Example: "ABCDEE+Times New Roman Bold (TrueType)" loses everything
            ''' up to "+", sets isTrueType and drops "(TrueType)", sets isBold and drops "Bold",
            ''' then commas are removed and trailing blanks trimmed, leaving "Times New Roman"; the
            ''' returned value is that string after RAReplace with hyphen and space.
            ''' </summary>
            Public Shared Function normalizeFontName(sFontNameInclAttr As String, ByRef sOrigFontName As String,
                                                     ByRef isTrueType As Boolean, ByRef isBold As Boolean, ByRef isItalic As Boolean) As String
                ' The flags are reset first, so each flag is True only when its marker is found in
                ' this call.
                isTrueType = False
                isBold = False
                isItalic = False
                sOrigFontName = sFontNameInclAttr.Clone

                '' Font Namensstruktur --- ABCDEE + Normalname --- In der Datei zum Beispiel ABCDEE+Times New Roman
                If sOrigFontName.Contains("+") Then sOrigFontName = sOrigFontName.Substring(sOrigFontName.IndexOf("+") + 1)

                '' Str anpassen 
                If sFontNameInclAttr.IndexOf("(TrueType)") >= 0 Then
                    ' The TrueType marker is tested on the unmodified input, while the removal
                    ' works on the copy.
                    isTrueType = True
                    sOrigFontName = sOrigFontName.Replace("(TrueType)", String.Empty)
                End If

                ' Any occurrence counts, also inside a longer word, and every occurrence is
                ' removed; "Arial Bold Italic" becomes "Arial  Italic" here and "Arial" after the
                ' Italic step and trimming.
                If sOrigFontName.Contains("Bold") Then
                    isBold = True
                    sOrigFontName = sOrigFontName.Replace("Bold", String.Empty)
                End If

                If sOrigFontName.Contains("Italic") Then
                    isItalic = True
                    sOrigFontName = sOrigFontName.Replace("Italic", String.Empty)
                End If

                ' mittlerweile leider Verfahren welches nicht wünschenswert ist!!! damit wird durch zusaetzliche Kommata ein Key erzeugt der 
                ' nicht meher identifiziert werden kann

                sOrigFontName = sOrigFontName.Replace(",", String.Empty).TrimEnd

                ''  Str ohne Attribute
                Return sOrigFontName.RAReplace({"-"c, " "c}, String.Empty)
            End Function

            ''' <summary>
            ''' Empty or Nothing names give an empty key, which all callers treat as having no key;
            ''' otherwise " Bold" always precedes " Italic", e.g. ("Arial", True, True) gives "Arial
            ''' Bold Italic".
            ''' </summary>
            Public Shared Function MakeKey(name As String, isBold As Boolean, isItalic As Boolean) As String
                If String.IsNullOrEmpty(name) Then
                    Return String.Empty
                End If
                Dim key As String = name
                If isBold Then key = key & " Bold"
                If isItalic Then key = key & " Italic"
                Return key
            End Function
            Public Overrides Function ToString() As String
                If String.IsNullOrEmpty(_NormalizedName) Then
                    Return String.Empty
                End If
                Return MakeKey(_NormalizedName, _IsBold, _IsItalic)
            End Function

            ''' <summary>
            ''' Prefers the embedded font name over the PDF name, removes everything up to the first
            ''' "+" and all commas, and trims the end; e.g. "ABCDEE+Arial,Bold" becomes "ArialBold".
            ''' </summary>
            Public Shared Function getValidFontName(font As Font) As String
                Dim embName As String = font.GetEmbeddedFontName()
                If String.IsNullOrEmpty(embName) Then embName = font.GetName()

                '' Font Namensstruktur --- ABCDEE + Normalname --- In der Datei zum Beispiel ABCDEE+Times New Roman
                If embName.Contains("+") Then embName = embName.Substring(embName.IndexOf("+") + 1)
                embName = embName.Replace(",", String.Empty).TrimEnd
                Return embName
            End Function
            ''' <summary>
            ''' Returns the lookup key for a PDF font and, through sKeySpecial, its cleaned name as
            ''' a second key. Standard Type1 fonts use the enum member name, which matches the keys
            ''' of the Type1 substitute table; other fonts are parsed by normalizeFontName, e.g.
            ''' "ABCDEE+Arial,Bold" gives the second key "ArialBold" and a key ending in " Bold". A
            ''' font without an SDF object yields an empty key and leaves sKeySpecial unchanged.
            ''' </summary>
            Public Shared Function _getKey(font As Font, ByRef sKeySpecial As String) As String
                If font.GetSDFObj Is Nothing Then
                    Return String.Empty
                End If
                sKeySpecial = getValidFontName(font)
                Dim stdFontName = CType(font.GetStandardType1FontType(), Font.StandardType1Font)
                If stdFontName <> Font.StandardType1Font.e_null Then Return stdFontName.ToString()

                Return (New FontInfo(sKeySpecial, String.Empty)).Key
            End Function
        End Class


        ''' <summary>
        ''' Shared logger for all instances; its messages name the requested font key.
        ''' </summary>
        Shared ReadOnly _tracer As New Logging.Tracer(NameOf(FontCache))

        ''' <summary>
        ''' Binds the cache to one document, creates the default substitute font in it and copies
        ''' the substitution switches from the runtime options.
        ''' </summary>
        Public Sub New(pdfdoc As PDFDoc)
            Me._pdfdoc = pdfdoc

            Dim sPathFonts As String = Environment.GetFolderPath(Environment.SpecialFolder.Fonts)

            ' Picks the first of these files found in the Windows fonts folder, with
            ' DefaultSubFontFile tried first; if none exists, the folder path itself is passed on
            ' to CreateTrueTypeFont.
            For Each fileName In {DefaultSubFontFile, "arial.ttf", "times.ttf"}
                If File.Exists(Path.Combine(sPathFonts, fileName)) Then
                    sPathFonts = Path.Combine(sPathFonts, fileName)
                    Exit For
                End If
            Next

            ' This runs before CreateFontSubSet is assigned below, so the default font is created
            ' with that property's initial value, False.
            Me._default = Font.CreateTrueTypeFont(pdfdoc, sPathFonts, True, CreateFontSubSet)
            Me._cache = New Dictionary(Of String, Font)()

            UseDefaultFontSubtitutes = General.COutputRuntimeOption.UseDefaultFontSubtitutes
            UseType1FontSubtitutes = General.COutputRuntimeOption.UseType1FontSubtitutes
            UseWindowsFontSubtitutes = General.COutputRuntimeOption.UseWindowsFontSubtitutes
            ' Both switches come from marker tokens in a runtime data string: "#-T1F#" turns
            ' direct Type1 embedding on, "#-FSS#" turns font subsetting off.
            TryType1FontDirectEmbedding = RARuntime.Instance.RADat(684).Contains("#-T1F#") 'Reserviert für Produktspezifische Daten
            CreateFontSubSet = Not RARuntime.Instance.RADat(684).Contains("#-FSS#") 'Reserviert für Produktspezifische Daten
        End Sub
        '' --------------------------------------------------------------------------------------------------
        ''
        ''    STATIC INITILIZATION 
        ''
        '' --------------------------------------------------------------------------------------------------
        '' Diese Section schreibt alle Fonts in die Look Up Table db 

        Shared _systemFonts As Dictionary(Of String, FontInfo)

        ''' <summary>
        ''' Windows substitute font keys, including style variants, mapped to the installed FontInfo
        ''' they resolve to.
        ''' </summary>
        Shared _windowsFontSubtitutes As Dictionary(Of String, FontInfo)

        ''' <summary>
        ''' Enum member names of the standard Type1 fonts mapped to an installed font that can
        ''' replace them.
        ''' </summary>
        Shared _type1FontSubtitutes As Dictionary(Of String, FontInfo)

        ''' <summary>
        ''' The PDF library has to be initialized before initLookupTables, which creates a PDFDoc
        ''' and loads font files; an exception here leaves the class unusable for the rest of the
        ''' process, as with any shared constructor.
        ''' </summary>
        Shared Sub New()
            PDFTronBased.InitializePDFLib()
            initLookupTables()
        End Sub

        ''' <summary>
        ''' The build order matters: the substitute table is filled by lookups in the system font
        ''' table, and the Type1 table by lookups in both.
        ''' </summary>
        Private Shared Sub initLookupTables()
            Dim sPathFonts As String = Environment.GetFolderPath(Environment.SpecialFolder.Fonts)

            ' This registry key lists installed fonts as a value name (display name with style and
            ' "(TrueType)") and a file name, and fills _systemFonts; the key has to exist, since
            ' its value names are enumerated without a Nothing check.
            Using RegistrierungSchlüsselFonts As Microsoft.Win32.RegistryKey = Reg.LocalMachine.OpenSubKey("Software\Microsoft\Windows NT\CurrentVersion\Fonts")
                _systemFonts = New Dictionary(Of String, FontInfo)
                ' The temporary document only hosts the fonts loaded by the FontInfo constructor
                ' to read embedded names, and is disposed after the loop.
                Using doc As New PDFDoc()
                    For Each valuename As String In RegistrierungSchlüsselFonts.GetValueNames
                        If Not String.IsNullOrWhiteSpace(valuename) Then
                            '' System Namen wie z.B das "ArialBold" 
                            Dim fontInfo = New FontInfo(valuename, StdRAplugin7Config.MakePathAbsolut(RegistrierungSchlüsselFonts.GetValue(valuename).ToString, sPathFonts))
                            ' Only entries whose name carries "(TrueType)" are kept; the first
                            ' entry seen for a key wins.
                            If fontInfo.IsTrueType Then
                                '' die FontNamen aus dem RegistryDom entsprechen gewöhnlich die GDIFonts
                                '' die man in Bibliotheken findet. Also wie z.B "ArialBold" oder wie beim Basic an/aus "Arial Bold"

                                '' SystemFont und Embedding Font sind gewöhnlich identisch
                                Dim key As String = fontInfo.Key
                                If Not String.IsNullOrEmpty(key) AndAlso Not _systemFonts.ContainsKey(key) Then _systemFonts.Add(key, fontInfo)

                                '' zusätzlich kann es aleternative Embedding Schreibweisen geben.
                                '' z.B  "ABC+Arial" 
                                Dim fiSpecial = New FontInfo(doc, fontInfo)
                                ' The second entry stores the registry-based fontInfo, not
                                ' fiSpecial, so a lookup by embedded name returns the entry with
                                ' the file path and the registry style flags.
                                If Not String.IsNullOrEmpty(fiSpecial.Key) AndAlso Not _systemFonts.ContainsKey(fiSpecial.Key) Then
                                    _systemFonts.Add(fiSpecial.Key, fontInfo)
                                End If
                            End If
                        End If
                    Next
                End Using
            End Using

            _windowsFontSubtitutes = New Dictionary(Of String, FontInfo)
            ' Value names here are substitute names and values are actual font names; both may
            ' carry a suffix after a comma, which is cut off before the lookup.
            Using RegistrierungsschlüsselFontSubstitutes As Microsoft.Win32.RegistryKey = Reg.LocalMachine.OpenSubKey("Software\Microsoft\Windows NT\CurrentVersion\FontSubstitutes")
                For Each valuename As String In RegistrierungsschlüsselFontSubstitutes.GetValueNames
                    Dim originalSystemFontMediumName As String = RegistrierungsschlüsselFontSubstitutes.GetValue(valuename).ToString
                    If originalSystemFontMediumName.Contains(",") Then
                        originalSystemFontMediumName = originalSystemFontMediumName.Substring(0, originalSystemFontMediumName.IndexOf(","))
                    End If

                    ' Each substitute is registered in up to four styles, but only for styles the
                    ' real font has installed. Because the style words are removed and MakeKey
                    ' re-adds them as Bold then Italic, " Italic Bold" gives the same key as "
                    ' Bold Italic". Example: value "Foo,0" with data "Bar,238" maps the key for
                    ' "Foo Bold" to the installed "Bar Bold" if that exists.
                    For Each postfix In {"", " Bold", " Italic", " Italic Bold"}
                        Dim searchKey As New FontInfo(originalSystemFontMediumName & postfix, String.Empty)
                        Dim foundFont As FontInfo = Nothing
                        If _systemFonts.TryGetValue(searchKey.Key, foundFont) Then
                            Dim substituteSystemFontMediumName As String
                            If valuename.Contains(",") Then
                                substituteSystemFontMediumName = valuename.Substring(0, valuename.IndexOf(",")) & postfix
                            Else
                                substituteSystemFontMediumName = valuename & postfix
                            End If
                            Dim substituteSystemFontName = New FontInfo(substituteSystemFontMediumName, String.Empty)
                            ' Duplicates keep the first mapping found.
                            If Not _windowsFontSubtitutes.ContainsKey(substituteSystemFontName.Key) Then _windowsFontSubtitutes.Add(substituteSystemFontName.Key, foundFont)
                        End If
                    Next
                Next
            End Using

            '' Type1 Font ersetzungen
            ' Nur wenn es auf dem  System keine alternative FOnts existieren. 
            _type1FontSubtitutes = New Dictionary(Of String, FontInfo)
            ' Each standard Type1 font is paired with the installed font meant to stand in for it;
            ' a pair is used only when that font is found in the system fonts or the Windows
            ' substitutes, otherwise the Type1 font gets no entry.
            For Each fontmap In {
                              New With {.PDFFontName = Font.StandardType1Font.e_courier, .SystemFontMName = "Courier New"},
                              New With {.PDFFontName = Font.StandardType1Font.e_courier_bold, .SystemFontMName = "Courier New Bold"},
                              New With {.PDFFontName = Font.StandardType1Font.e_courier_bold_oblique, .SystemFontMName = "Courier New Italic Bold"},
                              New With {.PDFFontName = Font.StandardType1Font.e_courier_oblique, .SystemFontMName = "Courier New Italic"},
                              New With {.PDFFontName = Font.StandardType1Font.e_helvetica, .SystemFontMName = "Helvetica"},
                              New With {.PDFFontName = Font.StandardType1Font.e_helvetica_bold, .SystemFontMName = "Helvetica Bold"},
                              New With {.PDFFontName = Font.StandardType1Font.e_helvetica_bold_oblique, .SystemFontMName = "Helvetica Italic Bold"},
                              New With {.PDFFontName = Font.StandardType1Font.e_helvetica_oblique, .SystemFontMName = "Helvetica Italic"},
                              New With {.PDFFontName = Font.StandardType1Font.e_symbol, .SystemFontMName = "Symbol"},
                              New With {.PDFFontName = Font.StandardType1Font.e_zapf_dingbats, .SystemFontMName = "Wingdings"},
                              New With {.PDFFontName = Font.StandardType1Font.e_times_roman, .SystemFontMName = "Times"},
                              New With {.PDFFontName = Font.StandardType1Font.e_times_bold_italic, .SystemFontMName = "Times Italic Bold"},
                              New With {.PDFFontName = Font.StandardType1Font.e_times_bold, .SystemFontMName = "Times Bold"},
                              New With {.PDFFontName = Font.StandardType1Font.e_times_italic, .SystemFontMName = "Times Italic"}}
                Dim sysfont As FontInfo = Nothing
                Dim foundFont As New FontInfo(fontmap.SystemFontMName, String.Empty)
                ' System fonts are checked before Windows substitutes.
                If _systemFonts.TryGetValue(foundFont.Key, sysfont) OrElse _windowsFontSubtitutes.TryGetValue(foundFont.Key, sysfont) Then
                    '' die Type1 Fonts Keys sind uniq
                    Dim key As String = fontmap.PDFFontName.ToString()
                    If Not _type1FontSubtitutes.ContainsKey(key) Then
                        _type1FontSubtitutes.Add(key, sysfont)
                    End If
                End If

            Next
        End Sub

        ''' <summary>
        ''' Looks up the installed font for a PDF font in this order: system fonts by key, system
        ''' fonts by cleaned name, Windows substitutes, Type1 substitutes. Unlike GetFontSubstitute
        ''' it ignores the Use switches. It returns Nothing when the font has no SDF object or no
        ''' table has the key, since TryGetValue sets res to Nothing on a miss.
        ''' </summary>
        Friend Shared Function getEmbeddingFontInfo(pdffont As Font) As FontInfo
            Dim spezialKey As String = String.Empty
            Dim key As String = FontInfo._getKey(pdffont, spezialKey)
            If Not String.IsNullOrEmpty(key) Then
                Dim res As FontInfo = Nothing
                If Not _systemFonts.TryGetValue(key, res) Then
                    If Not _systemFonts.TryGetValue(spezialKey, res) Then
                        If Not _windowsFontSubtitutes.TryGetValue(key, res) Then
                            If _type1FontSubtitutes.TryGetValue(key, res) Then
                            End If
                        End If
                    End If
                End If
                Return res
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' The default font is created in the constructor and owned by this instance; it is not
        ''' added to the cache.
        ''' </summary>
        Public Function GetDefaultFontSubstitute() As Font
            Return _default
        End Function

        ''' <summary>
        ''' Returns a font in this document to use in place of originalFont, or Nothing. Order:
        ''' cached font by key or cleaned name; installed TrueType file by key or cleaned name; if
        ''' neither and TryType1FontDirectEmbedding is on, the standard Type1 font recreated
        ''' directly; then Windows substitutes and Type1 substitutes, each only when its switch is
        ''' on; finally the default font when UseDefaultFontSubtitutes is on. Fonts created here are
        ''' cached and disposed with the instance, so callers must not dispose them.
        ''' </summary>
        Public Function GetFontSubstitute(originalFont As Font) As Font
            Dim bFontInsErrorProtocol As Boolean = False

            Dim sOrigFontName As String = String.Empty
            Dim sFontKey As String = String.Empty
            Dim sFontKeySpecial As String = String.Empty

            Dim Return_pdfont As Font = Nothing

            ' Dispose sets _cache to Nothing, so it is recreated here if the instance is used
            ' again afterwards.
            If _cache Is Nothing Then
                _cache = New Dictionary(Of String, Font)()
            End If

            '' Die Angeforderter Font existiert nicht im DocumentFontDom. 
            If Not originalFont Is Nothing AndAlso Not originalFont.GetSDFObj Is Nothing Then

                ' Both the key and the cleaned name are checked against the cache, matching the
                ' two keys Add stores.
                sFontKey = FontInfo._getKey(originalFont, sFontKeySpecial)
                sOrigFontName = FontInfo.getValidFontName(originalFont)

                If String.IsNullOrEmpty(sFontKey) Then
                    System.Diagnostics.Debugger.Break()
                End If

                ' Cache entries are keyed by the created font's own names; a request is served
                ' here when its key or cleaned name matches one of them, e.g. a standard Type1
                ' font recreated below is cached under its enum name and found again on the next
                ' request.
                If sFontKey IsNot Nothing Then
                    '' prüfen ob der Font bereits in die Documentenstruktur hinzugefügt wurde. 
                    If _cache?.TryGetValue(sFontKey, Return_pdfont) = True OrElse _cache?.TryGetValue(sFontKeySpecial, Return_pdfont) Then
                        Return Return_pdfont
                    End If

                    Dim fi As FontInfo = Nothing

                    ' wenn es im System nicht verfügbar, wenn es ein Typ 1 Standard Font aufweist, dann wird versucht mit Type1-Encoding zu drucken
                    ' dadurch erzeugt man einen Type1 Font (keine Substitution)
                    If Not _systemFonts.TryGetValue(sFontKey, fi) AndAlso Not _systemFonts.TryGetValue(sFontKeySpecial, fi) Then
                        ' Only standard Type1 fonts qualify; the font is created from its standard
                        ' type and added to the cache. If creation fails, Return_pdfont stays
                        ' Nothing and the substitute search below runs.
                        If TryType1FontDirectEmbedding AndAlso originalFont.GetStandardType1FontType() <> Font.StandardType1Font.e_null Then
                            Try
                                Return_pdfont = Font.Create(_pdfdoc, CType(originalFont.GetStandardType1FontType(), Font.StandardType1Font), CreateFontSubSet)
                                Add(Return_pdfont)
                                _tracer.LogInfo("Font: {0} Type1Font direkt einbettung.", sFontKey)
                            Catch ex As Exception
                                'HINT: freetype kann zufällig fehlen - dann ist die Ersetzung theoretisch falsch
                                _tracer.LogErr("Type1Font: {0} kann nicht eingebettet werden, Ersetzung", sFontKey)
                                ' versuche (unten) zu ersetzen durch System Font ersetzung
                            End Try
                        End If
                    Else
                        _tracer.LogInfo("Font: {0} physikalisch vorhanden", sFontKey)
                    End If

                    '' datei existiert aber nicht, oder es ist kein truetype
                    If fi Is Nothing AndAlso Return_pdfont Is Nothing Then
                        ' The switch is tested first, so a disabled table is never searched and fi
                        ' stays Nothing.
                        If Not (UseWindowsFontSubtitutes AndAlso _windowsFontSubtitutes.TryGetValue(sFontKey, fi)) Then
                            If Not (UseType1FontSubtitutes AndAlso _type1FontSubtitutes.TryGetValue(sFontKey, fi)) Then
                                '' in diesem Fall ist auch kein Substitute vorgesehen
                                '' darum Default Substitute DejavuSans verwenden
                                '' damit ist klar, das man ein Font durch Standard ersetzt hat
                                If UseDefaultFontSubtitutes Then
                                    ' The default font is returned but not cached, so the next
                                    ' request for the same font runs the whole search again.
                                    Return_pdfont = GetDefaultFontSubstitute()
                                    _tracer.LogInfo("Font: {0} Standardersetzung durch {1}", sFontKey, Return_pdfont.GetName())
                                End If
                            Else
                                _tracer.LogInfo("Font: {0} ersetzt durch {1}", sFontKey, fi.ToString())
                            End If
                        Else
                            _tracer.LogInfo("Font: {0} ersetzt durch {1}", sFontKey, fi.ToString())
                        End If
                    End If

                    '' falls gefunden und auch wirklich physikalisch vorhanden ist, wird mittels der alternate Font eingebaut. 
                    If Not fi Is Nothing AndAlso Return_pdfont Is Nothing Then
                        ' Reached when an installed or substitute file was found; the file is
                        ' embedded as TrueType and registered under its own names.
                        Try
                            Return_pdfont = Font.CreateTrueTypeFont(_pdfdoc, fi.FilePath, True, CreateFontSubSet)
                            Add(Return_pdfont)
                        Catch ex As Exception
                            '' leider eine ziehmlich schlechte Art der Fehlerbehandlung
                            _tracer.LogError(ex)
                            bFontInsErrorProtocol = True

                            _tracer.LogErr("Font: {0} kann nicht eingebettet werden!", fi.ToString())

                            ' After a failed embedding the default font is used only when default
                            ' substitution is on; bFontInsErrorProtocol suppresses the second
                            ' error log below.
                            If UseDefaultFontSubtitutes Then
                                Return_pdfont = GetDefaultFontSubstitute()
                                _tracer.LogInfo("Font: {0} Standardersetzung durch {1}", fi.ToString(), Return_pdfont.GetName())
                            End If
                        End Try
                    End If
                End If
            End If

            ' A Nothing result here means every enabled step failed or originalFont had no SDF
            ' object.
            If Not bFontInsErrorProtocol AndAlso Return_pdfont Is Nothing Then
                _tracer.LogErr("Font: {0} ({1}) kann nicht eingebettet werden!", sFontKey, sOrigFontName)
                Stop
            End If

            Return Return_pdfont
        End Function


        ''' <summary>
        ''' Stores a font under both its key and its cleaned name; an existing entry for either key
        ''' is kept, so the first font added for a key wins.
        ''' </summary>
        Public Sub Add(font As Font)
            Dim SFontKeySpecial As String = String.Empty
            Dim sFontKey As String = FontInfo._getKey(font, SFontKeySpecial)

            If Not _cache.ContainsKey(sFontKey) Then _cache.Add(sFontKey, font)
            If Not _cache.ContainsKey(SFontKeySpecial) Then _cache.Add(SFontKeySpecial, font)
        End Sub

        ''' <summary>
        ''' Walks every page and adds each embedded font used by text to the cache, so fonts already
        ''' present in the document can be reused.
        ''' </summary>
        Private Sub _getFontsFromDocument()
            Using reader = New ElementReader
                Using itr = _pdfdoc.GetPageIterator
                    While itr.HasNext()
                        '' Begin and end read page
                        Dim page As Page = itr.Current()
                        ' Begin and End have to enclose the reading of each page.
                        reader.Begin(page)
                        _getFonts(reader)
                        reader.[End]()
                        itr.[Next]()
                    End While
                End Using
            End Using
        End Sub

        ''' <summary>
        ''' Reads elements until Next returns Nothing; form XObjects are entered with FormBegin and
        ''' left with End, so fonts in nested forms are collected recursively. Only embedded fonts
        ''' with an SDF object are added.
        ''' </summary>
        Private Sub _getFonts(reader As ElementReader)
            Dim element As Element = reader.[Next]()
            Do While Not IsNothing(element)
                Select Case element.GetType
                    Case Element.Type.e_text
                        Dim pdffont = element.GetGState.GetFont
                        If Not pdffont.GetSDFObj Is Nothing AndAlso pdffont.IsEmbedded Then
                            Add(pdffont)
                        End If

                    Case Element.Type.e_form
                        reader.FormBegin()
                        _getFonts(reader) '' recursive
                        reader.[End]()
                End Select
                element = reader.[Next]()
            Loop

        End Sub

#Region "IDisposable Support"
        Private _pdfdoc As PDFDoc
        Private _default As Font
        ''' <summary>
        ''' Maps font keys to fonts created in or read from _pdfdoc; one font may appear under two
        ''' keys.
        ''' </summary>
        Private _cache As Dictionary(Of String, Font)
        ''' <summary>
        ''' The Use switches enable the matching steps of GetFontSubstitute; the constructor sets
        ''' them from runtime options and they may be changed afterwards.
        ''' </summary>
        Private _UseDefaultFontSubtitutes As Boolean
        Public Property UseDefaultFontSubtitutes() As Boolean
            Get
                Return _UseDefaultFontSubtitutes
            End Get
            Set(ByVal value As Boolean)
                _UseDefaultFontSubtitutes = value
            End Set
        End Property
        Private _UseWindowsFontSubtitutes As Boolean
        Public Property UseWindowsFontSubtitutes() As Boolean
            Get
                Return _UseWindowsFontSubtitutes
            End Get
            Set(ByVal value As Boolean)
                _UseWindowsFontSubtitutes = value
            End Set
        End Property
        Private _UseType1FontSubtitutes As Boolean
        Public Property UseType1FontSubtitutes() As Boolean
            Get
                Return _UseType1FontSubtitutes
            End Get
            Set(ByVal value As Boolean)
                _UseType1FontSubtitutes = value
            End Set
        End Property

        ''' <summary>
        ''' When True, missing standard Type1 fonts are recreated directly before any substitute
        ''' search.
        ''' </summary>
        Private _TryType1FontDirectEmbedding As Boolean
        Public Property TryType1FontDirectEmbedding() As Boolean
            Get
                Return _TryType1FontDirectEmbedding
            End Get
            Set(ByVal value As Boolean)
                _TryType1FontDirectEmbedding = value
            End Set
        End Property

        ''' <summary>
        ''' Passed to CreateTrueTypeFont and Font.Create as the subset flag.
        ''' </summary>
        Private _CreateFontSubSet As Boolean
        Public Property CreateFontSubSet() As Boolean
            Get
                Return _CreateFontSubSet
            End Get
            Set(ByVal value As Boolean)
                _CreateFontSubSet = value
            End Set
        End Property

        ''' <summary>
        ''' File name tried first when choosing the default substitute font.
        ''' </summary>
        Private Shared _sDefaultFontFile As String = "arial.ttf"
        Public Shared ReadOnly Property DefaultSubFontFile() As String
            Get
                Return _sDefaultFontFile
            End Get
        End Property

        ' Dieser Code wird hinzugefügt, um das Dispose-Muster richtig zu implementieren.
        Private disposedValue As Boolean ' Ermittelt, ob Redundanzen vorliegen.

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' Disposes the default font and the value of each cache entry, then drops the cache;
            ' once disposedValue is set, later calls do nothing.
            If Not disposedValue Then
                If disposing Then
                    _default?.Dispose()
                    _default = Nothing
                    If _cache IsNot Nothing Then
                        For Each entry In _cache
                            entry.Value?.Dispose()
                        Next
                        _cache.Clear()
                        _cache = Nothing
                    End If
                End If
            End If
            disposedValue = True
        End Sub

        ' Dieser Code wird hinzugefügt, um das Dispose-Muster richtig zu implementieren.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(disposing As Boolean) Bereinigungscode ein.
            Dispose(True)
        End Sub

#End Region

    End Class
End Namespace
