' Handles the print form's option controls: signet and LA-marking picture buttons, the two zoom
' button groups for original and copy, printer list refresh, e-letter and signature check boxes,
' the attachment dialog, and preparation of the DMS document record. Toggles write their new value
' to the active print schema through oDruckschemen.SchemaAktiv.SetValue, but only when
' ChangePossible allows it, and each successful write enables the schema save button. Zoom is held
' as one combined number: GetZoomGesamt builds it from the two groups, and PutZoomValues splits it
' back into button selections. A printer refresh replaces PrinterCache, rebuilds oDruckerInfo from
' it and then calls InitDrucker. PrepareDMSDoc uses the mode from WieDruckdateiSpeichern to decide
' whether oDMSDocFlds is reused, copied, loaded or created.
Imports System.Text
Imports System.IO
Imports talrevik.business.documentmanager
Imports talrevik.business.windowsdatamanager
Imports galvolin.bu.dms.Data
Imports talrevik.central.routines.XorNtrace
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.tvp.printword
Imports Selvolio.Office.Controls
Imports Selvolio.Central.Documents.Channels
Imports Selvolio.Central.EVersand
Imports System.Xml.Serialization
Imports talrevik.business.stammdaten

Partial Public Class frmDrucken2017
  Inherits Form

#Region "Signaturen und Hdw Eingabe"
  ''' <summary>
  ''' The checked state of a picture button is kept in its Tag. The button reports checked only when
  ''' the Tag's text is exactly "1", and a missing Tag counts as unchecked.
  ''' </summary>
  Private Function PictureButtonIsChecked(ByRef btnPicture As Button) As Boolean

    If btnPicture.Tag IsNot Nothing Then
      Return btnPicture.Tag.ToString = "1"
    Else
      Return False
    End If


  End Function

  ''' <summary>
  ''' Applies the same Tag rule to a NoFocusCueButton: only a Tag of "1" counts as checked.
  ''' </summary>
  Private Function PictureButtonIsChecked(ByRef btnPicture As NoFocusCueButton) As Boolean

    If btnPicture.Tag IsNot Nothing Then
      Return btnPicture.Tag.ToString = "1"
    Else
      Return False
    End If

  End Function

#End Region

#Region "Signaturen, LA-Markierung und Zoom"

  ''' <summary>
  ''' One handler serves all three signet buttons, and the schema value is chosen from the end of
  ''' the button name. The "LA" test must come first, because btnSignLA does not end in "O" and
  ''' would otherwise fall through to the Abschrift value.
  ''' </summary>
  Private Sub btnSign_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSignO.Click, btnSignA.Click, btnSignLA.Click

    Dim bChecked As Boolean
    Dim WelcherWert As printword.DSchemawerte

    Dim oButton As Button

    ' The sender must be a Button, otherwise the CType throws.
    oButton = CType(sender, Button)
    bChecked = PictureButtonIsChecked(oButton)

    If oButton.Name.EndsWith("LA") Then
      WelcherWert = printword.DSchemawerte.LA_MitSignet
    ElseIf oButton.Name.EndsWith("O") Then
      WelcherWert = printword.DSchemawerte.Original_MitSignet
    Else
      WelcherWert = printword.DSchemawerte.Abschrift_MitSignet
    End If

    ' Flips the button's look: a checked button goes back to its normal appearance and an
    ' unchecked one is highlighted.
    If bChecked Then
      PictureButtonEnable(oButton)
    Else
      PictureButtonHighlight(oButton)
      ' The LA signet and the LA marking exclude each other. Turning the signet on runs the
      ' marking's handler, which unchecks the marking and writes false for it. That nested call
      ' takes its unchecking branch, so the two handlers cannot keep calling each other.
      If WelcherWert = printword.DSchemawerte.LA_MitSignet Then
        If PictureButtonIsChecked(btnMarkLA) Then btnMarkLA_Click(btnMarkLA, e)
      End If
    End If

    ' From here on, bChecked holds the new state that is written to the schema.
    bChecked = Not bChecked

    ' The button's look has already changed at this point; ChangePossible only decides whether the
    ' schema is written.
    If ChangePossible("btnSign_Click") Then
      If oXPTrace.RADebugFlag() Then _
          oXPTrace.Monitor(WelcherWert.ToString, "SetValue(" & bChecked.ToString & ")")
      ' The save button is enabled only when SetValue reports that the value was accepted.
      If oDruckschemen.SchemaAktiv.SetValue(WelcherWert, bChecked) Then
        If oXPTrace.RADebugFlag() Then _
            oXPTrace.Monitor("btnSign_Click", "SetValue = True")
        'Button der Schemata aktivieren
        AbleSchemaSpeichernButton()
      End If
    End If

  End Sub

  ''' <summary>
  ''' Mirrors btnSign_Click for the LA marking, writing LA_Markierung with the same visual toggle
  ''' and the same ChangePossible gate.
  ''' </summary>
  Private Sub btnMarkLA_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMarkLA.Click

    Dim bChecked As Boolean

    Dim oButton As Button

    oButton = CType(sender, Button)
    bChecked = PictureButtonIsChecked(oButton)

    If bChecked Then
      PictureButtonEnable(oButton)
    Else
      PictureButtonHighlight(oButton)
      ' Turning the marking on clears the LA signet through its own handler, so the schema
      ' receives false for LA_MitSignet as well.
      If PictureButtonIsChecked(btnSignLA) Then btnSign_Click(btnSignLA, e)
    End If

    bChecked = Not bChecked

    If ChangePossible("btnMarkLA_Click") Then
      If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("btnMarkLA_Click", "SetValue(" & bChecked.ToString & ")")
      If oDruckschemen.SchemaAktiv.SetValue(printword.DSchemawerte.LA_Markierung, bChecked) Then
        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("btnMarkLA_Click", "SetValue = True")
        'Button der Schemata aktivieren
        AbleSchemaSpeichernButton()
      End If
    End If

  End Sub


  ''' <summary>
  ''' The index comes from the last character of the button name, so XpChkZoomA4 gives 4. A name
  ''' that does not end in a digit would make the CType throw.
  ''' </summary>
  Private Sub ZoomA_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpChkZoomA1.Click, XpChkZoomA2.Click, XpChkZoomA4.Click
    Dim oChkButton As galvolin.ui.XPCheckButton
    Dim iIndex As Integer

    oChkButton = CType(sender, galvolin.ui.XPCheckButton)
    iIndex = CType(oChkButton.Name.Substring(oChkButton.Name.Length - 1), Integer)
    ZoomA_Click(iIndex)

  End Sub

  ''' <summary>
  ''' The original group takes its index the same way, from the last digit of the button name.
  ''' </summary>
  Private Sub ZoomO_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpChkZoomO1.Click, XpChkZoomO2.Click, XpChkZoomO4.Click
    Dim oChkButton As galvolin.ui.XPCheckButton
    Dim iIndex As Integer

    oChkButton = CType(sender, galvolin.ui.XPCheckButton)
    iIndex = CType(oChkButton.Name.Substring(oChkButton.Name.Length - 1), Integer)
    ZoomO_Click(iIndex)

  End Sub

  ''' <summary>
  ''' Makes the three original zoom buttons act as a radio group. The chosen button becomes bold,
  ''' checked, reachable by tab and light blue; the other two become regular, unchecked, skipped by
  ''' tab and white. Only the indices 1, 2 and 4 are valid.
  ''' </summary>
  Private Sub ZoomO_Click(ByVal iIndex As Integer)

    Dim oChkButton As galvolin.ui.XPCheckButton
    Dim oChkButtonU1 As galvolin.ui.XPCheckButton
    Dim oChkButtonU2 As galvolin.ui.XPCheckButton
    Dim oFont As Font
    Select Case iIndex
      Case 1
        oChkButton = XpChkZoomO1
        oChkButtonU1 = XpChkZoomO2
        oChkButtonU2 = XpChkZoomO4
      Case 2
        oChkButton = XpChkZoomO2
        oChkButtonU1 = XpChkZoomO1
        oChkButtonU2 = XpChkZoomO4
      Case 4
        oChkButton = XpChkZoomO4
        oChkButtonU1 = XpChkZoomO1
        oChkButtonU2 = XpChkZoomO2
      Case Else
        MsgBox("Falscher Index: " & iIndex.ToString, MsgBoxStyle.OkOnly, "ZoomO_Click")
        Exit Sub
    End Select

    ' If the chosen button is already checked, nothing happens at all. Repeated clicks therefore
    ' write nothing to the schema.
    If Not oChkButton.Checked Then

      oFont = New Font(oChkButton.Font, FontStyle.Bold)
      oChkButton.Font = oFont
      oChkButton.TabStop = True
      oChkButton.Checked = True
      oChkButton.BackColor = Color.LightSkyBlue

      ' The regular font is built from the chosen button's font, so all three buttons keep the
      ' same family and size.
      oFont = New Font(oChkButton.Font, FontStyle.Regular)

      oChkButtonU1.Font = oFont
      oChkButtonU1.TabStop = False
      oChkButtonU1.Checked = False
      oChkButtonU1.BackColor = Color.White

      oChkButtonU2.Font = oFont
      oChkButtonU2.TabStop = False
      oChkButtonU2.Checked = False
      oChkButtonU2.BackColor = Color.White

      If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("ZoomO_Click")

      If ChangePossible("ZoomO_Click") Then
        Dim sValue As String
        ' GetZoomGesamt reads both groups, so the stored value also carries the copy selection.
        ' For example, O2 with A4 gives 2 + 32 = 34.
        sValue = GetZoomGesamt()
        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("ZoomO_Click", "SetValue", sValue)
        If oDruckschemen.SchemaAktiv.SetValue(printword.DSchemawerte.Zoom_Sammelwert, sValue) Then
          If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("ZoomO_Click", "SetValue", "Result True")
          'Button der Schemata aktivieren
          AbleSchemaSpeichernButton()
        End If
      End If

    End If

  End Sub

  ''' <summary>
  ''' Does the same as ZoomO_Click for the copy group and writes the same combined Zoom_Sammelwert.
  ''' </summary>
  Private Sub ZoomA_Click(ByVal iIndex As Integer)

    Dim oChkButton As galvolin.ui.XPCheckButton
    Dim oChkButtonU1 As galvolin.ui.XPCheckButton
    Dim oChkButtonU2 As galvolin.ui.XPCheckButton
    Dim oFont As Font


    Select Case iIndex
      Case 1
        oChkButton = XpChkZoomA1
        oChkButtonU1 = XpChkZoomA2
        oChkButtonU2 = XpChkZoomA4
      Case 2
        oChkButton = XpChkZoomA2
        oChkButtonU1 = XpChkZoomA1
        oChkButtonU2 = XpChkZoomA4
      Case 4
        oChkButton = XpChkZoomA4
        oChkButtonU1 = XpChkZoomA1
        oChkButtonU2 = XpChkZoomA2
      Case Else
        MsgBox("Falscher Index: " & iIndex.ToString, MsgBoxStyle.OkOnly, "ZoomA_Click")
        Exit Sub
    End Select

    If Not oChkButton.Checked Then
      oFont = New Font(oChkButton.Font, FontStyle.Bold)
      oChkButton.Font = oFont
      oChkButton.TabStop = True
      oChkButton.Checked = True
      oChkButton.BackColor = Color.LightSkyBlue


      oFont = New Font(oChkButton.Font, FontStyle.Regular)

      oChkButtonU1.Font = oFont
      oChkButtonU1.TabStop = False
      oChkButtonU1.Checked = False
      oChkButtonU1.BackColor = Color.White

      oChkButtonU2.Font = oFont
      oChkButtonU2.TabStop = False
      oChkButtonU2.Checked = False
      oChkButtonU2.BackColor = Color.White

      If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("ZoomA_Click")

      If ChangePossible("ZoomA_Click") Then
        Dim sValue As String
        sValue = GetZoomGesamt()
        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("ZoomA_Click", "SetValue", sValue)
        If oDruckschemen.SchemaAktiv.SetValue(printword.DSchemawerte.Zoom_Sammelwert, sValue) Then
          If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("ZoomA_Click", "SetValue", "Result True")
          'Button der Schemata aktivieren
          AbleSchemaSpeichernButton()
        End If
      End If

    End If

  End Sub

  ''' <summary>
  ''' Pressing Enter without Alt selects the button just as a click does. Alt+Enter is ignored.
  ''' </summary>
  Private Sub ZoomO_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles XpChkZoomO1.KeyDown, XpChkZoomO2.KeyDown, XpChkZoomO4.KeyDown

    Dim iIndex As Integer
    Dim XpChkButton As galvolin.ui.XPCheckButton


    If e.KeyCode = Keys.Enter Then
      'Enter abfangen
      If e.Alt = False Then

        XpChkButton = CType(sender, galvolin.ui.XPCheckButton)
        iIndex = CType(XpChkButton.Name.Substring(XpChkButton.Name.Length - 1), Integer)
        ZoomO_Click(iIndex)


      End If
    End If
  End Sub

  ''' <summary>
  ''' Handles the Enter key for the copy group in the same way, reading the index from the last
  ''' digit of the name.
  ''' </summary>
  Private Sub ZoomA_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles XpChkZoomA1.KeyDown, XpChkZoomA2.KeyDown, XpChkZoomA4.KeyDown

    Dim iIndex As Integer
    Dim XpChkButton As galvolin.ui.XPCheckButton


    If e.KeyCode = Keys.Enter Then
      'Enter abfangen
      If e.Alt = False Then

        XpChkButton = CType(sender, galvolin.ui.XPCheckButton)
        iIndex = CType(XpChkButton.Name.Substring(XpChkButton.Name.Length - 1), Integer)
        ZoomA_Click(iIndex)


      End If
    End If
  End Sub

  ''' <summary>
  ''' Splits a combined zoom value into the two groups. The low bits 1, 2 and 4 select the original
  ''' and 8, 16 and 32 select the copy; in each group the lowest set bit wins. For example, 34
  ''' (0x22) selects O2 and A4, and 3 selects O1. A group with no bit set keeps its current
  ''' selection.
  ''' </summary>
  Private Sub PutZoomValues(ByVal sValue As String)

    Dim iWert As Integer

    ' Val reads the leading number of the text, so text that is not numeric gives 0.
    iWert = CType(Val(sValue), Integer)


    ' A value of 0, or a single-page document, is forced to 9, which is 1 + 8 and selects O1 and
    ' A1.
    If iWert = 0 Or miAnzahlSeiten = 1 Then iWert = 9
    'bis hierher nur, weil das Dokument automatisch gedruckt wird; hier muss ja irgendwann der Zoom ausgewertet werden
    If (iWert And &H1) = &H1 Then
      ZoomO_Click(1)
    ElseIf (iWert And &H2) = &H2 Then
      ZoomO_Click(2)
    ElseIf (iWert And &H4) = &H4 Then
      ZoomO_Click(4)
    End If
    If (iWert And &H8) = &H8 Then
      ZoomA_Click(1)
    ElseIf (iWert And &H10) = &H10 Then
      ZoomA_Click(2)
    ElseIf (iWert And &H20) = &H20 Then
      ZoomA_Click(4)
    End If

  End Sub

