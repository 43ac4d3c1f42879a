' License checks, small string and parity helpers, and form utilities for the RARuntime class.
' RAb_ModulIstLizenziert decides whether a module number is enabled. It first evaluates the
' license generation held in mvarlLizenz2001: generation 1 goes through
' bModul_ist_lizenziert_intern on dat(231), and generation 2 reads the lLizenziert_2001 flags. It
' then applies several override blocks in a fixed order, so a later block can withdraw what an
' earlier one granted. RAbPruefechiffre_2001 checks the second-generation license string with
' RACRC32 checksums. RAComposeRechte writes the two parity bits of a rights value and
' RACheckRechte verifies them.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Windows.Forms
Imports galvolin.common.contracts
Imports galvolin.common.interop
Imports galvolin.common.logging
Imports galvolin.common.threading
Imports galvolin.common.userinterface
Imports System.IO

Partial Public NotInheritable Class RARuntime

    ''' <summary>
    ''' The result starts False and is shaped in stages. The generation branch decides first, and
    ''' then the ra-match block, the bracketed dat(658) block, the flag-55 block and the offline-LAN
    ''' block can each change it, in that order.
    ''' </summary>
    Function RAb_ModulIstLizenziert(ByVal lNummer_des_Moduls As Integer) As Boolean
        ' 26.05.2010 - Implementierung der neuen Lizenzierungsvariante
        Dim bNeueLizenzDatenVerwenden As Boolean = False
        Dim iZusatzmodul As galvolin.common.contracts.Zusatzmodule

        RAb_ModulIstLizenziert = False

        ' In the first generation, numbers in the first Case list are free and return at once. The
        ' other numbers are mapped to a Zusatzmodule value and tested against dat(231) after the
        ' Select.
        If mvarlLizenz2001 = 1 Then
            Select Case lNummer_des_Moduls
                Case 1 To 7, 9 To 13, 17, 20, 23, 24, 28, 29, 40
                    RAb_ModulIstLizenziert = True
                    Exit Function

                Case 8                                                                               'Immobilien-Verwaltung
                    iZusatzmodul = Zusatzmodule.Immobilien

                Case 14                                                                              'Ch.file
                    iZusatzmodul = Zusatzmodule.Chfile

                Case 15                                                                              'Scanner-Interface
                    iZusatzmodul = Zusatzmodule.Scaniface

                Case 16                                                                              'Billing
                    iZusatzmodul = Zusatzmodule.Billing

                Case 18                                                                              'Kosteneinträge
                    iZusatzmodul = Zusatzmodule.Zeiterfassung

                Case 19                                                                              'Telekommunikation
                    iZusatzmodul = Zusatzmodule.Communication

                Case 21                                                                              'Briefe und Etiketten
                    iZusatzmodul = Zusatzmodule.Dokumente

                Case 22                                                                              'Shuttle-SE
                    iZusatzmodul = Zusatzmodule.Shuttle
                    bNeueLizenzDatenVerwenden = True

                Case 24                                                                              'ABLAGE
                    RAb_ModulIstLizenziert = True
                    Exit Function

                Case 90                                                                              'Adressverwaltung
                    iZusatzmodul = Zusatzmodule.Adressverwaltung

                Case 41                                                                              'Mahnverfahren
                    iZusatzmodul = Zusatzmodule.Mahnverfahren
                    bNeueLizenzDatenVerwenden = True

                Case 42                                                                              'Urkundenrolle
                    iZusatzmodul = Zusatzmodule.Urkundenrolle

                Case 43                                                                              'Einnahme Ueberschuss Rechnung
                    iZusatzmodul = Zusatzmodule.EUR
                    bNeueLizenzDatenVerwenden = True

                Case 44                                                                              'Reisekosten
                    iZusatzmodul = Zusatzmodule.Reisekosten
                    bNeueLizenzDatenVerwenden = True

                Case 45                                                                              'ra-demand
                    iZusatzmodul = Zusatzmodule.demand

                Case 46                                                                              'BRZ
                    iZusatzmodul = Zusatzmodule.BRZ

                Case 60                                                                              'Handel
                    iZusatzmodul = Zusatzmodule.Handel
                    bNeueLizenzDatenVerwenden = True

                Case 61                                                                              'Allgemeine Buchhaltung (Hauptbuch)
                    ' For customer years 1980 to 1990, Hauptbuch is granted outright when Handel
                    ' is not licensed in dat(231). Otherwise, and for all other years, the
                    ' Hauptbuch check after the Select decides.
                    If glKundenJahrgang > 1979 And glKundenJahrgang < 1991 Then                      'nur für bestimmte Kundenjahrgänge
                        If Not bModul_ist_lizenziert_intern(dat(231), Zusatzmodule.Handel) Then
                            Return True
                        End If
                    End If
                    iZusatzmodul = Zusatzmodule.Hauptbuch

                Case 62                                                                              'Controlling und Statistik
                    iZusatzmodul = Zusatzmodule.Controlling

                Case 63                                                                              'Zwangsversteigerung
                    iZusatzmodul = Zusatzmodule.Zwangsversteigerung

                Case 70                                                                              'Schriftgutverwaltung
                    iZusatzmodul = Zusatzmodule.Schriftgutverwaltung

                Case 71                                                                              'Genossenschaft
                    iZusatzmodul = Zusatzmodule.Wohnungsverwaltung

                Case 72                                                                              'Eigentümergemeinschaft
                    RAb_ModulIstLizenziert = bModul_ist_lizenziert_intern(dat(231), Zusatzmodule.Eigentumergemein)
                    If Not RAb_ModulIstLizenziert And bModul_ist_lizenziert_intern(dat(231), Zusatzmodule.Wohnungsverwaltung) Then
                        RAb_ModulIstLizenziert = True
                    End If

                Case 81                                                                              'RAçDATA
                    iZusatzmodul = Zusatzmodule.RAçDATA

                Case 82                                                                              'Winview
                    iZusatzmodul = Zusatzmodule.Winview

                Case 83                                                                              'Internet
                    iZusatzmodul = Zusatzmodule.Internet
            End Select

            If bNeueLizenzDatenVerwenden Then
                RAb_ModulIstLizenziert = Not bModul_ist_lizenziert_intern(dat(231), iZusatzmodul)
            Else
                RAb_ModulIstLizenziert = bModul_ist_lizenziert_intern(dat(231), iZusatzmodul)
            End If

        ElseIf mvarlLizenz2001 = 2 Then
            ' In the second generation, most numbers read their own flag from lLizenziert_2001.
            ' The cases below add dependencies on other flags or on marker text in dat entries.
            Select Case lNummer_des_Moduls
                Case 12, 30 To 32                                                                    'MicroArchiv, MicroArchiv Adressen und DFILE inkl. FAX-Listen
                    ' These modules are restricted only when module 33, 34, 86 or 87 is flagged,
                    ' or both 67 and 69 are. Without any of these, they are free.
                    If lLizenziert_2001(33) Or lLizenziert_2001(34) Or lLizenziert_2001(86) Or
                       lLizenziert_2001(87) Or (lLizenziert_2001(67) And lLizenziert_2001(69)) Then
                        RAb_ModulIstLizenziert = lLizenziert_2001(lNummer_des_Moduls)
                    Else
                        RAb_ModulIstLizenziert = True
                    End If
                Case 13                                                                              'Zeiterfassung
                    RAb_ModulIstLizenziert = lLizenziert_2001(lNummer_des_Moduls)
                    ' The three inner checks call this function recursively, so modules 86, 88 and
                    ' 52 each pass through every override block before being used. None of them
                    ' leads back to 13, so the recursion ends. Zeiterfassung is free when neither
                    ' it nor any of the three is licensed.
                    If Not RAb_ModulIstLizenziert And Not RAb_ModulIstLizenziert(86) And Not RAb_ModulIstLizenziert(88) And Not RAb_ModulIstLizenziert(52) Then RAb_ModulIstLizenziert = True
                Case 24, 29, 90                                                                      'ABLAGE
                    RAb_ModulIstLizenziert = True
                Case 28                                                                              'Ch-file
                    ' The Ch-file flag matters only when dat(604) contains a "C"; otherwise the
                    ' module is free.
                    If InStr(dat(604), "C") > 0 Then
                        RAb_ModulIstLizenziert = lLizenziert_2001(lNummer_des_Moduls)
                    Else
                        RAb_ModulIstLizenziert = True
                    End If
                Case 61                                                                              'Hauptbuch
                    ' For customer years 1980 to 1990, only flag 60 grants Hauptbuch, and without
                    ' it the result stays at its initial False. Other years use the Hauptbuch flag
                    ' itself.
                    If glKundenJahrgang > 1979 And glKundenJahrgang < 1991 Then                      'nur für bestimmte Kundenjahrgänge
                        If lLizenziert_2001(60) Then
                            RAb_ModulIstLizenziert = True
                        End If
                    Else
                        RAb_ModulIstLizenziert = lLizenziert_2001(lNummer_des_Moduls)
                    End If
                Case 72                                                                              'Hausverwaltung
                    RAb_ModulIstLizenziert = lLizenziert_2001(lNummer_des_Moduls)
                    ' Hausverwaltung is also granted when module 71 is flagged.
                    If Not (RAb_ModulIstLizenziert) And lLizenziert_2001(71) Then RAb_ModulIstLizenziert = True
                Case 86                                                                              'FIBU-SSV
                    RAb_ModulIstLizenziert = lLizenziert_2001(lNummer_des_Moduls)
                    ' An "SSS" marker in dat(632) withdraws FIBU-SSV here and grants Übertragung
                    ' SSV-TN in the next case, so the two behave as a pair.
                    If RAb_ModulIstLizenziert And InStr(dat(632), "SSS") > 0 Then RAb_ModulIstLizenziert = False
                Case 88                                                                              'Übertragung SSV-TN
                    RAb_ModulIstLizenziert = lLizenziert_2001(lNummer_des_Moduls)
                    If Not RAb_ModulIstLizenziert And InStr(dat(632), "SSS") > 0 Then RAb_ModulIstLizenziert = True
                Case Else
                    RAb_ModulIstLizenziert = lLizenziert_2001(lNummer_des_Moduls)
            End Select
        Else
            RAb_ModulIstLizenziert = True                                                            'Lizenzdateneinstellung fehlt
        End If

        '   Einschraenkungen für ra-match
        If mvarlLizenz2001 > 0 Then
            ' The ra-match restrictions apply only in shared RMX status, and only when the
            ' Ablage_wg_Winword conversion bit is clear or dat(698) contains "O". Flags 37 and 55
            ' must also both be zero.
            If RMX_Definitions.glRMX.Contains(RARMXStatus.Shared) Then
                If (mvarlKonvertierung And Konvertierung.Ablage_wg_Winword) = 0 _
                OrElse dat(698).Contains("O") Then                    'Textverarbeitung ist auch vorhanden
                    If lLizenziert_2001(37) = 0 Then                                                 'Gesamtpakete enthalten alle Module außer OHNE EMAIL
                        If lLizenziert_2001(55) = 0 Then
                            ' Numbers in the first list are granted whatever the generation branch
                            ' decided. The nested list revokes its first group and grants
                            ' 41/44/45, 82 and 83 depending on markers in dat(652).
                            Select Case lNummer_des_Moduls
                                Case 1 To 10, 12 To 17, 20, 22 To 26, 28 To 32, 40, 43, 48, 49, 51, 52, 56, 57, 60 To 63, 85, 90, 91
                                    If RAb_ModulIstLizenziert Then
                                    Else
                                        RAb_ModulIstLizenziert = True
                                    End If
                                Case Else
                                    Select Case lNummer_des_Moduls
                                        Case 33, 34, 39, 67, 69, 74, 77, 86, 87, 88
                                            If RAb_ModulIstLizenziert Then RAb_ModulIstLizenziert = False
                                        Case 41, 44, 45                                              'Mahnverfahren im Hauptbuch enthalten
                                            ' Granted only when dat(652) lacks the "KFBI" marker;
                                            ' a module that is already licensed stays licensed
                                            ' either way.
                                            If ((dat(652).IndexOf("KFBI") = -1) And (RAb_ModulIstLizenziert = False)) Then
                                                RAb_ModulIstLizenziert = True
                                            End If
                                        Case 82                                                      'Winview
                                            If dat(652).IndexOf("ESEX") > -1 Then
                                                If RAb_ModulIstLizenziert = False Then
                                                    RAb_ModulIstLizenziert = True
                                                End If
                                            End If
                                        Case 83                                                      'Internet
                                            If dat(652).IndexOf("ESEY") > -1 Then
                                                If RAb_ModulIstLizenziert = False Then
                                                    RAb_ModulIstLizenziert = True
                                                End If
                                            End If
                                    End Select
                            End Select

                            '    DFILE und Ch-file separat enthalten
                            If lLizenziert_2001(80) Then
                                ' This block runs after the grant list, so flag 80 withdraws
                                ' modules such as 12 or 22 that the list above had just granted.
                                ' The order of these blocks decides the outcome.
                                Select Case lNummer_des_Moduls
                                    Case 12, 15, 16, 22, 26, 29, 31 To 32, 43, 46, 51, 56, 63, 85, 90
                                        If RAb_ModulIstLizenziert Then RAb_ModulIstLizenziert = False
                                End Select
                            End If

                            ' Flag 27 withdraws 13, 16, 44, 48 and 49 and grants 39, overriding
                            ' both earlier blocks; 39 had been revoked just above.
                            If lLizenziert_2001(27) Then                                             'ra-m-fice für ra-match
                                Select Case lNummer_des_Moduls
                                    Case 13, 16, 44, 48, 49
                                        If RAb_ModulIstLizenziert Then
                                            RAb_ModulIstLizenziert = False
                                        End If
                                    Case 39
                                        If RAb_ModulIstLizenziert = False Then
                                            RAb_ModulIstLizenziert = True
                                        End If
                                End Select
                            End If

                            ' Second generation only: flag 59 withdraws 22, 26, 32, 44 and 48, and
                            ' e-banking (73) is granted for customer years after 2012.
                            If mvarlLizenz2001 = 2 Then
                                Select Case lNummer_des_Moduls                                       'RECHNUNGSBUCH
                                    Case 22, 26, 32, 44, 48
                                        If lLizenziert_2001(59) Then
                                            If RAb_ModulIstLizenziert Then RAb_ModulIstLizenziert = False
                                        End If
                                    Case 73                                                          'e-banking
                                        If glKundenJahrgang > 2012 Then
                                            If RAb_ModulIstLizenziert = False Then RAb_ModulIstLizenziert = True
                                        End If
                                End Select
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' The empty first branches mean nothing happens unless dat(658) both starts with "[" and
        ' ends with "]". In that case letters inside it withdraw modules; for example, "[FQ]"
        ' revokes 41, 15 and 43.
        If Not Left(dat(658), 1) = "[" Then                                                          'für den Lizenzmanager:
        ElseIf Not Right(dat(658), 1) = "]" Then                                                     'Eine konkrete Modulbeschreibung kann in eckige Klammern
        Else                                                                                         'gestellt werden und wird bei der Prüfung berücksichtigt.
            Select Case lNummer_des_Moduls
                Case 41
                    If dat(658).IndexOf("F") > -1 Then RAb_ModulIstLizenziert = False
                Case 63
                    If dat(658).IndexOf("I") > -1 Then RAb_ModulIstLizenziert = False
                Case 15, 43
                    If dat(658).IndexOf("Q") > -1 Then RAb_ModulIstLizenziert = False
                Case 60
                    If dat(658).IndexOf("Z") > -1 Then RAb_ModulIstLizenziert = False
            End Select
        End If

        'kein PDFfile bei RAM und RAM-DPF
        If lLizenziert_2001(55) Then
            Select Case lNummer_des_Moduls
                Case 28, 30, 32
                    If RAb_ModulIstLizenziert Then RAb_ModulIstLizenziert = False
            End Select
        End If


        '  Bei mehreren Arbeitsplätzen im LAN im Offline-Betrieb keine Automatik
        If mvarlLizenz2001 > 0 And RMX_Definitions.glRMX.Contains(RARMXStatus.Shared) And dat(659).IndexOf("rm8") > -1 Then
            ' The pool path must be a drive-letter path such as "D:\..." (":\" found at position
            ' 2). It must also not contain the data path, compared case-insensitively. Only then
            ' are 21, 70, 71 and 72 withdrawn.
            If InStr(mvarsPoolPath, ":\") = 2 And InStr(1, mvarsPoolPath, mvarsDatPath, CompareMethod.Text) = 0 Then
                Select Case lNummer_des_Moduls                                                       'Offline-Betrieb mit Pooldrucker im LAN
                    Case 21, 70, 71, 72
                        If RAb_ModulIstLizenziert Then RAb_ModulIstLizenziert = False
                End Select
            End If
        End If

        Return RAb_ModulIstLizenziert
    End Function

    Function RABetween(vValue As Object, vFrom As Object, vTo As Object) As Boolean
        ' Inclusive range test with late-bound comparisons under Option Strict Off, so the
        ' operands compare by their runtime types. Both sides are always evaluated because And
        ' does not short-circuit. Example: RABetween(5, 1, 5) is True and RABetween(6, 1, 5) is
        ' False.
        RABetween = vFrom <= vValue And vValue <= vTo
    End Function

    Function RABildeReferateName() As String
        ' A set PR_Struktur_komplett bit in mvarlKonvertierung selects the "\prneu" tree. The
        ' result is a relative path starting with a backslash, for the caller to prefix.
        If mvarlKonvertierung And Konvertierung.PR_Struktur_komplett Then
            RABildeReferateName = "\prneu\referate"
        Else
            RABildeReferateName = "\pr\referate"
        End If
    End Function

    Function RABildeSachKoName(ByVal sJahrgang As String) As String
        Logging.Logger.Debug(New XPTraceObject(XPtraceSysDebug.Allgemein, "Sachkonto erstellen", "Jahrgang=" & sJahrgang))
        ' Starting empty makes the loop run at least once and lets an empty return signal failure.
        RABildeSachKoName = String.Empty
        Dim l As Integer
        ' Repeats until a non-empty name comes back or l reaches 20. l counts only attempts that
        ' threw, and each such attempt is followed by a 100 ms pause.
        While String.IsNullOrEmpty(RABildeSachKoName) And l < 20
            Try
                RABildeSachKoName = Sachkonto.RABildeSachKoNameExtracted(sJahrgang, Me)
            Catch ex As UnauthorizedAccessException
                Logging.Logger.Debug(New XPTraceObject(XPtraceSysDebug.FehlerContinue, "Sachkonto erstellen", "Versuch=" & l.ToString, ex.Message), ex)
                ' A locked file prompts the user. Cancel ends the loop and returns the empty
                ' string; Retry counts the attempt and tries again.
                If MessageBox.Show("Datei gesperrt durch anderen Benutzer: " & Environment.NewLine & ex.Message, "SELVOLIO", MessageBoxButtons.RetryCancel, MessageBoxIcon.Stop) = System.Windows.Forms.DialogResult.Cancel Then
                    Exit While
                Else
                    l += 1
                    System.Threading.Thread.Sleep(100)
                End If
            Catch ex As Exception
                ' Other errors retry silently without a prompt, under the same 20-attempt limit.
                Logging.Logger.Debug(New XPTraceObject(XPtraceSysDebug.FehlerContinue, "Sachkonto erstellen", "Versuch=" & l.ToString, ex.Message), ex)
                l += 1
                System.Threading.Thread.Sleep(100)
            End Try
        End While
        Logging.Logger.Debug(New XPTraceObject(XPtraceSysDebug.OutMethod, "Sachkonto erstellen", "Jahrgang=" & sJahrgang, "Rückgabe=" & RABildeSachKoName))
    End Function

    Function RAbPruefechiffre_2001() As Boolean
        Dim i As Integer
        ' Generation 1 and unknown generations pass without any check; only generation 2 verifies
        ' checksums.
        Select Case mvarlLizenz2001
            Case 1                                                                                   'alte Lizenz
                Return True
            Case 2                                                                                   'neue (zweite) Generation der Lizenzierung
                RAbPruefechiffre_2001 = False
                ' Four checksums cover growing prefixes of the license string. For example, at i =
                ' 2 the RACRC32 of the first 200 characters plus dat(23) is compared with the
                ' 4-character field at positions 405 to 408, read by RAMakeLongFromString.
                For i = 1 To 4
                    If RACRC32(Left$(mvarsLizenzstring_2001, 100 * i) & dat(23)) <> RAMakeLongFromString(Mid$(mvarsLizenzstring_2001, i * 4 + 397, 4)) Then 'Prüfsumme
                        ' A mismatch fails the check only for customer years after 2001 when
                        ' dat(273) lacks "GG". Otherwise Exit For leaves i at 4 or less, which
                        ' skips the final check below and returns True.
                        If glKundenJahrgang > 2001 And InStr(dat(273), "GG") = 0 Then
                            Exit Function
                        End If
                        Exit For
                    End If
                Next i
                ' i is 5 only after all four prefix checksums matched. In that case a fifth
                ' checksum over dat(199) plus dat(23) must equal the field at 417.
                If i > 4 Then
                    If RACRC32(dat(199) & dat(23)) <> RAMakeLongFromString(Mid$(mvarsLizenzstring_2001, 417, 4)) Then Exit Function
                End If
                Return True
            Case Else                                                                                'eine Version existiert nicht
                Return True
        End Select

    End Function
    Function RAbStartModul(ByVal lModul As Integer, ByVal lhWnd As Integer) As Boolean
        Return bStartModul(lModul, lhWnd)
    End Function
    Sub RABSleep(ByVal lMillisekunden As Integer)
        pclsPublic.BSleepIntern(lMillisekunden)
    End Sub
    Sub RACenterForm(ByVal oFrm As Object, Optional ByVal bMitTaskBar As Boolean = True)
        Trace("RACenterForm")
        Dim r As Rectangle
        ' The late-bound WindowState is compared with FileAttribute.Normal, whose value 0 equals
        ' FormWindowState.Normal. So only forms in the normal state are moved; maximized or
        ' minimized forms and objects that are not a Form are left alone.
        If Not oFrm Is Nothing _
           AndAlso TypeOf oFrm Is Form _
           AndAlso Not oFrm.WindowState <> Microsoft.VisualBasic.FileAttribute.Normal Then
            With DirectCast(oFrm, Form)
                If bMitTaskBar Then
                    ' The rectangle keeps its location at 0,0, so the form is centered on a box of
                    ' this size anchored at the screen's top-left. The working area excludes the
                    ' taskbar.
                    r.Size() = Screen.PrimaryScreen.WorkingArea.Size()
                Else
                    r.Size() = Screen.PrimaryScreen.Bounds.Size()
                End If
                ' Example: a 1920 by 1040 working area and an 800 by 600 form give the location
                ' 560, 220.
                .Location = New Point(CInt((r.Width - .Width) / 2), CInt((r.Height - .Height) / 2))
            End With
        End If
    End Sub

    Sub RAChange(ByRef sOrginal As String, ByVal sSuch As String, ByVal sErsetz As String)
        Dim ipos1 As Integer                                                                         ' Tauscht sSuch in sOrginal gegen sErsetz
        Dim icser As Integer
        Dim ilsuch As Integer
        Dim ilesetz As Integer

        Trace("RAChange", sOrginal, sSuch, sErsetz, "")

        If Len(sOrginal) = 0 Then Exit Sub                                                           'Sonst gibts eine Endlosschleife
        If sSuch = sErsetz Then Exit Sub                                                             'Sonst gibts eine Endlosschleife
        If Len(sSuch) = 0 Then Exit Sub                                                              'Sonst gibts eine Endlosschleife

        ipos1 = 1
        ilsuch = Len(sSuch)
        ilesetz = Len(sErsetz)

        ' Each search starts after the text just inserted, so a replacement containing sSuch is
        ' not scanned again. Example: in "aXbXc", replacing "X" with "YY" first hits at 2, leaving
        ' "aYYbXc" with ipos1 = 4. The second hit at 5 gives "aYYbYYc" with ipos1 = 7, and the
        ' next search finds nothing.
        Do Until InStr(ipos1, sOrginal, sSuch) <= 0
            icser = InStr(ipos1, sOrginal, sSuch)                                                    'neue Suchposition
            ipos1 = icser + ilesetz
            sOrginal = Left$(sOrginal, icser - 1) & sErsetz & Mid$(sOrginal, icser + ilsuch)         'tauschen
        Loop

    End Sub

    ''' <summary>
    ''' The value is accepted only when bit 29 matches the parity of bits 0 to 14 and bit 30 matches
    ''' the parity counted over bits 15 to 29 on top of that. This is the same scheme
    ''' RAComposeRechte writes.
    ''' </summary>
    Function RACheckRechte(ByVal s As String) As Boolean
        '04.01.2012, Neue Funktion zur Prüfung der Rechte nach neuem Verschlüsselungsverfahren, Test OK
        '06.03.2012, Flag für Fehlerfall eingefügt
        Dim i, iCount, iWert As Integer
        Dim hlBit As Integer
        Dim bOK As Boolean

        bOK = False                                                                                  'Start mit Fehlerflag
        iWert = RAHVal(s)                                                                            '29 Bits aufteilen und konvertieren in Integer-Wert
        iCount = 0                                                                                   'Das oberste Bit ist die Parität für die unteren 15 Bits.
        For i = 0 To 14
            hlBit = CInt(2 ^ i)
            If (iWert And hlBit) <> 0 Then iCount += 1
        Next
        iCount = iCount Mod 2
        ' 536870912 is bit 29; Abs(Sign(...)) turns the masked bit into 0 or 1 to compare with the
        ' parity. On a mismatch, bOK stays False.
        If iCount = Math.Abs(Math.Sign(iWert And 536870912)) Then
            For i = 15 To 29                                                                         'Das zweitoberste Bit ist die Parität für die oberen 15 Bits.
                hlBit = CInt(2 ^ i)
                ' iCount still holds the lower parity, which equals bit 29, and this loop counts
                ' bit 29 again. The two cancel, so bit 30 effectively checks bits 15 to 28.
                If (iWert And hlBit) <> 0 Then iCount += 1
            Next
            iCount = iCount Mod 2
            ' 1073741824 is bit 30, the parity bit for the upper group.
            If iCount = Math.Abs(Math.Sign(iWert And 1073741824)) Then
                bOK = True
            End If
        End If
        Return bOK
    End Function

    Function RACodier(ByVal sText As String) As String
        Dim iAsc, iLen, i, iLastAsc As Integer
        Dim sHex As String
        Dim sAusgabe As String

        iLen = Len(sText)
        Trace(XPtraceSysDebug.InMethod, "RACodier", My.Resources.str126, CStr(iLen))
        ' Input is cut to 58 characters, and the first output character encodes the length as
        ' Chr(length + 33).
        If iLen > 58 Then iLen = 58 : sText = Left(sText, iLen)
        iLastAsc = iLen                                                                              '.. Initialisierung
        sAusgabe = Chr(iLastAsc + 33)

        For i = 1 To iLen
            iAsc = Asc(Mid(sText, i, 1))
            ' Each character code is mixed with the square of its position, the previous character
            ' code (the length for the first character), 33, and 256 on odd positions. So the same
            ' letter encodes differently depending on its place and its neighbour.
            sHex = Hex(iAsc + i ^ 2 + 33 + iLastAsc + (i Mod 2) * 256)
            ' The hex value is left-padded with mcsNULLNULL and cut to its last three digits.
            ' Example: "A" (65) at i = 1, with length 1, gives 65 + 1 + 33 + 1 + 256 = 356, which
            ' is hex "164".
            sAusgabe = sAusgabe & Right(mcsNULLNULL & sHex, 3)                                '-> Hexstring
            iLastAsc = iAsc
        Next
        ' A trailing character holds the output length plus 33. For "A" the output so far is 4
        ' characters, giving Chr(37), so the full result is a double quote, "164" and "%".
        sAusgabe = sAusgabe & Chr(Len(sAusgabe) + 33)
        Trace(XPtraceSysDebug.OutMethod, "RACodier", My.Resources.str126)
        Return sAusgabe
    End Function

    Function RAComposeRechte(ByVal s As String) As String
        '==============================================================================================
        '04.01.2012, Neue Funktion zum Einfügen der Parität bei den Rechten
        'Die Bits der Rechte werden einzeln in die beiden höchsten Bits der Ganzzahl-Variable übertragen
        '==============================================================================================
        'In 29 Bits wird er Lizenzierwert gepackt

        'Die 15 unteren Bits regeln die Freischaltung der Module
        'Der Aufbau bei der Eingabe der Rechte setzt sich wie folgt zusammen:
        '[Parität der unteren 15 Bits][Bit14],Bit13, ...,Bit1,Bit0
        'wobei die Module gemäß ihrer Kennziffern übereinanderliegen, z.B. ra-m-elan 1 oder ra-m-elan 2 (wenn dritte Ebene zulässig)

        'Die 15 oberen Bits regeln die spezifischen Optionen innerhalb eines Moduls.
        'Der Aufbau bei der Eingabe der Rechte setzt sich wie folgt zusammen:
        '[Parität der oberen 15 Bits][Bit29],Bit28,Bit27,...,Bit16
        'Dabei ist Bit28 die "Nutzung unbeschränkt" und entspricht der Kennziffer 1000
        'Die weiteren Bits entsprechen den Kennziffern 2000, 3000 usw.

        Dim i As Short
        Dim sComposeRechte As String
        Dim iCount As Short
        Dim lRechte As Integer

        ' Writes the two parity bits that RACheckRechte later verifies.
        lRechte = RAHVal(s)                                                                          '29 Bits aufteilen und konvertieren in Integer-Wert
        iCount = 0                                                                                   'Das oberste Bit ist die Parität für die unteren 15 Bits.
        For i = 0 To 14
            If (lRechte And CLng(2 ^ i)) <> 0 Then iCount = iCount + 1
        Next
        ' Bit 29 (536870912) is set when bits 0 to 14 hold an odd count and cleared otherwise.
        ' iCount keeps the raw count for the next loop.
        If iCount Mod 2 Then lRechte = lRechte Or 536870912 Else lRechte = lRechte And Not 536870912

        For i = 15 To 29                                                                             'Das zweitoberste Bit ist die Parität für die oberen 15 Bits.
            If (lRechte And CLng(2 ^ i)) <> 0 Then iCount = iCount + 1
        Next
        ' The upper count includes the freshly set bit 29, and the raw lower count plus its own
        ' parity is always even. So bit 30 ends up as the parity of bits 15 to 28. Example: a
        ' value of 1 sets bit 29, the total count is 2, bit 30 stays clear, and Hex gives
        ' "20000001".
        If iCount Mod 2 Then lRechte = lRechte Or 1073741824 Else lRechte = lRechte And Not 1073741824
        sComposeRechte = Hex(lRechte)
        Return sComposeRechte

    End Function

    <Obsolete("Please use System.Environment.MachineName instead")>
    Function RAComputerName() As String
        Dim sName As String
        Dim lAnzahl As Integer

        ' A zero-filled 260-character buffer receives the name. Win32 GetComputerNameA reports the
        ' copied length through its size argument, which Left then uses. A failed call returns an
        ' empty string.
        lAnzahl = 260
        sName = New String(Chr(0), lAnzahl)
        If GetComputerNameA(sName, lAnzahl) Then
            RAComputerName = Left(sName, lAnzahl)
        Else
            RAComputerName = ""
        End If

    End Function

    ''' <summary>
    ''' Bitwise 16-bit CRC with polynomial 8005 hex and start value 0. Each byte is processed from
    ''' its highest bit down.
    ''' </summary>
    Function RACRC32(ByVal sBlock As String) As Integer
        ' Ergibt die Prüfsumme des Strings

        Dim CRC As Integer
        Dim bytBytes() As Byte
        Dim bytThisByte As Byte
        Dim i As Integer
        Dim j As Integer
        Dim Flag As Boolean
        Dim lngVal(7) As Integer

        ' Werte initialisieren
        For j = 0 To 7
            ' lngVal(j) holds 2^j, the mask for bit j of a byte.
            lngVal(j) = 2 ^ j
        Next j
        ' Bytes come from the system's default encoding, so the checksum of non-ASCII text depends
        ' on that encoding.
        bytBytes = System.Text.Encoding.Default.GetBytes(sBlock)
        ' Blocktext aufheben
        sBlock = vbNullString
        'CRC-Wert berechnen
        For i = 0 To UBound(bytBytes)
            bytThisByte = bytBytes(i)
            For j = 7 To 0 Step -1
                ' Flag is set when the CRC's top bit differs from the current data bit; if set,
                ' the shifted CRC is XORed with the polynomial.
                Flag = CBool((CRC And &H8000) = &H8000) Xor CBool((bytThisByte And lngVal(j)) = lngVal(j))
                ' Masking with 7FFF before doubling keeps the shift within 16 bits, so CRC never
                ' exceeds FFFF hex.
                CRC = 2 * CShort(CRC And &H7FFF)   'Drop the MSB
                If Flag Then CRC = CRC Xor &H8005
            Next j
        Next i
        Return CRC
    End Function
End Class
