' Drives part of a print dialog: it decides whether the OK button may be pressed, hides or shifts
' save options, and fills and draws the printer and tray combo boxes. It also copies the chosen
' printers, trays and duplex flags into the active print schema for original (O), copy (A) and
' LAbschrift (LA). Every schema write first passes ChangePossible, which refuses while bInit is
' set or no active schema exists. Each SetValue that returns True calls AbleSchemaSpeichernButton.
' Choosing a printer refills both tray combos, and that fires the tray handlers, which recompute
' duplex availability and may write tray values before the printer value is written. The shared
' flags bInit and bSetDuplex suppress re-entrant handling while controls are changed from code.
Imports System.Threading
Imports galvolin.common.ramain
Imports galvolin.common.helper
Imports galvolin.common.contracts
Imports galvolin.common.contracts7
Imports galvolin.ra7base
Imports galvolin.bo.dokumente
Imports galvolin.common.ui
Imports galvolin.common.ef
Imports galvolin.bo.common.controls
Imports galvolin.ra7uicontroller
Imports galvolin.common
Imports galvolin.ui
Imports galvolin.tvp.printword
Imports RA.NET_ClientBase
Imports galvolin.module.bo.doc.common.templating
Imports galvolin.bo.docout.serviceClient.Docout
Imports galvolin.module.bo.doc.common
Imports System.Xml.Schema
Imports selvolio.RAData
Imports System.Runtime.InteropServices
Imports galvolin.bo.mailqueue
Imports galvolin.bo.enterprisesearch
Imports galvolin.bo.share
Imports galvolin.common.out
Imports galvolin.common.out.Printer
Imports galvolin.common.crypto
Imports galvolin.common.transfer
Imports galvolin.module.bo.doc.common.templating.contracts
Imports galvolin.common.repository.Meta
Imports galvolin.common.repository
Imports galvolin.common.codesnippet
Imports galvolin.module.bo.doc
Imports galvolin.bo.share.contracts
Imports galvolin.module.bo.doc.template
Imports galvolin.module.bo.doc.common.templateCategory
Imports galvolin.bo.docout
Imports RaBeAManagementClientLib.request
Imports RaBeAManagementClientLib.classes

