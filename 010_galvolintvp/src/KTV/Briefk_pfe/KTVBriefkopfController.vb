Imports galvolin.business.documentmanager.interfaces
Imports galvolin.common.contracts
Imports galvolin.common.xptrace

Namespace KTV.Briefköpfe
  Public Class KTVBriefkopfController

#Region "Objekte"

    ''' <summary>
    ''' Shared tracer used by every method here; each Monitor call is gated by RADebugFlag, so
    ''' nothing is written unless tracing is switched on.
    ''' </summary>
    Private Shared oXPTrace As New galvolin.common.xptrace.XPTrace("KTVBkController", XPtraceAssemblyDebug.ktvbriefverwaltung)

#End Region

#Region "BriefkopfArt"
    ''' <summary>
    ''' Values are distinct powers of two so they can be combined with Or and tested with And, e.g.
    ''' Direktdruck_WBK Or Bevorzugt_KTVoderWORD = 9.
    ''' </summary>
    <Flags()> _
    Public Enum BriefkopfArt
      Direktdruck_WBK = 1
      Texttk_KTV = 2
      BK_Word = 4
      ''' <summary>
      ''' Not a source of its own: it tells GetBriefkoepfeNEW to add BK_Word or Texttk_KTV according
      ''' to the runtime setting RADat(173).
      ''' </summary>
      Bevorzugt_KTVoderWORD = 8
    End Enum
#End Region