#End Region

#Region "Drucker, Signaturen und Hdw Eingabe"

  ''' <summary>
  ''' The menu item opens the printer list dialog, while the button below rebuilds the list from the
  ''' installed printers without asking.
  ''' </summary>
  Private Sub DruckerlisteaktualisierenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DruckerlisteaktualisierenToolStripMenuItem.Click
    RefreshPrinterList()
  End Sub

  Private Sub btnRefreshPrinterList_Click(sender As Object, e As EventArgs) Handles btnRefreshPrinterList.Click
    Cursor = Cursors.WaitCursor
    RefreshPrinterListNew()
    Cursor = Cursors.Default
  End Sub

  ''' <summary>
  ''' Shows the printer list dialog modally. Only on OK does the form take the dialog's new cache,
  ''' rebuild oDruckerInfo and reinitialise the printer controls; on any other result nothing
  ''' changes.
  ''' </summary>
  Private Sub RefreshPrinterList()

    Dim oFrmDruckerliste As frmDruckerliste

    oFrmDruckerliste = New frmDruckerliste(PrinterCache, sIniFile)

    If oFrmDruckerliste.ShowDialog = Windows.Forms.DialogResult.OK Then
      'Liste geändert
      PrinterCache = oFrmDruckerliste.PrinterCacheNew
      oDruckerInfo = New PrinterInfoCache(oXPTrace, bStandardModus, PrinterCache)

      InitDrucker()

    End If

  End Sub

  ''' <summary>
  ''' Enumerates the installed printers and writes each one with its trays to PrinterSettings.xml
  ''' under the roaming application data folder. It then builds a new cache keyed by printer name
  ''' and swaps it into PrinterCache and oDruckerInfo. Any exception is traced and reported in a
  ''' message box; a failure before the swap leaves the old cache in use.
  ''' </summary>
  Private Sub RefreshPrinterListNew()

    Dim printerCacheNew = New Dictionary(Of String, PrinterInfo)
    Dim printerListXml = New PrinterList()

    Dim configFilePath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "SELVOLIO\Word\PrinterSettings.xml")

    ' Drucker in Liste schreiben
    Dim ser As New XmlSerializer(GetType(PrinterList))
    Try
      printerListXml.Items.Clear()

      Dim bAC2020 As Boolean
      ' The flag handed to each PrinterInfo is false under the printer-control preset. Otherwise
      ' it is true unless the Abschrift/Komplett profile value is 2, and the default "1" gives
      ' true.
      If DruckersteuerungVoreinstellung() Then
        bAC2020 = False
      Else
        bAC2020 = Not (CInt(Val(RARuntime.Instance.RAGetProfile("Abschrift", "Komplett", "1", sIniFile))) = 2)
      End If

      For Each printerName As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters

        ' Attribute Schächte und Duplex ausgeben
        ' Repro - Drucker
        Dim installedInfo = New PrinterInfo(printerName, oXPTrace, bAC2020)

        Dim printerNameWord = New PrinterWord(printerName)
        ' Muss beim Laden der Einstellung passieren
        Dim p = New System.Drawing.Printing.PrinterSettings()
        p.PrinterName = printerName

        ' Tray names and IDs are taken from the PrinterInfo and copied into the entry that is
        ' serialised.
        For Each t In installedInfo.Trays
          printerNameWord.PrinterTrays.Add(New PrinterTray(t.Schachtname, t.SchachtID))
        Next

        ' Attribute Schächte, Duplex
        printerListXml.Items.Add(printerNameWord)
      Next

      ' Drucker aktualisieren
      File.Delete(configFilePath)
      ' The file is deleted and then rewritten in UTF-8. If the folder does not exist, the delete
      ' or the writer throws and the catch reports the failure.
      Using writer As TextWriter = New StreamWriter(configFilePath, False, System.Text.Encoding.UTF8)

        Dim xmlNameSpaces = New XmlSerializerNamespaces()
        ' Mapping an empty prefix to an empty namespace keeps XmlSerializer from writing the
        ' default xsi and xsd declarations on the root element.
        xmlNameSpaces.Add(String.Empty, String.Empty)
        ser.Serialize(writer, printerListXml, xmlNameSpaces)
      End Using

      ' The cache is built from the serialised list. The ContainsKey test means a repeated printer
      ' name is added only once instead of making Add throw.
      For Each p As PrinterWord In printerListXml.Items
        If Not printerCacheNew.ContainsKey(p.PrinterName) Then
          Dim newInfo As PrinterInfo = New PrinterInfo(p.PrinterName, oXPTrace, bAC2020)
          printerCacheNew.Add(p.PrinterName, newInfo)
        End If
      Next

      ' Persisitieren 
      PrinterCache = printerCacheNew
      oDruckerInfo = New PrinterInfoCache(oXPTrace, bStandardModus, PrinterCache)
      InitDrucker()
      RARuntime.Instance.RAMsgBoxEx("Die Drucker wurden aktualisiert!", "Hinweis", MessageBoxButtons.OK)
    Catch ex As Exception
      If oXPTrace.RADebugFlag(XPtraceSysDebug.DebugAlarm) Then oXPTrace.Monitor("RefreshPrinterList", "Fehler", ex.Message)
      RARuntime.Instance.RAMsgBoxEx("Die Drucker konnten nicht aktualisiert werden", "Hinweis", MessageBoxButtons.OK)
    End Try

  End Sub

  ''' <summary>
  ''' Sets the tooltip text when the mouse hovers over the icon. An AutoPopDelay of 20000 ms keeps
  ''' the tip visible for 20 seconds.
  ''' </summary>
  Private Sub picInfo_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles picInfo.MouseHover
    'Wird nach dem Anzeigen des ToolTips wieder ausgeblendet!
    Dim strInfoHelp As String
    strInfoHelp = vbCr & "Die Anlagen zum Dokument werden auf demselben Drucker" & vbCr & _
                  "und mit denselben Druckeinstellungen wie - je nach Auswahl - " & vbCr & _
                  "das Original bzw. die Abschrift gedruckt." & vbCr

    ToolTip2.ToolTipTitle = "Wie Original drucken/Wie Abschrift drucken:"
    '20 Sekunden anzeigen, so lange bis Mauscursor von Button entfernt wurde 
    ToolTip2.AutoPopDelay = 20000
    ToolTip2.SetToolTip(picInfo, strInfoHelp)

  End Sub

#End Region

#Region "eBrief"

  ''' <summary>
  ''' Works only when the main menu is running; otherwise the box is reset and the handler returns.
  ''' Checking it also checks chkEBrief and clears both signature boxes. Unchecking clears the
  ''' e-letter and signature boxes, while chkEBriefOriginal is left as it is.
  ''' </summary>
  Private Sub chkEBriefNew_Click(sender As Object, e As EventArgs) Handles chkEBriefNew.Click

    If Helper.HauptmenueGestartet() = False Then
      Selvolio.Central.Ui.Dialogs.MessageDialog.Show("Die Funktion steht nur zur Verfügung, wenn SELVOLIO gestartet ist.", "Senden als E-Brief")
      chkEBriefNew.Checked = False
      Return
    End If
    ' SELVOLIO EGVPScan
    If chkEBriefNew.Checked Then
      ' Neuer eBrief
      chkEBrief.Checked = True
      chkEBriefNew.Checked = True
      chkSignatur.Checked = False
      chkSignaturmappe.Checked = False
    Else
      chkEBrief.Checked = False
      chkEBriefNew.Checked = False
      chkSignatur.Checked = False
      chkSignaturmappe.Checked = False
    End If

  End Sub

  ''' <summary>
  ''' Follows the same pattern for an e-letter from the original, but leaves chkEBriefNew untouched
  ''' in both branches.
  ''' </summary>
  Private Sub chkEBriefOriginal_Click(sender As Object, e As EventArgs) Handles chkEBriefOriginal.Click

    If Helper.HauptmenueGestartet() = False Then
      Selvolio.Central.Ui.Dialogs.MessageDialog.Show("Die Funktion steht nur zur Verfügung, wenn SELVOLIO gestartet ist.", "Senden als E-Brief")
      chkEBriefOriginal.Checked = False
      Return
    End If

    If chkEBriefOriginal.Checked Then
      ' ein neuer eBrief vom Original
      chkEBrief.Checked = True
      chkSignatur.Checked = False
      chkSignaturmappe.Checked = False
      chkEBriefOriginal.Checked = True
    Else
      chkEBrief.Checked = False
      chkSignatur.Checked = False
      chkSignaturmappe.Checked = False
      chkEBriefOriginal.Checked = False
    End If

  End Sub

  ''' <summary>
  ''' Signature and e-letter exclude each other. Checking the signature box also checks
  ''' chkSignaturmappe and clears all three e-letter boxes, and unchecking clears all five boxes.
  ''' </summary>
  Private Sub chkSignatur_Click(sender As Object, e As EventArgs) Handles chkSignatur.Click

    If Helper.HauptmenueGestartet() = False Then
      Selvolio.Central.Ui.Dialogs.MessageDialog.Show("Die Funktion steht nur zur Verfügung, wenn SELVOLIO gestartet ist.", "Senden an Signaturordner")
      chkSignatur.Checked = False
      Return
    End If
    If chkSignatur.Checked Then
      ' Neues  Signaturdokumenr 
      chkEBrief.Checked = False
      chkEBriefNew.Checked = False
      chkSignatur.Checked = True
      chkSignaturmappe.Checked = True
      chkEBriefOriginal.Checked = False
    Else
      chkEBrief.Checked = False
      chkEBriefNew.Checked = False
      chkSignatur.Checked = False
      chkSignaturmappe.Checked = False
      chkEBriefOriginal.Checked = False
    End If

  End Sub