Partial Public Class frmDrucken2017
    Inherits Form

    ''' <summary>
    ''' Decides the OK button state in two stages and writes it only once, at the end. Without a
    ''' file number only four cases pass: no save option, DD alone, or text alone. For example, DD
    ''' plus text, or eAkte on its own, disables the button. With a file number the first stage
    ''' always enables it. The postbox rule can still disable it afterwards.
    ''' </summary>
    Private Sub EnableDisableOkButton()
        Dim bEnable As Boolean

        If String.IsNullOrEmpty(msAktennummer) Then
            'ohne akte nur ohne speicheroption oder mit genau einer ablage (dd oder text) enablen
            If Not (chkRASaveEAkte.Checked Or chkRASaveText2.Checked Or chkRASaveDD2.Checked) Then
                bEnable = True
            ElseIf Not chkRASaveEAkte.Checked And Not chkRASaveText2.Checked And chkRASaveDD2.Checked Then
                bEnable = True
            ElseIf Not chkRASaveEAkte.Checked And chkRASaveText2.Checked And Not chkRASaveDD2.Checked Then
                bEnable = True
            Else
                bEnable = False
            End If
        Else
            'mit akte ok button einfach enablen
            bEnable = True
        End If
        'wenn speichern angeklickt ist, aber postkorb= null pk zuweisung erfordern für manche empfänger
        If bEnable Then
            ' Postbox rule: it applies only when saving to eAkte or DD with a postbox assignment
            ' and a postbox entry that is not addressable. The button then stays enabled only if
            ' no new DD is being chosen, or if eAkte is saved without DD. Example: DD checked, new
            ' DD selected, unaddressable postbox gives False.
            If (chkRASaveEAkte.Checked OrElse chkRASaveDD2.Checked) Then
                If chkRASavePK2.Checked = True Then
                    If mPostkorbRecht.IstBenutzerAddressierbar(cboPostkorb.Text) = False Then
                        bEnable = (DdNummerAuswahl1.AuswahlNeueDD = False) OrElse (chkRASaveDD2.Checked = False AndAlso chkRASaveEAkte.Checked)
                    End If
                End If
            End If
        End If

        ' The computed state goes only to the OK button of XpsAbschluss1; no other control is
        ' touched.
        Me.XpsAbschluss1.ButtonOKEnabled = bEnable

    End Sub
    ''' <summary>
    ''' speichern auf die dokuablage im textmodul wird nicht angezeigt
    ''' die ablageoptionen werden unsichtbar
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SpeichernWegText()

        ' The checkbox, path box, combo and open button form one visual row, so all four are
        ' hidden together.
        Me.chkRASaveText2.Visible = False
        Me.txtSave.Visible = False
        Me.XpComfo1.Visible = False
        Me.cmdSaveOpen.Visible = False

    End Sub
    ''' <summary>
    ''' speichern wechseln auf eine dokuablage wie dd wird verwehrt
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SpeichernWegDD(ByVal bTextAufruecken As Boolean)

        Me.chkRASaveDD2.Visible = False
        DdNummerAuswahl1.Enabled = False
        DdNummerAuswahl1.Visible = False
        ' wenn draft geöffnet wird und im draft die dd deaktiviert wird die text-optionen draufrücken
        'text ist nicht verfügbar wenn draft geöffnet wird
        If bTextAufruecken Then
            Dim iAbstand As Int32

            ' The distance is measured before any Top is changed, so the text row moves up by
            ' exactly one row into the slot of the hidden DD checkbox. Example: DD at 40 and text
            ' at 70 gives 30, and the text row lands at 40. Calling this again with True would
            ' shift the row a second time.
            iAbstand = Me.chkRASaveText2.Top - Me.chkRASaveDD2.Top

            Me.chkRASaveText2.Top = Me.chkRASaveText2.Top - iAbstand
            Me.txtSave.Top = Me.txtSave.Top - iAbstand
            Me.cmdSaveOpen.Top = Me.cmdSaveOpen.Top - iAbstand
            Me.XpComfo1.Top = Me.XpComfo1.Top - iAbstand

        End If


    End Sub
    ''' <summary>
    ''' keine edit der anzahlvariablen während des drucks und während der persphase
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DeaktiviereKontextmenu()

        ' All six count boxes get ContextMenuStrip1 in place of their default menu, so a right
        ' click there reaches txtAnzahl_MouseDown as a decrement.
        Me.txtAnzahlOriginal.ContextMenuStrip = Me.ContextMenuStrip1
        Me.txtAnzahlAbschrift.ContextMenuStrip = Me.ContextMenuStrip1
        Me.txtAnzahlBeglaubigteAbschrift.ContextMenuStrip = Me.ContextMenuStrip1
        Me.txtAnzahlAbschriftFrei.ContextMenuStrip = Me.ContextMenuStrip1
        Me.txtAnzahlEntwurf.ContextMenuStrip = Me.ContextMenuStrip1
        Me.txtAnzahlLAbschrift.ContextMenuStrip = Me.ContextMenuStrip1

    End Sub
    ''' <summary>
    ''' Selects the entry whose text matches sText, ignoring case; on duplicates the first match
    ''' wins. Empty text with bMustExist selects index 0 without searching. Empty text without
    ''' bMustExist is replaced by mksOhneAufdruck. Missing text is appended and selected unless
    ''' bMustExist is set; in that case the current selection stays unchanged.
    ''' </summary>
    Private Sub PutTextToCombo(ByRef oCombo As ComboBox, ByVal sText As String, Optional bMustExist As Boolean = False)
        Dim i, iIndex As Int32

        iIndex = -1

        If String.IsNullOrEmpty(sText) Then
            If bMustExist Then
                ' Setting iIndex to 0 here makes the search block below be skipped.
                iIndex = 0
                sText = String.Empty
            Else
                sText = mksOhneAufdruck
            End If
        End If

        If oXPTrace.RADebugFlag(XPtraceSysDebug.MonitorReportEvents) Then
            oXPTrace.Monitor("PutTextToCombo", oCombo.Name, sText)
        End If

        If iIndex = -1 Then
            For i = 0 To oCombo.Items.Count - 1
                If sText.Equals(oCombo.Items.Item(i).ToString, StringComparison.OrdinalIgnoreCase) Then
                    iIndex = i
                    Exit For
                End If
            Next

            If iIndex = -1 AndAlso bMustExist = False Then
                If oXPTrace.RADebugFlag() Then
                    oXPTrace.Monitor("PutTextToCombo", "Add Entry")
                End If
                ' Items.Add returns the index of the new item, so the item can be selected
                ' directly below.
                iIndex = oCombo.Items.Add(sText)
            End If
        End If
        If oXPTrace.RADebugFlag(XPtraceSysDebug.InternAktualisierung) Then
            oXPTrace.Monitor("PutTextToCombo", "Index = " & iIndex.ToString)
        End If
        If iIndex > -1 Then
            oCombo.SelectedIndex = iIndex
        End If
    End Sub
    ''' <summary>
    ''' Reads Druck/PDFDruck from sIniFile, with "0" as default. Val parses the leading number, so
    ''' "1" gives True, while "0", empty or non-numeric text gives False. Any exception while
    ''' reading also yields False.
    ''' </summary>
    Private Function DruckersteuerungVoreinstellung() As Boolean
        Dim bRetWert As Boolean

        bRetWert = False
        Try
            bRetWert = Val(RARuntime.Instance.RAGetProfile("Druck", "PDFDruck", "0", sIniFile)) <> 0
            If oXPTrace.RADebugFlag() Then
                If bRetWert Then
                    oXPTrace.Monitor("Form:Drucken", "Druckersteuerung", "SELVOLIO = ExtendedPDF lt GE")
                Else
                    oXPTrace.Monitor("Form:Drucken", "Druckersteuerung", "Word = normal lt GE")
                End If
            End If
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.MonitorDebugInfos) Then
                oXPTrace.Monitor("Form:Drucken", "Druckersteuerung", "Word = normal weil Fehler")
            End If
        End Try
        Return bRetWert
    End Function
    Private Sub PositionCheckerAccordingToTheZeitgeist()
    End Sub
    ' Zurücksetzen Autozustellung an Verkehrsanwälte ohne Akte
    Private Sub AktualisiereZustellAnwaelteOhneAkte()

        ' Resets the whole auto-delivery area: it disables every control, unchecks auto delivery
        ' and empties the lawyer list and text. AktualisiereZustellAnwaelte also uses it as its
        ' first step.
        Me.optZA1.Enabled = False
        Me.optZA2.Enabled = False
        Me.chkEB.Enabled = False
        Me.XPComboAZ.Enabled = False
        Me.TextBox1.Enabled = False
        Me.chkAutoZustell.Enabled = False
        Me.chkBEANew.Enabled = False

        Me.chkAutoZustell.Checked = False

        Me.XPComboAZ.Items.Clear()
        Me.XPComboAZ.Text = String.Empty
        Me.TextBox1.Text = String.Empty

    End Sub
    ''' <summary>
    ''' Rebuilds the delivery lawyer controls from oZusatzschreiben and returns True when at least
    ''' one lawyer exists. An iOldAnzahl of -1 marks the first fill, which takes the options, EB and
    ''' auto delivery from the defaults in oZusatzschreiben. Any other value is a refresh, which
    ''' only restores the auto-delivery tick if it was set before.
    ''' </summary>
    Private Function AktualisiereZustellAnwaelte(iOldAnzahl As Int32) As Boolean

        Dim bWert As Boolean
        Dim bCheckBoxGecheckt As Boolean
        Dim iIndex As Int32
        Dim iAnzahl As Int32

        ' The old tick must be read before the reset below clears it.
        bCheckBoxGecheckt = Me.chkAutoZustell.Checked

        AktualisiereZustellAnwaelteOhneAkte()

        iAnzahl = oZusatzschreiben.AnwaelteAnzahl

        If iAnzahl > 0 Then
            'bitte anwälte anzeigen
            For Each oAnwalt As Zustellanwalt In oZusatzschreiben.Zustellanwaelte
                ' AddItem returns the index used to reach the new CboItem. Its ItemData keeps the
                ' lawyer ID. With several lawyers each entry is marked selected; with exactly one,
                ' the name goes into TextBox1 instead.
                iIndex = Me.XPComboAZ.AddItem(oAnwalt.AName)
                With CType(Me.XPComboAZ.Items(iIndex), CboItem)
                    .ItemData = oAnwalt.ID
                    If iAnzahl > 1 Then
                        .ItemSelected = 1
                    Else
                        'einen anwalt direkt anzeigen
                        Me.TextBox1.Text = oAnwalt.AName
                    End If
                End With
            Next
            ' With one lawyer the text box takes the position and width of the hidden combo. With
            ' three lawyers the combo shows "Auswahl: 3".
            If iAnzahl = 1 Then
                'sonst wird die textbox anfangs winzig angezeigt
                Me.TextBox1.Location = Me.XPComboAZ.Location
                Me.TextBox1.Width = Me.XPComboAZ.Width
            Else
                XPComboAZ.Text = "Auswahl: " + iAnzahl.ToString
            End If
            Me.TextBox1.Visible = iAnzahl = 1
            Me.XPComboAZ.Visible = iAnzahl > 1

            'autozustellung
            Me.chkAutoZustell.Enabled = True
            Me.chkBEANew.Enabled = True
            ' On a refresh, the option buttons and EB are left as the reset left them.
            If iOldAnzahl <> -1 Then
                'nur wenn vorher schon angekreuzt
                If bCheckBoxGecheckt Then
                    Me.chkAutoZustell.Checked = True
                End If
            Else
                ' An AutoZustellWert of 2 selects the second option; any other value selects the
                ' first.
                If oZusatzschreiben.AutoZustellWert = 2 Then
                    Me.optZA2.Checked = True
                Else
                    Me.optZA1.Checked = True
                End If

                If oZusatzschreiben.EmpfangsbekenntnisPreChecked Then
                    Me.chkEB.Checked = True
                Else
                    Me.chkEB.Checked = False
                End If

                Me.chkAutoZustell.Checked = oZusatzschreiben.AutoZustellPreChecked
            End If

            bWert = True
        Else
            bWert = False
        End If
        Return bWert
    End Function
    ''' <summary>
    ''' Guards every schema write. It returns True only when initialisation is finished, both
    ''' oDruckschemen and SchemaAktiv exist, and the schema reports CanChangeValues. sAufrufer only
    ''' appears in the trace output.
    ''' </summary>
    Private Function ChangePossible(sAufrufer As String) As Boolean
        Dim bRet As Boolean

        bRet = False
        If bInit = False Then
            If Not oDruckschemen Is Nothing Then
                If Not oDruckschemen.SchemaAktiv Is Nothing Then
                    bRet = oDruckschemen.CanChangeValues
                Else
                    If oXPTrace.RADebugFlag() Then
                        oXPTrace.Monitor("ChangePossible", sAufrufer, "SchemaAktiv uninitiated!")
                    End If
                End If
            Else
                If oXPTrace.RADebugFlag() Then
                    oXPTrace.Monitor("ChangePossible", sAufrufer, "oDruckschemen uninitiated!")
                End If
            End If
        Else
            If oXPTrace.RADebugFlag() Then
                oXPTrace.Monitor("ChangePossible", sAufrufer, "Still Initialising")
            End If
        End If
        Return bRet
    End Function
    ''' <summary>
    ''' Saves one printer and its two trays under keys built from kind and schema name. Kind "O"
    ''' uses the original combos and "A" the copy combos; anything else, in practice "LA", uses the
    ''' LAbschrift combos. Example: schema "Standard" with kind "A" writes PrinterA_Standard,
    ''' PrinterTrayA1_Standard and PrinterTrayAF_Standard.
    ''' </summary>
    Private Sub SavePrinterProfile(sDruckschema As String, sKennung As String)
        Dim sTmpDrucker, sTmpSchacht1, sTmpSchachtF As String

        If sKennung = "O" Then
            sTmpDrucker = cmbDruckerOriginal.Text
            sTmpSchacht1 = cmbSchachtS1Original.Text
            sTmpSchachtF = cmbSchachtFolgeOriginal.Text
        ElseIf sKennung = "A" Then
            sTmpDrucker = cmbDruckerAbschrift.Text
            sTmpSchacht1 = cmbSchachtS1Abschrift.Text
            sTmpSchachtF = cmbSchachtFolgeAbschrift.Text
        Else
            sTmpDrucker = cmbDruckerLAbschrift.Text
            sTmpSchacht1 = Me.cmbSchachtS1LAbschrift.Text
            sTmpSchachtF = cmbSchachtFolgeLAbschrift.Text
        End If
        ' Tray names that are not empty are stored inside double quotes; an empty tray stays
        ' empty, and the printer name is never quoted.
        If sTmpSchacht1.Length > 0 Then
            sTmpSchacht1 = """" + sTmpSchacht1 + """"
        End If
        If sTmpSchachtF.Length > 0 Then
            sTmpSchachtF = """" + sTmpSchachtF + """"
        End If
        RARuntime.Instance.RAPutProfile("PrinterProfiles", ("Printer" + sKennung + "_" + sDruckschema), sTmpDrucker, sIniFile)
        RARuntime.Instance.RAPutProfile("PrinterProfiles", ("PrinterTray" + sKennung + "1_" + sDruckschema), sTmpSchacht1, sIniFile)
        RARuntime.Instance.RAPutProfile("PrinterProfiles", ("PrinterTray" + sKennung + "F_" + sDruckschema), sTmpSchachtF, sIniFile)
    End Sub
    Private Sub SavePrinterProfiles()
        Dim sTmpDruckschema As String

        ' The schema name is trimmed, so " X " and "X" write to the same keys.
        sTmpDruckschema = cmbDruckschema.Text.Trim
        SavePrinterProfile(sTmpDruckschema, "O")
        SavePrinterProfile(sTmpDruckschema, "A")
        SavePrinterProfile(sTmpDruckschema, "LA")

    End Sub
    ''' <summary>
    ''' iAnzahltETB is shared with the MouseDown handler and never reset here. The hint therefore
    ''' appears on at most eight hovers or clicks in total across all six boxes.
    ''' </summary>
    Private Sub txtAnzahl_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAnzahlLAbschrift.MouseHover, txtAnzahlOriginal.MouseHover, txtAnzahlBeglaubigteAbschrift.MouseHover, txtAnzahlAbschriftFrei.MouseHover, txtAnzahlEntwurf.MouseHover, txtAnzahlAbschrift.MouseHover
        Me.ToolTip1.Active = False
        If iAnzahltETB < 8 Then
            Me.ToolTip1.Active = True
            Me.ToolTip1.AutomaticDelay = 800
            Me.ToolTip1.AutoPopDelay = 3000
            Me.ToolTip1.SetToolTip(sender, stETB)
            iAnzahltETB += 1
        End If
    End Sub
    ''' <summary>
    ''' A left click adds one and a right click subtracts one. Val reads the leading number, so "3a"
    ''' becomes 4 and empty becomes 1. A decrement to zero or below clears the box; for example, "1"
    ''' becomes empty instead of "0".
    ''' </summary>
    Private Sub txtAnzahl_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtAnzahlLAbschrift.MouseDown, txtAnzahlOriginal.MouseDown, txtAnzahlBeglaubigteAbschrift.MouseDown, txtAnzahlAbschriftFrei.MouseDown, txtAnzahlEntwurf.MouseDown, txtAnzahlAbschrift.MouseDown
        Dim oText As TextBox = TryCast(sender, TextBox)
        Dim iAnzahl As Int32

        If oText IsNot Nothing Then
            oText.Focus()
            If e.Button = MouseButtons.Left Then
                oText.Text = (CInt(Val(oText.Text)) + 1).ToString
            ElseIf e.Button = MouseButtons.Right Then
                iAnzahl = CInt(Val(oText.Text)) - 1
                If iAnzahl <= 0 Then
                    oText.Text = String.Empty
                Else
                    oText.Text = iAnzahl.ToString
                End If
            End If
        End If

        ' Same counter as the hover handler, but AutomaticDelay 0 shows the hint at once after a
        ' click.
        Me.ToolTip1.Active = False
        If iAnzahltETB < 8 Then
            Me.ToolTip1.Active = True
            Me.ToolTip1.AutomaticDelay = 0
            Me.ToolTip1.SetToolTip(sender, stETB)
            iAnzahltETB += 1
        End If

    End Sub
    ''' <summary>
    ''' Owner-draws the printer lists: the item at DefaultPrinterIndex is drawn in dark blue and all
    ''' others in black. Drawing happens only when oDruckschemen exists and a default index is
    ''' known; otherwise the handler draws nothing for the item.
    ''' </summary>
    Private Sub Drucker_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cmbDruckerOriginal.DrawItem, cmbDruckerAbschrift.DrawItem, cmbDruckerLAbschrift.DrawItem
        Dim oCombo As ComboBox = CType(sender, ComboBox)
        Dim oFont As Font = oCombo.Font
        Dim oTextBrush As Brush
        Dim fBold As Boolean

        If oDruckschemen IsNot Nothing AndAlso oDruckerInfo.DefaultPrinterIndex > -1 Then
            e.DrawBackground()

            fBold = e.Index = oDruckerInfo.DefaultPrinterIndex

            If fBold Then
                oTextBrush = New SolidBrush(Color.FromArgb(0, 0, 192))
                e.Graphics.DrawString(oCombo.Items(e.Index).ToString, oFont, oTextBrush, New RectangleF(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height))
            Else
                oTextBrush = Brushes.Black
                e.Graphics.DrawString(oCombo.Items(e.Index).ToString, oFont, oTextBrush, New RectangleF(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height))
            End If

            e.DrawFocusRectangle()
        End If

    End Sub
    ''' <summary>
    ''' Tray items are all drawn in black, with no special case.
    ''' </summary>
    Private Sub Schacht_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cmbSchachtFolgeAbschrift.DrawItem, cmbSchachtFolgeOriginal.DrawItem, cmbSchachtFolgeLAbschrift.DrawItem, cmbSchachtS1Original.DrawItem, cmbSchachtS1Abschrift.DrawItem, cmbSchachtS1LAbschrift.DrawItem
        Dim oCombo As ComboBox = CType(sender, ComboBox)
        Dim oTextBrush As Brush

        e.DrawBackground()

        oTextBrush = Brushes.Black
        e.Graphics.DrawString(oCombo.Items(e.Index).ToString, oCombo.Font, oTextBrush, New RectangleF(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height))

        e.DrawFocusRectangle()

    End Sub
    ''' <summary>
    ''' Runs the autocomplete helper on the edited combo. bInit is raised during the call so that
    ''' the resulting TextChanged events do nothing, and ChangePossible rejects schema writes. The
    ''' helper is called repeatedly until it returns True.
    ''' </summary>
    Private Sub SchachtOderDrucker_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSchachtFolgeLAbschrift.TextChanged, cmbSchachtS1LAbschrift.TextChanged, cmbDruckerLAbschrift.TextChanged, cmbSchachtFolgeAbschrift.TextChanged, cmbSchachtS1Abschrift.TextChanged, cmbDruckerAbschrift.TextChanged, cmbSchachtFolgeOriginal.TextChanged, cmbSchachtS1Original.TextChanged, cmbDruckerOriginal.TextChanged
        Dim oCombo As ComboBox
        Dim bResult As Boolean
        Select Case True
            Case bInit
            'mache nichts
            Case Else
                oCombo = CType(sender, ComboBox)
                bInit = True
                Do
                    bResult = Helper.CboAutoVervollständigen(oCombo, True)
                Loop Until bResult = True
                bInit = False
        End Select
    End Sub
    ''' <summary>
    ''' Überprüft, ob Schacht1 und Folgeschacht gleich sind, sonst kein Duplex
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SchachtOriginal_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmbSchachtFolgeOriginal.Validating, cmbSchachtS1Original.Validating
        ' Fires when either original tray combo validates: two different trays uncheck overall
        ' duplex. Duplex is not re-enabled when the trays match again.
        If cmbSchachtS1Original.Text <> cmbSchachtFolgeOriginal.Text And chkOriginalDuplex.Checked Then
            chkOriginalDuplex.Checked = False
        End If
    End Sub
    ''' <summary>
    ''' Überprüft, ob Schacht1 und Folgeschacht gleich sind, sonst kein Duplex
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SchachtAbschrift_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmbSchachtFolgeAbschrift.Validating, cmbSchachtS1Abschrift.Validating
        If cmbSchachtS1Abschrift.Text <> cmbSchachtFolgeAbschrift.Text And chkAbschriftDuplex.Checked Then
            chkAbschriftDuplex.Checked = False
        End If
    End Sub
    ''' <summary>
    ''' Überprüft, ob Schacht1 und Folgeschacht gleich sind, sonst kein Duplex
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SchachtLAbschrift_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmbSchachtFolgeLAbschrift.Validating, cmbSchachtS1LAbschrift.Validating
        If cmbSchachtS1LAbschrift.Text <> cmbSchachtFolgeLAbschrift.Text And chkLAbschriftDuplex.Checked Then
            chkLAbschriftDuplex.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Refills both original tray combos from the trays of the chosen printer and selects the first
    ''' tray, or shows mksOhneAufdruck when the printer has none. Filling the combos fires
    ''' cmbSchachtOriginal_SelectedIndexChanged, so tray values can reach the schema before the
    ''' printer value does. Duplex is then enabled according to the printer's capability.
    ''' </summary>
    Private Sub cmbDruckerOriginal_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbDruckerOriginal.SelectedIndexChanged
        Dim oPrintTray As ComboBox
        Dim oPrintTF As ComboBox

        If Me.cmbDruckerOriginal.SelectedIndex = -1 Then
            ' Going back to the default printer raises this event again, and the second pass runs
            ' the else branch. If the default index is also -1, the selection stays empty and the
            ' trays are not touched.
            Me.cmbDruckerOriginal.SelectedIndex = Me.oDruckerInfo.DefaultPrinterIndex
        Else
            Dim oTrays As List(Of galvolin.common.out.Printer.Printer.P_Schacht) = oDruckerInfo.GetAvailableTraysEx(Me.cmbDruckerOriginal.Text)

            oPrintTray = Me.cmbSchachtS1Original
            With oPrintTray
                .SuspendLayout()
                .Items.Clear()
                For Each oTray As galvolin.common.out.Printer.Printer.P_Schacht In oTrays
                    .Items.Add(oTray.Schachtname)
                Next
                If oTrays.Count > 0 Then
                    .SelectedIndex = 0
                Else
                    .SelectedText = mksOhneAufdruck
                End If
            End With
            oPrintTF = Me.cmbSchachtFolgeOriginal
            With oPrintTF
                .SuspendLayout()
                .Items.Clear()
                For Each oTray As galvolin.common.out.Printer.Printer.P_Schacht In oTrays
                    .Items.Add(oTray.Schachtname)
                Next
                If oTrays.Count > 0 Then
                    .SelectedIndex = 0
                Else
                    .SelectedText = mksOhneAufdruck
                End If
                .ResumeLayout()
            End With
            Me.cmbSchachtS1Original.ResumeLayout()

            Me.chkOriginalDuplex.Enabled = oDruckerInfo.IsDuplex(Me.cmbDruckerOriginal.Text)

            If ChangePossible("DruckerOrig_SelIndChngd") Then
                If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.Original_Drucker, Me.cmbDruckerOriginal.Text) = True Then
                    AbleSchemaSpeichernButton()
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Same sequence as for the original, using the copy combos and Abschrift_Drucker. There is no
    ''' -1 check, so trays are looked up for whatever text the printer combo currently holds.
    ''' </summary>
    Private Sub cmbDruckerAbschrift_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbDruckerAbschrift.SelectedIndexChanged
        Dim oPrintTray As ComboBox
        Dim oPrintTF As ComboBox
        Dim oTrays As List(Of galvolin.common.out.Printer.Printer.P_Schacht) = oDruckerInfo.GetAvailableTraysEx(Me.cmbDruckerAbschrift.Text)

        oPrintTray = Me.cmbSchachtS1Abschrift
        With oPrintTray
            .SuspendLayout()
            .Items.Clear()
            For Each oTray As galvolin.common.out.Printer.Printer.P_Schacht In oTrays
                .Items.Add(oTray.Schachtname)
            Next
            If oTrays.Count > 0 Then
                .SelectedIndex = 0
            Else
                .SelectedText = mksOhneAufdruck
            End If
        End With
        oPrintTF = Me.cmbSchachtFolgeAbschrift
        With oPrintTF
            .SuspendLayout()
            .Items.Clear()
            For Each oTray As galvolin.common.out.Printer.Printer.P_Schacht In oTrays
                .Items.Add(oTray.Schachtname)
            Next
            If oTrays.Count > 0 Then
                .SelectedIndex = 0
            Else
                .SelectedText = mksOhneAufdruck
            End If
            .ResumeLayout()
        End With
        Me.cmbSchachtS1Abschrift.ResumeLayout()

        Me.chkAbschriftDuplex.Enabled = oDruckerInfo.IsDuplex(Me.cmbDruckerAbschrift.Text)

        If ChangePossible("DruckerAbschr_SelIndChngd") Then
            If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.Abschrift_Drucker, Me.cmbDruckerAbschrift.Text) = True Then
                AbleSchemaSpeichernButton()
            End If
        End If

    End Sub
    ''' <summary>
    ''' Same sequence for the LAbschrift combos, writing LA_Drucker to the schema.
    ''' </summary>
    Private Sub cmbDruckerLAbschrift_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbDruckerLAbschrift.SelectedIndexChanged
        Dim oPrintTray As ComboBox
        Dim oPrintTF As ComboBox
        Dim oTrays As List(Of galvolin.common.out.Printer.Printer.P_Schacht) = oDruckerInfo.GetAvailableTraysEx(Me.cmbDruckerLAbschrift.Text)

        oPrintTray = Me.cmbSchachtS1LAbschrift
        With oPrintTray
            .SuspendLayout()
            .Items.Clear()
            For Each oTray As galvolin.common.out.Printer.Printer.P_Schacht In oTrays
                .Items.Add(oTray.Schachtname)
            Next
            If oTrays.Count > 0 Then
                .SelectedIndex = 0
            Else
                .SelectedText = mksOhneAufdruck
            End If
        End With
        oPrintTF = Me.cmbSchachtFolgeLAbschrift
        With oPrintTF
            .SuspendLayout()
            .Items.Clear()
            For Each oTray As galvolin.common.out.Printer.Printer.P_Schacht In oTrays
                .Items.Add(oTray.Schachtname)
            Next
            If oTrays.Count > 0 Then
                .SelectedIndex = 0
            Else
                .SelectedText = mksOhneAufdruck
            End If
            .ResumeLayout()
        End With
        Me.cmbSchachtS1LAbschrift.ResumeLayout()

        Me.chkLAbschriftDuplex.Enabled = oDruckerInfo.IsDuplex(Me.cmbDruckerLAbschrift.Text)

        If ChangePossible("DruckerLA_SelIndChngd") Then
            If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.LA_Drucker, Me.cmbDruckerLAbschrift.Text) = True Then
                AbleSchemaSpeichernButton()
            End If
        End If

    End Sub
    ''' <summary>
    ''' In standard print mode, first-page duplex is offered only when both trays match and the
    ''' printer supports duplex. Disabling it also unchecks it, and that fires
    ''' DuplexSchacht_CheckedChanged.
    ''' </summary>
    Private Sub cmbSchachtOriginal_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSchachtFolgeOriginal.SelectedIndexChanged, cmbSchachtS1Original.SelectedIndexChanged
        If iTVPrintMode = printword.TV_PrintMode.TV_PrintMode_Standard Then
            Me.chkOriginalDuplexS1.Enabled = (cmbSchachtS1Original.Text = cmbSchachtFolgeOriginal.Text) AndAlso _
                                             (oDruckerInfo.IsDuplex(Me.cmbDruckerOriginal.Text))
            If Not Me.chkOriginalDuplexS1.Enabled Then
                Me.chkOriginalDuplexS1.Checked = False
            End If
        End If

        If ChangePossible("SchachtOrg_SelIndChngd") Then
            Dim eDSchemawerte As DSchemawerte
            Dim oCboSchacht As ComboBox = CType(sender, ComboBox)

            ' The schema field is chosen from the control name: cmbSchachtFolgeOriginal maps to
            ' Original_SchachtF, and cmbSchachtS1Original maps to Original_Schacht1. Renaming the
            ' controls changes this mapping.
            If oCboSchacht.Name.Contains("Folge") Then
                eDSchemawerte = DSchemawerte.Original_SchachtF
            Else
                eDSchemawerte = DSchemawerte.Original_Schacht1
            End If

            If oDruckschemen.SchemaAktiv.SetValue(eDSchemawerte, oCboSchacht.Text) = True Then
                AbleSchemaSpeichernButton()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same rule as for the original trays, applied to the copy trays and their Abschrift schema
    ''' fields.
    ''' </summary>
    Private Sub cmbSchachtAbschrift_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSchachtFolgeAbschrift.SelectedIndexChanged, cmbSchachtS1Abschrift.SelectedIndexChanged
        If iTVPrintMode = printword.TV_PrintMode.TV_PrintMode_Standard Then
            Me.chkAbschriftDuplexS1.Enabled = (cmbSchachtS1Abschrift.Text = cmbSchachtFolgeAbschrift.Text) AndAlso _
                                              (oDruckerInfo.IsDuplex(Me.cmbDruckerAbschrift.Text))

            If Not Me.chkAbschriftDuplexS1.Enabled Then
                Me.chkAbschriftDuplexS1.Checked = False
            End If
        End If

        If ChangePossible("SchachtAbschr_SelIndChngd") Then

            Dim eDSchemawerte As DSchemawerte
            Dim oCboSchacht As ComboBox = CType(sender, ComboBox)

            If oCboSchacht.Name.Contains("Folge") Then
                eDSchemawerte = DSchemawerte.Abschrift_SchachtF
            Else
                eDSchemawerte = DSchemawerte.Abschrift_Schacht1
            End If

            If oDruckschemen.SchemaAktiv.SetValue(eDSchemawerte, oCboSchacht.Text) = True Then
                AbleSchemaSpeichernButton()
            End If
        End If

    End Sub
    ''' <summary>
    ''' Same rule for the LAbschrift trays. Without brackets, AndAlso still joins the text
    ''' comparison and the duplex check, because comparison binds tighter.
    ''' </summary>
    Private Sub cmbSchachtLAbschrift_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSchachtFolgeLAbschrift.SelectedIndexChanged, cmbSchachtS1LAbschrift.SelectedIndexChanged
        If iTVPrintMode = printword.TV_PrintMode.TV_PrintMode_Standard Then
            Me.chkLAbschriftDuplexS1.Enabled = cmbSchachtS1LAbschrift.Text = cmbSchachtFolgeLAbschrift.Text AndAlso _
                                               oDruckerInfo.IsDuplex(Me.cmbDruckerLAbschrift.Text)
            If Not Me.chkLAbschriftDuplexS1.Enabled Then
                Me.chkLAbschriftDuplexS1.Checked = False
            End If
        End If
        If ChangePossible("SchachtLA_SelIndChngd") Then
            Dim eDSchemawerte As DSchemawerte
            Dim oCboSchacht As ComboBox = CType(sender, ComboBox)

            If oCboSchacht.Name.Contains("Folge") Then
                eDSchemawerte = DSchemawerte.LA_SchachtF
            Else
                eDSchemawerte = DSchemawerte.LA_Schacht1
            End If

            If oDruckschemen.SchemaAktiv.SetValue(eDSchemawerte, oCboSchacht.Text) = True Then
                AbleSchemaSpeichernButton()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Maps each partial duplex checkbox by its name to a schema field, then sets the overall
    ''' duplex box as the AND of its first-page and following-page boxes. The handler is skipped
    ''' only when bSetDuplex and bInit are both True. An unknown name shows a message box with that
    ''' name.
    ''' </summary>
    Private Sub DuplexSchacht_CheckedChanged(sender As Object, e As EventArgs) Handles chkOriginalDuplexF.CheckedChanged, chkOriginalDuplexS1.CheckedChanged, chkLAbschriftDuplexF.CheckedChanged, chkLAbschriftDuplexS1.CheckedChanged, chkAbschriftDuplexS1.CheckedChanged, chkAbschriftDuplexF.CheckedChanged
        If Not (bSetDuplex And bInit) Then
            Dim oCheck As XPCheckButton = CType(sender, XPCheckButton)
            Dim sCheckerName As String = oCheck.Name
            Dim eDSchemawert As DSchemawerte

            Select Case True
                Case sCheckerName = "chkOriginalDuplexS1"
                    eDSchemawert = DSchemawerte.Original_DuplexE
                Case sCheckerName = "chkOriginalDuplexF"
                    eDSchemawert = DSchemawerte.Original_DuplexF
                Case sCheckerName = "chkAbschriftDuplexS1"
                    eDSchemawert = DSchemawerte.Abschrift_DuplexE
                Case sCheckerName = "chkAbschriftDuplexF"
                    eDSchemawert = DSchemawerte.Abschrift_DuplexF
                Case sCheckerName = "chkLAbschriftDuplexS1"
                    eDSchemawert = DSchemawerte.LA_DuplexE
                Case sCheckerName = "chkLAbschriftDuplexF"
                    eDSchemawert = DSchemawerte.LA_DuplexF
                Case Else
                    MsgBox("ungültig: " & sCheckerName)
            End Select
            ' bSetDuplex stays True while the overall box is set, so a nested call to this handler
            ' skips this block.
            If bSetDuplex = False Then
                bSetDuplex = True
                ' The name decides the group. Names containing "Original" belong to the original;
                ' LAbschrift names contain "LAbs" and are tested before the copy branch. Example:
                ' F checked and S1 unchecked leaves overall duplex unchecked.
                If sCheckerName.Contains("Original") Then
                    Me.chkOriginalDuplex.Checked = Me.chkOriginalDuplexF.Checked And Me.chkOriginalDuplexS1.Checked
                ElseIf sCheckerName.Contains("LAbs") Then
                    Me.chkLAbschriftDuplex.Checked = Me.chkLAbschriftDuplexF.Checked And Me.chkLAbschriftDuplexS1.Checked
                Else
                    Me.chkAbschriftDuplex.Checked = Me.chkAbschriftDuplexF.Checked And Me.chkAbschriftDuplexS1.Checked
                End If
                bSetDuplex = False
            End If

            ' During initialisation only the overall box is updated; the checkbox value is not
            ' written to the schema.
            If bInit = False Then
                If ChangePossible(sCheckerName) Then
                    If oXPTrace.RADebugFlag() Then
                        oXPTrace.Monitor(sCheckerName, "SetValue(" & oCheck.Checked.ToString & ")")
                    End If
                    If oDruckschemen.SchemaAktiv.SetValue(eDSchemawert, oCheck.Checked) Then
                        If oXPTrace.RADebugFlag() Then
                            oXPTrace.Monitor(sCheckerName, "SetValue = True")
                        End If
                        AbleSchemaSpeichernButton()
                    End If
                End If
            End If
        End If

    End Sub

End Class