#Region "Verfügbare Briefköpfe"

    ''' <summary>
    ''' gibt sämtliche für den Brief verfügbaren Briefköpfe zurück
    ''' </summary>
    ''' <returns>Liste mit Briefköpfen</returns>
    ''' <remarks>habe mich entschieden nur noch eine Liste mit Factory-Methoden zur Verfügung zu stellen</remarks>
    Public Shared Function GetKTVBriefköpfe() As galvolin.tvp.KTV.Briefköpfe.KTVBriefköpfe
      ' Flags 9: .wbk files are always read, and the runtime setting then chooses whether the Word
      ' table or the rtf files are added.
      Return GetBriefkoepfeNEW(BriefkopfArt.Bevorzugt_KTVoderWORD Or BriefkopfArt.Direktdruck_WBK)
    End Function
    ''' <summary>
    ''' Gibt die Briefkopfliste nach gewünschten Kriterien zurück
    ''' </summary>
    ''' <param name="WelcheBriefkopfArten">gewünschte Briefkopfart</param>
    ''' <returns>gefilterte Liste der Briefköpfe</returns>
    ''' <remarks>Filteroptionen müssen nicht gewünscht zu keinem Ergebnis führen!</remarks>
    Public Shared Function GetKTVBriefköpfe(ByVal WelcheBriefkopfArten As BriefkopfArt) As KTVBriefköpfe
      ' Passes the caller's flags unchanged; a combination with no source flag and without
      ' Bevorzugt_KTVoderWORD returns an empty list.
      Return GetBriefkoepfeNEW(WelcheBriefkopfArten)
    End Function

#Region "Lesen"

        ''' <summary>
        ''' The order of steps matters: the wbk pass sets BKOrdner and IsInMainPool, the preference
        ''' step may add a source flag, and Word takes precedence over rtf when both flags end up
        ''' set. Example: Bevorzugt_KTVoderWORD Or Texttk_KTV with RADat(173) containing "B" gains
        ''' BK_Word, so only the Word table is read and the rtf request is just traced as invalid.
        ''' </summary>
        Private Shared Function GetBriefkoepfeNEW(ByVal WelcheArten As BriefkopfArt) As KTVBriefköpfe
            Dim colBKs As KTVBriefköpfe

            Dim WBKs As Dictionary(Of Integer, String) = Nothing 'Briefkoepfe aus wbk-Dateien
            Dim BKs As Dictionary(Of Integer, String) = Nothing 'Briefkoepfe aus txt-Dateien bzw. aus Wordtabelle
            Dim BKOrdner As String = Nothing 'PathFiles der zu durchsuchenden Ordner
            Dim IsInMainPool As Boolean = True 'Suchordner im Hauptpool liegt

            'Briefköpfe aus wbk-Dateien lesen
            If (WelcheArten And BriefkopfArt.Direktdruck_WBK) = BriefkopfArt.Direktdruck_WBK Then
                'nur wbk einlesen
                WBKs = New Dictionary(Of Integer, String)()
                ' GetStandardPath(False) gives sPoolPath\Standard, so the first search is there
                ' and the retry below uses sDatPath\Standard.
                BKOrdner = GetStandardPath(False)
                Try
                    ' If Directory.GetFiles throws, for example because the folder is missing,
                    ' control jumps to the Catch and the retry below is skipped.
                    AddBriefkoepfeWBK(WBKs, BKOrdner)
                    ' The second folder is only tried when nothing was found and
                    ' Helper.DatenpoolAktiv() is true.
                    If WBKs.Count = 0 AndAlso Helper.DatenpoolAktiv() Then
                        'Eventuell liegen keine wbk-Dateien im Hauptpool! "nochmal" im Poolplatz nachsehen
                        BKOrdner = GetStandardPath(True)
                        ' IsInMainPool becomes False only when this retry finds entries; it later
                        ' decides which folder the rtf retry uses.
                        AddBriefkoepfeWBK(WBKs, BKOrdner)
                        If WBKs.Count > 0 Then
                            IsInMainPool = False
                        End If
                    End If
                Catch ex As Exception
                    If oXPTrace.RADebugFlag(XPtraceSysDebug.errors) Then
                        oXPTrace.Monitor("GetBriefkoepfeNEW", "AddBriefkoepfeWBK", ex.Message)
                        'Fehler beim Füllen der WBK-BK-Liste!
                    End If
                End Try
                If oXPTrace.RADebugFlag() Then
                    oXPTrace.Monitor("GetBriefkoepfeNEW", "Anzahl WBK: " & WBKs.Count.ToString)
                End If
            End If

            'Ist eine Priorität explizit angegeben?
            If (WelcheArten And BriefkopfArt.Bevorzugt_KTVoderWORD) = BriefkopfArt.Bevorzugt_KTVoderWORD Then
                'Briefkopfliste aufzählen
                If galvolin.common.ramain.RARuntime.Instance.RADat(173).Contains("B") Then
                    'Word bevorzugt
                    If (WelcheArten And BriefkopfArt.BK_Word) = 0 Then
                        ' Only adds BK_Word; a Texttk_KTV flag already set by the caller stays and
                        ' is then ignored by the Word branch.
                        WelcheArten = WelcheArten Or BriefkopfArt.BK_Word
                    End If
                    If oXPTrace.RADebugFlag() Then
                        oXPTrace.Monitor("GetBriefkoepfeNEW", "bevorzugt Word")
                    End If
                Else
                    'KTV bevorzugt
                    If (WelcheArten And BriefkopfArt.Texttk_KTV) = 0 Then
                        WelcheArten = WelcheArten Or BriefkopfArt.Texttk_KTV
                    End If
                    If oXPTrace.RADebugFlag() Then
                        oXPTrace.Monitor("GetBriefkoepfeNEW", "bevorzugt KTV")
                    End If
                End If
            End If

            'Briefköpfe aus txt- oder rtf-Dateien bzw. aus Wordtabelle
            If (WelcheArten And BriefkopfArt.BK_Word) = BriefkopfArt.BK_Word Then
                'nur aus Wordtabelle lesen
                BKs = New Dictionary(Of Integer, String)()
                ' Word names are real names, so during the merge they replace the .wbk "Bem=" text
                ' for the same number.
                AddBriefkoepfeWORD(BKs)
                ' Both flags set: only the Word table was read; the combination is reported but
                ' not treated as an error.
                If (WelcheArten And BriefkopfArt.Texttk_KTV) = BriefkopfArt.Texttk_KTV Then
                    If oXPTrace.RADebugFlag(XPtraceSysDebug.errors) Then
                        oXPTrace.Monitor("GetKTVBriefköpfe", "ungültige Kombination:", "BriefkopfArt Word UND KTV nicht unterstützt!")
                    End If
                End If
                If oXPTrace.RADebugFlag() Then
                    oXPTrace.Monitor("GetBriefkoepfeNEW", "Anzahl Word-BK: " & BKs.Count.ToString)
                End If
            ElseIf (WelcheArten And BriefkopfArt.Texttk_KTV) = BriefkopfArt.Texttk_KTV Then
                'nur txt bzw. rtf einlesen
                BKs = New Dictionary(Of Integer, String)()
                ' BKOrdner is still Nothing only when no wbk pass ran; otherwise the rtf search
                ' starts in the folder the wbk pass last used.
                If BKOrdner Is Nothing Then
                    'ansonsten ist BKOrdner noch auf wbk-Suche gestellt
                    BKOrdner = GetStandardPath(False)
                    ' With no wbk pass, the first search is sPoolPath\Standard and IsInMainPool =
                    ' False makes the retry use GetStandardPath(True), i.e. sDatPath\Standard.
                    IsInMainPool = False
                End If
                Try
                    AddBriefkoepfeKTV(BKs, BKOrdner)
                    If BKs.Count = 0 AndAlso Helper.DatenpoolAktiv() Then
                        'Eventuell liegen keine txt-Dateien im Hauptpool! "nochmal" im Poolplatz nachsehen
                        BKOrdner = GetStandardPath(Not IsInMainPool)
                        AddBriefkoepfeKTV(BKs, BKOrdner)
                    End If
                Catch ex As Exception
                    If oXPTrace.RADebugFlag(XPtraceSysDebug.errors) Then
                        oXPTrace.Monitor("GetBriefkoepfeNEW", "AddBriefkoepfeKTV", ex.Message)
                        'Fehler beim Füllen der txt-BK-Liste!
                    End If
                End Try
                If oXPTrace.RADebugFlag() Then
                    oXPTrace.Monitor("GetBriefkoepfeNEW", "Anzahl Texttk: " & BKs.Count.ToString)
                End If
            End If

            'je nach Vorhandensein der verschiedenen DictBKs eine Liste zusammenbauen
            If BKs IsNot Nothing AndAlso BKs.Count > 0 Then
                'BKs ist gefüllt, colBKs (= Gesamtliste) also mit Werten füllen
                If WBKs Is Nothing Then
                    'nur BKs vorhanden
                    colBKs = UebertrageDaten(BKs)
                    If oXPTrace.RADebugFlag() Then
                        oXPTrace.Monitor("GetBriefkoepfeNEW", "nur RTF")
                    End If
                Else
                    'BKs und WBKs gefüllt -> zusammenführen
                    If oXPTrace.RADebugFlag() Then
                        oXPTrace.Monitor("GetBriefkoepfeNEW", "füge zusammen zu einer Liste")
                    End If
                    ' Merge case: both dictionaries exist and BKs has entries; WBKs may still be
                    ' empty, in which case only the BKs loop adds items.
                    colBKs = New KTVBriefköpfe

                    'erst die wbk-Briefköpfe in die colBKs übertragen und dabei checken, ob der Index auch in der BKs-Liste zu finden ist
                    Try
                        Dim nNr As Integer
                        Dim sBKName, sBKx As String
                        ' A single Try wraps the whole loop, so an exception stops the remaining
                        ' .wbk entries from being added.
                        For Each kvp As KeyValuePair(Of Integer, String) In WBKs
                            nNr = kvp.Key
                            sBKName = kvp.Value
                            ' Each number appears once in the result: the matching BKs entry
                            ' donates its name only if non-empty (rtf entries always have an empty
                            ' name) and is removed so the second loop does not add it again.
                            If BKs.ContainsKey(nNr) Then
                                'Briefkopf-Name aus rtf-Datei übernehmen, falls vorhanden (F4150)
                                sBKx = BKs(nNr)
                                If Not String.IsNullOrEmpty(sBKx) Then
                                    sBKName = sBKx
                                End If
                                BKs.Remove(nNr) 'wbk übernommen, rtf-Version muß aus der Liste raus
                            End If
                            ' Guarantees a display name even when both sources gave none.
                            AssureItHasAName(sBKName, nNr)
                            colBKs.Add(nNr, New KTVBriefkopf(nNr, sBKName))
                        Next
                    Catch ex As Exception
                        If oXPTrace.RADebugFlag(XPtraceSysDebug.errors) Then
                            oXPTrace.Monitor("GetBriefkoepfeNEW", "Loop WBKs", ex.Message)
                        End If
                    End Try

                    'alle verbliebenen rtf-Einträge in die Gesamtliste übertragen
                    If oXPTrace.RADebugFlag() Then
                        oXPTrace.Monitor("GetBriefkoepfeNEW", "Rest ohne WBK: " & BKs.Count.ToString)
                    End If
                    ' Whatever is left in BKs has numbers with no .wbk file; the KTVBriefköpfe
                    ' SortedList keeps them ordered by number with the merged ones.
                    Try
                        Dim nNr As Integer
                        Dim sBKName As String
                        For Each kvp As KeyValuePair(Of Integer, String) In BKs
                            nNr = kvp.Key
                            sBKName = kvp.Value
                            AssureItHasAName(sBKName, nNr)
                            colBKs.Add(nNr, New KTVBriefkopf(nNr, sBKName))
                        Next
                    Catch ex As Exception
                        If oXPTrace.RADebugFlag(XPtraceSysDebug.errors) Then
                            oXPTrace.Monitor("GetBriefkoepfeNEW", "Loop RTF", ex.Message)
                        End If
                    End Try
                    If oXPTrace.RADebugFlag() Then
                        oXPTrace.Monitor("GetBriefkoepfeNEW", "Anzahl gesamt: " & colBKs.Count.ToString)
                    End If
                End If
            ElseIf WBKs IsNot Nothing AndAlso WBKs.Count > 0 Then
                'BKs ist nicht gefüllt, wohl aber WBKs -> Werte aus WBKs nach colBKs übertragen
                colBKs = UebertrageDaten(WBKs)
                If oXPTrace.RADebugFlag() Then
                    oXPTrace.Monitor("GetBriefkoepfeNEW", "nur WBK")
                End If
            Else
                'keine Briefköpfe gefunden!
                colBKs = New KTVBriefköpfe
                ' Empty but non-null list: callers can enumerate without a null check.
                If oXPTrace.RADebugFlag() Then
                    oXPTrace.Monitor("GetBriefkoepfeNEW", "keine Briefköpfe gefunden!")
                End If
            End If

            Return colBKs
        End Function

        ''' <summary>
        ''' Entries need a numeric file-name suffix other than 0 and a non-empty "Bem=" value.
        ''' Example: BriefK12.wbk becomes "12" and key 12. Both BriefK01.wbk and BriefK1.wbk map to
        ''' 1; Dictionary.Add throws for the second, the per-file Catch traces it, and the first one
        ''' read stays.
        ''' </summary>
        Private Shared Sub AddBriefkoepfeWBK(ByRef KtvBriefkoepfe As Dictionary(Of Integer, String), ByVal Path As String)
            Dim sBem As String

            Dim nBknr As Integer
            Dim sBknr As String
            ' GetFiles is outside the per-file Try, so a missing folder raises to the caller.
            For Each dFile As String In System.IO.Directory.GetFiles(Path, "BriefK*.wbk")
                Try
                    sBknr = System.IO.Path.GetFileNameWithoutExtension(dFile).ToUpper.Replace("BRIEFK", String.Empty)
                    If IsNumeric(sBknr) Then
                        nBknr = CInt(sBknr)
                        sBem = KTVHelper.GetBemFromKTVFile(dFile)
                        ' GetBemFromKTVFile returns an empty string when no line contains "Bem=",
                        ' so such files are skipped.
                        If nBknr <> 0 AndAlso Not String.IsNullOrEmpty(sBem) Then
                            KtvBriefkoepfe.Add(nBknr, sBem)
                        End If
                    End If
                Catch ex As Exception
                    If oXPTrace.RADebugFlag(XPtraceSysDebug.errors) Then
                        oXPTrace.Monitor("AddBriefkoepfeWBK", "Fehler", ex.Message)
                    End If
                End Try
            Next
        End Sub
        ''' <summary>
        ''' Same naming rule as the wbk reader but for texttk*.rtf. Every entry gets an empty name,
        ''' so texttk07.rtf ends up as key 7 named "Briefkopf 7" unless a .wbk file or Word supplies
        ''' a name.
        ''' </summary>
        Private Shared Sub AddBriefkoepfeKTV(ByRef KtvBriefkoepfe As Dictionary(Of Integer, String), ByVal Path As String)
            Dim sBem As String = String.Empty 'kommt schon als richtiger Briefkopf ohne Geblubber rein

            Dim nBknr As Integer
            Dim sBknr As String
            For Each dFile As String In System.IO.Directory.GetFiles(Path, "texttk*.rtf")
                Try
                    sBknr = System.IO.Path.GetFileNameWithoutExtension(dFile).ToUpper.Replace("TEXTTK", String.Empty)
                    If IsNumeric(sBknr) Then
                        nBknr = CInt(sBknr)
                        If nBknr <> 0 Then
                            ' A duplicate number throws in Add and is only traced; the first file
                            ' read keeps the key.
                            KtvBriefkoepfe.Add(nBknr, sBem)
                        End If
                    End If
                Catch ex As Exception
                    If oXPTrace.RADebugFlag(XPtraceSysDebug.errors) Then
                        oXPTrace.Monitor("AddBriefkoepfeKTV", "Fehler", ex.Message)
                    End If
                End Try
            Next
        End Sub

        ''' <summary>
        ''' Each collected value must look like "number, tab, one skipped character, name". Example:
        ''' "12" &amp; vbTab &amp; " Kanzlei" gives Pos1 = 2, Val("12") = 12 and name "Kanzlei".
        ''' </summary>
        Private Shared Sub AddBriefkoepfeWORD(ByRef Briefkoepfe As Dictionary(Of Integer, String))
            Try
                Dim anzBK, bk19zu1, value1, Pos1 As Integer
                Dim BKname As String

                ' The Using block disposes the reader object even when parsing throws.
                Using oClsBK As New clsBKsWW("KTVBriefkController")
                    ' Word Briefkopfnummer und Beschreibung einlesen 
                    anzBK = oClsBK.LeseEin(True)
                    If oXPTrace.RADebugFlag() Then
                        oXPTrace.Monitor("AddBriefkoepfeWORD", "BK Anzahl: " & anzBK.ToString)
                    End If
                    ' The loop uses anzBK from LeseEin rather than the collection's own count.
                    If anzBK > 0 Then
                        For value1 = 0 To anzBK - 1
                            BKname = oClsBK.colBKsWW.ElementAt(value1).Value.ToString
                            Pos1 = BKname.IndexOf(vbTab)
                            ' Pos1 > 0 needs a tab that is not the first character; values without
                            ' one are traced and skipped.
                            If Pos1 > 0 Then
                                'Value (BK-Nr.)
                                bk19zu1 = CInt(Val(BKname.Substring(0, Pos1)))
                                'Name (CName)
                                BKname = BKname.Substring(Pos1 + 2).Trim
                                ' A duplicate number throws here and the outer Catch ends the
                                ' loop, so later table entries are lost.
                                Briefkoepfe.Add(bk19zu1, BKname)
                            Else
                                If oXPTrace.RADebugFlag(XPtraceSysDebug.errors) Then
                                    oXPTrace.Monitor("AddBriefkoepfeWORD", "Fehler", "wrong value!")
                                End If
                            End If
                        Next
                    End If
                End Using
            Catch ex As Exception
                If oXPTrace.RADebugFlag(XPtraceSysDebug.errors) Then
                    oXPTrace.Monitor("AddBriefkoepfeWORD", "Fehler", ex.Message)
                End If
            End Try
        End Sub