#End Region

#Region "Kalender, Hilfe, Kurzbrief, Grussformel"

  ''' <summary>
  ''' SendKeys goes to the focused control, so the date field must be selected first. Alt+Down then
  ''' opens its calendar.
  ''' </summary>
  Private Sub picKalender_Click(sender As Object, e As EventArgs) Handles picKalender.Click
    XpDatumN1.Select()
    SendKeys.Send("%{DOWN}")
  End Sub

  Private Sub picHilfe_Click(ByVal sender As Object, ByVal e As System.EventArgs
                           ) Handles picHilfe.Click
    ' F1 is sent to the focused control, which opens the help the same way a key press would.
    SendKeys.Send("{F1}")
  End Sub

  ''' <summary>
  ''' Sets the same tooltip as the hover handler, but already on entry, with a 20-second display
  ''' time.
  ''' </summary>
  Private Sub picInfo_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles picInfo.MouseEnter
    'Wird nach dem Anzeigen des ToolTips wieder ausgeblendet!
    Dim strInfoHelp As String
    strInfoHelp = vbCr & "Die Anlagen zum Dokument werden auf demselben Drucker" & vbCr & _
                  "und mit denselben Druckeinstellungen wie – je nach Auswahl - " & vbCr & _
                  "das Original bzw. die Abschrift gedruckt." & vbCr

    ToolTip2.ToolTipTitle = "Wie Original drucken/Wie Abschrift drucken:"
    '20 Sekunden anzeigen, so lange bis Mauscursor von Button entfernt wurde 
    ToolTip2.AutoPopDelay = 20000
    ToolTip2.SetToolTip(picInfo, strInfoHelp)

  End Sub

  ''' <summary>
  ''' The print flag is set when either combo box has an entry past index 0. Both 0 and -1 count as
  ''' no choice.
  ''' </summary>
  Private Sub cmbKurzbriefGrussformel_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbKurzbrief.SelectedIndexChanged, cmbGrussformel.SelectedIndexChanged

    If (cmbKurzbrief.SelectedIndex <= 0) AndAlso (cmbGrussformel.SelectedIndex <= 0) Then
      chkKBdruck.Checked = False

    Else
      chkKBdruck.Checked = True
    End If

    ' The text is taken from the second cell of the selected row. Choosing index 0 leaves the text
    ' that was stored before.
    If cmbKurzbrief.SelectedItem IsNot Nothing AndAlso cmbKurzbrief.SelectedIndex <> 0 Then
      oZusatzschreiben.Kurzbrieftextbaustein = CType(cmbKurzbrief.SelectedItem.Cells(1), String)
    End If
    If cmbGrussformel.SelectedItem IsNot Nothing AndAlso cmbGrussformel.SelectedIndex <> 0 Then
      oZusatzschreiben.GrussformelMandant = CType(cmbGrussformel.SelectedItem.Cells(1), String)
    End If

  End Sub

