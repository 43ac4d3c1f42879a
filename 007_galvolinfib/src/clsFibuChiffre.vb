Option Explicit On
Option Strict On

Imports galvolin.common.ramain
Imports Selvolio.Central.Ui.Dialogs
Public Class clsFibuChiffre
#Region "Fields"
       Private gbChiffreOK As Boolean
       Private gbChiffreCancel As Boolean

       Private _ChiffreTyp As common.FibuChiffre.WelcheChiffre
       Private _Chiffre As String

       Private traceMsg As String = ""
       Private IsTraceDebug As Boolean = False

       Private _AlternativerPoolPath As String

#End Region

       ''' <summary>
       ''' Prüft die Chiffre
       ''' </summary>
       ''' <param name="WelcheChiffre">common.FibuChiffre.WelcheChiffre</param>
       ''' <param name="bMitmeldung">Beim Falschanmeldung wird MsgBox "Falsche Chiffre" angezeigt.</param>
       ''' <returns></returns>
       ''' <remarks></remarks>
       Public Function FibuChiffre(ByVal WelcheChiffre As common.FibuChiffre.WelcheChiffre, ByVal bMitmeldung As Boolean) As Boolean

           If Not FibuChiffre(WelcheChiffre) Then
               If gbChiffreCancel Then
                   gbChiffreCancel = False
                   FibuChiffre = False
               Else
                   If bMitmeldung Then MsgBox("Falsche Chiffre", MsgBoxStyle.Critical, "Chiffreprüfung")
                   FibuChiffre = False
               End If
           Else
               Return True
           End If

       End Function

       ''' <summary>
       ''' Prüft die Chiffre
       ''' </summary>
       ''' <param name="WelcheChiffre">common.FibuChiffre</param>
       ''' <returns></returns>
       ''' <remarks></remarks>
       Public Function FibuChiffre(ByVal WelcheChiffre As common.FibuChiffre.WelcheChiffre) As Boolean

           If gbChiffreOK And WelcheChiffre <> common.FibuChiffre.WelcheChiffre.RAeinrech Then
               Return True
           End If


           If WelcheChiffre = common.FibuChiffre.WelcheChiffre.RABuch Then
               Dim procID As String = Guid.NewGuid().ToString
               Try
                   Dim retObj As Management.ManagementObject
                   Dim query As New System.Management.ManagementObjectSearcher("select ProcessId from Win32_Process where Name='32ra.exe'")
                   Dim procs As System.Management.ManagementObjectCollection = query.Get()
                   For Each retObj In procs
                       procID = CType(retObj("ProcessId"), UInteger).ToString()
                   Next
               Catch ex As Exception
               End Try

               ' File BuchChiffre.txt einlesen. Wenn zu dieser Processid schon einmal abgefragt, wird die Chiffreabfrage übersprungen.
               Try
                   Dim bCorrectProzess As Boolean = False
                   Dim lines() As String = System.IO.File.ReadAllLines(RARuntime.Instance.RATempPath & "\\BuchChiffre.txt")
                   If lines.Count = 0 Then Throw New Exception("Leere Datei")

                   For Each line As String In lines

                       If line.StartsWith("procID") Then
                           If line.EndsWith(procID) Then
                               bCorrectProzess = True
                           Else
                               Throw New Exception("Die ProzessID ist nicht mehr korrekt")
                           End If
                       ElseIf line.StartsWith("pool:") Then
                           If Not line.EndsWith(RARuntime.Instance.RAPlatz.sPoolPath.ToLower) Then
                               Throw New Exception("Poolwechsel")
                           End If
                       ElseIf line.StartsWith("BuchChiffre") And bCorrectProzess Then
                           If line.EndsWith("True") Then
                               Return True
                           Else
                               Throw New Exception("Die Chiffre wurde nicht korrekt eingegeben")
                           End If
                       End If

                   Next

               Catch ex As Exception
                   Dim sw As New System.IO.StreamWriter(RARuntime.Instance.RATempPath & "\\BuchChiffre.txt")

                   If zugangstest(common.FibuChiffre.WelcheChiffre.RABuch) Then
                       sw.Write("procID: " & procID & vbNewLine & "pool: " & RARuntime.Instance.RAPlatz.sPoolPath.ToLower & vbNewLine & "BuchChiffre: True")
                       sw.Close()
                       Return True
                   Else
                       sw.Write("procID: " & procID & vbNewLine & "pool: " & RARuntime.Instance.RAPlatz.sPoolPath.ToLower & vbNewLine & "BuchChiffre: False")
                       sw.Close()
                       Return False
                   End If

               End Try


           End If


           If WelcheChiffre = common.FibuChiffre.WelcheChiffre.RALohn Then

               Dim retObj As Management.ManagementObject
               Dim query As New Management.ManagementObjectSearcher("select ProcessId from Win32_Process where Name='32ra.exe'")
               Dim procs As Management.ManagementObjectCollection = query.Get()
               Dim procID As String = ""
               For Each retObj In procs
                   procID = CType(retObj("ProcessId"), UInteger).ToString()
               Next


               ' File lohnChiffre.txt einlesen. Wenn zu dieser Processid schon einmal abgefragt, wird die Chiffreabfrage übersprungen.
               Try
                   Dim bCorrectProzess As Boolean = False
                   Dim lines() As String = System.IO.File.ReadAllLines(RARuntime.Instance.RATempPath & "\\lohnChiffre.txt")
                   If lines.Count = 0 Then Throw New Exception("Leere Datei")

                   For Each line As String In lines

                       If line.StartsWith("procID") Then
                           If line.EndsWith(procID) Then
                               bCorrectProzess = True
                           Else
                               Throw New Exception("Die ProzessID ist nicht mehr korrekt")
                           End If
                       ElseIf line.StartsWith("pool:") Then
                           If Not line.EndsWith(RARuntime.Instance.RAPlatz.sPoolPath.ToLower) Then Throw New Exception("Poolwechsel")

                       ElseIf line.StartsWith("LohnChiffre") And bCorrectProzess Then
                           If line.EndsWith("True") Then
                               Return True
                           Else
                               Throw New Exception("Die Chiffre wurde nicht korrekt eingegeben")
                           End If
                       End If

                   Next

               Catch ex As Exception
                   Dim sw As New System.IO.StreamWriter(RARuntime.Instance.RATempPath & "\\lohnChiffre.txt")

                   If zugangstest(common.FibuChiffre.WelcheChiffre.RALohn) Then
                       sw.Write("procID: " & procID & vbNewLine & "pool: " & RARuntime.Instance.RAPlatz.sPoolPath.ToLower & vbNewLine & "LohnChiffre: True")
                       sw.Close()
                       Return True
                   End If
                   sw.Write("procID: " & procID & vbNewLine & "pool: " & RARuntime.Instance.RAPlatz.sPoolPath.ToLower & vbNewLine & "LohnChiffre: False")
                   sw.Close()
                   Return False
               End Try
           End If

           If WelcheChiffre = common.FibuChiffre.WelcheChiffre.RAeinrech Then
               If RARuntime.Instance.RADat(49).Length > 0 Then
                   Return zugangstest(common.FibuChiffre.WelcheChiffre.RAeinrech)
               Else
                   If RARuntime.Instance.RADat(157).Length <> 0 Then
                       gbChiffreOK = zugangstest(common.FibuChiffre.WelcheChiffre.RABuch)
                       Return gbChiffreOK
                   End If
               End If
           End If

           If WelcheChiffre = common.FibuChiffre.WelcheChiffre.RABuch Then
               If RARuntime.Instance.RADat(157).Length > 0 Then
                   gbChiffreOK = zugangstest(common.FibuChiffre.WelcheChiffre.RABuch)
                   Return gbChiffreOK
               Else
                   gbChiffreOK = zugangstest(common.FibuChiffre.WelcheChiffre.RAEnter)
                   Return gbChiffreOK

               End If
           ElseIf WelcheChiffre = common.FibuChiffre.WelcheChiffre.RAEnter Then

               If zugangstest(common.FibuChiffre.WelcheChiffre.RAEnter) Then
                   gbChiffreOK = True
                   Return gbChiffreOK
               Else
                   Return False
               End If
           Else
               If RARuntime.Instance.RADat(49).Length > 0 Then
                   Return zugangstest(common.FibuChiffre.WelcheChiffre.RAeinrech)
               ElseIf RARuntime.Instance.RADat(157).Length > 0 Then
                   Return zugangstest(common.FibuChiffre.WelcheChiffre.RABuch)
               Else
                   If zugangstest(common.FibuChiffre.WelcheChiffre.RAEnter) Then
                       gbChiffreOK = True
                       Return gbChiffreOK
                   Else
                       Return False
                   End If
               End If
           End If

       End Function

       ''' <summary>
       ''' Teste, ob Chiffre vorhanden. Ja->Chiffre aufrufen, nach Eingabe zurückgeben in OUT.
       ''' </summary>
       ''' <param name="WelcheChiffre">Welche Funktion</param>
       ''' <returns>BOOLEAN : TRUE (Chiffre OK)  FALSE (Chiffre falsch)</returns>
       ''' <remarks></remarks>
       Public Function zugangstest(ByVal WelcheChiffre As common.FibuChiffre.WelcheChiffre) As Boolean
           Dim iFunktionsnummer As Integer
           Dim sChiffre As String
           Dim sFunk_drucken As String = String.Empty
           Dim sTitel As String = String.Empty

           Select Case WelcheChiffre
               Case common.FibuChiffre.WelcheChiffre.RAEnter
                   iFunktionsnummer = 53
                   sTitel = "Allgemein"
               Case common.FibuChiffre.WelcheChiffre.RABuch
                   iFunktionsnummer = 157
                   sTitel = "Buchhaltung"
               Case common.FibuChiffre.WelcheChiffre.RAeinrech
                   iFunktionsnummer = 49
                   sTitel = "E/Ü-Rechnung"
               Case common.FibuChiffre.WelcheChiffre.RALohn
                   sTitel = "Lohnprogramm"
               Case common.FibuChiffre.WelcheChiffre.Notarprogramm
                   sTitel = "Notarprogramm"
               Case common.FibuChiffre.WelcheChiffre.Verwalter
                   sTitel = "Verwalter"
                   iFunktionsnummer = 294
               Case common.FibuChiffre.WelcheChiffre.Programm
                   sTitel = "Programm"
                   iFunktionsnummer = 45
           End Select


           If iFunktionsnummer > 0 Then

               If Not String.IsNullOrEmpty(_AlternativerPoolPath) Then
                   RARuntime.Instance.RADatDollarEx(iFunktionsnummer, sFunk_drucken, _AlternativerPoolPath)
                   sFunk_drucken = sFunk_drucken.Replace(vbNullChar, String.Empty)
               Else
                   sFunk_drucken = RARuntime.Instance.RADatDollar(iFunktionsnummer).Replace(vbNullChar, String.Empty)
               End If
               If WelcheChiffre = common.FibuChiffre.WelcheChiffre.RAEnter And (sFunk_drucken = "0") Then
                   Return True
               End If
           End If
           sChiffre = sFunk_drucken.Trim
           If RARuntime.Instance.RADatDollar(173).Contains("C") Then
               Return True
           End If
           If WelcheChiffre <> common.FibuChiffre.WelcheChiffre.RALohn Then
               sChiffre = Get_Lohnchiffre(sFunk_drucken)
           Else
               sChiffre = RARuntime.Instance.RADatDollar(200)
           End If

           If sChiffre.Length = 0 And WelcheChiffre <> common.FibuChiffre.WelcheChiffre.RAEnter Then
               Return True
           End If
           _ChiffreTyp = WelcheChiffre
           _Chiffre = sChiffre

           Return chiffreneingabeNeu(sTitel)
       End Function
       ''' <summary>
       ''' Chiffre von Lohn nach Fibu
       ''' </summary>
       ''' <param name="chiffre"></param>
       ''' <returns></returns>
       ''' <remarks></remarks>
       Private Function Get_Lohnchiffre(ByVal chiffre As String) As String
           Get_Lohnchiffre = chausneu(chiffre, 2)
           If Left(Get_Lohnchiffre, 1) = "*" Then
               Get_Lohnchiffre = Mid(Get_Lohnchiffre, 2)
           End If

       End Function

       Private Function Check_Chiffre(ByVal Chiffreeingabe As String) As Boolean

           Dim TempChiffre As String = _Chiffre

           Write_TraceProtokol("Check_Chiffre_IN",
                               "Chiffreeingabe=" & Chiffreeingabe,
                               "_ChiffreTyp=" & _ChiffreTyp.ToString,
                               "")


           If Chiffreeingabe.Length < 3 And _ChiffreTyp = common.FibuChiffre.WelcheChiffre.RAEnter And TempChiffre.Length = 0 Then
               If Chiffreeingabe = DateAndTime.Day(Now).ToString("00") Then
                   Return True
               End If
               GoTo l_einsprungallgemein
           End If


           If _ChiffreTyp = common.FibuChiffre.WelcheChiffre.Programm And TempChiffre.Trim = Chiffreeingabe.Trim Then
               Return True
           End If

           If Chiffreeingabe.Length < 2 Then Return False
           TempChiffre = StrReverse(TempChiffre)
           Write_TraceProtokol("Check_Chiffre",
                               "TempChiffre(StrReverse)=" & TempChiffre, "", "")
           If TempChiffre.Trim = Chiffreeingabe.Trim Then
               GoTo l_Chiffre_war_korrekt
           End If

l_einsprungallgemein:
           Write_TraceProtokol("Check_Chiffre-einsprungallgemein", "TempChiffre=" & TempChiffre, "", "")
           If _ChiffreTyp = common.FibuChiffre.WelcheChiffre.RAEnter Then
               TempChiffre = RARuntime.Instance.RADatDollar(157).Replace(vbNullChar, String.Empty)
               Write_TraceProtokol("Check_Chiffre-allgemein", "TempChiffre(157)=" & TempChiffre, "", "")
               TempChiffre = chausneu(TempChiffre, 2)
               Write_TraceProtokol("Check_Chiffre-allgemein", "TempChiffre(chausneu)=" & TempChiffre, "", "")
               If Left(TempChiffre, 1) = "*" Then TempChiffre = Mid(TempChiffre, 2)
               TempChiffre = StrReverse(TempChiffre)
               Write_TraceProtokol("Check_Chiffre-allgemein",
                                   "TempChiffre(strReverse)=" & TempChiffre,
                                   "Chiffreeingabe=" & Chiffreeingabe,
                                   "")
               If TempChiffre.Trim = Chiffreeingabe.Trim And TempChiffre.Trim.Length > 0 Then
                   Return True
               End If
           End If

           If _ChiffreTyp = common.FibuChiffre.WelcheChiffre.RABuch Or _ChiffreTyp = common.FibuChiffre.WelcheChiffre.RAEnter Then
               TempChiffre = RARuntime.Instance.RADatDollar(49).Replace(vbNullChar, String.Empty)
               Write_TraceProtokol("Check_Chiffre-Buch_Or_allgemein", "TempChiffre(49)=" & TempChiffre, "", "")
               TempChiffre = chausneu(TempChiffre, 2)
               Write_TraceProtokol("Check_Chiffre-Buch_Or_allgemein", "TempChiffre(chausneu)=" & TempChiffre, "", "")
               If Left(TempChiffre, 1) = "*" Then TempChiffre = Mid(TempChiffre, 2)
               TempChiffre = StrReverse(TempChiffre)
               Write_TraceProtokol("Check_Chiffre-Buch_Or_allgemein",
                                   "TempChiffre(strReverse)=" & TempChiffre,
                                   "Chiffreeingabe=" & Chiffreeingabe,
                                   "")
               If TempChiffre.Trim = Chiffreeingabe.Trim And TempChiffre.Trim.Length > 0 Then
                   Return True
               End If
           End If


           If _ChiffreTyp = common.FibuChiffre.WelcheChiffre.RABuch Or _ChiffreTyp = common.FibuChiffre.WelcheChiffre.RAeinrech Then
               Write_Protokol(Chiffreeingabe)
           End If


           Write_TraceProtokol("Check_Chiffre-OUT-False",
                               "_ChiffreTyp=" & _ChiffreTyp.ToString,
                               "Chiffreeingabe=" & Chiffreeingabe,
                               "TempChiffre=" & TempChiffre)


           Return False

l_Chiffre_war_korrekt:

           Write_TraceProtokol("Check_Chiffre-OUT-True",
                               "_ChiffreTyp=" & _ChiffreTyp.ToString,
                               "Chiffreeingabe=" & Chiffreeingabe,
                               "")

           Return True

       End Function

       Private Sub Write_Protokol(ByVal Chiffre As String)
           Dim LogStr As String = ""
           Dim cCrypto As New common.ramain.RAclsCrypto

           Dim strArt As String = ""
           Select Case _ChiffreTyp
               Case common.FibuChiffre.WelcheChiffre.RAEnter
                   strArt = "Allgemein"
               Case common.FibuChiffre.WelcheChiffre.RABuch
                   strArt = "Buchhaltung"
               Case common.FibuChiffre.WelcheChiffre.RAeinrech
                   strArt = "EÜ"
           End Select

           Try
               LogStr = DateAndTime.Today.ToShortDateString & " " & DateAndTime.Now.ToShortTimeString & "|" & RARuntime.Instance.RABenutzer.sName & "|" & Chiffre & "|" & strArt
               LogStr = cCrypto.EncryptString(LogStr, "s#e#c#r#e#t", False) & vbCrLf

               Dim sFilename As String = System.IO.Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "LOGFILES\CH" & Today.Year.ToString & ".log")

               Using sw As New System.IO.StreamWriter(sFilename, True)
                   sw.Write(LogStr)
               End Using

           Catch ex As Exception
               If RARuntime.Instance.RADat(270).Contains("ERR") Then
                   MessageBox.Show(ex.ToString())
               End If
           End Try


       End Sub

       Private Sub Write_TraceProtokol(ByVal Functionname As String, ByVal Value1 As String, ByVal Value2 As String, ByVal Value3 As String, Optional ByVal toWriteTrace As Boolean = False)
           Dim TrennZeichen As String = "|"
           traceMsg &= vbCrLf &
           Functionname &
           If(Value1.Length > 0, TrennZeichen & Value1, "") &
           "|" &
           If(Value2.Length > 0, TrennZeichen & Value2, "") & If(Value3.Length > 0, TrennZeichen & Value3, "")


           If toWriteTrace Then
               Try
                   Dim sFilename As String = System.IO.Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "LOGFILES\CHProt" & Today.ToShortDateString & ".log")

                   traceMsg = RARuntime.Instance.RABenutzer.sName & " " & Today.ToShortDateString & " " & Today.ToShortTimeString & traceMsg & vbCrLf

                   Using sw As New System.IO.StreamWriter(sFilename, True)
                       sw.Write(traceMsg)
                   End Using
                   traceMsg = ""

               Catch ex As Exception
                   If RARuntime.Instance.RADat(270).Contains("ERR") Then
                       MessageBox.Show(ex.ToString())
                   End If
               End Try
           End If
       End Sub

       Private Function chiffreneingabe(ByVal stitel As String) As String

           Dim chiffreNeu As New frmchiffre
           chiffreNeu.XpFrame1.Text = stitel
           Select Case chiffreNeu.ShowDialog()
               Case Windows.Forms.DialogResult.OK
                   chiffreneingabe = chiffreNeu.XpTextBox1.Text
               Case Windows.Forms.DialogResult.Cancel
                   gbChiffreCancel = True
                   chiffreneingabe = String.Empty
               Case Else
                   chiffreneingabe = String.Empty
           End Select
           chiffreNeu.Dispose()

       End Function

       ''' <summary>
       ''' Die Chiffreeingabe verwendet das Dialogs.InputDialog vom talrevik.central.ui.dialogs
       ''' </summary>
       ''' <param name="stitel"></param>
       ''' <returns></returns>
       ''' <remarks></remarks>
       Private Function chiffreneingabeNeu(ByVal stitel As String) As Boolean

           'durch das anklicken des hyperlinks in der form erhalten wir hier einen button vom Typ dialogButtons.Other, der als Abbruch gewertet wird.
           Dim res As DialogButtons = DialogButtons.None
           Try
               AddHandler InputDialog.BeforeOKClick, AddressOf OnBeforOKClick
               AddHandler InputDialog.LinkClicked, AddressOf OnLinkClicked
               res = InputDialog.Show(stitel & ":", "Chiffre eingeben")
               RemoveHandler InputDialog.BeforeOKClick, AddressOf OnBeforOKClick
               RemoveHandler InputDialog.LinkClicked, AddressOf OnLinkClicked
               If res = DialogButtons.OK Then
                   Return True
               ElseIf res = DialogButtons.Cancel Then
                   gbChiffreCancel = True
                   Return False
               Else
                   Return False
               End If


           Catch ex As Exception
               MessageBox.Show(ex.Message)
           End Try

           Return False

       End Function

       Private Sub OnBeforOKClick(chiffre As String, ByRef cancel As Boolean)
           Dim traceIt As Boolean = True
           Write_TraceProtokol("OnBeforOKClick_In", "chiffre=" & chiffre, "cancel=" & cancel.ToString, "", False)
           cancel = Not Check_Chiffre(chiffre)
           Write_TraceProtokol("OnBeforOKClick_Out", "chiffre=" & chiffre, "cancel=" & cancel.ToString, "", (IsTraceDebug And traceIt))
       End Sub

       Private Sub OnLinkClicked(href As String)
           Dim lizenzNeu As New selvolio.business.lizenzierung.lizenz(selvolio.business.lizenzierung.lizenz.eWasStarten.Chiffreaendern)
       End Sub
       
	Private Function ChEin(ByRef sStr As String) As String

           Dim lLaenge As Integer, iPos As Integer, iAsciiWert As Integer
           Dim sTStr As String

           sTStr = sStr
           lLaenge = Len(sTStr)
           If lLaenge = 0 Then
               ChEin = sStr
               Return ChEin
           End If

           For iPos = 1 To lLaenge
               iAsciiWert = Asc(RARuntime.Instance.RAToOem(Mid(sTStr, iPos, 1))) + iPos + 25
               Mid(sTStr, iPos) = Chr(iAsciiWert)
           Next iPos

           sTStr = sTStr & Chr(1)
           ChEin = sTStr

       End Function

       Private Function chausneu(ByVal a As String, ByVal abposit As Integer) As String

           Dim starta As Integer = 33
           Dim endea As Integer
           Dim i As Integer
           Dim ascire As Integer
           Dim booDollar As Boolean

           If abposit = 1 Then starta = 1
           If a.Length = 0 Or Right(a, 1) <> Chr(starta) Then
               If Left(a, 1) = "D" Then
                   booDollar = True
               End If
           End If

           endea = 1

           If abposit = 2 Then
               RARuntime.Instance.RARechtsEinsKuerzer(a)
               endea = a.Length
           Else

               Mid(a, a.Length) = "!"
           End If

           For i = abposit To endea
               ascire = Asc(Mid(a, i, 1)) - i - 25
               Mid(a, i) = RARuntime.Instance.RAToAnsi(Chr(ascire))
           Next

           If booDollar Then
               a = Mid(a, 2)
           End If

           chausneu = a

       End Function

       Public Function HoleChiffre(ByVal iFunktionsnummer As common.FibuChiffre.WelcheChiffre) As String
           Dim sChiffre As String

           Try
               Select Case iFunktionsnummer
                   Case common.FibuChiffre.WelcheChiffre.Programm
                       Return Replace(chausneu(RARuntime.Instance.RADatDollar(45), 2), "*", "")
                   Case common.FibuChiffre.WelcheChiffre.RAEnter
                       sChiffre = RARuntime.Instance.RADatDollar(53)
                       If Len(sChiffre) > 1 Then
                           Return StrReverse(Replace(chausneu(sChiffre, 2), "*", ""))
                       Else
                           Return sChiffre
                       End If
                   Case common.FibuChiffre.WelcheChiffre.RABuch
                       Return StrReverse(Replace(chausneu(RARuntime.Instance.RADatDollar(157), 2), "*", ""))
                   Case common.FibuChiffre.WelcheChiffre.RAeinrech
                       Return StrReverse(Replace(chausneu(RARuntime.Instance.RADatDollar(49), 2), "*", ""))
                   Case common.FibuChiffre.WelcheChiffre.Verwalter
                       Return StrReverse(Replace(chausneu(RARuntime.Instance.RADatDollar(294), 2), "*", ""))
                   Case Else
                       MsgBox("Falsche Funktionsnummer für HoleChiffre()!", vbExclamation)
                       Return String.Empty
               End Select
           Catch ex As Exception
               MsgBox("Fehler in HoleChiffre() " & ErrorToString() & Str(Err.Number), vbExclamation)
               Return String.Empty
           End Try
       End Function

       Public Function SchreibeChiffre(ByVal iFunktionsnummer As common.FibuChiffre.WelcheChiffre, ByVal sChiffreImKlartext As String) As Boolean

           Dim sChiffre As String

           On Error GoTo SchreibeChiffre_Err

           sChiffreImKlartext = sChiffreImKlartext.Trim
           Select Case iFunktionsnummer
               Case common.FibuChiffre.WelcheChiffre.Programm
                   sChiffre = ChEin("*" & sChiffreImKlartext)
                   sChiffre = chausneu(sChiffre, 1)
                   If Len(sChiffre) > 3 Then
                       RARuntime.Instance.RAWriteDatDollar(45, sChiffre)
                   Else
                       RARuntime.Instance.RAWriteDatDollar(45, "")
                   End If

               Case common.FibuChiffre.WelcheChiffre.RAEnter
                   If sChiffreImKlartext = "0" Then
                       RARuntime.Instance.RAWriteDatDollar(53, "0")
                   ElseIf Len(sChiffreImKlartext) > 1 Then
                       sChiffre = ChEin(StrReverse(sChiffreImKlartext))
                       sChiffre = chausneu(sChiffre, 1)
                       RARuntime.Instance.RAWriteDatDollar(53, sChiffre)
                   Else
                       RARuntime.Instance.RAWriteDatDollar(53, "")
                   End If

               Case common.FibuChiffre.WelcheChiffre.RABuch

                   If Len(sChiffreImKlartext) >= 2 Then
                       sChiffre = ChEin("*" & StrReverse(sChiffreImKlartext))
                       sChiffre = chausneu(sChiffre, 1)
                       RARuntime.Instance.RAWriteDatDollar(157, sChiffre)
                   Else
                       RARuntime.Instance.RAWriteDatDollar(157, "")
                   End If

               Case common.FibuChiffre.WelcheChiffre.RAeinrech

                   If Len(sChiffreImKlartext) >= 2 Then
                       sChiffre = ChEin("*" & StrReverse(sChiffreImKlartext))
                       sChiffre = chausneu(sChiffre, 1)
                       RARuntime.Instance.RAWriteDatDollar(49, sChiffre)
                   Else
                       RARuntime.Instance.RAWriteDatDollar(49, "")
                   End If

               Case common.FibuChiffre.WelcheChiffre.Verwalter

                   If Len(sChiffreImKlartext) >= 2 Then
                       sChiffre = ChEin("*" & StrReverse(sChiffreImKlartext))
                       sChiffre = chausneu(sChiffre, 1)
                       RARuntime.Instance.RAWriteDatDollar(294, sChiffre)
                   Else
                       RARuntime.Instance.RAWriteDatDollar(294, "")
                   End If

               Case Else
                   MsgBox("Falsche Funktionsnummer für SchreibeChiffre()!", vbExclamation)
                   Exit Function
           End Select
           Exit Function

SchreibeChiffre_Err:

           MsgBox("Fehler in SchreibeChiffre() " & ErrorToString() & Str(Err.Number), vbExclamation)

       End Function

       Public Sub New()
           RARuntime.Instance.RAReadPlatz_Benutzerini()
           IsTraceDebug = RARuntime.Instance.RADat(270).Contains("CHDEBUG")
       End Sub

       Public Property AlternativerPoolPath As String
           Get
               Return _AlternativerPoolPath
           End Get
           Set(value As String)
               _AlternativerPoolPath = value
           End Set
       End Property
   End Class
