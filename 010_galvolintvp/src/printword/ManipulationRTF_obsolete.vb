' Fills a rich-text file with document variables. Callers set the properties or call Add with
' name/value pairs, then call InsertDocumentvars. That method reads the source file, turns the set
' properties into variables, patches the text and writes the result to the target. The output is
' either Word-style RTF or the KTV format, taken from Textverarbeitung or, in automatic mode, from
' whether the text contains CRLF line breaks. For KTV, header control words such as \yaktnr get
' length-prefixed values first; then every {\*\docvar {Name}{Inhalt}} block is rebuilt from the
' shared dictionary dicVars. Failures do not throw: the method returns Nothing and the message
' stays in LastError.
Imports System.IO

Namespace printword
    Friend Class ManipulationRTF_OBSOLETE

        ''' <summary>
        ''' Selects the output format; dtv_automatisch leaves the choice to InsertDocumentvars,
        ''' which treats text without CRLF as KTV.
        ''' </summary>
        Friend Enum DestinationTV
            dtv_automatisch = 0
            dtv_Word = 1
            dtv_KTV = 2
        End Enum

        Private msError As String
        ''' <summary>
        ''' Holds every variable that will be written as a docvar block, keyed by name; Add and the
        ''' document parser in AendereDocVars both fill it, and Reset empties it.
        ''' </summary>
        Private dicVars As Dictionary(Of String, String)

        ''' <summary>
        ''' These fields hold the property inputs; Nothing means "not set" and makes
        ''' WandleEingabenInDocVars skip the variable, while the address number uses -1 for the same
        ''' purpose.
        ''' </summary>
        Private meDestTV As DestinationTV
        Private msAktennummer As String
        Private miAdressnummer As Integer
        Private msEMailBemerkung As String
        Private msRechnungsnummer As String
        Private msBemerkung As String
        Private msAktenkurzbezeichnung As String
        Private msFaxnummer As String
        Private msEmpfaenger As String
        Private msRubrik As String
        Private msSchlagwort As String
        Private msDksRichtung As String
        Private msDksBeteiligter As String
        Private msDksVersandweg As String

        Public Property Textverarbeitung As DestinationTV
            Get
                Return meDestTV
            End Get
            Set(value As DestinationTV)
                meDestTV = value
            End Set
        End Property
        Public WriteOnly Property Aktennummer As String
            Set(value As String)
                msAktennummer = value
            End Set
        End Property
        Public WriteOnly Property Adressnummer As Integer
            Set(value As Integer)
                miAdressnummer = value
            End Set
        End Property
        Public WriteOnly Property Aktenkurzbezeichnung As String
            Set(value As String)
                msAktenkurzbezeichnung = value
            End Set
        End Property
        Public WriteOnly Property EmailBemerkung As String
            Set(value As String)
                msEMailBemerkung = value
            End Set
        End Property
        Public WriteOnly Property Faxnummer As String
            Set(value As String)
                msFaxnummer = value
            End Set
        End Property
        Public WriteOnly Property Rechnungsnummer As String
            Set(value As String)
                msRechnungsnummer = value
            End Set
        End Property
        Public WriteOnly Property Bemerkung As String
            Set(value As String)
                msBemerkung = value
            End Set
        End Property
        Public WriteOnly Property Empfaenger As String
            Set(value As String)
                msEmpfaenger = value
            End Set
        End Property
        Public WriteOnly Property Rubrik As String
            Set(value As String)
                msRubrik = value
            End Set
        End Property
        Public WriteOnly Property Schlagwort As String
            Set(value As String)
                msSchlagwort = value
            End Set
        End Property

        ''' <summary>
        ''' Holds only the latest message set by the last failing step, and Reset clears it; a
        ''' successful InsertDocumentvars does not clear it, so a KTV warning can stay here next to
        ''' a valid result.
        ''' </summary>
        Public ReadOnly Property LastError() As String
            Get
                Return msError
            End Get
        End Property

