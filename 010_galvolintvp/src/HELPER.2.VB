Option Explicit On
Option Strict Off

Imports Microsoft.Win32
Imports System.Security.Cryptography
Imports Selvolio.Central.Help
Imports Selvolio.Central.UI
Imports System.Text.RegularExpressions
Imports System.IO.Ports
Imports System.Drawing
Imports Selvolio.Central.Ui.Dialogs
Imports System.Runtime.InteropServices
Imports galvolin.common.ramain

Partial Public Class Helper

    Public Shared Function NewMsgTipHtml(ByVal vsText As String, ByVal captxtwahl As String) As Boolean
        Dim vsCapt As String = ConvertCaption(captxtwahl)
        Dim vsTextHtml = WrapWithHtmlHead("<p>" + vsText + "</p>", GetActualRAfontFamily(False), GetActualRAfontSize(False, False))
        Dim nAntwort As DialogButtons = MessageDialog.Show(vsTextHtml, vsCapt)
        If (nAntwort = DialogButtons.OK) Then
            Return True
        End If
        Return False
    End Function

    ' Events von html-Control weiterreichen
    Private Shared Sub NewMsg_OnLinkClicked(href As String)
        If href.Contains("Datenpool") Then
            MsgBox("In Vorbereitung.", MsgBoxStyle.OkOnly, "Datenpool+")
        End If
    End Sub

    Public Shared Function NewMsgTipHtmlmitLink(ByVal vsText As String, ByVal lz As String, ByVal l As String, ByVal s As String, ByVal captxtwahl As String) As Boolean
        Dim vsCapt As String
        Dim blDP As Boolean = False
        vsCapt = ConvertCaption(captxtwahl)
        If vsCapt.Contains("Datenpool") Then blDP = True
        Dim vsTextHtml = WrapWithHtmlHead("<p>" + vsText + "</p>" + "<p align=""left"">" + lz + "<a href=" + l + " target=""_blank"" >" + s + "</a></p>", GetActualRAfontFamily(blDP), GetActualRAfontSize(True, blDP))
        Dim nAntwort As DialogButtons = MessageDialog.Show(vsTextHtml, vsCapt)
        If (nAntwort = DialogButtons.OK) Then
            Return True
        End If
        Return False
    End Function

    Public Shared Function TestMitLink(ByVal vsText As String, ByVal l As String, ByVal s As String, ByVal captxtwahl As String) As Boolean
        Dim vsCapt As String
        vsCapt = ConvertCaption(captxtwahl)
        Dim vsTextHtml = WrapWithHtmlHead("<p>" + vsText + "</p>" + "<p align = ""left"">&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;<a href=" + l + " target=""_blank"" >" + s + "</a></p>", "Verdana", "13")
        Dim nAntwort As DialogButtons = MessageDialog.Show(vsTextHtml, vsCapt)
        If (nAntwort = DialogButtons.OK) Then
            Return True
        End If
        Return False
    End Function

    Private Shared Function WrapWithHtmlHead(sBody As String, Optional sFontFam As String = "Verdana", Optional sFontSize As String = "13") As String
        WrapWithHtmlHead = "<html><head><meta http-equiv='content-type' content='text/html; charset=utf-8'>"
        WrapWithHtmlHead = WrapWithHtmlHead + "<body style=""font-family:" + sFontFam _
                                    + ";font-size:" + sFontSize + "pt;" + """" + ">"
        WrapWithHtmlHead = WrapWithHtmlHead + sBody + "</body><head></html>"
        Return WrapWithHtmlHead
    End Function

    Private Shared Function ConvertCaption(ByVal sCapt As String) As String
        Dim sBoss As String
        Select Case sCapt
            Case "SelvolioDat.st.Hinweis"
                sBoss = "SELVOLIO Datenschnittstelle - Hinweis"
            Case "RAwordSchnst"
                sBoss = "SELVOLIO Word-Schnittstelle"
            Case "RamFrage"
                sBoss = "SELVOLIO Datenschnittstelle - Frage"
            Case "Zeile.Hinweis"
                sBoss = "Zeilenrechnung - Hinweis"
            Case "HW"
                sBoss = "Hinweis"
            Case "ePorto"
                sBoss = "E-Porto Frankierung"
            Case "wdm"
                sBoss = "Aufruf " + GetCurrentNameForWDM(WDM_Art.eWDM_kurz)
            Case "rvg"
                sBoss = "Einfügen Gebührenrechnung"
            Case "DGApp"
                sBoss = "DG Deutsche Gesetze App"
            Case "Ram-Dr/FaxNM"
                sBoss = "SELVOLIO Datenschnittstelle - Drucken/Faxen nicht möglich"
            Case "DGnv"
                sBoss = "Anwendung nicht gefunden"
            Case "kblösch"
                sBoss = "Kurzbriefe löschen"
            Case "kbübersch"
                sBoss = "Kurzbrief überschreiben"
            Case "RamKB"
                sBoss = "SELVOLIO Kurzbrief"
            Case Else
                If sCapt.StartsWith("dat.") Then
                    sBoss = "SELVOLIO Datenschnittstelle - " + sCapt.Substring(4)
                Else
                    sBoss = sCapt
                End If
        End Select
        Return sBoss
    End Function

    Public Shared Function NewHinweis(ByVal vsText As String, ByVal captxtwahl As String, Optional ByVal dialogini As String = "") As Boolean
        Dim vsCapt As String
        vsCapt = ConvertCaption(captxtwahl)
        Dim nAntwort As DialogButtons = HintDialog.Show(vsText, vsCapt, dialogini)
        If (nAntwort = DialogButtons.OK) Then
            Return True
        End If
        Return False
    End Function


    Public Shared Function NewHinweisHtml(ByVal vsText As String, ByVal captxtwahl As String, Optional ByVal dialogini As String = "") As Boolean
        Dim vsCapt As String
        vsCapt = ConvertCaption(captxtwahl)
        Dim vsTextHtml = WrapWithHtmlHead("<p>" + vsText + "</p>")
        Dim nAntwort As DialogButtons = HintDialog.Show(vsTextHtml, vsCapt, dialogini)
        If (nAntwort = DialogButtons.OK) Then
            Return True
        End If
        Return False
    End Function

    Public Shared Function NewHinweisHtmlmitLink(ByVal vsText As String, ByVal lz As String, ByVal l As String, ByVal s As String, ByVal captxtwahl As String, Optional ByVal dialogini As String = "") As Boolean
        Dim vsCapt As String
        vsCapt = ConvertCaption(captxtwahl)
        Dim vsTextHtml = WrapWithHtmlHead("<p>" + vsText + "</p>" +
                                          "<p align=""left"">" + lz + "<a href=" + l + " target=""_blank"" >" + s + "</a></p>")
        Dim nAntwort As DialogButtons = HintDialog.Show(vsTextHtml, vsCapt, dialogini)
        If (nAntwort = DialogButtons.OK) Then
            Return True
        End If
        Return False
    End Function

    Public Shared Function NewHinweisHtmlmit2Link(ByVal vsText As String, ByVal vsText2 As String, ByVal l As String, ByVal l2 As String, ByVal s As String, ByVal s2 As String, captxtwahl As String, Optional ByVal dialogini As String = "") As Boolean
        Dim vsCapt As String
        vsCapt = ConvertCaption(captxtwahl)
        Dim vsTextHtml = WrapWithHtmlHead("<p>" + vsText +
                                          "<a href=" + l + " target=""_blank"">" + s + "</a>" +
                                          vsText2 + "<a href=" + l2 + " target=""_blank"">" + s2 + "</a></p>", "Verdana;line-height: 150%", "12")

        Dim nAntwort As DialogButtons = HintDialog.Show(vsTextHtml, vsCapt, dialogini)
        If (nAntwort = DialogButtons.OK) Then
            Return True
        End If
        Return False
    End Function


    'Pfeiltasten durch Tabulator ersetzen mit Einschränkung für bestimmte Controls
    Public Shared Sub KeyUpDownC(ByVal e As System.Windows.Forms.KeyEventArgs,
                                    ByVal oForm As System.Windows.Forms.Form)
        Dim blShift As Boolean = e.Shift
        Dim blAlt As Boolean = e.Alt
        Dim blCtrl As Boolean = e.Control
        Dim blCombo As Boolean

        Try
            If Not (blAlt Or blCtrl) Then
                If Not blShift Then
                    Select Case e.KeyCode
                        Case Keys.Up
                            blCombo = (oForm.ActiveControl.GetType() = GetType(ComboBox) _
                                       Or oForm.ActiveControl.GetType() = GetType(ListBox) _
                                       Or oForm.ActiveControl.GetType() = GetType(galvolin.ui.XPCombo))
                            If Not blCombo Then
                                SendKeys.Send("(+{TAB})")
                                e.Handled = True
                            End If
                        Case Keys.Down
                            blCombo = (oForm.ActiveControl.GetType() = GetType(ComboBox) _
                                       Or oForm.ActiveControl.GetType() = GetType(ListBox) _
                                       Or oForm.ActiveControl.GetType() = GetType(galvolin.ui.XPCombo))
                            If Not blCombo Then
                                SendKeys.Send("{TAB}")
                                e.Handled = True
                            End If
                    End Select
                End If
            End If
        Catch
        End Try
    End Sub


    'bei ESC Fenster schließen
    Public Shared Function KeyEsctoAltF4(ByVal KeyAscii As Keys) As Boolean
        KeyEsctoAltF4 = False
        Select Case KeyAscii
            Case Keys.Escape
                SendKeys.SendWait("%{F4}")
                KeyEsctoAltF4 = True
        End Select
    End Function

    'bei Returntaste Wechsel zum nächsten Control (Tab)
    Public Shared Function KeyReturntotab(ByVal KeyAscii As Keys, oForm As Form) As Boolean
        Dim bbutton As Boolean
        KeyReturntotab = False
        bbutton = False
        Select Case KeyAscii
            Case Keys.Tab
            Case Keys.Return
                bbutton = False
                If Not (oForm.ActiveControl.GetType() = GetType(Button)) Then
                    bbutton = True
                    KeyReturntotab = True
                End If
                SendKeys.SendWait("{TAB}")
        End Select
    End Function


    ''' <summary>
    ''' Prüft ob ein Schlüssel in der Registry vorhanden ist
    ''' </summary>
    ''' <param name="root">der Registry Einstiegspunkt (Namespace)</param>
    ''' <param name="schlüssel">name des zu pruefenden Registry Sub-Schlüssels</param>
    ''' <returns></returns>
    Public Shared Function ExistKey(ByVal root As RegistryKey, ByVal schlüssel As String) As Boolean
        Dim gefunden As Boolean = False
        Try
            gefunden = (Not root.OpenSubKey(schlüssel, False) Is Nothing)
        Catch
        End Try
        Return gefunden
    End Function


    Public Shared Function BinIchDennInhouse() As Boolean
        Dim bIstInhouse As Boolean = False
        If AufParameterAktiv(20, 0) Then
            bIstInhouse = True
        End If
        Return bIstInhouse
    End Function

    Public Shared Function DatenpoolAktiv() As Boolean
        Return (RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath).Length <> RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath).Length)
    End Function

    'Prüfung der Mailadresse
    Public Shared Function EMailAdrOK(ByVal sMailAdresse As String) As Boolean
        Dim strPattern As String = "^([a-zA-Z0-9\-\._]+)(\@)([a-zA-Z0-9\-\.]+)(\.)([a-zA-Z]{2,4})$"
        Dim oReg As New Regex(strPattern)
        Return oReg.Match(sMailAdresse).Success
    End Function

    'Liefert eine Liste mit allen Adressen der Akte in Form EMail-Name vorname<Mailadresse>
    Public Shared Function GetEmailAdressen(ByVal oAkte As stm.clsAkte) As List(Of WerteListe)
        Dim sMailliste As New List(Of WerteListe)  'Liste mit Email aufbauen und übergeben
        Dim WLwert As WerteListe
        Dim aktbet As stm.clsAktenbeteiligter
        Dim oAdr As stm.AdressenClass
        Dim oAdresse As stm.Adresse = Nothing
        Dim sNameKomplett As String   'Name des Beteiligten
        Dim sMailadresse As String     'Mailadresse
        Dim bAdressenMal As Boolean = True
        Dim bVertreterAdresse As Boolean
        Dim sNummerListe As String
        Dim sBeteiligter As String 'Adressnummer des Beteiligten

        Dim sVertreteradresse As String
        Dim sAnspAdresse As String
        Dim sAnspName As String
        Dim sAnspMail As String
        Dim iAnspAdresse As Integer
        Dim sVertreterBez As String

        If oAkte Is Nothing OrElse Val(oAkte.sAktennummer) <= 0 Then Return sMailliste

        oAdr = New stm.AdressenClass

        For Each aktbet In oAkte.colAktenbeteiligte
            If aktbet IsNot Nothing AndAlso (Val(aktbet.lAdressnummer) > 0) Then
                sBeteiligter = aktbet.lAdressnummer.ToString
                If bAdressenMal Then
                    oAdr.GetAdresse(sBeteiligter, oAdresse, "", "", True, False)   'True: mit Ansprechpartnern!!
                    sNameKomplett = oAdresse.Vor_Nachname
                    bVertreterAdresse = False
                    sVertreteradresse = oAdresse.Ver
                    If Not String.IsNullOrEmpty(sVertreteradresse) Then
                        'Verhindern von Endlosschleife bei Zirkelverweis:
                        sNummerListe = "#" + sBeteiligter + "#" 'zuerst den eigentlichen (ersetzten) Beteiligten...
                        While sVertreteradresse.StartsWith("A")
                            sVertreteradresse = sVertreteradresse.Substring(1)
                            If Not sNummerListe.Contains("#" + sVertreteradresse + "#") Then
                                sNummerListe = sNummerListe + sVertreteradresse + "#"
                                sBeteiligter = sVertreteradresse
                                oAdr.GetAdresse(sBeteiligter, oAdresse, "", "", True, False)   'True: mit Ansprechpartnern!!
                                bVertreterAdresse = True
                                sVertreteradresse = oAdresse.Ver
                                If Not String.IsNullOrEmpty(sVertreteradresse) Then Continue While
                            Else
                                sBeteiligter = Mid(sNummerListe, 2, InStr(2, sNummerListe, "#") - 2)
                                NewMsgTip("Bei den Vertreteradressen liegt ein Zirkelverweis vor!" + vbCr +
                                          "Es wird die ursprüngliche Adresse (Nr. " + sBeteiligter + ") verwendet.", "Lies E-Mail Adressen")
                                oAdr.GetAdresse(sBeteiligter, oAdresse, "", "", True, False)   'True: mit Ansprechpartnern!!
                                bVertreterAdresse = False
                            End If
                            Exit While
                        End While
                    End If
                Else
                    bVertreterAdresse = False
                    oAdr.GetAdresse(sBeteiligter, oAdresse, "", "", False, True)   'Kein Nur_Anspartner!!
                    sNameKomplett = oAdresse.Vor_Nachname
                End If
                If oAdresse.MAIL IsNot Nothing Or bAdressenMal Then
                    If oAdresse.MAIL <> String.Empty Then
                        If bVertreterAdresse Then
                            sVertreterBez = " (Vertreter: " & oAdresse.Vor_Nachname & ")"
                        Else
                            sVertreterBez = String.Empty
                        End If
                        sMailadresse = sNameKomplett & Space(1) & "<" & oAdresse.MAIL & ">" & sVertreterBez
                        WLwert = New WerteListe(sMailadresse, oAdresse.MAIL, 0, 0)
                        sMailliste.Add(WLwert)
                    End If

                    If oAdresse.colAnsprechpartner.Count > 0 Then
                        If bVertreterAdresse Then sVertreterBez = " Vertreter" Else sVertreterBez = String.Empty

                        For Each oAnspartner As stm.clsAnsprechpartner In oAdresse.colAnsprechpartner
                            Try
                                iAnspAdresse = oAnspartner.lAdressnummer
                            Catch
                                iAnspAdresse = 0
                            End Try
                            If iAnspAdresse > 0 Then
                                sAnspMail = Nothing
                                sAnspAdresse = iAnspAdresse.ToString
                                sAnspName = GetAnsprechpartnerAusAdresse(sAnspAdresse, Nothing, sAnspMail, Nothing)
                            Else
                                sAnspName = oAnspartner.sAnrede & Space(1) & oAnspartner.sVorname & Space(1) & oAnspartner.sNachname
                                sAnspMail = oAnspartner.E_Mail
                            End If
                            If Not String.IsNullOrEmpty(sAnspMail) Then
                                WLwert = New WerteListe(sNameKomplett & Space(1) & "<" & sAnspMail & "> (Ansprechpartner" & sVertreterBez & ": " & sAnspName & ")", sAnspMail, 0, 0)
                                WLwert.sWert = WLwert.sWert.Replace(Space(2), Space(1)).Trim
                                sMailliste.Add(WLwert)
                            End If
                        Next
                    End If
                End If
            End If
        Next

        Return sMailliste
    End Function


    Public Shared Function FileInUse(ByVal sFile As String) As Boolean
        FileInUse = False
        Try
            System.IO.File.OpenWrite(sFile).Close()
            System.IO.File.Delete(sFile)
        Catch ex As Exception
            FileInUse = True
        End Try
    End Function


    Public Shared Function IstRAEPostOK() As Boolean
        Dim bRMxDocMan As Boolean = False
        If RARuntime.Instance.RARMXStatus <> 0 Then
            bRMxDocMan = True
        End If
        Return bRMxDocMan
    End Function

    Public Shared Function NBGibBeteilErgaenzung(ByVal vSBeteilig As String) As String
        Dim sgibBeteil = String.Empty
        If Not String.IsNullOrEmpty(vSBeteilig) Then
            If Not vSBeteilig.Contains("N.N.") Then ' nur wenn kein N.N.
                sgibBeteil = "(" + vSBeteilig + ")"
            End If
        End If
        Return sgibBeteil
    End Function
    Public Shared Function BetterFileCopy(ByVal vsSource As String, ByVal vsDest As String) As Integer
        'Return 0 if successful, else Err.Number
        BetterFileCopy = 0
        Try
            If Len(vsSource) Then
                IO.File.Copy(vsSource, vsDest, True)
            End If
        Catch ex As Exception
            BetterFileCopy = Err.Number
        End Try
    End Function
    Public Shared Function GetPathName(ByVal filename As String) As String
        Dim intPos As Integer
        intPos = InStrRev(filename, "\")
        If intPos = 0 Then
            GetPathName = "\"
        Else
            GetPathName = Left(filename, intPos)
        End If
    End Function

    ' Copy TimeStamp LastAccessTime from Original-File to Copy
    Public Shared Sub CopyTimeStamp(ByVal sOriginal As String, ByVal sZiel As String)
        Try
            Dim fiOrig As New IO.FileInfo(sOriginal)

            If fiOrig IsNot Nothing Then
                Dim dtTimeStamp As DateTime
                If fiOrig.Exists Then
                    dtTimeStamp = fiOrig.LastAccessTime
                End If

                Dim fiZiel As New IO.FileInfo(sZiel)
                If fiZiel IsNot Nothing Then
                    If fiZiel.Exists Then
                        fiZiel.LastAccessTime = dtTimeStamp
                    End If
                End If
            End If
        Catch
            modMain.GenerateError("CopyTimeStamp")
        End Try
    End Sub

    ''' <summary>
    ''' Ermittelt, welcher Sachbearbeiter in einer Akte verzeichnet ist
    ''' </summary>
    ''' <param name="sAktenNr">die Aktennummer der Akte, welche gelesen werden soll</param>
    ''' <param name="oXPTrace">Objekt, wegen Trace</param>
    ''' <returns>Das ermittelte Kürzel oder auch Nothing, wenn die Akte
    ''' nicht gefunden wird.</returns>
    Public Shared Function GetAktensachbearbeiter(ByVal sAktenNr As String, ByVal oXPTrace As common.xptrace.XPTrace) As String
        Dim sResult As String = Nothing
        Try
            If (oXPTrace.RADebugFlag(common.contracts.XPtraceSysDebug.Params)) Then
                oXPTrace.Monitor("GetAktenSB")
            End If
            If (Not String.IsNullOrEmpty(sAktenNr)) Then
                If oXPTrace.RADebugFlag() Then
                    oXPTrace.Monitor("GetAktenSB", "Aktennummer = " + sAktenNr)
                End If
                Dim oAkte As stm.clsAkte
                If AufParameterAktiv(20365, 0) Then
                    Dim oAkten = New AktenLesenMitVertrauensstellung() With {.NurAktendatenLesen = True}
                    oAkte = oAkten.GetAkte(sAktenNr)
                Else
                    Dim oAkten As New stm.clsAktenroutinen
                    oAkte = oAkten.getakte_net(sAktenNr, &H7F, False)
                End If
                If oAkte IsNot Nothing Then
                    sResult = oAkte.sAktensachbearbeiter
                End If
                If oAkte IsNot Nothing Then
                    oAkte = Nothing
                End If
            Else
                If oXPTrace.RADebugFlag() Then
                    oXPTrace.Monitor("GetAktenSB", "keine Aktennummer")
                End If
            End If
            If oXPTrace.RADebugFlag(common.contracts.XPtraceSysDebug.result) Then
                oXPTrace.Monitor("GetAktenSB", "Ergebnis: " + sResult)
            End If
        Catch ex As Exception
            'Bei Fehler: Standard = Nothing
        End Try
        Return sResult
    End Function

    ''' <summary>
    ''' Liefert einen Filepath einer temporären, leeren Datei
    ''' </summary>
    ''' <param name="sExtension">Default = Null. Mit der optionalen Extension erstellt die Funktion 
    ''' anstatt einer *.tmp eine vom Anwender vorgegebene Extension. Der Punkt kann mit oder ohne
    ''' eingegeben werden.</param>
    ''' <returns>Der Filepath der temporären Datei.</returns>
    Public Shared Function GetTempFile(Optional sExtension As String = Nothing) As String
        Dim sResult As String
        Dim zFile As IO.FileStream = Nothing
        sResult = IO.Path.GetTempFileName()
        If sExtension Is Nothing Then Return sResult
        If Not sExtension.StartsWith(".") Then sExtension = "." + sExtension
        Dim sExtFile As String = IO.Path.GetDirectoryName(sResult) + IO.Path.DirectorySeparatorChar +
                                 IO.Path.GetFileNameWithoutExtension(sResult) + sExtension
        Try
            IO.File.Delete(sResult)
        Catch ex As Exception
        End Try
        Try
            zFile = IO.File.Create(sExtFile)
            If zFile IsNot Nothing Then zFile.Close()
        Catch ex As Exception
        End Try
        If zFile IsNot Nothing Then zFile.Dispose()

        sResult = sExtFile

        Return sResult
    End Function


    Public Shared Function GetTempFileEx(ByVal [extension] As String) As String

        Try
            Dim uid As String = Guid.NewGuid.ToString("N").ToUpper '32 Characters
            If String.IsNullOrEmpty([extension]) = False Then
                If [extension].StartsWith(".") = False Then
                    [extension] = "." & [extension]
                End If
                Return IO.Path.Combine(IO.Path.GetTempPath(), uid & [extension])
            Else
                Throw New Exception("extension is nmissing")
            End If
        Catch ex As Exception
            Throw New Exception("error: " & ex.Message)
        End Try

    End Function


    Public Shared Function GetDatPathReadOnly(ByVal subFolderName As String) As String
        If String.IsNullOrEmpty(subFolderName) Then
            Return RARuntime.Instance.RAPlatz.WorkingDatPath
        End If

        Dim nurarbeitsverzeichnisse As New List(Of String) From {"benutzer", "mas", "standard", "text"}

        If nurarbeitsverzeichnisse.Contains(subFolderName.ToLower) Then
            Return IO.Path.Combine(RARuntime.Instance.RAPlatz.WorkingDatPath, subFolderName.ToLower)
        Else
            Return IO.Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, subFolderName.ToLower)
        End If
    End Function

    Public Shared Function GetPoolPathReadOnly(ByVal subFolderName As String) As String
        If String.IsNullOrEmpty(subFolderName) Then
            Return RARuntime.Instance.RAPlatz.WorkingPoolPath
        End If

        Dim nurarbeitsverzeichnisse As New List(Of String) From {"benutzer", "mas", "standard", "text"}

        If nurarbeitsverzeichnisse.Contains(subFolderName.ToLower) Then
            Return IO.Path.Combine(RARuntime.Instance.RAPlatz.WorkingPoolPath, subFolderName.ToLower)
        Else
            Return IO.Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, subFolderName.ToLower)
        End If
    End Function


    'Gibt die Textbreite in Pixel wieder; bei Übergabe einer Schriftart wird die Breite bezogen auf diese 
    'Schrift zurückgegeben, ansonsten ist die Standardschrift einer TextBox gemeint
    Public Shared Function TextWidth(ByVal sText As String, Optional ByVal oFont As Font = Nothing) As Integer
        Dim oTextbox As New TextBox
        Dim oSize As SizeF
        If oFont Is Nothing Then
            oFont = New Font(oTextbox.Font, FontStyle.Regular)
        End If
        oSize = Graphics.FromHwnd(oTextbox.Handle).MeasureString(sText, oFont, My.Computer.Screen.WorkingArea.Width, StringFormat.GenericTypographic)
        Return CInt(oSize.Width)
    End Function

    <Obsolete("Überflüssig: XP Betriebssystem nicht mehr möglich.")>
    Public Shared Function IsXP() As Boolean
        Return False
    End Function

    <Obsolete("Überflüssig: XP Betriebssystem nicht mehr möglich.")>
    Public Shared Function AktenNummerOKunterXP(ByVal oCtrl As galvolin.stm.ui.XPAktenNr) As Boolean
        Return False
    End Function


    Public Shared Function GetRelativeRAPfad(ByVal sFilepath As String, Optional ByVal bWithoutExtension As Boolean = False) As String
        Dim sResultPath As String
        'Absolutpfad in relativen umwandeln:
        'H-Laufwerkspfad entfernen, falls der vorkommt
        If sFilepath.ToLower.StartsWith(RARuntime.Instance.RAPlatz.sDatPath.ToLower) Then
            sResultPath = sFilepath.ToLower.Replace(RARuntime.Instance.RAPlatz.sDatPath.ToLower, String.Empty)
        Else
            sResultPath = sFilepath
        End If
        If sResultPath.StartsWith(IO.Path.DirectorySeparatorChar) Then
            sResultPath = sResultPath.Remove(0, 1)
        End If
        If bWithoutExtension Then
            If IO.Path.HasExtension(sResultPath) Then
                Dim sExt As String = IO.Path.GetExtension(sResultPath)
                If Not sExt.StartsWith(".") Then sExt = "." + sExt
                Dim nLastPoint As Integer = sResultPath.LastIndexOf(sExt)
                sResultPath = sResultPath.Substring(0, nLastPoint)
            End If
        End If
        Return sResultPath
    End Function

    Public Shared Function GetUstNr() As String
        Dim ss As String, FN As String
        With RARuntime.Instance
            FN = .RAAddBackSlash(.RAPlatz.sPoolPath) + "benutzer\32bilanz.ini"
            ss = .RAGetProfile("UVA", "Steuernr", "", FN)
            If Len(ss) = 0 Then ss = .RAGetProfile("UVA", "UStIdNr", "", FN)
        End With
        If Len(ss) = 0 Then ss = " "
        Return ss
    End Function

    Public Shared Function GibMaximaleAnzahlUnterakten() As Integer
        If RARuntime.Instance.RAbWelcherKonvertierungsStand(common.contracts.Konvertierungsstand.AkteAuf6Stellen) _
          Or AufParameterAktiv(69, 0) Then
            GibMaximaleAnzahlUnterakten = 99
        Else
            GibMaximaleAnzahlUnterakten = 9
        End If
    End Function

    ''' <summary>
    ''' Liefert zum Inhalt des Strings vsAktenNr den Inhalt des Aktennummernfelds, und zwar
    ''' mit Unteraktennummer, wenn vorhanden.
    ''' </summary>
    ''' <param name="vsAktenNr"></param>
    ''' <returns></returns>
    ''' <remarks>Arbeitet nicht richtig, wenn Unterakten mit Text enthalten 
    ''' sind/größer als 9</remarks>
    Public Shared Function SepariereAktennummer(ByVal vsAktenNr As String) As String
        Dim stemp As String
        Dim lstart As Integer
        Dim lstelle As Integer
        Dim sneu As String

        Try
            lstart = InStrRev(vsAktenNr, "/")
            If lstart Then
                lstelle = InStr(vsAktenNr, "-")
                If lstelle Then
                    If GibMaximaleAnzahlUnterakten() = 99 Then
                        stemp = Left(vsAktenNr, lstelle + 2)  '09 bis 99 Unterakten
                        If Not IsNumeric(Right(stemp, 1)) Then
                            stemp = Left(vsAktenNr, lstelle + 1)
                        End If
                        sneu = stemp
                    Else
                        sneu = Left(vsAktenNr, lstelle + 1)
                    End If
                Else
                    sneu = Left(vsAktenNr, lstart + 2)
                End If
            Else
                sneu = vsAktenNr
            End If
        Catch ex As Exception
            sneu = vsAktenNr
        End Try
        Return sneu
    End Function

    Public Shared Function LaufUnterRMX() As Boolean
        Dim bResult As Boolean
        With RARuntime.Instance
            bResult = ((CInt(.RARMXStatus) And CInt(RARMXStatus.RARMX)) = CInt(RARMXStatus.RARMX) _
                Or (CInt(.RARMXStatus) And CInt(RARMXStatus.RARMX)) = CInt(RARMXStatus.RARMX))
        End With
        Return bResult
    End Function

    Public Shared Function IsRM6Installed() As Boolean
        Dim bResult As Boolean
        bResult = IO.File.Exists(RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sNetRAPath) + "Winexe\RA96.exe")
        Return bResult
    End Function

End Class
