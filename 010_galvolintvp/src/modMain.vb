' Resolves short document names to full file paths and turns full paths back into short names. The
' search covers the user text folder, TEXT, STANDARD and the root of the data and pool
' directories, trying preferred extensions in turn. InitLieblingsEndung must run before any
' search, because SucheDatei walks the extension list and count that it fills. BenutzerTextDir
' reads its folder once and caches it for every later lookup. The module also holds globals shared
' with the rest of the program, helpers that normalise names starting with "A", a whole-file
' reader and a message-box error reporter.
Imports Selvolio.Central.Ui.Dialogs
Imports talrevik.business.datenexport.crypt
Imports System.Drawing
Imports System.IO
Imports talrevik.business.windowsdatamanager
Imports System.Text
Imports System.Runtime.InteropServices
Imports galvolin.common
Imports galvolin.common.interfaces
Imports galvolin.common.ramain

Module modMain

   Public Enum TBEditor_Aufrufart
      tbed_Standard = 0
      tbed_Update = 1
      tbed_Pruefung = 2
   End Enum

#Region " globale Variablen"
   Public gblFilename As String
   Public gblBezeichnung As String
   Public gblEintragsArt As String
   Public gblBetweenUp As String
   Public gblBetweenDown As String
   ' Globale Variablen für Ordnersuche und Einfuegemodus {MVUpdateMaske|MVUpdateText|TBUpdate}
   Public glEinfuegeModus As InsertModus

   ''' <summary>
   ''' Highest index of msEndungDokument that SucheDatei checks, not a count: the loop runs 0 To
   ''' mlEndungenAnz inclusive, so 2 means three extensions. InitLieblingsEndung sets it to 1, 2 or
   ''' 4.
   ''' </summary>
   Private mlEndungenAnz As Int32

   Public Const gksAutorentextBez = "SELVOLIO E-Formularhandbuch"

   ' Info ob der Benutzer ohne DZ eingetragen ist
   Public gsBenutzerDiktatzeichen As String
   Public gbBenutzerDZvonAussen As Boolean

   Enum InsertModus
      IM_Maske = 1
      IM_Ordner = 2
      IM_NeuAllgemein = 0 'Neu
      IM_NeuerBaustein = 4
      IM_DateiEinfuegen = 8
   End Enum

   Public glAuftraegeKomplett As Int32
   Public glEinstellungenRegister As Int32
   ' Handle für das aufrufende Word-Dokument
   Public glWordHandle As Int32

   ''' <summary>
   ''' Cache for BenutzerTextDir: Nothing means not read yet, and an empty string means there is no
   ''' user text folder.
   ''' </summary>
   Private gblBenutzerTextDir As String = Nothing
   ' Globale Variablen fuer Startverzeichnisse
   Public sVerz_stdDaten As String = Nothing

   Public gbOKausgefuehrt As Boolean

   ''' <summary>
   ''' Extensions in order of preference, filled by InitLieblingsEndung. Slots above mlEndungenAnz
   ''' keep older values but are never searched.
   ''' </summary>
   Private msEndungDokument(4) As String
   Private Function BenutzerTextDir() As String

      ' Reads parameter 236 once, adds a backslash and uppercases it. The plain "TEXT\" folder and
      ' a one-character result both count as no user folder, so every search path skips it.
      If gblBenutzerTextDir Is Nothing Then
         gblBenutzerTextDir = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RADat(236)).ToUpper
         'muss nichts annehmen, wenn da nur Text\ steht
         If gblBenutzerTextDir = "TEXT\" OrElse gblBenutzerTextDir.Length = 1 Then gblBenutzerTextDir = String.Empty
      End If

      Return gblBenutzerTextDir
   End Function

   ''' <summary>
   ''' Bestimmte Zeichen Wandeln. 
   ''' </summary>
   ''' <param name="sBezeichnung">Übergabeparameter</param>
   Public Sub WandleFalscheSonderzeichen(ByRef sBezeichnung As String)
      ' Replaces control character U+0015 with character code 167 of the current ANSI code page,
      ' in place through ByRef.
      If sBezeichnung.Contains(ChrW(&H15)) Then
         sBezeichnung = sBezeichnung.Replace(ChrW(&H15), Chr(167))
      End If
   End Sub

   Public Function IstEsDochEherEineDatei(sFilename As String) As Boolean
      ' Names starting with a00 or a99 in any case count as file names, so the callers do not
      ' blank them as bare A-numbers.
      Return sFilename.ToLower.StartsWith("a00") Or sFilename.ToLower.StartsWith("a99")
   End Function

   ''' <summary>
   ''' Nur für A-files gedacht
   ''' </summary>
   ''' <param name="filename">nimmt Filename auf</param>
   ''' <param name="bZuerstRTF">kann RTF Dateien bevorzugen</param>
   ''' <returns>kompletten Filenamen mit Suchpfadangaben zurück</returns>
   Public Function iGetStandardDateiForImport(filename As String, bZuerstRTF As Boolean) As String
      Dim sVPath As String, i As Int32
      Dim sRueck As String = String.Empty
      Dim bPoolIstAnders As Boolean
      Dim sRueckPool As String = String.Empty

      Try

         ' Names starting with "A" are normalised first. "A12345*brief" becomes "brief", and a
         ' bare "A12345" (six characters, digits after the A) becomes empty, so the length check
         ' below returns an empty result.
         If filename.StartsWith("a", StringComparison.CurrentCultureIgnoreCase) Then
            If filename.Contains("*") Then
               filename = filename.Substring(filename.IndexOf("*") + 1)
            Else
               If Not IstEsDochEherEineDatei(filename) Then
                  If filename.Length = 6 AndAlso IsNumeric(filename.Substring(1, 5)) Then filename = String.Empty
               End If
            End If
         End If

         If filename.Length < 2 Then Exit Try

         ' An absolute path is not searched in the folders. It is returned if it exists as given,
         ' or with the first matching preferred extension.
         If Helper.GanzerPfad(filename) Then
            If filename.Contains(".") Then
               If RARuntime.Instance.RAFileExist(filename) Then sRueck = filename
            End If
            If sRueck.Length = 0 Then
               filename = SucheDatei(filename, bZuerstRTF)
               If filename.Length > 0 Then sRueck = filename
            End If
            Exit Try
         End If

         sVPath = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath.ToUpper)

         ' The pool only counts as different from the data path when the two path strings differ
         ' in length. The data path's user text folder is searched only when they do not.
         bPoolIstAnders = Len(RARuntime.Instance.RAPlatz.sDatPath) <> Len(RARuntime.Instance.RAPlatz.sPoolPath)
         'Benutzerverzeichnis nur, wenn der Pool nicht abweicht
         If Not bPoolIstAnders AndAlso BenutzerTextDir.Length > 0 Then
            sRueckPool = SucheDatei(sVPath & BenutzerTextDir() & filename, bZuerstRTF)
         End If
         ' Search order in the data path is user folder, TEXT\, STANDARD\, then the data root. The
         ' pool is tried in the same order only if all of these fail and the pool differs.
         If sRueckPool.Length = 0 Then
            sRueckPool = SucheDatei(sVPath & "TEXT\" & filename, bZuerstRTF)
            If sRueckPool.Length = 0 Then
               'aber auch Standard
               sRueckPool = SucheDatei(sVPath & "STANDARD\" & filename, bZuerstRTF)
               If sRueckPool.Length = 0 Then
                  'und sogar das Datenverzeichnis an sich
                  sRueckPool = SucheDatei(sVPath & filename, bZuerstRTF)

                  If sRueckPool.Length = 0 Then
                     'nicht gefunden, dann im Pool suchen
                     If bPoolIstAnders Then
                        sVPath = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath.ToUpper)
                        If BenutzerTextDir.Length > 0 Then
                           sRueckPool = SucheDatei(sVPath & BenutzerTextDir() & filename, bZuerstRTF)
                        End If
                        If sRueckPool.Length = 0 Then
                           sRueckPool = SucheDatei(sVPath & "TEXT\" & filename, bZuerstRTF)
                           If sRueckPool.Length = 0 Then
                              sRueckPool = SucheDatei(sVPath & "STANDARD\" & filename, bZuerstRTF)
                              If sRueckPool.Length = 0 Then
                                 sRueckPool = SucheDatei(sVPath & filename, bZuerstRTF)
                              End If
                           End If
                        End If

                        ' liegt der Pool im Datenverzeichnis, dann den Pfad relativ
                        ' zum Datenverzeichnis ohne Endung zurueckgeben
                        If sRueckPool.Length <> 0 AndAlso (Left$(RARuntime.Instance.RAPlatz.sPoolPath, Len(RARuntime.Instance.RAPlatz.sDatPath)) = RARuntime.Instance.RAPlatz.sDatPath) Then
                           ' When the pool lies under the data path, the hit is returned relative
                           ' to it, without extension and in lower case. For example, with data
                           ' path C:\RA, C:\RA\POOL\TEXT\BRIEF.RTF becomes "pool\text\brief".
                           sRueckPool = Mid$(sRueckPool, Len(RARuntime.Instance.RAPlatz.sDatPath) + 2)
                           i = InStrRev(sRueckPool, ".")
                           If i Then sRueckPool = Left$(sRueckPool, i - 1)
                           sRueckPool = sRueckPool.ToLower()
                        End If
                     End If
                  End If

               End If
            End If
         End If

         ' Any exception is swallowed, so failures return an empty string, or the path already
         ' found on the absolute-path branch.
         sRueck = sRueckPool
      Catch
      End Try

      Return sRueck
   End Function

   ' Es wird ein kompletter Datei-String zurückgegeben,
   ' das Suchen und Auseinanderklamüsern muss dann in der Anwenderfunktion erfolgen.
   Public Function iGetStandardDateiString(filename As String, Optional iEncoding As Int32 = 437) As String

      Dim s As System.IO.FileStream = Nothing
      Dim r As StreamReader = Nothing

      Dim sRueck As String = String.Empty


      Try
         s = New FileStream(filename, FileMode.Open, FileAccess.Read)
         r = New StreamReader(s, Encoding.GetEncoding(iEncoding))

         sRueck = r.ReadToEnd

         r.Close()
      Catch ex As Exception
         GenerateError("iGetStandardDateiString")
      Finally
         If r IsNot Nothing Then
            r.Dispose()
            r = Nothing
         End If
         If s IsNot Nothing Then
            s.Dispose()
            s = Nothing
         End If

      End Try

      Return sRueck

   End Function

   ''' <summary>
   ''' Adds ".rtf" when the name has no dot and prefixes "&lt;data path&gt;\Text\" when the path is
   ''' not absolute. The path is returned only if the file exists; otherwise the result is Nothing,
   ''' not an empty string.
   ''' </summary>
   Public Function iGetEFHDatei(filename As String) As String

      Dim sRueck As String = Nothing

      ' Endung sicherstellen
      If InStr(filename, ".") = 0 Then filename = filename & ".rtf"
      ' Pfad sicherstellen
      If Not (Helper.GanzerPfad(filename)) Then _
       filename = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath) & "Text\" & filename

      ' Forward slashes become backslashes only after the absolute-path test, so that test sees
      ' the original separators.
      If InStr(filename, "/") <> 0 Then filename = Replace(filename, "/", "\")

      If RARuntime.Instance.RAFileExist(filename) Then sRueck = filename

      Return sRueck
   End Function


   Public Sub EntferneFuehrendenStern(ByRef sDateiname As String)
      ' Removes only one leading star; a name like "**x" keeps its second star.
      If Not String.IsNullOrEmpty(sDateiname) AndAlso sDateiname.StartsWith("*") Then
         sDateiname = sDateiname.Substring(1)
      End If
   End Sub


   ''' <summary>
   ''' Same name normalisation as iGetStandardDateiForImport, but a leading star is stripped first
   ''' and RTF is never preferred. Any exception yields an empty string, and the found path is
   ''' returned in full, never made relative.
   ''' </summary>
   Public Function iGetStandardDateiWithoutMSG(filename As String) As String
      Dim sVPath As String, sPoolPath As String
      Dim sRueck As String = String.Empty
      Dim sRueckPool As String = String.Empty

      Try
         EntferneFuehrendenStern(filename)
         If filename.ToLower.StartsWith("a") Then
            If filename.Contains("*") Then
               filename = filename.Substring(filename.IndexOf("*") + 1)
            Else
               If Not IstEsDochEherEineDatei(filename) Then
                  If filename.Length = 6 AndAlso IsNumeric(filename.Substring(1, 5)) Then filename = String.Empty
               End If
            End If

         End If

         If Helper.GanzerPfad(filename) Then
            If filename.Contains(".") Then
               If RARuntime.Instance.RAFileExist(filename) Then sRueck = filename
            End If
            If sRueck.Length = 0 Then
               filename = SucheDatei(filename, False)  'hier kann die Endung fehlen
               If filename.Length > 0 Then sRueck = filename
            End If
            Exit Try
         End If

         ' Here the pool comes first: user folder, TEXT\, STANDARD\, then the pool root. After
         ' that the data path is tried (TEXT\, STANDARD\, root, but not the user folder), only
         ' when its path text differs from the pool's.
         sPoolPath = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath.ToUpper)
         'Benutzerverzeichnis suchen wir im Pool
         If BenutzerTextDir.Length > 0 Then
            sRueckPool = SucheDatei(sPoolPath & BenutzerTextDir() & filename, False)
         End If
         If sRueckPool.Length = 0 Then
            sRueckPool = SucheDatei(sPoolPath & "TEXT\" & filename, False)
            If sRueckPool.Length = 0 Then
               'aber auch Standard
               sRueckPool = SucheDatei(sPoolPath & "STANDARD\" & filename, False)
               'und sogar das Datenverzeichnis an sich
               If sRueckPool.Length = 0 Then
                  sRueckPool = SucheDatei(sPoolPath & filename, False)
                  If sRueckPool.Length = 0 Then
                     sVPath = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath.ToUpper)

                     If sVPath <> sPoolPath Then
                        If sRueckPool.Length = 0 Then
                           sRueckPool = SucheDatei(sVPath & "TEXT\" & filename, False)
                           If sRueckPool.Length = 0 Then
                              sRueckPool = SucheDatei(sVPath & "STANDARD\" & filename, False)
                              If sRueckPool.Length = 0 Then
                                 sRueckPool = SucheDatei(sVPath & filename, False)
                                 If sRueckPool.Length = 0 Then Exit Try
                              End If
                           End If
                        End If

                     End If

                  End If
               End If
            End If
         End If

         sRueck = sRueckPool

      Catch ex As Exception
         sRueck = String.Empty
      End Try

      Return sRueck

   End Function


   ''' <summary>
   ''' Fehler anzeigen mit Aufrufstelle
   ''' </summary>
   Public Sub GenerateError(Optional ByVal vsVerursacher As String = Nothing)

      ' Relies on the Err object, which VB fills in an active Catch block. Called elsewhere, it
      ' may show number 0 and an empty description.
      Dim sMeldung As String
      sMeldung = "Error#: " & Err.Number.ToString & vbCr & Err.Description
      If Not String.IsNullOrEmpty(vsVerursacher) Then sMeldung = sMeldung & vbCr & "Verursacher: " & vsVerursacher

      MsgBox(sMeldung, vbOKOnly, "galvolin.tvp - Fehler")

   End Sub

   Public Sub ExtrahiereFilenameAusSternAundText(ByRef vsFilename As String)
      Dim i As Int32

      ' Only an uppercase "A" is handled. "A123*brief" becomes "brief" and a bare "A12345" becomes
      ' empty. "A*x" is left alone, because a star at position 2 has no digits before it and "*x"
      ' is not numeric.
      If Left$(vsFilename, 1) = "A" Then

         i = InStr(vsFilename, "*")

         If i > 2 Then
            If IsNumeric(Mid$(vsFilename, 2, i - 2)) Then vsFilename = Mid$(vsFilename, i + 1)
         Else
            If IsNumeric(Mid$(vsFilename, 2)) Then vsFilename = String.Empty
         End If
      End If
   End Sub

   Public Sub MacheFilenamenKleinWennNoetig(ByRef vsFilename As String)
      Dim i As Int32
      ' Lowercases every name except A-numbers: "A123*Brief" and "A12345" keep their case, while
      ' "Akte" becomes "akte". Names not starting with an uppercase "A" are always lowercased.
      If (Left$(vsFilename, 1) = "A") Then
         i = InStr(vsFilename, "*")
         If (i > 2) Then
            If (Not IsNumeric(Mid$(vsFilename, 2, i - 2))) Then
               vsFilename = LCase$(vsFilename)
            End If
         Else
            If Not IsNumeric(Mid$(vsFilename, 2)) Then
               vsFilename = LCase$(vsFilename)
            End If
         End If
      Else
         vsFilename = LCase$(vsFilename)
      End If
   End Sub


   ''' <summary>
   ''' Reverses the search: strips the data path, then a pool subfolder, then the user folder, TEXT\
   ''' or STANDARD\, and finally the extension. On error the original path comes back unchanged
   ''' after a message box.
   ''' </summary>
   Public Function SchneidePfadAb(vsFilepath As String) As String
      Dim sRueck As String
      Dim iLenDatPath As Int32
      Dim iPoolLen As Int32
      Dim iLenUserText As Int32
      Dim i As Int32, sPool As String
      Dim sAlteDatei As String = vsFilepath

      Try

         vsFilepath = LCase(vsFilepath)

         iLenDatPath = Len(RARuntime.Instance.RAPlatz.sDatPath) + 1

         ' Example: data path C:\RA gives iLenDatPath 6. "C:\RA\pool\text\Brief.rtf" is lowercased
         ' and cut to "pool\text\brief.rtf", then to "text\brief.rtf" when the pool is C:\RA\pool.
         If Left$(vsFilepath, iLenDatPath) = LCase(RARuntime.Instance.RAPlatz.sDatPath) & Path.DirectorySeparatorChar Then
            vsFilepath = Mid$(vsFilepath, iLenDatPath + 1)

            ' The pool's path relative to the data path, taken by position. If the pool is not a
            ' subfolder there, the prefix test below fails and iPoolLen is reset to 0.
            sPool = Mid$(RARuntime.Instance.RAPlatz.sPoolPath, iLenDatPath + 1)
            iPoolLen = sPool.Length
            If iPoolLen > 0 Then
               If Left$(vsFilepath, iPoolLen + 1) = LCase(sPool) & Path.DirectorySeparatorChar Then
                  vsFilepath = Mid$(vsFilepath, iPoolLen + 2)
               Else
                  iPoolLen = 0
               End If
            End If

            ' The user text folder is only stripped after a pool prefix was removed. TEXT\ and
            ' STANDARD\ are stripped either way, and these offsets of 6 and 10 skip exactly
            ' "text\" and "standard\".
            If iPoolLen > 0 Then
               iLenUserText = BenutzerTextDir.Length
            Else
               iLenUserText = 0
            End If

            If iLenUserText > 0 AndAlso Left$(vsFilepath, iLenUserText) = LCase$(BenutzerTextDir()) Then
               vsFilepath = Mid$(vsFilepath, iLenUserText + 1)
               '            ein relativer Pfad zum aktuellen Verzeichnis --> abschneiden
            ElseIf vsFilepath.StartsWith("text" & Path.DirectorySeparatorChar) Then
               vsFilepath = Mid$(vsFilepath, 6)
            ElseIf vsFilepath.StartsWith("standard" & Path.DirectorySeparatorChar) Then
               vsFilepath = Mid$(vsFilepath, 10)
            End If

         End If

         ' Everything from the last dot on is cut, so "text\brief.rtf" ends as "brief".
         i = InStrRev(vsFilepath, ".")
         If i Then vsFilepath = Left$(vsFilepath, i - 1)
         sRueck = vsFilepath

      Catch ex As Exception
         GenerateError("SchneidePfadAb")
         sRueck = sAlteDatei
      End Try

      Return sRueck
   End Function

#End Region

#Region "array für Endungen"


   'die Endungen der zu verwendenden Dokumente in der bevorzugten Reihenfolge
   Friend Sub InitLieblingsEndung(vbAufruferWord As Boolean, gbWordDOCX As Boolean)
      Dim sIniFile As String
      Dim sBisherige As String

      ' Without Word as caller and without DOCX support, only RTF and then TXT are searched.
      If Not vbAufruferWord And Not gbWordDOCX Then
         msEndungDokument(0) = ".RTF"
         msEndungDokument(1) = ".TXT"
         mlEndungenAnz = 1
         Exit Sub
      End If

      Using cIni As New clsIniPrepare("modRA_LIB.InitLieblingsEndung")
         sIniFile = cIni.sRAWORDiniPfad
      End Using
      ' The saved print format is read with "RTF" as default and compared case-sensitively, so any
      ' other value, lower-case spellings included, takes the DOC order.
      sBisherige = RARuntime.Instance.RAGetProfile("Allgemein", "Druckdateiformat", "RTF", sIniFile)

      ' Without DOCX support a DOCX setting falls back to the DOC order, so .DOCX and .DOCM are
      ' never searched.
      If sBisherige = "DOCX" And Not gbWordDOCX Then sBisherige = "DOC"

      Select Case sBisherige
         Case "RTF"
            msEndungDokument(0) = ".RTF"
            msEndungDokument(1) = ".DOC"
            If gbWordDOCX Then
               msEndungDokument(2) = ".DOCX"
               msEndungDokument(3) = ".DOCM"
               msEndungDokument(4) = ".TXT"
               mlEndungenAnz = 4
            Else
               msEndungDokument(2) = ".TXT"
               mlEndungenAnz = 2
            End If
         Case "DOCX"
            msEndungDokument(0) = ".DOCX"
            msEndungDokument(1) = ".DOCM"
            msEndungDokument(2) = ".DOC"
            msEndungDokument(3) = ".RTF"
            msEndungDokument(4) = ".TXT"
            mlEndungenAnz = 4
         Case Else 'DOC
            msEndungDokument(0) = ".DOC"
            If gbWordDOCX Then
               msEndungDokument(1) = ".DOCX"
               msEndungDokument(2) = ".DOCM"
               msEndungDokument(3) = ".RTF"
               msEndungDokument(4) = ".TXT"
               mlEndungenAnz = 4
            Else
               msEndungDokument(1) = ".RTF"
               msEndungDokument(2) = ".TXT"
               mlEndungenAnz = 2
            End If
      End Select

   End Sub


   ''' <summary>
   ''' Path shadows System.IO.Path inside this function. A name with a dot is first tried as given;
   ''' only if that file is missing are extensions appended.
   ''' </summary>
   Private Function SucheDatei(ByVal Path As String, ByVal bRTFzuerst As Boolean) As String

      Dim iCount As Int32, RueckWert As String = String.Empty

      ' Hat File schon eine Endung ?
      If Path.Contains(".") Then
         If RARuntime.Instance.RAFileExist(Path) Then
            RueckWert = Path
         End If
      End If

      ' falls nicht, jetzt nach Endungen suchen
      If RueckWert.Length = 0 Then

         ' With bRTFzuerst, .RTF is tried before the preference list and then skipped in the loop,
         ' so it is never checked twice. For example, in the DOC order with DOCX support, "brief"
         ' is tried as .RTF, .DOC, .DOCX, .DOCM, then .TXT.
         If bRTFzuerst Then
            If RARuntime.Instance.RAFileExist(Path & ".RTF") Then
               RueckWert = Path & ".RTF"
            End If
         End If

         If RueckWert.Length = 0 Then
            For iCount = 0 To mlEndungenAnz
               If bRTFzuerst AndAlso msEndungDokument(iCount) = ".RTF" Then Continue For

               If RARuntime.Instance.RAFileExist(Path & msEndungDokument(iCount)) Then
                  RueckWert = Path & msEndungDokument(iCount)
                  Exit For
               End If
            Next
         End If
      End If

      Return RueckWert
   End Function

#End Region

End Module
