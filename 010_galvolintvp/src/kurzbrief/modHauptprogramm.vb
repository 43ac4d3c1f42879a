' Finds text-block files for short letters and prints a short letter in one direct-print job,
' keeping shared session settings in module-level fields. There are two MakeRAPath variants. The
' Sub checks candidate paths under the pool path, then the data path, and reports success through
' a flag. The Function does the same search through the GetExistingFilePath overloads and returns
' the lowercase path or Nothing. DirektDruck works out the recipient address and the file's
' subject lines, fills the form's RAPrinter with them, then prints the letterhead, short text,
' extra blocks, addition and closing text in that order. A small class carries a user name and
' password for a login test event.
Imports System.Windows.Forms
Imports galvolin.common
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.common.xptrace
Imports galvolin.stm
Imports galvolin.tvp.kurzbrief.ui
Imports galvolin.ui
Imports RAComCtrl
Imports RALegacyHlp

Namespace kurzbrief
''' <summary>
''' Module-level fields act as shared state for the short-letter program. Of the methods here, only
''' DirektDruck reads one of them, xDrucker.
''' </summary>
Module modHauptprogramm
    Public TextIniPfad As String
    Public kbBriefKopf As Integer
    Public KBAkte As String
    Public xAnzAusDr As Integer
    Public xAdrNr As Integer
    ''' <summary>
    ''' When this is non-empty, DirektDruck puts this printer name into the form's RAPrinter for one
    ''' job and restores the previous name after PEndDoc.
    ''' </summary>
    Public xDrucker As String
    Public xGrusText As String
    Public xGrusTxtNr As Integer
    Public xFontName As String
    Public xFontSize As Integer
    Public xKurzText As String
    Public xKurzTxtNr As Integer
    Public xSchacht As String
    Public xSchachtNr As Integer
    Public xSeitenBreite As Integer
    Public xSeitenHöhe As Integer
    Public xSonderz As Integer
    Public StartProg As String
    Public sSystem As String 'Selvolio-Systemverzeichnis (\raw70 oder \ravault70)
    Public ttKB_name As String
    Public AktAktennr As String
    Public mColBriefe As colKurzbriefe


    ''' <summary>
    ''' Calls Focus only when the control is both enabled and visible, so callers can pass any
    ''' control without checking its state first.
    ''' </summary>
    Public Sub FokusSetzen(ctrl As Control)
        If ctrl.Enabled = True And ctrl.Visible = True Then
            ctrl.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Selects the whole text from position 0 to its length, so typing replaces the current
    ''' content. An empty box gets a zero-length selection.
    ''' </summary>
    Public Sub SelAll(ctrl As TextBox)
        ctrl.SelectionStart = 0
        ctrl.SelectionLength = Len(ctrl.Text)
    End Sub

    ''' <summary>
    ''' Searches for the text-block file named by f and sets TextIstDa to 1 once a candidate exists.
    ''' When nothing is found on any pass, the Sub returns early without touching TextIstDa, so
    ''' callers learn of success only through that flag.
    ''' </summary>
    Public Sub MakeRAPath(ByVal f As String, ByRef TextIstDa As Integer)

        ' Any error, including one raised while probing a path, is passed over and execution
        ' continues with the next statement.
        On Error Resume Next

        Dim c, l As String
        Dim n As Integer
        Dim textPath As String


        ' textPath starts at the pool path. After a full pass with no hit, the loop switches it to
        ' the data path.
        textPath = RARuntime.Instance.RAPlatz.sPoolPath & "\"
        ' l is the user-defined subfolder read from RADat and lowercased. It is used either below
        ' textPath or on its own.
        l = LCase(RARuntime.Instance.RADat(RAWin.RAReghorch))
        f = Replace(f, vbLf, "")

        ' n = 1 marks l as absolute, such as "d:\briefe\" or a "\\" share path. The alias
        ' candidates then use l alone instead of textPath & l.
        n = 0
        If InStr(l, ":") > 0 Or Left$(l, 2) = "\\" Then
            n = 1
        End If

        ' Each pass tries candidates in a fixed order and leaves with Exit Do at the first
        ' existing file, keeping that path in c. A pass that finds nothing either moves to the
        ' data path, prefixes FINPRO names with steuer\tmp\, or ends the Sub.
        Do
#Region "Ohne '*.*'"
            ' Only bare names without a backslash go through the mask, alias, text and standard
            ' folders.
            If InStr(f, "\") = 0 Then
#Region "Ohne Pfadangabe"

#Region "Masken-Bausteine"

#Region "Ohne Endung"
                ' Names beginning with "mask" are tried in mas\ first, then in standard\.
                If Left(f, 4) = "mask" Then
                    ' Mid at Len(f)-3 reads the fourth character from the end. That character is
                    ' "." exactly when the name has a three-letter extension: for "mask01.rtf"
                    ' (length 10) it reads position 7. Without an extension, each known extension
                    ' and then the bare name are tried in mas\, followed by the five extensions in
                    ' standard\.
                    If Mid(f, Len(f) - 3, 1) <> "." Then
                        'Den Textbaustein aus dem Maskenverzeichnis holen.
                        c = textPath & "mas\" & f & ".rtf"
                        If RARuntime.Instance.RAFileExist(c) Then
                            Exit Do
                        End If

                        c = textPath & "mas\" & f & ".txt"
                        If RARuntime.Instance.RAFileExist(c) Then
                            Exit Do
                        End If

                        c = textPath & "mas\" & f & ".ctf"
                        If RARuntime.Instance.RAFileExist(c) Then
                            Exit Do
                        End If

                        c = textPath & "mas\" & f & ".cxt"
                        If RARuntime.Instance.RAFileExist(c) Then
                            Exit Do
                        End If

                        c = textPath & "mas\" & f & ".jur"
                        If RARuntime.Instance.RAFileExist(c) Then
                            Exit Do
                        End If

                        c = textPath & "mas\" & f
                        If RARuntime.Instance.RAFileExist(c) Then
                            Exit Do
                        End If

                        'Den Textbaustein aus dem Verzeichnis Standardtexte holen.
                        c = textPath & "standard\" & f & ".rtf"
                        If RARuntime.Instance.RAFileExist(c) Then
                            Exit Do
                        End If

                        c = textPath & "standard\" & f & ".txt"
                        If RARuntime.Instance.RAFileExist(c) Then
                            Exit Do
                        End If

                        c = textPath & "standard\" & f & ".ctf"
                        If RARuntime.Instance.RAFileExist(c) Then
                            Exit Do
                        End If

                        c = textPath & "standard\" & f & ".cxt"
                        If RARuntime.Instance.RAFileExist(c) Then
                            Exit Do
                        End If

                        c = textPath & "standard\" & f & ".jur"
                        If RARuntime.Instance.RAFileExist(c) Then
                            Exit Do
                        End If

                    Else

                        ' An explicit extension is checked as given in mas\ only. The standard\
                        ' check after this If runs in both cases.
                        c = textPath & "mas\" & f
                        If RARuntime.Instance.RAFileExist(c) Then
                            Exit Do
                        End If
                    End If

                    c = textPath & "standard\" & f
                    If RARuntime.Instance.RAFileExist(c) Then
                        Exit Do
                    End If
                End If
#End Region

#End Region

#Region "Ohne Endung"
                ' For names without an extension, each extension in turn (.rtf, .txt, .ctf, .cxt,
                ' .jur) is tried in three places before the next extension is considered. The
                ' order is the alias folder, then text\ unless the alias already is text\, then
                ' standard\.
                If Mid(f, Len(f) - 3, 1) <> "." Then

                    'Alias-Pfad verwenden.
                    If n = 0 Then
                        c = textPath & l & f & ".rtf"
                    Else
                        c = l & f & ".rtf"
                    End If

                    If RARuntime.Instance.RAFileExist(c) Then
                        Exit Do
                    ElseIf l <> "text\" Then
                        'Standard-Text-Verzeichnis verwenden.
                        c = textPath & "text\" & f & ".rtf"
                        If RARuntime.Instance.RAFileExist(c) Then
                            Exit Do
                        End If
                    End If


                    'Alias-Pfad verwenden.
                    c = textPath & "standard\" & f & ".rtf"
                    If RARuntime.Instance.RAFileExist(c) Then
                        Exit Do
                    End If


                    'Alias-Pfad verwenden.
                    If n = 0 Then
                        c = textPath & l & f & ".txt"
                    Else
                        c = l & f & ".txt"
                    End If

                    If RARuntime.Instance.RAFileExist(c) Then
                        Exit Do
                    ElseIf l <> "text\" Then
                        'Standard-Text-Verzeichnis verwenden.
                        c = textPath & "text\" & f & ".txt"
                        If RARuntime.Instance.RAFileExist(c) Then
                            Exit Do
                        End If
                    End If


                    'Alias-Pfad verwenden.
                    c = textPath & "standard\" & f & ".txt"
                    If RARuntime.Instance.RAFileExist(c) Then
                        Exit Do
                    End If


                    'Alias-Pfad verwenden.
                    If n = 0 Then
                        c = textPath & l & f & ".ctf"
                    Else
                        c = l & f & ".ctf"
                    End If

                    If RARuntime.Instance.RAFileExist(c) Then
                        Exit Do
                    ElseIf l <> "text\" Then
                        'Standard-Text-Verzeichnis verwenden.
                        c = textPath & "text\" & f & ".ctf"
                        If RARuntime.Instance.RAFileExist(c) Then
                            Exit Do
                        End If
                    End If


                    'Alias-Pfad verwenden.
                    c = textPath & "standard\" & f & ".ctf"
                    If RARuntime.Instance.RAFileExist(c) Then
                        Exit Do
                    End If

                    'Alias-Pfad verwenden.
                    If n = 0 Then
                        c = textPath & l & f & ".cxt"
                    Else
                        c = l & f & ".cxt"
                    End If

                    If RARuntime.Instance.RAFileExist(c) Then
                        Exit Do
                    ElseIf l <> "text\" Then
                        'Standard-Text-Verzeichnis verwenden.
                        c = textPath & "text\" & f & ".cxt"
                        If RARuntime.Instance.RAFileExist(c) Then
                            Exit Do
                        End If
                    End If

                    'Alias-Pfad verwenden.
                    c = textPath & "standard\" & f & ".cxt"
                    If RARuntime.Instance.RAFileExist(c) Then
                        Exit Do
                    End If

                    'Alias-Pfad verwenden.
                    If n = 0 Then
                        c = textPath & l & f & ".jur"
                    Else
                        c = l & f & ".jur"
                    End If

                    If RARuntime.Instance.RAFileExist(c) Then
                        Exit Do
                    ElseIf l <> "text\" Then
                        'Standard-Text-Verzeichnis verwenden.
                        c = textPath & "text\" & f & ".jur"
                        If RARuntime.Instance.RAFileExist(c) Then
                            Exit Do
                        End If
                    End If

                    'Alias-Pfad verwenden.
                    c = textPath & "standard\" & f & ".jur"
                    If RARuntime.Instance.RAFileExist(c) Then
                        Exit Do
                    End If
                End If
#End Region

#Region "Mit Endung"
                'Alias-Pfad verwenden.
                If n = 0 Then
                    ' This section is also reached for names without an extension when none of the
                    ' suffixed candidates existed. The bare name itself is then tried in the alias
                    ' folder, text\ and standard\.
                    c = textPath & l & f
                Else
                    c = l & f
                End If

                If RARuntime.Instance.RAFileExist(c) Then
                    Exit Do
                ElseIf l <> "text\" Then
                    'Standard-Text-Verzeichnis verwenden.
                    c = textPath & "text\" & f
                    If RARuntime.Instance.RAFileExist(c) Then
                        Exit Do
                    End If
                End If

                'Alias-Pfad verwenden.
                c = textPath & "standard\" & f
                If RARuntime.Instance.RAFileExist(c) Then
                    Exit Do
                End If

#End Region
#End Region

            End If
#End Region

            ' Relative names, including ones with subfolders, are also tried directly under
            ' textPath with each extension and then bare. For example, "briefe\mahnung" is checked
            ' as textPath & "briefe\mahnung.rtf" and so on.
            If Left$(f, 1) <> "\" And InStr(f, ":") = 0 Then
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                'Hier fehlte der Abschnitt, wenn nur der Dateiname angegeben wurde.
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

#Region "Ohne Endung, von Kurzbriefen oder Ereignissen/Fristen"

                'Nur der Dateiname
                c = textPath & f & ".rtf"
                If RARuntime.Instance.RAFileExist(c) Then
                    Exit Do
                End If

                c = textPath & f & ".txt"
                If RARuntime.Instance.RAFileExist(c) Then
                    Exit Do
                End If

                c = textPath & f & ".ctf"
                If RARuntime.Instance.RAFileExist(c) Then
                    Exit Do
                End If

                c = textPath & f & ".cxt"
                If RARuntime.Instance.RAFileExist(c) Then
                    Exit Do
                End If

                c = textPath & f & ".jur"
                If RARuntime.Instance.RAFileExist(c) Then
                    Exit Do
                End If

                c = textPath & f
                If RARuntime.Instance.RAFileExist(c) Then
                    Exit Do
                End If
#End Region
            End If

            ' Last, f itself is tried with each extension and then unchanged, which is the only
            ' route for names starting with "\" or containing a drive colon.
            c = f & ".rtf"
            If RARuntime.Instance.RAFileExist(c) Then
                Exit Do
            End If
            c = f & ".txt"
            If RARuntime.Instance.RAFileExist(c) Then
                Exit Do
            End If
            c = f & ".ctf"
            If RARuntime.Instance.RAFileExist(c) Then
                Exit Do
            End If
            c = f & ".cxt"
            If RARuntime.Instance.RAFileExist(c) Then
                Exit Do
            End If
            c = f & ".jur"
            If RARuntime.Instance.RAFileExist(c) Then
                Exit Do
            End If

            c = f
            If RARuntime.Instance.RAFileExist(c) Then
                Exit Do
            End If

            ' Example: the first pass uses the pool path and the second the data path. On the
            ' second miss, a name like "FINPRO12" becomes "steuer\tmp\FINPRO12" and a third pass
            ' runs. The prefixed name now contains a backslash and its first six letters no longer
            ' read FINPRO, so a further miss ends the Sub. If the pool and data paths are equal,
            ' the first miss goes straight to this FINPRO check.
            If textPath <> RARuntime.Instance.RAPlatz.sDatPath & "\" Then
                'Im Standard-Arbeitsverzeichnis suchen.
                textPath = RARuntime.Instance.RAPlatz.sDatPath & "\"
            Else
                'Den Text aus dem Temp-Verzeichnis des Finanzamts holen.
                If UCase$(Left$(f, 6)) = "FINPRO" Then
                    f = "steuer\tmp\" & f
                Else
                    Exit Sub
                End If
            End If
        Loop

        ' The found candidate is lowercased, which lets the ".txt" comparison below match
        ' regardless of the file's original case.
        f = LCase$(c)

        Dim sTXTMaske As String
        ' A .txt block counts as replaced when a .msk file with the same base name exists in mas\
        ' under the data or pool path. For example, "...\text\brief.txt" leads to checks for
        ' sDatPath & "\mas\brief.msk" and sPoolPath & "\mas\brief.msk". The user is told to use
        ' the text-block editor and f is cleared, yet TextIstDa is still set to 1.
        If Right$(f, 4) = ".txt" Then
            sTXTMaske = f
            sTXTMaske = "\mas\" & Mid(sTXTMaske, InStrRev(sTXTMaske, "\") + 1)
            If RARuntime.Instance.RAFileExist(RARuntime.Instance.RAPlatz.sDatPath & Left(sTXTMaske, Len(sTXTMaske) - 4) & ".msk") Or RARuntime.Instance.RAFileExist(RARuntime.Instance.RAPlatz.sPoolPath & Left(sTXTMaske, Len(sTXTMaske) - 4) & ".msk") Then
                f = vbNewLine & "Die Datei - " & f & " - wird nicht mehr verwendet." & vbNewLine
                f = f & "Bitte verwenden Sie den Textbausteineditor, um Änderungen" & vbNewLine
                f = f & "an der richtigen Datei vorzunehmen." & vbNewLine
                RARuntime.Instance.RAMsgBoxEx(f, vbOKOnly + vbInformation, "Kurzbrieffunktion", String.Empty, 0)
                f = ""
            End If
        End If

        TextIstDa = 1
    End Sub

    ''' <summary> Liefert Textbaustein-Pfad. </summary>
    ''' <param name="f"> Dateiname/Benutzerdefinierter Pfad. </param>
    Public Function MakeRAPath(ByVal f As String, Optional bWord As Boolean = False) As String
        ' Returns the found path in lowercase, or Nothing when no candidate exists under the pool
        ' or data path. The search order follows the Sub above but runs through the
        ' GetExistingFilePath overloads.
        Dim sItemFound As String = Nothing
        Dim sTextBaustein As String = Nothing
        Dim sTextPath As String
        Dim sSubPath As String
        Dim bBenDefFullPath As Boolean
        Dim bExtByUser As Boolean
        Dim arrEndung() As String

        sTextPath = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath)
        sSubPath = LCase(RARuntime.Instance.RADat(RAWin.RAReghorch))
        f = Replace(f, vbLf, "")

        ' Suche nach Textbaustein
        bBenDefFullPath = (sSubPath.Contains(":") Or sSubPath.StartsWith("\\"))

        ' For Word, .doc and .docx join the list of extensions. ".docx" needs its own check
        ' because its dot is fifth from the end, while the Mid test only sees three-letter
        ' extensions such as "a.doc". The trailing "" in each list makes the bare name the last
        ' candidate.
        If bWord Then
            bExtByUser = Mid(f, Len(f) - 3, 1) = "."

            If Not bExtByUser Then
                bExtByUser = f.ToLower.EndsWith(".docx")
            End If

            arrEndung = {".rtf", ".doc", ".docx", ".txt", ""}
        Else
            bExtByUser = Mid(f, Len(f) - 3, 1) = "."
            arrEndung = {".rtf", ".txt", ".ctf", ".cxt", ".jur", ""}
        End If

        Do

#Region "Pfadangabe enthalten"
            ' A drive colon or a "\\" prefix in f means an absolute path, so only f itself is
            ' checked: either with the extension list or exactly as given.
            If f.Contains(":") Or f.StartsWith("\\") Then

                'Pfadangabe enthalten
                ' ->Datei mit allen Erweiterungen suchen
                If Not bExtByUser Then
                    sTextBaustein = GetExistingFilePath(f, arrEndung)

                Else
                    sTextBaustein = f
                    If RARuntime.Instance.RAFileExist(sTextBaustein) = 0 Then sTextBaustein = Nothing
                End If
#End Region

            Else

                If Not f.Contains("\") Then

#Region "MSK-Baustein"
                    'Maskenverzeichnis
                    If f.StartsWith("mask") Then

                        ' Mask names are searched in mas\ and then standard\ under the current
                        ' root. This uses all endings, or only the name as given when the user
                        ' supplied an extension.
                        If Not bExtByUser Then
                            ' ->Datei mit allen Erweiterungen suchen
                            ' Maskenordner
                            sTextBaustein = GetExistingFilePath(sTextPath & "mas\" & f, arrEndung)

                            If sTextBaustein Is Nothing Then
                                sTextBaustein = GetExistingFilePath(sTextPath & "standard\" & f, arrEndung)
                            End If

                        Else
                            sTextBaustein = sTextPath & "mas\" & f

                            If RARuntime.Instance.RAFileExist(sTextBaustein) = 0 Then

                                sTextBaustein = sTextPath & "standard\" & f

                                If RARuntime.Instance.RAFileExist(sTextBaustein) = 0 Then sTextBaustein = Nothing

                            End If
                        End If
                    End If
#End Region

                    ' Non-mask names, and masks not yet found, go through the alias folder, text\
                    ' and standard\. With a user extension, only the empty ending is passed, so
                    ' the name is checked unchanged.
                    If sTextBaustein Is Nothing Then
#Region "Stadard-Baustein"

                        If Not bExtByUser Then
                            ' ->Datei mit allen Erweiterungen suchen
                            ' Stadartordner
                            sTextBaustein = GetExistingFilePath(bBenDefFullPath, sTextPath, sSubPath, f, arrEndung)
                        Else
                            ' ->Datei OHNE Erweiterung suchen (Erweiterung ist f nur bei exterer Sucher...kommt manchmal vor)
                            sTextBaustein = GetExistingFilePath(bBenDefFullPath, sTextPath, sSubPath, f, "")
                        End If
#End Region
                    End If
                End If

                ' Relative names containing a backslash, and bare names still not found, are tried
                ' directly under the current root with every ending.
                If sTextBaustein Is Nothing Then
#Region "Selbes Verzeichnis"
                    'nur Dateiname, kein Pfad -> suche im Arbeitsverzeichnis
                    sTextBaustein = GetExistingFilePath(sTextPath & f, arrEndung)
#End Region
                End If
            End If

            If sTextBaustein Is Nothing Then
#Region "nächste Verzeichnis"

                ' Suchverzeichnis umsetzen
                If (sTextPath.Length <> RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath).Length) Then
                    sTextPath = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath)
                Else
                    ' Abbruch Suche nach Pfad
                    sTextPath = Nothing
                End If
#End Region
            End If
        Loop While sTextBaustein Is Nothing And sTextPath IsNot Nothing

        If sTextBaustein IsNot Nothing Then sItemFound = sTextBaustein.ToLower

        Return sItemFound
    End Function

    ''' <summary>
    ''' Tries each ending in array order through the three-folder search below and returns the first
    ''' hit. All folders are therefore checked for .rtf before .txt is tried. Returns Nothing if
    ''' every ending misses.
    ''' </summary>
    Private Function GetExistingFilePath(bBenDefFullPath As Boolean, sRoot As String, sBenDef As String, sFile As String, arrEndung As String()) As String
        Dim sItemFound As String = Nothing

        For Each suffix As String In arrEndung
            sItemFound = GetExistingFilePath(bBenDefFullPath, sRoot, sBenDef, sFile, suffix)
            If sItemFound IsNot Nothing Then Exit For
        Next

        Return sItemFound
    End Function

    ''' <summary>
    ''' Checks one ending in up to three places: the alias folder (under sRoot unless
    ''' bBenDefFullPath), then sRoot &amp; "text\", then sRoot &amp; "standard\". For example, sRoot
    ''' "pool\", sBenDef "briefe\", sFile "mahnung" and ".rtf" give pool\briefe\mahnung.rtf,
    ''' pool\text\mahnung.rtf and pool\standard\mahnung.rtf.
    ''' </summary>
    Private Function GetExistingFilePath(bBenDefFullPath As Boolean, sRoot As String, sBenDef As String, sFile As String, sEndung As String) As String
        Dim sTextBaustein As String

        If Not bBenDefFullPath Then
            'In Benutzerdefiniertem Verzeichnis suche (nur, wenn part nicht angegben)
            sTextBaustein = sRoot & sBenDef & sFile & sEndung
        Else
            'In Benutzerdefiniertem Verzeichnis suche
            sTextBaustein = sBenDef & sFile & sEndung
        End If

        If RARuntime.Instance.RAFileExist(sTextBaustein) = 0 Then
            ' When the alias folder is the relative "text\", a text\ check would repeat the first
            ' one. That check is skipped and the search moves on to standard\.
            If bBenDefFullPath OrElse sBenDef <> "text\" Then
                sTextBaustein = sRoot & "text\" & sFile & sEndung
                If RARuntime.Instance.RAFileExist(sTextBaustein) = 0 Then sTextBaustein = Nothing
            Else
                'Da der benutzerdefinierte Verzeichnis jetzt nach '\text' trotzdem 'text\' geben kann , muss es Dupliziert sein....oder
                'man könnte ihn auch wieder entfernen und bei bBenDefFullPath? das Tag weglassen, bzw. Sucher und Pfadermittlung splitten
                sTextBaustein = Nothing
            End If

            ' oder Standardverzeichnis '\standard'
            If sTextBaustein Is Nothing Then
                ' Standard-Verzeichnisse verwenden \standard\
                sTextBaustein = sRoot & "standard\" & sFile & sEndung
                If RARuntime.Instance.RAFileExist(sTextBaustein) = 0 Then
                    sTextBaustein = Nothing
                End If
            End If
        End If

        Return sTextBaustein
    End Function

    ''' <summary>
    ''' Returns sFile joined with the first ending for which RAFileExist is non-zero. Returns
    ''' Nothing when no ending matches or the array is empty.
    ''' </summary>
    Private Function GetExistingFilePath(sFile As String, arrEndung As String()) As String
        Dim textBaustein As String = Nothing

        For Each Endung As String In arrEndung
            textBaustein = sFile & Endung

            If RARuntime.Instance.RAFileExist(textBaustein) <> 0 Then
                Exit For
            Else
                textBaustein = Nothing
            End If
        Next

        Return textBaustein
    End Function

    'Das Dokument direkt drucken.
    Public Sub DirektDruck(AdrNr As String, AktNr As String, BKNr As Integer, KbKurzText As String, sZusTXT As String, sZuSatz As String, KbSchlText As String, vDruckOpts As ErweiterteDruckOptionen, frmXPKurzbriefe As Form)
        ' Prints a short letter in one job: recipient and subject data are filled in first, then
        ' the letterhead, short text, extra blocks, addition and closing text are printed in that
        ' order. Any exception ends the job early and is traced only when the client debug flag is
        ' set.
        Dim objAdress As New stm.AdressenClass
        Dim xBetr1 As stm.clsAktenbeteiligter
        Dim xAdress As New stm.Adresse
        Dim BetrZeile(3) As String
        Dim Pos As Integer
        Dim iBetrZeile As Integer
        Dim AdrZeile As String = Nothing
        Dim b As String
        Dim sBaust As String
        Dim AkNr As String
        Dim Akte As stm.clsAkte
        Dim Drucker As RAPrinter
        Dim DruckerName As String
        Dim xTrace As New XPTrace("Kurzbrief.modHauptprogramm", contracts.XPtraceAssemblyDebug.XPTvpKurzbrief)

        Try
            DruckerName = Nothing

            'Optionale Trace-Ausgabe.
            If xTrace.RADebugFlag(contracts.XPtraceSysDebug.XPTxbServer) Then
                xTrace.Monitor("DirektDruck")
            End If

            'Die Adressnummer ermitteln.
            Pos = InStr(AdrNr, " ")
            'Wenn ein Leerzeichen in der Adressnummer enthalten ist, dann die Kurzbezeichnung zum Leerzeichen ermitteln.
            If Pos > 0 Then
                ' AdrNr can carry more text after a space. For example, "4711 KB(2) X" yields
                ' AdrNr "4711" and, through the checks below, AdrZeile "KB" and iBetrZeile 2.
                AdrZeile = Mid$(AdrNr, Pos + 1)
                'und die Nummer ohne die Kurzbezeichnung.
                AdrNr = Left(AdrNr, Pos - 1)
            End If

            'Die Betreffzeilen verwenden.
            Pos = InStr(AdrZeile, " ")
            ' iBetrZeile defaults to 1, so without a "(n)" suffix the first matching participant
            ' supplies the subject lines. Val reads leading digits, so "(2)" gives 2, while a
            ' non-numeric value gives 0, which matches no participant.
            iBetrZeile = 1
            If Pos > 0 Then
                'Wenn ein weiteres Leerzeichen enthalten ist, dann 
                'wird mehr als eine Adresse verwendet.
                AdrZeile = Left$(AdrZeile, Pos - 1)

                'Die verwendete Betreffnummer ermitteln.
                Pos = InStr(AdrZeile, "(")
                If Pos > 0 Then
                    iBetrZeile = CInt(Val(Mid$(AdrZeile, Pos + 1)))
                    AdrZeile = Left$(AdrZeile, Pos - 1)
                End If
            Else
                'Wenn ein Leerzeichen nicht enhalten ist, 
                'dann wurde nur ein Leerzeichen angegeben.
                If Len(AdrZeile) > 1 Then AdrZeile = ""
            End If

            ' The address record for the bare number fills xAdress, whose fields become the
            ' printer's recipient data.
            objAdress.GetAdresse(AdrNr, xAdress, "", "", True, False)

            'Das Aktenzeichen ermitteln.
            AkNr = Helper.SepariereAktennummer(AktNr)

            ' Aktendaten für Betreffzeile holen
            If Helper.AufParameterAktiv(20365, 0) Then

                ' Berechtigung mit Vertrauensstellungen zu vorgeschalteter Mandanten-Rechtsdatenbank ermitteln
                Dim aktenLesenMitVertrauensstellung As New AktenLesenMitVertrauensstellung()
                aktenLesenMitVertrauensstellung.MitMeldung = True ' soll bei Berechtigungsverletzung Meldung anzeigen
                aktenLesenMitVertrauensstellung.NurAktendatenLesen = True ' soll nur Aktendaten anzeigen

                ' With the parameter active, the file is read through
                ' AktenLesenMitVertrauensstellung, set to show a message on a permission violation
                ' and to read file data only. Otherwise getakte_net reads it directly. If Akte
                ' comes back as Nothing, all three subject lines stay unset.
                Akte = aktenLesenMitVertrauensstellung.GetAkte(AkNr)

            Else
                ' Akte und Aktenbeteiligte lesen
                Akte = New stm.clsAktenroutinen().getakte_net(AkNr, 127, True)

            End If

            'Die Akte ermitteln, um die Adressattenweisung zu erhalten.
            If Akte IsNot Nothing Then

                'Die Zeile für die Betreffzeilen ermitteln.
                Pos = 1
                ' Pos counts only participants whose lAdressnummer equals Val(AdrNr), and the
                ' iBetrZeile-th such entry supplies the three trimmed subject lines. For example,
                ' if address 4711 is listed twice and iBetrZeile is 2, the second entry is used.
                ' If there are fewer matches, BetrZeile stays unset.
                For Each xBetr1 In Akte.colAktenbeteiligte

                    'Ist der Aktenbeteiligte enthalten
                    If xBetr1.lAdressnummer = Val(AdrNr) Then

                        'Wenn die Reihenfolge dem Adressattenzähler entspricht, dann
                        'die Betreffzeilen verwenden.
                        If Pos = iBetrZeile Then
                            BetrZeile(1) = Trim(xBetr1.sBetreffzeile1)
                            BetrZeile(2) = Trim(xBetr1.sBetreffzeile2)
                            BetrZeile(3) = Trim(xBetr1.sBetreffzeile3)
                            Exit For
                        End If

                        Pos = Pos + 1
                    End If
                Next
                xBetr1 = Nothing
            End If

            ' The printer object belongs to the passed form, which must be a frmKurzbrief. Any
            ' other form type fails the cast and ends in the Catch.
            Drucker = CType(frmXPKurzbriefe, frmKurzbrief).Drucker
            ' The original printer name is saved only when xDrucker overrides it, so the restore
            ' after PEndDoc happens only in that case.
            If Len(xDrucker) > 0 Then
                DruckerName = Drucker.PName
                Drucker.PName = xDrucker
            End If

            ' Recipient fields are set before PStartDoc. The letterhead number is set after the
            ' document starts and just before PDruckeBriefKopf.
            Drucker.ZName = xAdress.Vor_Nachname
            Drucker.ZAdresse1 = xAdress.Code
            Drucker.ZStrasse = xAdress.Stra
            Drucker.ZOrt = xAdress.Ort
            Drucker.ZZusatz = xAdress.Zus
            Drucker.ZAktenNummer = AktNr
            Drucker.ZAdressNummer = AdrNr
            Drucker.ZAnrede = xAdress.IAnr
            Drucker.ZBetreff1 = BetrZeile(1)
            Drucker.ZBetreff2 = BetrZeile(2)
            Drucker.ZBetreff3 = BetrZeile(3)

            Drucker.PStartDoc("Kurzbrief Direktdruck")
            Drucker.ZBriefkopfNummer = BKNr
            Drucker.PDruckeBriefKopf()

            ' Font name and size are applied after the letterhead. An empty name or a zero size
            ' leaves the printer's current setting, and the Else branches only write a trace line.
            If (Len(vDruckOpts.sFontName) <> 0) Then

                If xTrace.RADebugFlag Then
                    xTrace.Monitor("DirektDruck", "Font=" & vDruckOpts.sFontName)
                End If

                Drucker.PFont = vDruckOpts.sFontName

            Else

                If xTrace.RADebugFlag Then
                    xTrace.Monitor("DirektDruck", "Font NICHT ÜBERGEBEN")
                End If

            End If

            If (vDruckOpts.lFontGroesse <> 0) Then

                If xTrace.RADebugFlag Then
                    xTrace.Monitor("DirektDruck", "FontSize=" & vDruckOpts.lFontGroesse)
                End If

                Drucker.PFontSize = vDruckOpts.lFontGroesse

            Else

                If xTrace.RADebugFlag Then
                    xTrace.Monitor("DirektDruck", "FontSize NICHT ÜBERGEBEN")
                End If

            End If

            'Den Kurzbrieftext drucken.
            If RARuntime.Instance.RAFileExist(RARuntime.Instance.RAPlatz.sPoolPath & "\standard\" & KbKurzText & ".rtf") Then
                ' Short text and closing text are looked up as the name plus ".rtf" in standard\,
                ' first under the pool path, then under the data path. If neither exists, that
                ' part is left out without a message.
                Drucker.BLoadBlockFile(RARuntime.Instance.RAPlatz.sPoolPath & "\standard\" & KbKurzText & ".rtf", False, False)
                Drucker.BPrintBlockPage(0, False)
            ElseIf RARuntime.Instance.RAFileExist(RARuntime.Instance.RAPlatz.sDatPath & "\standard\" & KbKurzText & ".rtf") Then
                Drucker.BLoadBlockFile(RARuntime.Instance.RAPlatz.sDatPath & "\standard\" & KbKurzText & ".rtf", False, False)
                Drucker.BPrintBlockPage(0, False)
            End If

            'Den zusätzlich Text drucken.
            If Len(sZusTXT) > 0 Then
                b = sZusTXT
                ' sZusTXT lists block names separated by "*". For example, with "*a*b" the leading
                ' star is dropped, "a" is taken and "*b" remains; its star is dropped on the next
                ' round, giving "b". Doubled stars produce empty names, which are skipped.
                Do While Len(b) > 0
                    If Left(b, 1) = "*" Then
                        b = Mid$(b, 2)
                    End If
                    If InStr(b, "*") > 0 Then
                        sBaust = Left(b, InStr(b, "*") - 1)
                        b = Mid$(b, InStr(b, "*"))
                    Else
                        sBaust = b
                        b = ""
                    End If

                    If Len(sBaust) > 0 Then

                        ' The literal 0 is an Integer, so this call binds to the Sub overload with
                        ' the ByRef flag, not to the Function with the Boolean option. The block
                        ' is printed only when RAFileExist accepts the name held in sBaust.
                        MakeRAPath(sBaust, 0)

                        If RARuntime.Instance.RAFileExist(sBaust) Then
                            Drucker.BLoadBlockFile(sBaust, False, False)
                            Drucker.BPrintBlockPage(0, False)
                        End If
                    End If
                Loop
            End If

            'Den Zusatz drucken.
            Drucker.BLoadBlock(sZuSatz, 0, 0, 0)
            ' sZuSatz is passed to BLoadBlock and printed unconditionally, even when it is empty.
            Drucker.BPrintBlockPage(0, False)

            'Den Schlusstext drucken.
            If RARuntime.Instance.RAFileExist(RARuntime.Instance.RAPlatz.sPoolPath & "\standard\" & KbSchlText & ".rtf") Then
                Drucker.BLoadBlockFile(RARuntime.Instance.RAPlatz.sPoolPath & "\standard\" & KbSchlText & ".rtf", False, False)
                Drucker.BPrintBlockPage(0, False)
            ElseIf RARuntime.Instance.RAFileExist(RARuntime.Instance.RAPlatz.sDatPath & "\standard\" & KbSchlText & ".rtf") Then
                Drucker.BLoadBlockFile(RARuntime.Instance.RAPlatz.sDatPath & "\standard\" & KbSchlText & ".rtf", False, False)
                Drucker.BPrintBlockPage(0, False)
            End If

            Drucker.PEndDoc()

            ' Len(DruckerName) serves as the condition: a non-zero length means an original name
            ' was saved and must be put back.
            If Len(DruckerName) Then
                Drucker.PName = DruckerName
            End If

            Drucker = Nothing
            xAdress = Nothing
        Catch e As Exception

            If xTrace.RADebugFlag(contracts.XPtraceSysDebug.XPTxbClient) Then
                xTrace.Monitor("DirektDruck", "Nr." & Err.Number, e.Message)
            End If

        End Try

        'Optionale Trace-Ausgabe.
        If xTrace.RADebugFlag(contracts.XPtraceSysDebug.XPTxbExport) Then
            ' The exit trace runs after the Try block, so it is written whether or not printing
            ' failed. The trace object is disposed afterwards.
            xTrace.Monitor("DirektDruck")
        End If

        xTrace.Dispose()
        xTrace = Nothing
    End Sub

    ''' <summary>
    ''' Extra print settings passed to DirektDruck. sFontName and lFontGroesse override the printer
    ''' font only when non-empty or non-zero.
    ''' </summary>
    Public Structure ErweiterteDruckOptionen
        Dim sStempel As String
        Dim sFontName As String
        Dim lFontGroesse As Integer
    End Structure

End Module
End Namespace


Namespace MSWord
    ''' <summary>
    ''' Holds a user name and password given at construction and exposes them through read-only
    ''' properties, so the values cannot be changed afterwards through this class.
    ''' </summary>
    Public Class LoginTestEventParam
        Private sName As String
        Private sPasswort As String

        Public ReadOnly Property Benutzer As String
            Get
                Return sName
            End Get
        End Property

        Public ReadOnly Property Passwort As String
            Get
                Return sPasswort
            End Get
        End Property

        Public Sub New(sBenutzer As String, sKennwort As String)
            Me.sName = sBenutzer
            Me.sPasswort = sKennwort
        End Sub
    End Class
End Namespace