#End Region

#Region "Zoom und Spezial"

  ''' <summary>
  ''' The tooltip text explains that the zoom choice is blocked because the document has only one
  ''' page. It stays visible for 20 seconds.
  ''' </summary>
  Private Sub ShowZoomToolTip(ByVal pan As Panel)

    Dim sHelp As String
    sHelp = "Die Auswahl ist zur Zeit nicht möglich," & vbCr &
            "weil das Dokument nur aus einer Seite besteht." & vbCr

    ToolTip1.AutoPopDelay = 20000
    ToolTip1.SetToolTip(pan, sHelp)

  End Sub

  ''' <summary>
  ''' The tooltip is shown only when all three copy zoom buttons are disabled.
  ''' </summary>
  Private Sub panZoomA_Mausi(sender As Object, e As EventArgs) Handles panZoomA.MouseEnter, panZoomA.MouseHover
    If XpChkZoomA1.Enabled = False And
       XpChkZoomA2.Enabled = False And
       XpChkZoomA4.Enabled = False Then
      ShowZoomToolTip(panZoomA)
    End If
  End Sub

  ''' <summary>
  ''' The tooltip is shown only when all three original zoom buttons are disabled.
  ''' </summary>
  Private Sub panZoomO_Mausi(sender As Object, e As EventArgs) Handles panZoomO.MouseEnter, panZoomO.MouseHover
    If XpChkZoomO1.Enabled = False And
       XpChkZoomO2.Enabled = False And
       XpChkZoomO4.Enabled = False Then
      ShowZoomToolTip(panZoomO)
    End If
  End Sub

  ''' <summary>
  ''' Passing Nothing removes the tooltip text from the panel.
  ''' </summary>
  Private Sub panZoomA_MouseLeave(sender As Object, e As EventArgs) Handles panZoomA.MouseLeave
    ToolTip2.SetToolTip(panZoomA, Nothing)
  End Sub

  Private Sub panZoomO_MouseLeave(sender As Object, e As EventArgs) Handles panZoomO.MouseLeave
    ' Zum Deaktivieren des ToolTip
    ToolTip2.SetToolTip(panZoomO, Nothing)
  End Sub

  Private Sub picInfo_MouseLeave(sender As Object, e As EventArgs) Handles picInfo.MouseLeave
    ToolTip2.SetToolTip(picInfo, Nothing)
  End Sub

  Private Sub picLupe_Click(sender As Object, e As EventArgs)
    Helper.StartBeaAdresssuche(oXPTrace)
  End Sub

#End Region

#Region "Anlagen"

  ''' <summary>
  ''' The attachment dialog is created through reflection by its type name and then used late bound
  ''' through Object, so its members are resolved at run time. GetType with throwOnError True throws
  ''' if the type cannot be loaded.
  ''' </summary>
  Private Sub picAddAttachment_Click(sender As Object, e As EventArgs) Handles picAddAttachment.Click
    ' Selvolio.Office.Controls.AttachmentDialog (044), which builds on this library: bound late.
    Dim oAnlageDialog As Object
    Dim sRaWordIniFile As String

    'Wird der Anlagen-Dialog das erste Mal aufgerufen, so muss eine Liste instantiiert werden
    'Diese enthält Einträge für die Spalten Filename, Filetype, Anzahl Seiten und Filesize.
    'Die Liste kann als Parameter diesem Dialog übergeben werden. Dieser Dialog gibt seinerseits
    'die modifzierte Liste als Output-Parameter zurück. Je Anlage ist genau ein Eintrag in der Liste.

    sRaWordIniFile = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) _
      & "Benutzer\" & RARuntime.Instance.RABenutzer.lNummer.ToString & "\RAWORD.INI"

    ' The ZIP setting is stored per user in RAWORD.INI, inside the pool path's Benutzer folder
    ' under the user number.
    Cursor = Cursors.WaitCursor
    ' The list is created only once and passed into the dialog, so attachments chosen earlier are
    ' still there when it is opened again.
    If listAnlagen Is Nothing Then listAnlagen = New List(Of EGVPDocumentsItem)
    oAnlageDialog = Activator.CreateInstance(Type.GetType("Selvolio.Office.Controls.AttachmentDialog, Selvolio.Office.Controls", True), Me.Handle, listAnlagen)
    oAnlageDialog.Title = "SELVOLIO Drucken Anlagen-Dialog"
    oAnlageDialog.Anlagestempel = chkAnlagestempelBemerkung.Checked
    oAnlageDialog.PdfZusammengefasst = chkAnlageGesammelt.Checked
    oAnlageDialog.PrintWithOriginalSettings = radAnlageOriginal.Checked

    ' Any stored value other than exactly "False" turns ZIP on.
    If RARuntime.Instance.RAGetProfile("E-Versand", "ZIP", "False", sRaWordIniFile) = "False" Then
      oAnlageDialog.Zip = False
    Else
      oAnlageDialog.Zip = True
    End If

    Cursor = Cursors.Default
    oAnlageDialog.ShowDialog()

    ' Ausgabewerte verarbeiten
    If oAnlageDialog.DialogResult = True Then
      ' The dialog's results are taken over only when it returns True. The attachment list is
      ' replaced by a copy of the dialog's list, and the ZIP choice is written back to the
      ' per-user ini.
      listAnlagen = CType(oAnlageDialog.Anlageliste, IEnumerable(Of EGVPDocumentsItem)).ToList()

      lblAnlagen.Text = "Anlagen (" & listAnlagen.Count.ToString & ")"

      ' Anlageeigenschaften
      radAnlageOriginal.Checked = oAnlageDialog.PrintWithOriginalSettings
      chkAnlagestempelBemerkung.Checked = oAnlageDialog.Anlagestempel
      chkAnlageGesammelt.Checked = oAnlageDialog.PdfZusammengefasst
      RARuntime.Instance.RAPutProfile("E-Versand", "ZIP", oAnlageDialog.Zip.ToString, sRaWordIniFile)
      useSortFunction = oAnlageDialog.UseSortFunction
      startSortWithZero = oAnlageDialog.StartSortWithZero
    End If

    ' Brings the form back to the front after the modal dialog closes.
    BringToFront()

  End Sub