#Region "Public Methods"

        Public Sub New()
            ' dicVars is still Nothing here so that Reset skips its Clear call; the dictionary is
            ' created only afterwards.
            dicVars = Nothing
            Reset()
            dicVars = New Dictionary(Of String, String)
        End Sub

        ''' <summary>
        ''' Returns every input to its unset state and also drops all values given through Add, so
        ''' values must be added again after each Reset.
        ''' </summary>
        Public Sub Reset()
            meDestTV = DestinationTV.dtv_automatisch
            msAktennummer = Nothing
            miAdressnummer = -1
            msAktenkurzbezeichnung = Nothing
            msBemerkung = Nothing
            msEMailBemerkung = Nothing
            msFaxnummer = Nothing
            msRechnungsnummer = Nothing
            msEmpfaenger = Nothing
            msRubrik = Nothing
            msSchlagwort = Nothing
            msDksRichtung = Nothing
            msDksBeteiligter = Nothing
            msDksVersandweg = Nothing
            msError = Nothing
            If Not dicVars Is Nothing Then dicVars.Clear()
        End Sub

        ''' <summary>
        ''' Escapes name and value, then stores them with a case-insensitive name match: if
        ''' "Aktennummer" exists, Add("AKTENNUMMER", "5") overwrites its value and keeps the
        ''' original key spelling. Calls made before the dictionary exists are ignored.
        ''' </summary>
        Public Sub Add(ByVal sVariable As String, ByVal sValue As String)
            If Not dicVars Is Nothing Then
                ' Both strings are escaped before the lookup, so the comparison uses the escaped
                ' names.
                MacheRTFtauglich(sValue)
                MacheRTFtauglich(sVariable)
                If dicVars.ContainsKey(sVariable) Then
                    dicVars.Item(sVariable) = sValue
                Else
                    ' Only runs when the exact key is absent; leaving the loop right after the
                    ' write means enumeration never resumes over the changed dictionary.
                    For Each kvp As KeyValuePair(Of String, String) In dicVars
                        If kvp.Key.ToLower = sVariable.ToLower Then
                            dicVars.Item(kvp.Key) = sValue
                            Return
                        End If
                    Next
                    dicVars.Add(sVariable, sValue)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns sTargetfile on success and Nothing on any failure, with the reason in LastError.
        ''' Property values are added to dicVars at each call, so a second call without Reset
        ''' overwrites the same variables again.
        ''' </summary>
        Public Function InsertDocumentvars(ByVal sSourcefile As String, ByVal sTargetfile As String) As String
            Dim bSuccessful As Boolean
            Dim sResult As String = Nothing
            Dim sCopyfile As String = Nothing
            Dim sFehler As String = Nothing
            Try
                If galvolin.common.ramain.RARuntime.Instance.RAFileExist(sSourcefile) Then

                    Dim sDoctext As String = DateiLiesInhalt(sSourcefile, sFehler)
                    ' An empty file counts as a read failure, just like an exception reported
                    ' through sFehler.
                    If String.IsNullOrEmpty(sDoctext) Then
                        ErgaenzeFehler("Fehler beim Einlesen des Inhalts der Datei " & sSourcefile, sFehler)
                        Exit Try
                    End If

                    Dim bKTV As Boolean
                    If meDestTV = DestinationTV.dtv_automatisch Then
                        ' In automatic mode, text without any CRLF is taken as KTV; a file
                        ' containing even one CRLF is handled as Word RTF.
                        bKTV = Not sDoctext.Contains(vbCrLf)
                    Else
                        bKTV = meDestTV = DestinationTV.dtv_KTV
                    End If

                    WandleEingabenInDocVars(bKTV)
                    ' The count includes values given through Add, so a call with no properties
                    ' set still proceeds if Add was used.
                    If dicVars.Count = 0 Then
                        msError = "Es wurden keine Dokumentvariablen zum Einfügen hinterlegt."
                        Exit Try
                    End If
                    If bKTV Then
                        ' A failure here only records a message and does not stop the call; a
                        ' later error from ErgaenzeFehler would replace it.
                        If Not AendereSpecialKTV(sDoctext) Then
                            msError = "Es konnten nicht alle besonderen Dokumentvariablen der KTV hinzugefügt werden."
                        End If
                    End If
                    bSuccessful = AendereDocVars(sDoctext, sFehler, bKTV)
                    If Not bSuccessful Then
                        ErgaenzeFehler("Fehler beim Ändern der Dokumentvariablen", sFehler)
                        Exit Try
                    End If

                    ' Source and target are compared case-insensitively; when they match, the
                    ' source is first moved to a backup so it can be restored if writing fails.
                    If sSourcefile.ToLower = sTargetfile.ToLower Then
                        ' Cuts the last four characters, expecting a dotted three-letter
                        ' extension: "C:\a\brief.rtf" becomes "C:\a\brief_tmpcpy.RTF".
                        sCopyfile = sSourcefile.Substring(0, sSourcefile.Length - 4) & "_tmpcpy.RTF"
                        ' File.Copy does not overwrite, so a backup file left behind by an earlier
                        ' run makes this step fail.
                        If DateiKopieren(sSourcefile, sCopyfile, sFehler) Then
                            galvolin.common.ramain.RARuntime.Instance.RABSleep(100)
                            bSuccessful = DateiLoeschen(sSourcefile, sFehler)
                            If Not bSuccessful Then ErgaenzeFehler("Fehler beim Löschen der Quell- und Zieldatei " & sSourcefile, sFehler)
                        Else
                            bSuccessful = False
                            ErgaenzeFehler("Fehler beim Anlegen einer Sicherheitskopie " & sCopyfile, sFehler)
                        End If
                        ' Clearing the backup name skips the restore step below, because the
                        ' source was never removed in these cases.
                        If Not bSuccessful Then sCopyfile = Nothing
                    Else
                        ' An existing target is deleted before writing; if deletion fails, nothing
                        ' is written.
                        If galvolin.common.ramain.RARuntime.Instance.RAFileExist(sTargetfile) Then
                            bSuccessful = DateiLoeschen(sTargetfile, sFehler)
                            If Not bSuccessful Then ErgaenzeFehler("Zieldatei " & sTargetfile & " schon vorhanden und Löschen fehlgeschlagen", sFehler)
                        End If
                    End If
                    If bSuccessful Then
                        bSuccessful = DateiSchreibInhalt(sTargetfile, sDoctext, sFehler)
                        If bSuccessful Then
                            sResult = sTargetfile
                        Else
                            ErgaenzeFehler("Fehler beim Schreiben nach " & sTargetfile, sFehler)
                        End If
                    End If
                    ' After a same-file run, the backup is removed on success, or copied back over
                    ' the deleted source when writing failed; errors from this cleanup are
                    ' ignored.
                    If Not String.IsNullOrEmpty(sCopyfile) Then
                        If bSuccessful Then
                            Call DateiLoeschen(sCopyfile, Nothing)
                        Else
                            Call DateiKopieren(sCopyfile, sSourcefile, Nothing)
                        End If
                    End If
                Else
                    msError = "Quelldatei " & sSourcefile & " nicht vorhanden."
                End If
            Catch ex As Exception
                msError = ex.Message
            End Try
            Return sResult
        End Function

        ''' <summary>
        ''' All searches start at the last "{" in the text, so only the final group is patched. Each
        ''' header field stops the chain at the first failure, but the Bemerkung step still runs
        ''' afterwards and can only set the result to False.
        ''' </summary>
        Private Function AendereSpecialKTV(ByRef sRichText As String) As Boolean
            Dim bSuccessful As Boolean = True
            Dim iFirst As Integer = sRichText.LastIndexOf("{")
            If iFirst > -1 Then
                bSuccessful = FuegeHinzuKTV(sRichText, "\yaktnr", msAktennummer, iFirst)
                If bSuccessful Then bSuccessful = FuegeHinzuKTV(sRichText, "\yaktkurz", msAktenkurzbezeichnung, iFirst)
                If bSuccessful Then bSuccessful = FuegeHinzuKTV(sRichText, "\yfax", msFaxnummer, iFirst)
                If bSuccessful Then bSuccessful = FuegeHinzuKTV(sRichText, "\yname", msEmpfaenger, iFirst)
                If Not msBemerkung Is Nothing Then
                    Dim iStart As Integer = sRichText.IndexOf("\ybemerkg", iFirst)
                    If iStart > -1 Then
                        ' Nine is the length of "\ybemerkg", so iStart points just after the
                        ' control word.
                        iStart = iStart + 9
                        Dim iEnd As Integer = sRichText.IndexOf(Chr(253), iStart)
                        If iEnd > -1 Then
                            Dim idummy As Integer = sRichText.IndexOf(Chr(254), iEnd + 1)
                            If idummy > -1 Then
                                ' When characters 253 and 254 follow the remark, the span from the
                                ' 253 through the 254 is kept and its length is added to the
                                ' count. For example, "abc" with 253 at 100 and 254 at 104 gives
                                ' iLenCount 5 and writes "8 abc" before the kept span.
                                Dim iLenCount As Integer = idummy - iEnd + 1
                                sRichText = sRichText.Substring(0, iStart) & FuegeLaengeHinzu(msBemerkung, iLenCount) & sRichText.Substring(iEnd)
                            Else
                                bSuccessful = False
                            End If
                        Else
                            ' Without a 253 character, the old value up to the next backslash is
                            ' replaced by the length-prefixed remark.
                            iEnd = sRichText.IndexOf("\", iStart)
                            If iEnd > -1 Then
                                sRichText = sRichText.Substring(0, iStart) & FuegeLaengeHinzu(msBemerkung, 0) & sRichText.Substring(iEnd)
                            Else
                                bSuccessful = False
                            End If
                        End If
                    End If
                End If
            Else
                bSuccessful = False
            End If
            Return bSuccessful
        End Function

        ''' <summary>
        ''' A value of Nothing leaves the text unchanged and counts as success. If sName exists, the
        ''' text up to the next backslash is replaced; "\yfax3 123\yname" with "0301" becomes
        ''' "\yfax4 0301\yname". Otherwise the word and value are inserted just before "\ybemerkg",
        ''' and the call fails if that is missing too.
        ''' </summary>
        Private Function FuegeHinzuKTV(ByRef sText As String, ByVal sName As String, ByVal sWert As String, ByVal iStart As Integer) As Boolean
            Dim bSuccessful As Boolean = True
            If Not sWert Is Nothing Then
                Dim idummy As Integer = sText.IndexOf(sName, iStart)
                If idummy > -1 Then
                    idummy = idummy + sName.Length
                    Dim iEnd As Integer = sText.IndexOf("\", idummy)
                    If iEnd > -1 Then
                        sText = sText.Substring(0, idummy) & FuegeLaengeHinzu(sWert, 0) & sText.Substring(iEnd)
                    Else
                        bSuccessful = False
                    End If
                Else
                    idummy = sText.IndexOf("\ybemerkg", iStart)
                    If idummy > -1 Then
                        sText = sText.Substring(0, idummy) & sName & FuegeLaengeHinzu(sWert, 0) & sText.Substring(idummy)
                    Else
                        bSuccessful = False
                    End If
                End If
            End If
            Return bSuccessful
        End Function

        ''' <summary>
        ''' Prefixes the value with its length plus the extra count and a space: "Muster" with 0
        ''' gives "6 Muster", and with 5 gives "11 Muster".
        ''' </summary>
        Private Function FuegeLaengeHinzu(ByVal sWert As String, Optional ByVal iZusatzlaenge As Integer = 0) As String
            Dim sret As String = CStr(sWert.Length + iZusatzlaenge) & " " & sWert
            Return sret
        End Function

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Maps the set properties to variable names, some of which depend on the format. Because
        ''' this goes through Add, property values override same-named variables added earlier. An
        ''' exception only sets msError, and variables added before it stay in the dictionary.
        ''' </summary>
        Private Sub WandleEingabenInDocVars(ByVal bKTV As Boolean)
            Try
                If Not msAktennummer Is Nothing Then Add("Aktennummer", msAktennummer)
                If miAdressnummer > -1 Then Add("Adressnummer", miAdressnummer.ToString)
                If Not msEMailBemerkung Is Nothing Then Add("EmailBemerkung", msEMailBemerkung)
                If Not msBemerkung Is Nothing Then Add("Bemerkung", msBemerkung)
                If Not msAktenkurzbezeichnung Is Nothing Then
                    If bKTV Then
                        Add("AKurzBez", msAktenkurzbezeichnung)
                    Else
                        Add("SAktenkurzbez", msAktenkurzbezeichnung)
                    End If
                End If

                Dim sRet As String
                If bKTV Then
                    If Not msRechnungsnummer Is Nothing Then Add("RARGNr", msRechnungsnummer)
                    If Not msRubrik Is Nothing Then
                        sRet = msRubrik
                        ' For KTV, an empty but set Rubrik or Schlagwort is written as "-1", so it
                        ' is still transferred rather than skipped.
                        If sRet.Length = 0 Then sRet = "-1"
                        Add("Rubrik", sRet)
                    End If
                    If Not msSchlagwort Is Nothing Then
                        sRet = msSchlagwort
                        If sRet.Length = 0 Then sRet = "-1"
                        Add("SchlagWort", sRet)
                    End If
                Else
                    If Not msFaxnummer Is Nothing Then Add("Faxnummer", msFaxnummer)
                    Dim sErgebnis As String = String.Empty
                    'misc.rtz: <999><T:Rubrik>#W#<T:Schlagwort> '=> Wenn Rubrik vorhanden ist, erstes Wort (bis zum ersten Tab) übernehmen
                    If Not msRubrik Is Nothing Then
                        sRet = msRubrik
                        ' For Word output, an empty value becomes "solleer"; Rubrik tabs are
                        ' written as the RTF escape for character 9.
                        If sRet.Length = 0 Then sRet = "solleer"
                        Add("Rubrik", sRet.Replace(vbTab, "\'09"))
                        ' Only the text before the first tab goes into DmsSwR: Rubrik "Miete" +
                        ' Tab + "Klage" with an empty Schlagwort gives "Miete#W#solleer".
                        If sRet.Contains(vbTab) Then sRet = sRet.Substring(0, sRet.IndexOf(vbTab))
                        sErgebnis = sRet
                    End If
                    sErgebnis = sErgebnis & "#W#"
                    If Not msSchlagwort Is Nothing Then
                        sRet = msSchlagwort
                        If sRet.Length = 0 Then sRet = "solleer"
                        Add("Schlagwort", sRet)
                        sErgebnis = sErgebnis & sRet
                    End If
                    ' "#W#" alone has length 3, so DmsSwR is added only when Rubrik or Schlagwort
                    ' was set.
                    If sErgebnis.Length > 3 Then Add("DmsSwR", sErgebnis)
                    If Not msEmpfaenger Is Nothing Then Add("Empf\'e4nger", msEmpfaenger)
                    ' In the template, # takes Versandweg, $ takes Richtung and @ takes
                    ' Beteiligter, each inserted right after its marker.
                    sErgebnis = "#;$;@"
                    If Not msDksRichtung Is Nothing Then
                        sRet = msDksRichtung
                        ' An empty value becomes one space so the length test below still sees the
                        ' field as set; the spaces are removed again before Add.
                        If sRet.Length = 0 Then sRet = Space(1)
                        sErgebnis = sErgebnis.Replace("$", "$" & sRet)
                    End If
                    If Not msDksBeteiligter Is Nothing Then
                        sRet = msDksBeteiligter
                        If sRet.Length = 0 Then sRet = Space(1)
                        sErgebnis = sErgebnis.Replace("@", "@" & sRet)
                    End If
                    If Not msDksVersandweg Is Nothing Then
                        sRet = msDksVersandweg
                        If sRet.Length = 0 Then sRet = Space(1)
                        sErgebnis = sErgebnis.Replace("#", "#" & sRet)
                    End If
                    'misc.rtz: <999><B:KV_RADKS>=>'#'@'$'
                    If sErgebnis.Length > 5 Then
                        ' Removes every space, including spaces inside real values; for example,
                        ' "#;$E;@" has length 6 and is added as is.
                        sErgebnis = sErgebnis.Replace(" ", String.Empty)
                        Add("RADKS", sErgebnis)
                    End If
                End If

            Catch ex As Exception
                msError = "Fehler in Funktion WandleEingabenInDocVars:" & vbCr & ex.Message
            End Try

        End Sub

        ''' <summary>
        ''' Matches case-insensitively, as Add does; an empty or Nothing name always gives False.
        ''' </summary>
        Private Function DocVarExists(sName As String) As Boolean
            Dim bRet As Boolean = False
            If Not String.IsNullOrEmpty(sName) Then
                If dicVars.ContainsKey(sName) Then
                    bRet = True
                Else
                    For Each kvp As KeyValuePair(Of String, String) In dicVars
                        If kvp.Key.ToLower = sName.ToLower Then
                            bRet = True
                            Exit For
                        End If
                    Next
                End If
            End If
            Return bRet
        End Function

        ''' <summary>
        ''' Returns True only when the docvar blocks were rewritten or inserted; otherwise sFehler
        ''' holds the reason and the text is unchanged.
        ''' </summary>
        Private Function AendereDocVars(ByRef sInhalt As String, ByRef sFehler As String, ByVal bKTV As Boolean) As Boolean
            Dim bErrorFound As Boolean = False
            Dim bFehler As Boolean = False
            Try
                'RTF-Block in der Form '{\*\docvar {Name}{Inhalt}}' durchsuchen und fehlende einfügen:
                Dim iStart As Integer = sInhalt.IndexOf("{\*\docvar {")
                ' Existing blocks are parsed from the first one onwards; names missing from
                ' dicVars are added with their document value, so variables not supplied by the
                ' caller are kept.
                If iStart > 0 Then
                    Dim iExec As Integer = iStart
                    Dim iFind As Integer
                    Dim sVarName As String
                    Dim sInhaltName As String
                    Do
                        'Name der Dokumentvariable suchen
                        iExec = iExec + 12
                        iFind = sInhalt.IndexOf("}{", iExec)
                        sVarName = sInhalt.Substring(iExec, iFind - iExec)
                        iExec = sInhalt.IndexOf("}}", iFind + 1)
                        If iExec > iFind Then
                            'Inhalt der Dokumentvariable suchen
                            'zusätzlich mit ausgeben, falls Dokumentvariable noch nicht in der Liste vorhanden ist.
                            If Not DocVarExists(sVarName) Then
                                sInhaltName = sInhalt.Substring(iFind + 2, iExec - iFind - 2)
                                ' Document values go straight into the dictionary, bypassing Add,
                                ' so their existing RTF escapes are not escaped a second time.
                                dicVars.Add(sVarName, sInhaltName)
                            End If
                            ' After the loop, iFind is the closing brace of the last block parsed.
                            iFind = iExec + 1
                            iExec = sInhalt.IndexOf("{\*\docvar {", iFind)
                        Else
                            bErrorFound = True
                            sFehler = "Fehler im RTF-Block der Dokumentvariablen."
                        End If
                    Loop While iExec > -1 And Not bErrorFound 'Ende, falls kein weiterer '{\*\docvar {' gefunden.
                    'Jetzt bekannte Werte im RTF-Block der Dokumentvariablen eintragen:
                    If Not bErrorFound Then
                        Dim sRet As String = ConvertDocVarsToRTF()
                        ' Everything from the first block through the end of the last one is
                        ' replaced by freshly built blocks holding the dictionary values.
                        sInhalt = sInhalt.Substring(0, iStart) & sRet & sInhalt.Substring(iFind + 1)
                        bFehler = True
                    End If
                Else
                    'neuen RTF-Block hinzufügen '{\*\docvar {Name}{Inhalt}}'
                    If bKTV Then
                        ' Without existing blocks, KTV text gets new blocks before "{\deftab";
                        ' Word text gets them before "{\info".
                        iStart = sInhalt.IndexOf("{\deftab")
                    Else
                        iStart = sInhalt.IndexOf("{\info")
                        If iStart > 0 Then ' {\info sein oder \'{\info
                            ' A "{\info" right after an apostrophe is not used as an insertion
                            ' point, and the insert fails with "Keine Einfügeposition".
                            If sInhalt.Substring(iStart - 1, 1) = "'" Then iStart = -1
                        End If
                    End If
                    If iStart > -1 Then
                        Dim sRet As String = ConvertDocVarsToRTF()
                        sInhalt = sInhalt.Substring(0, iStart) & sRet & sInhalt.Substring(iStart)
                        bFehler = True
                    Else
                        sFehler = "Keine Einfügeposition im RTF gefunden."
                    End If
                End If
            Catch ex As Exception
                sFehler = ex.Message
            End Try
            Return bFehler
        End Function

        ''' <summary>
        ''' Builds one {\*\docvar {Name}{Inhalt}} group per dictionary entry and joins them without
        ''' separators.
        ''' </summary>
        Private Function ConvertDocVarsToRTF() As String
            Dim sRet As String = String.Empty
            Dim sVarName As String
            Dim sContent As String
            For Each kvp As KeyValuePair(Of String, String) In dicVars
                sVarName = kvp.Key
                sContent = kvp.Value
                sRet = sRet & "{\*\docvar {" & sVarName & "}{" & sContent & "}}"
            Next
            Return sRet
        End Function

        ''' <summary>
        ''' Builds "message." when there is no detail, or "message:" followed by CR and the detail;
        ''' it replaces any earlier message.
        ''' </summary>
        Private Sub ErgaenzeFehler(ByVal sNewError As String, ByVal sZusatz As String)
            msError = sNewError
            If String.IsNullOrEmpty(sZusatz) Then
                msError &= "."
            Else
                msError &= ":" & vbCr & sZusatz
            End If
        End Sub


#End Region

#Region "File Operations"

        ''' <summary>
        ''' Returns False and puts the exception message in sFehler instead of throwing; File.Delete
        ''' does not fail for a missing file.
        ''' </summary>
        Private Function DateiLoeschen(ByVal sFile As String, ByRef sFehler As String) As Boolean
            Dim bRet As Boolean = False
            Try
                File.Delete(sFile)
                bRet = True
            Catch ex As Exception
                sFehler = ex.Message
            End Try
            Return bRet
        End Function

        Private Function DateiKopieren(ByVal sQuell As String, ByVal sZiel As String, ByRef sFehler As String) As Boolean
            Dim bRet As Boolean = False
            Try
                File.Copy(sQuell, sZiel)
                bRet = True
            Catch ex As Exception
                sFehler = ex.Message
            End Try
            Return bRet
        End Function

        ''' <summary>
        ''' Opens the file with read/write sharing so it can be read while another process holds it
        ''' open. It decodes with code page 1252, matching the 8-bit RTF escapes, and returns
        ''' Nothing on error with the message in sFehler.
        ''' </summary>
        Private Function DateiLiesInhalt(ByVal sFile As String, ByRef sFehler As String) As String
            Dim filestream As FileStream = Nothing
            Dim filereader As StreamReader = Nothing
            Dim sRet As String = Nothing
            Try
                filestream = New FileStream(sFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                filereader = New StreamReader(filestream, System.Text.Encoding.GetEncoding(1252))
                sRet = filereader.ReadToEnd
            Catch ex As Exception
                sFehler = ex.Message
            End Try
            ' Both streams are closed in both outcomes, since the Try block has no Finally.
            If Not filereader Is Nothing Then
                filereader.Close()
                filereader.Dispose()
            End If
            If Not filestream Is Nothing Then
                filestream.Close()
                filestream.Dispose()
            End If
            Return sRet
        End Function

        Private Function DateiSchreibInhalt(ByVal sFile As String, ByVal WriteString As String, ByRef sFehler As String) As Boolean
            Dim filestream As FileStream = Nothing
            Dim filewriter As StreamWriter = Nothing
            Dim bRet As Boolean = False
            Try
                ' FileMode.Create creates the file or truncates an existing one; FileShare.None
                ' blocks other access while writing.
                filestream = New FileStream(sFile, FileMode.Create, FileAccess.Write, FileShare.None)
                filewriter = New StreamWriter(filestream, System.Text.Encoding.GetEncoding(1252))
                ' WriteLine adds a line break after the document text; the same code page as for
                ' reading keeps the 8-bit characters unchanged.
                filewriter.WriteLine(WriteString)
                bRet = True
            Catch ex As Exception
                sFehler = ex.Message
            End Try
            If Not filewriter Is Nothing Then
                filewriter.Close()
                filewriter.Dispose()
            End If
            If Not filestream Is Nothing Then
                filestream.Close()
                filestream.Dispose()
            End If
            Return bRet
        End Function

        Private Sub MacheRTFtauglich(ByRef vsPHinhalt As String)
            ' Backslashes are doubled first so the escapes added below are not doubled again.
            vsPHinhalt = Replace(vsPHinhalt, "\", "\\")
            ' German umlauts and ß become RTF hex escapes of their code page 1252 values.
            vsPHinhalt = Replace(vsPHinhalt, "ä", "\'e4")
            vsPHinhalt = Replace(vsPHinhalt, "ö", "\'f6")
            vsPHinhalt = Replace(vsPHinhalt, "ü", "\'fc")
            vsPHinhalt = Replace(vsPHinhalt, "Ä", "\'c4")
            vsPHinhalt = Replace(vsPHinhalt, "Ö", "\'d6")
            vsPHinhalt = Replace(vsPHinhalt, "Ü", "\'dc")
            vsPHinhalt = Replace(vsPHinhalt, "ß", "\'df")
            ' Braces become parentheses so a value cannot open or close an RTF group; this keeps
            ' the "}{" and "}}" scanning in AendereDocVars aligned.
            vsPHinhalt = Replace(vsPHinhalt, "{", "(")
            vsPHinhalt = Replace(vsPHinhalt, "}", ")")
        End Sub

#End Region

    End Class
End Namespace
