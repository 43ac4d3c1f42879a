' Shared helpers that turn workstation, user, registry and environment settings into yes/no
' switches, plus string, combo box, file and recipient utilities. Most switches read from the
' shared galvolin.common.ramain.RARuntime.Instance object, so they reflect whatever that instance
' currently holds; HauptmenueGestartet refreshes it before reading. Several checks build on each
' other: IsEBriefAktiv calls TestRMXRunning, which calls WordImmerOhneRMX, and both Druckdateien
' functions return True early through IsRMMobilBox. None of the routines here keep state of their
' own, and failures are mostly caught and shown in a message box or written to the XPTrace
' monitor.
Imports System.Drawing.Printing
Imports galvolin.bu.dms
Imports System.IO
Imports System.IO.Compression
Imports System.Runtime.InteropServices
Imports talrevik.central.user.interface.components
Imports galvolin.bu.dms.ui
Imports galvolin.bu.esd
Imports galvolin.bu.eversand
Imports galvolin.stm
Imports SELVOLIO.Central.UI.EAFileBrowser
Imports galvolin.bu.dms.Data
Imports Selvolio.beA.Export
Imports galvolin.ui
Imports galvolin.cloudbox



Partial Public Class Helper

    ''' <summary>
    ''' Prüft ob eAkte aktiv ist und Programm in eAkte läuft
    ''' </summary>
    Public Shared Function TestRMXRunning(ByVal Optional caller As String = "") As Boolean
        ' Returns True at once when caller contains "E-VERSAND" in any letter case. Otherwise the
        ' result is True only when the environment variable rmx equals "true" (case-insensitive)
        ' and WordImmerOhneRMX reports False. Example: rmx = "TRUE" with the registry value NoRMX
        ' = "1" gives False. Any exception is shown in a message box and the result stays False.
        Dim sTemp As String
        TestRMXRunning = 0
        Try
            sTemp = Environ("rmx")
            If (Not String.IsNullOrEmpty(caller)) AndAlso caller.ToUpper.Contains("E-VERSAND") Then
                Return True
            End If
            If (Not String.IsNullOrEmpty(sTemp)) AndAlso (sTemp.ToLower = "true") Then
                TestRMXRunning = Not WordImmerOhneRMX()
            End If
        Catch ex As Exception
            MsgBox(ex.Message, , "TestRMXRunning")
        End Try
    End Function

    ''' <summary>
    ''' Reads the user value NoRMX under section WORD. Val turns it into a number, so "1" or "1x"
    ''' gives True and "0" or "2" gives False. bKeyExists is only ever set to True, when any
    ''' non-empty value is found, so it keeps the caller's value otherwise. Errors are shown in a
    ''' message box and the result stays False.
    ''' </summary>
    Public Shared Function WordImmerOhneRMX(Optional ByRef bKeyExists As Boolean = False) As Boolean
        '22.08.09 Prüfen, ob Word im selvolio Format gestartet werden soll
        ' oder in der üblichen Word-Version

        Dim oReg As New galvolin.common.ramain.RAclsRegistry With {.Company = "SELVOLIO", .ProductName = "SELVOLIO"}
        Dim sValue As String = String.Empty

        WordImmerOhneRMX = False
        Try
            Call oReg.QueryUserInformationString("WORD", "NoRMX", sValue)
            If Not String.IsNullOrEmpty(sValue) Then
                WordImmerOhneRMX = (Val(sValue) = 1)
                bKeyExists = True
            End If
        Catch ex As Exception
            MsgBox(ex.Message, , "WordImmerOhneRMX")
        End Try
    End Function

    ''' <summary>
    ''' Stores the handle as a 32-bit number under WWSchnittstelle with the given value name
    ''' (default HWnd), in the same company and product registry scope as WordImmerOhneRMX.
    ''' </summary>
    Public Shared Sub WriteHwndForm(ByVal whHwnd As IntPtr, Optional ByVal ValueName As String = "HWnd")
        '22.08.09 Hwnd von Textverarbeitung in Registry eintragen

        Dim oReg As New galvolin.common.ramain.RAclsRegistry With {.Company = "SELVOLIO", .ProductName = "SELVOLIO"}

        oReg.WriteUserInformationLong("WWSchnittstelle", ValueName, whHwnd.ToInt32)

    End Sub

    ''' <summary>
    ''' Returns the Version string of the first AssemblyFileVersionAttribute on the assembly, or an
    ''' empty string when the assembly is Nothing or carries no such attribute.
    ''' </summary>
    Public Shared Function GetAssemblyFileVersion(ByVal oAssembly As System.Reflection.Assembly) As String
        GetAssemblyFileVersion = String.Empty
        If Not oAssembly Is Nothing Then
            Dim FileVersionAttributes As System.Reflection.AssemblyFileVersionAttribute()
            FileVersionAttributes = DirectCast(oAssembly.GetCustomAttributes(GetType(System.Reflection.AssemblyFileVersionAttribute), True), System.Reflection.AssemblyFileVersionAttribute())
            If FileVersionAttributes.Length > 0 Then
                GetAssemblyFileVersion = FileVersionAttributes(0).Version
            End If
        End If

    End Function

    ''' <summary>
    ''' RARefresh and RAReadPlatz_Benutzerini run first, so RAlHwnd32ra is read only after both
    ''' calls; any non-zero handle counts as started.
    ''' </summary>
    Public Shared Function HauptmenueGestartet() As Boolean

        galvolin.common.ramain.RARuntime.Instance.RARefresh()
        galvolin.common.ramain.RARuntime.Instance.RAReadPlatz_Benutzerini()
        Return galvolin.common.ramain.RARuntime.Instance.RAlHwnd32ra <> 0

    End Function

    Public Shared Function CloudBoxAktiv() As Boolean

        ' Case-sensitive substring test: True when setting 664 contains "pb" anywhere, e.g. "xpb"
        ' as well as "pb".
        Return galvolin.common.ramain.RARuntime.Instance.RADat(664).Contains("pb")

    End Function

    Public Shared Function DruckdateienBenutzerbezogen() As Boolean
        DruckdateienBenutzerbezogen = True
        ' On a mobile box the answer is always True. Otherwise setting 108 is converted with Val
        ' and only the values 100 and 101 give True; "101" gives True, while "102" or "" gives
        ' False.
        If IsRMMobilBox() Then
            Return True
        End If

        Dim sTemp As Double = Val(galvolin.common.ramain.RARuntime.Instance.RADat(108))
        DruckdateienBenutzerbezogen = sTemp = 100 Or sTemp = 101
    End Function

    Public Shared Function DruckdateienJahrgangsweise() As Boolean

        ' Always True on a mobile box; otherwise True when the dollar setting 642 contains an
        ' uppercase "A".
        If IsRMMobilBox() Then
            Return True
        End If

        DruckdateienJahrgangsweise = galvolin.common.ramain.RARuntime.Instance.RADatDollar(642).Contains("A")
    End Function

    Public Shared Function IsMobilAnsicht() As Boolean
        ' The workstation flag IsMobileView is checked first. Parameter 212 is consulted only when
        ' that flag is False, so either one switches the mobile view on.
        IsMobilAnsicht = galvolin.common.ramain.RARuntime.Instance.RAPlatz.IsMobileView
        If Not IsMobilAnsicht Then IsMobilAnsicht = AufParameterAktiv(212, 0)
    End Function

    Public Shared Function IsRMMobilBox() As Boolean
        ' Same pattern as IsMobilAnsicht, with the workstation flag IsMobileBox and parameter 211.
        IsRMMobilBox = galvolin.common.ramain.RARuntime.Instance.RAPlatz.IsMobileBox
        If Not IsRMMobilBox Then IsRMMobilBox = AufParameterAktiv(211, 0)
    End Function

    Public Shared Function IsNebenbenutzerOhneSchreibrecht() As Boolean
        ' A user who is not the main user always gets True, and a main user gets True when
        ' parameter 100 or 211 is active. Because Or does not short-circuit, both parameters are
        ' queried. Parameter 211 is the one IsRMMobilBox also consults.
        IsNebenbenutzerOhneSchreibrecht = Not galvolin.common.ramain.RARuntime.Instance.RABenutzer.IsHauptbenutzer

        If Not IsNebenbenutzerOhneSchreibrecht Then IsNebenbenutzerOhneSchreibrecht = (AufParameterAktiv(100, 0) Or AufParameterAktiv(211, 0))

    End Function

    Public Shared Function IsSelvoLioOne() As Boolean

        ' Tests a single bit: True when the value 512 is set in RARMXStatus, whatever the other
        ' bits hold. For example, 513 gives True and 511 gives False.
        Return (galvolin.common.ramain.RARuntime.Instance.RARMXStatus And 512) = 512

    End Function

    ''' <summary>
    ''' Builds a new file number from the number, department, mark and clerk strings and returns it
    ''' through strAktenNrNeu. The return value is its length, or 0 when a parameter is Nothing or
    ''' any step throws. A negative iSchl takes the scheme and bMitKZ from settings 141, 146 and
    ''' 100. A scheme of 0 copies strAktenNr unchanged, while 1 and 2 rearrange its parts.
    ''' </summary>
    Public Shared Function AktenNummerVerschluesseln(ByRef strAktenNrNeu As String, ByVal strAktenNr As String, ByVal strReferat As String, ByVal strKennz As String,
                                                     ByVal strSachbearbeiter As String, ByVal iSchl As Integer, ByVal oXPTrace As galvolin.common.xptrace.XPTrace, Optional ByVal bMitKZ As Boolean = True) As Integer
        '15.03.13 aus Rouitinne NetAkt-Nummer verschlüsseln für Aktenliste aus Textverarbeitung (frmAktenliste)
        ' theoretisch fehlt auch noch Schlüssel 3

        Dim sAkt, sGes As String
        Dim sTemp As Integer
        Dim iAktNr As Integer
        Dim sTemp2, sTemp3 As String
        Dim strRueck As String = Nothing

        Try

            ' Or evaluates every operand, so all five strings are tested; strAktenNrNeu is ByRef,
            ' and it is only checked for Nothing before being overwritten.
            If strAktenNrNeu Is Nothing Or strAktenNr Is Nothing Or strReferat Is Nothing _
                        Or strKennz Is Nothing Or strSachbearbeiter Is Nothing Then
                MsgBox("Parameter fehlt", , "Fehler AktenNummerVerschluesseln")
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("AktenNummerVerschluesseln", "Parameter fehlt", "Abbruch")
                Exit Function
            End If

            strAktenNrNeu = String.Empty

            If iSchl < 0 Then
                'Schlüssel aus Einstellungen
                bMitKZ = galvolin.common.ramain.RARuntime.Instance.RADat(100).Contains("i")
                ' Setting 141 containing "A" wins over setting 146 containing "AL". If neither
                ' matches, the scheme is 0 and the number passes through unchanged.
                If galvolin.common.ramain.RARuntime.Instance.RADat(141).Contains("A") Then
                    iSchl = 2
                ElseIf galvolin.common.ramain.RARuntime.Instance.RADat(146).Contains("AL") Then
                    iSchl = 1
                Else
                    iSchl = 0
                End If

            End If

            ' Worked example with strAktenNr "123/24", strReferat "ABC" and strSachbearbeiter
            ' "XY". The slash is at index 3, Val stops at the slash so sAkt is "123", sGes is "24"
            ' and sTemp3 is "BC". Without a slash, IndexOf gives -1, Substring throws and the
            ' catch leaves the result 0.
            If iSchl <> 0 Then
                sTemp = strAktenNr.IndexOf("/")
                iAktNr = CInt(Val(strAktenNr))
                sAkt = iAktNr.ToString 'Aktennummer
                strAktenNrNeu = strAktenNr.Substring(0, sTemp) 'Mandat
                sTemp += 1 'Vorbereitung
                sGes = strAktenNr.Substring(sTemp) 'Gesamtaktenkennzeichen
                sTemp3 = strReferat.Substring(1) '2-3. Stelle Referatskennz.

                Select Case iSchl
                    Case 1 'Alte Schlüssel
                        If strSachbearbeiter.Length = 1 Then 'falls nur 1 Buchstabe vorhanden ist
                            ' A one-letter clerk "X" with the example values gives "ABC" + "123" +
                            ' "X" + "24" = "ABC123X24".
                            strRueck = strReferat + sAkt + strSachbearbeiter + sGes
                        Else
                            ' With the example values this takes "XYABC".Substring(1, 2) = "YA",
                            ' so strRueck becomes "YA" + "123" + "X" + "24" + "BC" = "YA123X24BC".
                            sTemp2 = (strSachbearbeiter + strReferat).Substring(1, 2) '2. Stelle Sachbear.,1. Stelle Referat, z.B.AS
                            strRueck = sTemp2 + sAkt + strSachbearbeiter.Substring(0, 1) + sGes + sTemp3 '9-10. Stelle
                        End If

                    Case 2 'Neuer Schlüssel
                        ' Example: "24" + "XY" + "123" = "24XY123". With bMitKZ and mark "K", and
                        ' setting 147 lacking "ab", the result is "24XY123K" and the function
                        ' returns 8.
                        strRueck = sGes + strSachbearbeiter + sAkt

                End Select

                ' When setting 147 contains "ab", the first two characters move to the end behind
                ' a leading copy of sAkt. For strRueck "24XY123" that gives "123" + "XY123" + "24"
                ' = "123XY12324".
                If galvolin.common.ramain.RARuntime.Instance.RADat(147).Contains("ab") Then
                    If bMitKZ And iSchl = 1 Then
                        strRueck += strKennz
                    End If
                    strAktenNrNeu = strRueck
                    sTemp2 = strRueck
                    sTemp2 = Left(sTemp2, 2)
                    strAktenNrNeu = sAkt + strRueck.Substring(2) + sTemp2
                Else
                    strAktenNrNeu = strRueck
                End If
                If bMitKZ Then strAktenNrNeu += strKennz
            Else
                strAktenNrNeu = strAktenNr
            End If

            ' The length is the return value; callers read the number itself from strAktenNrNeu.
            AktenNummerVerschluesseln = (strAktenNrNeu.Length)

        Catch ex As Exception
            ' The exception is logged only when error tracing is on, and the return value stays 0.
            If oXPTrace.RADebugFlag(M_Trace_Objekt.XPtraceSysDebug.ERRORS) Then
                oXPTrace.Monitor("AktenNummerVerschluesseln", "Fehler", ex.Message)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Deletes a directory tree bottom-up: each subdirectory is handled first by a recursive call,
    ''' then this directory's files, then the directory itself. A file that cannot be deleted is
    ''' only logged and the walk continues. A path that is Nothing returns at once, and a path that
    ''' does not exist deletes nothing.
    ''' </summary>
    Public Shared Sub Verzeichnis_Löschen_Rekursiv(ByVal dn As String, Optional ByVal oXPTrace As galvolin.common.xptrace.XPTrace = Nothing)
        Dim bDirDeleted As Boolean = True

        If dn Is Nothing Then
            Exit Sub
        End If

        Dim di As DirectoryInfo


        If Not oXPTrace Is Nothing Then
            If oXPTrace.RADebugFlag Then
                oXPTrace.Monitor("# Rekursives Löschen von: " & dn)
            End If
        End If

        If Not dn.EndsWith(IO.Path.DirectorySeparatorChar) Then
            dn = dn & IO.Path.DirectorySeparatorChar
        End If

        If Directory.Exists(dn) Then
            di = New DirectoryInfo(dn)
            ' ' zuerst werden alle Unterverzeichnisse aufgerufen und ausgewertet
            For Each subdi As DirectoryInfo In di.GetDirectories
                Verzeichnis_Löschen_Rekursiv(subdi.FullName, oXPTrace)
            Next

            ' ' anschließend werden die Dateien dieses Verzeichnisses gelöscht
            For Each fic As FileInfo In di.GetFiles
                Try
                    fic.Delete()
                Catch ex As Exception
                    If Not oXPTrace Is Nothing Then
                        If oXPTrace.RADebugFlag(M_Trace_Objekt.XPtraceSysDebug.ERRORS) Then
                            oXPTrace.Monitor("Fehler beim Löschen von " & fic.FullName)
                        End If
                    End If
                End Try
            Next

            ' ' als letztes wird das Verzeichnis selbst gelöscht
            Try
                ' DirectoryInfo.Delete without arguments removes only an empty directory, which is
                ' why subdirectories and files go first; anything left inside makes this call
                ' throw and clears bDirDeleted.
                di.Delete()
            Catch ex As Exception
                If Not oXPTrace Is Nothing Then
                    If oXPTrace.RADebugFlag(M_Trace_Objekt.XPtraceSysDebug.ERRORS) Then
                        oXPTrace.Monitor("Fehler beim Löschen von " & di.FullName)
                    End If
                End If
                bDirDeleted = False
            End Try

        End If


        ' Only this directory's own Delete decides which message is logged; a directory that never
        ' existed is reported as deleted.
        If Not oXPTrace Is Nothing Then
            If bDirDeleted Then
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("gelöscht: " & dn)
            Else
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("nicht gelöscht: " & dn)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Looks up one document through a one-element number array and returns the string from
    ''' GetDMSFile, as a PDF copy when bPDF is set and as the original otherwise. Numbers of 0 or
    ''' below, or a query that finds nothing, return Nothing. The document and the list are both
    ''' disposed before returning.
    ''' </summary>
    Public Shared Function GetEAkteDokument(iDocNr As Integer, Optional bPDF As Boolean = False) As String
        Dim sDokument As String = Nothing
        Dim objDocList As galvolin.bu.dms.Data.DMSDocumentList = Nothing
        Dim objDok As galvolin.bu.dms.Data.DMSDocument = Nothing
        Dim arDocNr(0) As Integer

        If iDocNr > 0 Then
            arDocNr(0) = iDocNr
            objDocList = New galvolin.bu.dms.Data.DMSDocumentList()
            If objDocList.QueryDocuments(arDocNr) > 0 Then
                objDok = New galvolin.bu.dms.Data.DMSDocument(objDocList.Item(0))
                If bPDF Then
                    sDokument = objDok.GetDMSFile(bu.dms.Data.DMSDocument.FileCopyType.PDF)
                Else
                    sDokument = objDok.GetDMSFile(bu.dms.Data.DMSDocument.FileCopyType.Original)
                End If
            End If
        End If
        If objDok IsNot Nothing Then objDok.Dispose()
        If objDocList IsNot Nothing Then objDocList.Dispose()

        Return sDokument
    End Function

    'In Helper-Klasse des Moduls des Programms berücksichtigen
    Public Shared Function Base64Coded(sInput As String) As String
        ' Encodes as UTF-8, then Base64, so non-ASCII text survives: "ä" becomes the bytes C3 A4
        ' and the string "w6Q=". Base64DeCoded reverses this exactly.
        Dim byt As Byte() = System.Text.Encoding.UTF8.GetBytes(sInput)
        Dim base64Text As String = Convert.ToBase64String(byt)
        Return base64Text
    End Function

    Public Shared Function Base64DeCoded(sInput As String) As String
        ' Input that is not valid Base64 makes Convert.FromBase64String throw a FormatException,
        ' which is not caught here.
        Dim base64DecodedAsString As String = System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(sInput))
        Return base64DecodedAsString
    End Function

    ''' <summary>
    ''' Ordinal, case-insensitive substring test, so Contains("Akte", "KT") is True; an empty sValue
    ''' always matches.
    ''' </summary>
    Public Shared Function Contains(ByVal sText As String, ByVal sValue As String) As Boolean
        ' ' Portieren von VB6-Funktionen 01.07.2014
        Contains = (sText.IndexOf(sValue, System.StringComparison.OrdinalIgnoreCase) >= 0)
    End Function
    ''' <summary>
    ''' Ordinal equality ignoring case, so "abc" and "ABC" are equal; a Nothing sText2 gives False.
    ''' </summary>
    Public Shared Function EQ(ByVal sText1 As String, ByVal sText2 As String) As Boolean
        EQ = sText1.Equals(sText2, System.StringComparison.OrdinalIgnoreCase)
    End Function
    ''' <summary>
    ''' Autocompletes the combo box from its current text. An exact item match is selected as it is;
    ''' otherwise the first item starting with the text is selected and the added tail is
    ''' highlighted. Example: typing "Mü" with item "Müller" selects "Müller" with SelectionStart 2
    ''' and SelectionLength 4, so the next keystroke replaces "ller". Returns False only when
    ''' bMussInListeSein is set and nothing matched.
    ''' </summary>
    Public Shared Function CboAutoVervollständigen(ByVal oComboBox As ComboBox, Optional ByVal bMussInListeSein As Boolean = False) As Boolean
        Dim iIndex As Integer
        Dim sTemp As String
        Dim bValid As Boolean = True

        If oComboBox.Text.Length > 0 Then
            sTemp = oComboBox.Text
            ' The exact search runs first, so with items "Maier" before "Mai" and the text "Mai",
            ' "Mai" is chosen rather than the prefix match "Maier".
            iIndex = oComboBox.FindStringExact(sTemp, -1)
            ' ' wenn der Text nicht exakt gefunden wird, dann wird nach dem Text gesucht
            If iIndex < 0 Then
                iIndex = oComboBox.FindString(oComboBox.Text, -1)
                If iIndex >= 0 Then
                    oComboBox.SelectedIndex = iIndex
                    oComboBox.SelectionStart = sTemp.Length
                    oComboBox.SelectionLength = oComboBox.Text.Length - sTemp.Length
                Else
                    oComboBox.SelectionLength = 0
                End If
            Else
                oComboBox.SelectedIndex = iIndex
            End If

            ' With bMussInListeSein and no matching item, the last typed character is removed, so
            ' "Mx" becomes "M", and the result is False.
            If bMussInListeSein AndAlso oComboBox.SelectedIndex < 0 AndAlso oComboBox.Text.Length > 0 Then
                ' ' Text der Combobox ist nicht in der Liste vorhanden, letztes Zeichen löschen
                oComboBox.Text = oComboBox.Text.Substring(0, oComboBox.Text.Length - 1)
                oComboBox.SelectionLength = sTemp.Length
                bValid = False
            End If
        End If

        Return bValid
    End Function

    ''' <summary>
    ''' True when the user value CommandoHwnd under WRSchnittstelle parses to a positive number; an
    ''' empty value gives False. Exceptions from the registry call reach the caller.
    ''' </summary>
    Public Shared Function TestLibre() As Boolean
        '16.04.10 Prüfen ob Libre als Textverarbeitung in eAkte läuft
        '   Äquivalent zu Windows-Word

        Dim oReg As New galvolin.common.ramain.RAclsRegistry
        Dim sValue As String = String.Empty

        TestLibre = False
        oReg.QueryUserInformationString("WRSchnittstelle", "CommandoHwnd", sValue)
        If Not String.IsNullOrEmpty(sValue) Then
            TestLibre = CInt(Val(sValue)) > 0
        End If
    End Function

    ''' <summary>
    ''' Variant for XPComboSimple with no exact-match pass and no must-be-in-list rule. A prefix
    ''' match is selected with the completed tail highlighted; otherwise the selection length is
    ''' reset to 0.
    ''' </summary>
    Public Shared Sub CboAutoVervollständigen(ByVal oComboBox As XPComboSimple)
        Dim iIndex As Integer
        Dim sTemp As String

        If oComboBox.Text.Length > 0 Then
            sTemp = oComboBox.Text
            iIndex = oComboBox.FindString(oComboBox.Text)
            If iIndex >= 0 Then
                oComboBox.SelectedIndex = iIndex
                oComboBox.SelectionStart = sTemp.Length
                oComboBox.SelectionLength = oComboBox.Text.Length - sTemp.Length
            Else
                oComboBox.SelectionLength = 0
            End If
        End If

    End Sub
    ''' <summary>
    ''' Loads the address with number sAdrNr and returns True when its sGovelloID is non-empty. ID
    ''' is written only when the caller passes a non-Nothing string such as "", so the default
    ''' leaves it untouched. An empty number returns False. If GetAdresse leaves oAdresse as
    ''' Nothing, reading sGovelloID throws, the error is logged and the result stays False.
    ''' </summary>
    Public Shared Function CheckAdresseERV(ByVal sAdrNr As String, ByVal oXPTrace As galvolin.common.xptrace.XPTrace, Optional ByRef ID As String = Nothing) As Boolean
        Dim oAdresse As stm.Adresse = Nothing

        CheckAdresseERV = False
        If oXPTrace.RADebugFlag(M_Trace_Objekt.XPtraceSysDebug.Detail) Then oXPTrace.Monitor("CheckAdresseERV", "Adressnummer: " & sAdrNr)
        Try
            If (Len(sAdrNr) > 0) Then
                'Prüfen, ob diese Adresse ein Governikus-Konto hat
                Call (New stm.AdressenClass).GetAdresse(sAdrNr, oAdresse, "", "", False, True)
                CheckAdresseERV = Not String.IsNullOrEmpty(oAdresse.sGovelloID)
                If ID IsNot Nothing Then ID = oAdresse.sGovelloID
            End If

        Catch ex As Exception
            If oXPTrace.RADebugFlag(M_Trace_Objekt.XPtraceSysDebug.ERRORS) Then
                oXPTrace.Monitor("CheckAdresseERV", ex.Message)
            End If
        End Try
        If oXPTrace.RADebugFlag(M_Trace_Objekt.XPtraceSysDebug.Result) Then oXPTrace.Monitor("CheckAdresseERV", "Ergebnis = " & CheckAdresseERV.ToString)
    End Function

    ''' <summary>
    ''' Reads the file through the same two paths as GetAkte, with parameter 20365 choosing between
    ''' them. It returns sAktenkurzbezeichnung when bKurzeKurzBez is set and sAktenkurzbezeichnung_1
    ''' otherwise. An empty number or no file returns Nothing.
    ''' </summary>
    Public Shared Function GetAktenKurzbezeichnung(ByVal sAktenNr As String, Optional ByVal bKurzeKurzBez As Boolean = False) As String
        Dim oAkte As stm.clsAkte

        GetAktenKurzbezeichnung = Nothing

        If Not String.IsNullOrEmpty(sAktenNr) Then
            If AufParameterAktiv(20365, 0) Then
                oAkte = (New AktenLesenMitVertrauensstellung() With {.NurAktendatenLesen = True}).GetAkte(sAktenNr)
            Else
                oAkte = (New stm.clsAktenroutinen).getakte_net(sAktenNr, clsAktenroutinen.raEnumlleseart.RaAlleDatenLesen, False)
            End If
            If oAkte IsNot Nothing Then
                If bKurzeKurzBez Then
                    GetAktenKurzbezeichnung = oAkte.sAktenkurzbezeichnung
                Else
                    GetAktenKurzbezeichnung = oAkte.sAktenkurzbezeichnung_1
                End If
            End If

        End If
    End Function

    ''' <summary>
    ''' Asks the printer library for the trays of sPrinter and returns True at the first tray whose
    ''' Schachtname equals sTray exactly, case included. An empty printer or tray name returns False
    ''' without any query.
    ''' </summary>
    Public Shared Function IsTrayOK(sPrinter As String, sTray As String) As Boolean
        Dim arAwailableTrays As List(Of common.out.Printer.Printer.P_Schacht)

        IsTrayOK = False
        If (Not String.IsNullOrEmpty(sPrinter)) AndAlso (Not String.IsNullOrEmpty(sTray)) Then
            arAwailableTrays = galvolin.common.out.Printer.Printer.GetAvailableTrays(sPrinter, False)
            For Each objSchacht As galvolin.common.out.Printer.Printer.P_Schacht In arAwailableTrays
                If objSchacht.Schachtname = sTray Then
                    Return True
                End If
            Next
        End If

    End Function

    ''' <summary>
    ''' Parameter 20365 picks AktenLesenMitVertrauensstellung, reading file data only; otherwise
    ''' getakte_net reads all data. bMitMeldung is passed on to whichever reader is used, and an
    ''' empty number returns Nothing.
    ''' </summary>
    Public Shared Function GetAkte(sAktenNummer As String, Optional bMitMeldung As Boolean = False) As galvolin.stm.clsAkte
        '09.03.16 zur Vereinfachung, kann dann universell genutzt werden
        GetAkte = Nothing

        If Not String.IsNullOrEmpty(sAktenNummer) Then
            If AufParameterAktiv(20365, 0) Then
                GetAkte = (New AktenLesenMitVertrauensstellung() With {.NurAktendatenLesen = True, .MitMeldung = bMitMeldung}).GetAkte(sAktenNummer)
            Else
                GetAkte = (New stm.clsAktenroutinen).getakte_net(sAktenNummer, clsAktenroutinen.raEnumlleseart.RaAlleDatenLesen, bMitMeldung)
            End If
        End If
    End Function

    ''' <summary>
    ''' Reorders names, but only those containing a comma; any text from the first "(" on is kept
    ''' aside in sVorname and appended at the end. Names without a comma come back unchanged apart
    ''' from Trim.
    ''' </summary>
    Public Shared Function WandleNamensReihenfolge(ByVal sName As String) As String
        Dim arTemp As String()
        Dim iIndex As Integer
        Dim iAnzahl As Integer
        Dim sNachname As String
        Dim sVorname As String

        WandleNamensReihenfolge = sName
        If Not String.IsNullOrEmpty(sName) Then
            If sName.Contains(",") Then
                ' ' wenn "," vorhanden ist, dann ist die Reihenfolge richtig
                iIndex = sName.IndexOf("(")
                If iIndex >= 0 Then
                    sNachname = sName.Substring(0, iIndex)
                    sVorname = sName.Substring(iIndex)
                Else
                    sNachname = sName
                    sVorname = String.Empty
                End If

                ' Example: "Müller, Hans (Dr.)" gives sNachname "Müller, Hans " and sVorname
                ' "(Dr.)"; splitting at the comma yields "Hans Müller (Dr.)".
                arTemp = Split(sNachname, ",")
                If arTemp.Length > 1 Then
                    WandleNamensReihenfolge = arTemp(1).Trim() & Space(1) & arTemp(0) & Space(1) & sVorname
                Else
                    ' Reached when the comma lies only inside the bracketed part; the last word
                    ' before the bracket leads, followed by ", " and the earlier words. Example:
                    ' "Karl von Stein(a,b)" splits into Karl, von and Stein. The result starts
                    ' "Stein, " and adds "Karl ", and "von", as the last word before the surname,
                    ' moves to the front, giving "von Stein, Karl  (a,b)".
                    arTemp = Split(sNachname, " ")
                    If arTemp.Length > 1 Then
                        WandleNamensReihenfolge = arTemp(arTemp.Length - 1) & ", "
                        iAnzahl = arTemp.Length - 2
                        For iIndex = 0 To iAnzahl
                            ' "graf" and "gräfin" in any case are moved in front of the surname
                            ' rather than after the comma. A "von" followed by "der" moves both
                            ' words to the front, and the extra index increment skips "der" in the
                            ' loop.
                            If arTemp(iIndex).ToLower <> "graf" And arTemp(iIndex).ToLower <> "gräfin" And arTemp(iIndex).ToLower <> "von" Then
                                WandleNamensReihenfolge = WandleNamensReihenfolge & arTemp(iIndex) & Space(1)
                            ElseIf arTemp(iIndex).ToLower = "von" Then
                                If iIndex < arTemp.Length - 2 Then
                                    If arTemp(iIndex + 1).ToLower = "der" Then
                                        WandleNamensReihenfolge = arTemp(iIndex) & Space(1) & arTemp(iIndex + 1) & Space(1) & WandleNamensReihenfolge
                                        iIndex += 1 ' ' Index für "der" überspringen
                                    End If
                                Else
                                    WandleNamensReihenfolge = arTemp(iIndex) & Space(1) & WandleNamensReihenfolge
                                End If
                            Else
                                WandleNamensReihenfolge = arTemp(iIndex) & Space(1) & WandleNamensReihenfolge
                            End If
                        Next

                        If Not String.IsNullOrEmpty(sVorname) Then WandleNamensReihenfolge = WandleNamensReihenfolge & Space(1) & sVorname

                    Else
                        ' A single word before the bracket is returned with the bracketed part
                        ' after a space.
                        WandleNamensReihenfolge = arTemp(0) & Space(1) & sVorname
                    End If
                End If
            Else
                WandleNamensReihenfolge = sName
            End If
        End If

        ' Trim removes the trailing spaces left behind by the word loop.
        Return WandleNamensReihenfolge.Trim
    End Function

    Public Shared Function BeteiligtenartToString(ByVal Beteiligtenart As RABeteiligtenArt) As String
        ' Maps each listed RABeteiligtenArt value to its German display text; any value not listed
        ' returns Nothing.
        BeteiligtenartToString = Nothing
        Select Case Beteiligtenart
            Case RABeteiligtenArt.Alle : BeteiligtenartToString = "Alle"
            Case RABeteiligtenArt.Beschwerdegericht : BeteiligtenartToString = "Beschwerdegericht"
            Case RABeteiligtenArt.Beteiligtenvertreter : BeteiligtenartToString = "Beteiligtenvertreter"
            Case RABeteiligtenArt.Gegner : BeteiligtenartToString = "Gegner"
            Case RABeteiligtenArt.GegnerBev : BeteiligtenartToString = "Gegnerbevollmächtigter"
            Case RABeteiligtenArt.GegnerVM : BeteiligtenartToString = "Gegnerhaftplichtversicherung"
            Case RABeteiligtenArt.GegnerVRS : BeteiligtenartToString = "Gegnerrechtsschutzversicherung"
            Case RABeteiligtenArt.Instanz2 : BeteiligtenartToString = "Gericht 2. Instanz"
            Case RABeteiligtenArt.Instanz3 : BeteiligtenartToString = "Gericht 3. Instanz"
            Case RABeteiligtenArt.Instanz4 : BeteiligtenartToString = "Gericht 4. Instanz"
            Case RABeteiligtenArt.Insolvenzglaubiger : BeteiligtenartToString = "Gläubiger"
            Case RABeteiligtenArt.Insolvenzgericht : BeteiligtenartToString = "Insolvenzgericht"
            Case RABeteiligtenArt.Korrespondenz : BeteiligtenartToString = "Korrespondenz"
            Case RABeteiligtenArt.KorrespondenzBev : BeteiligtenartToString = "Korrespondenzanwalt"
            Case RABeteiligtenArt.Mandant : BeteiligtenartToString = "Mandant"
            Case RABeteiligtenArt.MandantVM : BeteiligtenartToString = "Mandantenhaftpflichtversicherung"
            Case RABeteiligtenArt.MandantPrivat : BeteiligtenartToString = "Mandant privat"
            Case RABeteiligtenArt.MandantVRS : BeteiligtenartToString = "Rechtsschutzversicherung"
            Case RABeteiligtenArt.WeitereBeteiligte : BeteiligtenartToString = "weiterer Beteiligter"
        End Select
    End Function

    Public Shared Function GetEmpfängerIndex(ByVal sSuchbegriff As String,
                                             ByVal cboAbsenderEmpfaenger As AbsenderEmpfaenger, Optional ByVal Adr As Integer = 0) As Integer

        ' Finds a recipient by stepping ListIndex through every entry so that Text shows each one.
        ' For each entry, an address match (only when Adr > 0) or a case-sensitive occurrence of
        ' sSuchbegriff in Text counts. The first entry meeting either test wins, so an earlier
        ' text match beats a later address match. Returns -1 when nothing matches.
        Dim iCurrentIndex As Integer
        Dim iResult As Integer = -1

        'Keine Zwischenspeicherung der neuen Beteiligten beim "Speichern und Übernehmen".
        'Auswahl des eben angelegten Empfängers über Text-Suche.

        iCurrentIndex = cboAbsenderEmpfaenger.ListIndex

        For iIndex As Integer = 0 To cboAbsenderEmpfaenger.ListCount - 1
            cboAbsenderEmpfaenger.ListIndex = iIndex

            If Adr > 0 AndAlso cboAbsenderEmpfaenger.Adresse(iIndex) = Adr Then
                iResult = iIndex
                Exit For
            ElseIf cboAbsenderEmpfaenger.Text.Contains(sSuchbegriff) Then
                iResult = iIndex
                Exit For
            End If
        Next
        ' Restores the selection; without this line the control would keep the matched or last
        ' visited entry.
        cboAbsenderEmpfaenger.ListIndex = iCurrentIndex
        Return iResult
    End Function
    Public Shared Function GetEmpfängerIndex(ByVal sSuchbegriff As String,
                                             ByVal cboAbsenderEmpfaenger As AbsenderEmpfaengerV2, Optional ByVal Adr As Integer = 0) As Integer

        ' Same search as the AbsenderEmpfaenger overload, for AbsenderEmpfaengerV2.
        Dim iCurrentIndex As Integer
        Dim iResult As Integer = -1

        'Keine Zwischenspeicherung der neuen Beteiligten beim "Speichern und Übernehmen".
        'Auswahl des eben angelegten Empfängers über Text-Suche.

        iCurrentIndex = cboAbsenderEmpfaenger.ListIndex

        For iIndex As Integer = 0 To cboAbsenderEmpfaenger.ListCount - 1
            cboAbsenderEmpfaenger.ListIndex = iIndex

            If Adr > 0 AndAlso cboAbsenderEmpfaenger.Adresse(iIndex) = Adr Then
                iResult = iIndex
                Exit For
            ElseIf cboAbsenderEmpfaenger.Text.Contains(sSuchbegriff) Then
                iResult = iIndex
                Exit For
            End If
        Next
        cboAbsenderEmpfaenger.ListIndex = iCurrentIndex
        Return iResult
    End Function
    Public Shared Function GetEmpfängerIndex(ByVal lAdressnummer As Integer,
                                             ByVal cboAbsenderEmpfaenger As bu.dms.ui.AbsenderEmpfaengerV2) As Integer
        ' Returns the first entry whose Adresse equals lAdressnummer without touching the
        ' selection; numbers of 0 or below return -1. Errors show the Err number and description
        ' in a message box, and the result stays -1.
        GetEmpfängerIndex = -1
        Try
            If lAdressnummer > 0 Then
                For iIndex As Integer = 0 To cboAbsenderEmpfaenger.ListCount - 1
                    If cboAbsenderEmpfaenger.Adresse(iIndex) = lAdressnummer Then
                        GetEmpfängerIndex = iIndex
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            MsgBox("Fehler " & Err.Number.ToString & ":" & Err.Description, , "GetEmpfängerIndex2")
        End Try

    End Function
    Public Shared Function GetEmpfängerIndex(ByVal lAdressnummer As Integer,
                                             ByVal cboAbsenderEmpfaenger As bu.dms.ui.AbsenderEmpfaenger) As Integer
        ' Same lookup as the V2 address overload, for AbsenderEmpfaenger.
        GetEmpfängerIndex = -1
        Try
            If lAdressnummer > 0 Then
                For iIndex As Integer = 0 To cboAbsenderEmpfaenger.ListCount - 1
                    If cboAbsenderEmpfaenger.Adresse(iIndex) = lAdressnummer Then
                        GetEmpfängerIndex = iIndex
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            MsgBox("Fehler " & Err.Number.ToString & ":" & Err.Description, , "GetEmpfängerIndex2")
        End Try

    End Function

    Public Shared Function GetEmpfängerIndexNeu(ByVal lAdressnummer As Integer,
                                             ByVal cboAbsenderEmpfaenger As bu.dms.ui.AbsenderEmpfaengerV2) As Integer
        ' Same lookup as the GetEmpfängerIndex overload taking an address number and an
        ' AbsenderEmpfaengerV2.
        GetEmpfängerIndexNeu = -1
        Try
            If lAdressnummer > 0 Then
                For iIndex As Integer = 0 To cboAbsenderEmpfaenger.ListCount - 1
                    If cboAbsenderEmpfaenger.Adresse(iIndex) = lAdressnummer Then
                        GetEmpfängerIndexNeu = iIndex
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            MsgBox("Fehler " & Err.Number.ToString & ":" & Err.Description, , "GetEmpfängerIndex2")
        End Try

    End Function

    Public Shared Sub AktualisiereParameterWennNoetig(ByVal vlNummer As Integer, ByVal vsZeichen As String, ByVal vlWert As Integer, ByVal vbAnhaengen As Boolean)
        ' The integer becomes a Boolean, any non-zero value being True, before everything is
        ' forwarded to modRA_LIB.AktualisiereParameterWennNoetig.
        Call modRA_LIB.AktualisiereParameterWennNoetig(vlNummer, vsZeichen, (vlWert <> 0), vbAnhaengen)
    End Sub
    Public Shared Function IsEBriefAktiv() As Boolean
        ' False whenever IsKomapktVersion is True. Otherwise the result is True when setting 288
        ' lacks "B" and TestRMXRunning reports True. AndAlso means TestRMXRunning, with its
        ' possible message box, runs only when "B" is absent.
        IsEBriefAktiv = False
        If Not IsKomapktVersion() Then
            IsEBriefAktiv = Not galvolin.common.ramain.RARuntime.Instance.RADat(288).Contains("B") AndAlso TestRMXRunning()
        End If
    End Function
    Public Shared Function GetDMSablageFormat() As EAkteDocumentType

        ' Reads Speicherformat from section Aktenablage of BENUTZER\GLOBAL.INI under the
        ' workstation data path. A value of 1 selects PDF; any other value, an empty value or any
        ' exception keeps IMAGE.
        GetDMSablageFormat = EAkteDocumentType.IMAGE

        Try
            Dim sFile As String = galvolin.common.ramain.RARuntime.Instance.RAAddBackSlash(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sDatPath) & "BENUTZER\GLOBAL.INI"
            If Val(galvolin.common.ramain.RARuntime.Instance.RAGetProfile("Aktenablage", "Speicherformat", "", sFile)) = 1 Then
                GetDMSablageFormat = EAkteDocumentType.PDF
            End If
        Catch
        End Try
    End Function
End Class