#End Region

#Region "Hilfsfunktionen"

        ''' <summary>
        ''' Standardfunktion zum Krümmen des Pfades für den jeweiligen Pool
        ''' </summary>
        ''' <param name="ImHauptpool">wenn angegeben, gilt die Version vom Hauptpool</param>
        ''' <returns>PathFiles des entsprechenden Ordners</returns>
        Private Shared Function GetStandardPath(ByVal ImHauptpool As Boolean) As String
            ' True selects sDatPath\Standard and False sPoolPath\Standard; both come from the
            ' shared RARuntime instance.
            If ImHauptpool Then
                Return System.IO.Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sDatPath, "Standard")
            Else
                Return System.IO.Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath, "Standard")
            End If
        End Function

        ''' <summary>
        ''' Fügt den Briefkopfnamen bei, falls leer.
        ''' </summary>
        ''' <param name="Name">Name</param>
        ''' <param name="Nr">Briefkopfnummer</param>
        Private Shared Sub AssureItHasAName(ByRef Name As String, ByVal Nr As Integer)
            ' Changes the caller's variable through ByRef; Nothing or "" with Nr 5 becomes
            ' "Briefkopf 5".
            If String.IsNullOrEmpty(Name) Then
                Name = "Briefkopf " & Nr.ToString()
            End If
        End Sub

        ''' <summary>
        ''' Übernimmt die Werte einer Dictionary in eine Liste
        ''' </summary>
        ''' <param name="DictBKs">Dictionary mit vorausgefüllten Werten</param>
        ''' <returns>ausgefüllte Liste</returns>
        Private Shared Function UebertrageDaten(ByRef DictBKs As Dictionary(Of Integer, String)) As KTVBriefköpfe
            ' The SortedList base reorders entries by number, whatever order the dictionary
            ' yields, and gives each a default name.
            Dim Liste As New KTVBriefköpfe
            Dim sBKName As String
            For Each kvp As KeyValuePair(Of Integer, String) In DictBKs
                sBKName = kvp.Value
                AssureItHasAName(sBKName, kvp.Key)
                Liste.Add(kvp.Key, New KTVBriefkopf(kvp.Key, sBKName))
            Next
            Return Liste
        End Function


#End Region

#End Region

  End Class
End Namespace