#End Region

#Region "PDF, DMS-Dokument, ZMV"

  ''' <summary>
  ''' Builds the combined zoom value. A single page always gives 9. Otherwise the original adds 1, 2
  ''' or 4 and the copy adds 8, 16 or 32, and an unchecked group counts as 1 or 8. For example, O4
  ''' with A2 gives 4 + 16 = 20.
  ''' </summary>
  Private Function GetZoomGesamt() As String

    Dim iGesamt As Integer

    If miAnzahlSeiten = 1 Then
      iGesamt = 9
    Else
      If XpChkZoomO2.Checked Then
        iGesamt = 2
      ElseIf XpChkZoomO4.Checked Then
        iGesamt = 4
      Else
        iGesamt = 1
      End If
      If XpChkZoomA2.Checked Then
        iGesamt += 16
      ElseIf XpChkZoomA4.Checked Then
        iGesamt += 32
      Else
        iGesamt += 8
      End If
    End If
    Return iGesamt.ToString

  End Function

  ''' <summary>
  ''' Chooses how the print file is saved. If overwriting is not possible, the choice is NEU or
  ''' NICHT according to chkRASaveDD2. With a new DD chosen, DD2 gives NEU, otherwise e-file gives
  ''' UEBER, otherwise NICHT. In every other case the result is UEBER.
  ''' </summary>
  Private Function WieDruckdateiSpeichern() As SpeicherungDD

    If oDDSpWerteVerwaltung.UeberspeichernMoeglich = False Then
      ' wird immer als neu gespeichert, RASaveDD Checkbox nicht vorhanden
      WieDruckdateiSpeichern = IIf(chkRASaveDD2.Checked, SpeicherungDD.NEU, SpeicherungDD.NICHT)
    Else
      If DdNummerAuswahl1.AuswahlNeueDD Then
        ' Beschriftung "Speichern unter"
        ' radRASaveNew = True,  chkRASaveNew = aktiviert, chkRASaveDD2 = aktiviert, chkRASaveEAkte = egal
        ' radRASaveNew = False, chkRASaveNew (nicht vorhanden), chkRASaveDD2 = deaktiviert, chkRASaveEAkte = aktiviert
        If chkRASaveDD2.Checked Then
          WieDruckdateiSpeichern = SpeicherungDD.NEU
        ElseIf chkRASaveEAkte.Checked Then
          WieDruckdateiSpeichern = SpeicherungDD.UEBER
        Else
          WieDruckdateiSpeichern = SpeicherungDD.NICHT
        End If
      Else
        ' Beschriftung "Übberschreiben/Speichern", radRASaveNew = False, chkRASaveEAkte (nicht vorhanden)
        WieDruckdateiSpeichern = SpeicherungDD.UEBER
      End If
    End If

  End Function

  ''' <summary>
  ''' Makes oDMSDocFlds match the save mode. NEU with a stored record turns it into an unsaved copy.
  ''' UEBER with an unsaved record drops it and loads the record by Var_mDDEakteID. Whatever is
  ''' still empty becomes a new record carrying the file number. Exceptions are only traced, and the
  ''' result tells whether a record object exists.
  ''' </summary>
  Private Function PrepareDMSDoc() As Boolean

    Try
      Dim oDMSDoc As DMSDocument
      Dim iRecId As Integer
      Dim eSpeichern As SpeicherungDD

      eSpeichern = WieDruckdateiSpeichern()

      If oDMSDocFlds IsNot Nothing Then
        If eSpeichern = SpeicherungDD.NEU Then
          ' Wenn oDMSDocFlds bereits physisch gespeichert und meMit Button neu speichern soll,
          ' dann wird es neu erzeugt
          If oDMSDocFlds.RecordID > 0 Then
            ' Verfügungen and note are reset before the record is replaced.
            NeueVerfuegungenUndNotizZuruecksetzen()
            ' Erst den Satz lesen, dann neues oDMSDocFlds instantiieren
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("PrepareDMSDoc", "erzeuge Datensatz aus altem")
            iRecId = oDMSDocFlds.RecordID
            oDMSDoc = New DMSDocument()
            ' The stored record is loaded and copied. Setting RecordID to 0 marks the copy as not
            ' yet stored, so it is saved as a new record.
            oDMSDoc.Load(iRecId)
            oDMSDocFlds = New DMSDocument(oDMSDoc)
            oDMSDocFlds.RecordID = 0
          End If
        ElseIf eSpeichern = SpeicherungDD.UEBER Then
          If oDMSDocFlds.RecordID = 0 Then
            ' Wurde noch nicht gespeichert
            NeueVerfuegungenUndNotizZuruecksetzen()
            oDMSDocFlds = Nothing
          End If
        End If
      End If

      If oDMSDocFlds Is Nothing Then
        If eSpeichern = SpeicherungDD.UEBER Then
          ' A record can only be loaded by ID when the ID is greater than 0. Otherwise only the
          ' trace notes it, and a new record is created below.
          If oDDSpWerteVerwaltung.Var_mDDEakteID > 0 Then
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("PrepareDMSDoc", "lies Datensatz über ID")
            oDMSDoc = New DMSDocument()
            oDMSDoc.Load(oDDSpWerteVerwaltung.Var_mDDEakteID)
            oDMSDocFlds = New DMSDocument(oDMSDoc)
          Else
            If oXPTrace.RADebugFlag(XPtraceSysDebug.DebugAlarm) Then _
                oXPTrace.Monitor("PrepareDMSDoc", "Datensatz ohne ID nicht lesbar")
          End If
        End If

        ' The NICHT mode also ends here when no record exists, so a fresh record is always
        ' supplied for later steps.
        If oDMSDocFlds Is Nothing Then
          If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("PrepareDMSDoc", "erzeuge neuen Datensatz")
          oDMSDocFlds = New DMSDocumentFields()
          oDMSDocFlds.Aktennummer = msAktennummer
        End If
      End If

    Catch ex As Exception
      If oXPTrace.RADebugFlag(XPtraceSysDebug.DebugAlarm) Then oXPTrace.Monitor("PrepareDMSDoc", "frmDDspeich", ex.Message)

    End Try

    Return Not (oDMSDocFlds Is Nothing)

  End Function

#End Region


End Class
