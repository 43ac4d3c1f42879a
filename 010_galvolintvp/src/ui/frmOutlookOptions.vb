Imports galvolin.stammdaten.ui
Imports System.Drawing
Imports System.IO
Imports galvolin.common
Imports galvolin.common.ramain
Imports galvolin.common.contracts

Namespace ui
Public Class frmOutlookOptions

    ''' <summary>
    ''' Both branches in Load set this to False while mbFreigeschaltet is True, so after Load only
    ''' mbGrund decides whether settings are saved.
    ''' </summary>
    Private mbVerwalter As Boolean
    Private mbGrund As Boolean
    ''' <summary>
    ''' Last non-negative index chosen in cboEBriefkopf. The Validating handler restores it when the
    ''' typed text matches no entry.
    ''' </summary>
    Private zuletztWahl As Int32 = 0
    Private mbFreigeschaltet As Boolean = False

    Private Sub frmOutlookOptions_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim loBKsWW As clsBKsWW = New clsBKsWW(Me.Name)
        Dim lbEMPB As Boolean = False
        Dim lstrINIfile As String
        Dim sDfFormat As String
        ' Load reads from the read-only pool path, while SichereEinstellungen builds its own path
        ' from RAPlatz.sPoolPath and writes there.
        lstrINIfile = Path.Combine(Helper.GetPoolPathReadOnly("BENUTZER"), RARuntime.Instance.RABenutzer.lNummer.ToString, "RAWORD.INI")

        With RaHelpProvider1
            .HelpNamespace = "EinstellungenOutlook"
            .SetHelpNavigator(Me, HelpNavigator.TopicId)
            .SetShowHelp(Me, True)
        End With

        ' Set unconditionally, so the rights check for system administration and the
        ' AusblendenNeueGE layout branch are not reached from here.
        mbFreigeschaltet = True
        ' On the mobile box both rights are False, so SperreGgfGEs locks the basic controls and
        ' SichereEinstellungen writes nothing.
        If (Helper.IsRMMobilBox()) Then
            mbVerwalter = False
            mbGrund = False
        Else
            If mbFreigeschaltet Then
                mbVerwalter = False
            Else
                'Sachbearbeiter systemverwaltung darf globale Module freischalten
                mbVerwalter = RARuntime.Instance.RAIsRecht(Rechtvariable.RECHT_SYSADMINISTRATION)
            End If

            mbGrund = RARuntime.Instance.RAIsRecht(Rechtvariable.RECHT_GRUNDEINSTELLUNGEN)
        End If

        If (mbFreigeschaltet) Then
            PrepareInfoButton()
            SperreGgfGEs()
        Else
            AusblendenNeueGE()
        End If
        PrepareSternInfo()

        ' Passing True makes DOCX the default, so a missing or unknown stored format comes back as
        ' DOCX.
        sDfFormat = GetDruckdateiformat(lstrINIfile, lbEMPB, True)

        ' GetDruckdateiformat returns only RTF, DOC or DOCX, so in practice Case Else is reached
        ' for DOC.
        Select Case sDfFormat
            Case "RTF"
                optDDrtf.Checked = True
            Case "DOCX"
                optDDdocX.Checked = True
            Case Else
                optDDdoc.Checked = True
        End Select
        ' Val turns the stored text into a number and any non-zero value checks the box: "0"
        ' unchecks it, while "1" or "-1" check it.
        chkStoppstelleAutomatisch.Checked = CBool(Val(RARuntime.Instance.RAGetProfile("Allgemein", "StoppstelleAutomatisch", "1", lstrINIfile)))
        ' The stored flag is inverted for display: Sternlogik=1 means the logic is on, so the
        ' "disable" box stays unchecked.
        cbDisableSternLogik.Checked = Not CBool(Val(RARuntime.Instance.RAGetProfile("EMail", "Sternlogik", "1", lstrINIfile)))

        Dim bInsFormat As Int32
        ' With an empty default, a missing key gives Val("") = 0 and selects optTextInsert0.
        ' Values other than 0 or 2 select option 1.
        bInsFormat = CType(Val(RARuntime.Instance.RAGetProfile("Allgemein", "Textbausteinformat", "", lstrINIfile)), Int32)
        Select Case bInsFormat
            Case 0
                optTextInsert0.Checked = True
            Case 2
                optTextInsert2.Checked = True
            Case Else
                optTextInsert1.Checked = True
        End Select

        Label20.Text = "Briefköpfe E-Brief"
        cboEBriefkopf.DisplayMember = "Anzeige"
        cboEBriefkopf.ValueMember = "BKNr"
        cboEBriefkopf.DataSource = loBKsWW.LoadBriefkopfNummerHTML()

        ' A saved letterhead name is put into the combo text. Without one, the first entry is
        ' selected, or the combo is cleared and disabled when the list is empty.
        Dim gstrDefaultHTMLBriefkopf As String = Helper.GetIniEntryGgfMobil("Briefkopf", "HTMLBriefkopf", String.Empty, lstrINIfile)
        If (String.IsNullOrEmpty(gstrDefaultHTMLBriefkopf)) Then
            ' The cast assumes the DataSource set above is a List(Of ComboFeldEintrag).
            If (CType(cboEBriefkopf.DataSource, List(Of clsBKsWW.ComboFeldEintrag)).Count > 0) Then
                cboEBriefkopf.SelectedIndex = 0
            Else
                cboEBriefkopf.SelectedIndex = -1
                cboEBriefkopf.Text = String.Empty
                cboEBriefkopf.Enabled = False
            End If
        Else
            cboEBriefkopf.Text = gstrDefaultHTMLBriefkopf
        End If

        If mbFreigeschaltet Then
            ' Any non-zero stored value checks the box; the default "0" leaves it unchecked.
            chkFormatAkte.Checked = Not Val(RARuntime.Instance.RAGetProfile("EMail", "AktennummerStreng", "0", lstrINIfile)) = 0
        End If

        'Set color Options
        Dim labelColor As String = RARuntime.Instance.RAGetProfile("EMail", "LabelFontColor", "", lstrINIfile)
        ' The colour is stored as "R;G;B", e.g. "255;0;0" gives red. Non-numeric parts make
        ' Convert.ToInt32 throw, and values outside 0–255 make FromArgb throw.
        If labelColor <> String.Empty Then
            Dim RGBstrings() As String = labelColor.Split(";"c)
            If RGBstrings.Count >= 3 Then
                Dim NOutlookLabelFarbe As Color = Color.FromArgb(Convert.ToInt32(RGBstrings(0)), Convert.ToInt32(RGBstrings(1)), Convert.ToInt32(RGBstrings(2)))
                OutlookLabelColorPicker.Color = NOutlookLabelFarbe
            End If
        End If
        Dim buttonColor As String = RARuntime.Instance.RAGetProfile("EMail", "ButtonFontColor", "", lstrINIfile)
        If buttonColor <> String.Empty Then
            Dim RGBstrings() As String = buttonColor.Split(";"c)
            If RGBstrings.Count >= 3 Then
                Dim NOutlookButtonFarbe As Color = Color.FromArgb(Convert.ToInt32(RGBstrings(0)), Convert.ToInt32(RGBstrings(1)), Convert.ToInt32(RGBstrings(2)))
                OutlookButtonColorPicker.Color = NOutlookButtonFarbe
            End If
        End If
        ' Custom colours count as active only when both entries are present; otherwise both
        ' pickers are disabled.
        If buttonColor <> String.Empty And labelColor <> String.Empty Then
            chkColorSettings.Checked = True
            OutlookButtonColorPicker.Enabled = True
            OutlookLabelColorPicker.Enabled = True
        Else
            chkColorSettings.Checked = False
            OutlookButtonColorPicker.Enabled = False
            OutlookLabelColorPicker.Enabled = False
        End If
        ' When parameter 70405 is off, the colour group is hidden, the form shrinks by 50 pixels
        ' and grpAnrede moves up into the freed space.
        If Helper.AufParameterAktiv(70405, 0) Then
            grpColorSettings.Visible = True
        Else
            grpColorSettings.Visible = False
            Me.Height = Me.Height - 50
            grpAnrede.Top = grpColorSettings.Top
        End If

        grpAnrede.Visible = True
        PrepareInfoAnrede()
        ' Only a stored value of exactly 1 checks the box; a missing key uses the default "1".
        chkBriefanrede.Checked = (Val(RARuntime.Instance.RAGetProfile("EMail", "MitBriefanrede", "1", lstrINIfile)) = 1)


    End Sub
    ''' <summary>
    ''' The tooltip on picInfoAnrede stays up for 20000 ms so the multi-line text can be read.
    ''' </summary>
    Private Sub PrepareInfoAnrede()
        Dim sInfo As String

        sInfo =
        vbCr + "Wird  in  der  SELVOLIO  E-Akte  Schnittstelle" + vbCr +
        "der Empfänger über das Feld 'An' ausgewählt," + vbCr +
        "wird  automatisch  die  Briefanrede  aus  der" + vbCr +
        "Adresse in den Mail-Text eingetragen."


        ToolTip3.ToolTipTitle = "Automatische Briefanrede"
        ToolTip3.AutoPopDelay = 20000

        ToolTip3.SetToolTip(Me.picInfoAnrede, sInfo)
    End Sub
    ''' <summary>
    ''' The tooltip on picInfo explains the strict file-number option (chkFormatAkte). The Shown
    ''' handler positions picInfo next to that checkbox.
    ''' </summary>
    Private Sub PrepareInfoButton()
        Dim sInfo As String

        sInfo =
        vbCr + "Bei Aktennummerneingabe wird nur das Zeichen /" + vbCr +
        "berücksichtigt, i.V.m. -(Minus) lediglich bei Eingabe" + vbCr +
        "einer Unterakte (Bsp. 1/21-1)." + vbCr + vbCr +
        "Die Zeichen .(Punkt) oder -(Minus), wie sie in" + vbCr +
        "E-Mailadressen vorkommen können, bleiben" + vbCr +
        "ansonsten unberücksichtigt."


        ToolTip2.ToolTipTitle = "E-Mails automatisiert zur E-Akte speichern"
        ToolTip2.AutoPopDelay = 20000

        ToolTip2.SetToolTip(Me.picInfo, sInfo)
    End Sub

    Private Sub PrepareSternInfo()
        Dim sInfo As String

        sInfo =
        vbCr + "Mit der aus der Textverarbeitung bekannten SELVOLIO *-Logik können" + vbCr +
        "auch in Outlook komplexe Anschreiben zur Akte generiert werden."
        ToolTip1.ToolTipTitle = "*-Logik"
        ToolTip1.AutoPopDelay = 20000

        ToolTip1.SetToolTip(Me.pbInfoStern, sInfo)
    End Sub

    ''' <summary>
    ''' Hides GroupBox2 and moves the remaining groups and their options up to fixed pixel
    ''' positions, closing the gap. Load calls it only when mbFreigeschaltet is False.
    ''' </summary>
    Private Sub AusblendenNeueGE()
        GroupBox2.Visible = False

        GroupBox1.Top = 28
        XPFraA1.Top = 104
        XPFraA1.Height = 65
        optDDdoc.Top = 25
        optDDrtf.Top = 25
        optDDdocX.Top = 25

        XPFraA2.Top = 180
        XPFraA2.Height = 65
        chkStoppstelleAutomatisch.Top = 25

        GroupBox3.Top = 256
        GroupBox3.Height = 124
        optTextInsert0.Top = 26
        optTextInsert1.Top = 55
        optTextInsert2.Top = 85
    End Sub

    ''' <summary>
    ''' Without the basic-settings right, the controls for shared settings are disabled. The colour
    ''' and salutation controls stay editable, but SichereEinstellungen skips saving unless a right
    ''' is present.
    ''' </summary>
    Private Sub SperreGgfGEs()
        If mbGrund = False Then
            chkFormatAkte.Enabled = False
            chkStoppstelleAutomatisch.Enabled = False
            cboEBriefkopf.Enabled = False
            optDDdoc.Enabled = False
            optDDrtf.Enabled = False
            optDDdocX.Enabled = False
            optTextInsert0.Enabled = False
            optTextInsert1.Enabled = False
            optTextInsert2.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Writes every setting only when mbGrund or mbVerwalter is True; otherwise OK closes the
    ''' dialog and nothing is stored.
    ''' </summary>
    Private Sub SichereEinstellungen()
        If (mbGrund Or mbVerwalter) Then
            Dim lstrPoolPath As String
            Dim lstrINIfile As String
            Dim lstrBriefkopf As String

            With RARuntime.Instance
                lstrPoolPath = .RAAddBackSlash(.RAPlatz.sPoolPath)
                lstrINIfile = lstrPoolPath + "BENUTZER\" + .RABenutzer.lNummer.ToString + "\RAWORD.INI"
            End With

            If optDDrtf.Checked = True Then
                Helper.SetIniEntryFromFile("Allgemein", "Druckdateiformat", "RTF", lstrINIfile)
            ElseIf optDDdocX.Checked Then
                Helper.SetIniEntryFromFile("Allgemein", "Druckdateiformat", "DOCX", lstrINIfile)
            Else
                Helper.SetIniEntryFromFile("Allgemein", "Druckdateiformat", "DOC", lstrINIfile)
            End If

            ' CInt(True) is -1 in Visual Basic, so a checked box writes "-1", which Load's
            ' CBool(Val(...)) reads back as True.
            Helper.SetIniEntryFromFile("Allgemein", "StoppstelleAutomatisch", CInt(chkStoppstelleAutomatisch.Checked).ToString, lstrINIfile)

            If optTextInsert0.Checked Then
                Helper.SetIniEntryFromFile("Allgemein", "Textbausteinformat", "0", lstrINIfile)
            ElseIf optTextInsert1.Checked Then
                Helper.SetIniEntryFromFile("Allgemein", "Textbausteinformat", "1", lstrINIfile)
            Else
                Helper.SetIniEntryFromFile("Allgemein", "Textbausteinformat", "2", lstrINIfile)
            End If

            If (String.IsNullOrEmpty(cboEBriefkopf.Text) = False) Then
                lstrBriefkopf = cboEBriefkopf.Text
            Else
                ' An empty combo text passes Nothing as the value; what is stored then depends on
                ' SetIniEntryFromFile.
                lstrBriefkopf = Nothing
            End If
            Helper.SetIniEntryFromFile("Briefkopf", "HTMLBriefkopf", lstrBriefkopf, lstrINIfile)

            ' Written inverted to match Load: a checked "disable" box stores 0.
            Helper.SetIniEntryFromFile("EMail", "Sternlogik", IIf(cbDisableSternLogik.Checked = True, "0", "1").ToString, lstrINIfile)
            If mbFreigeschaltet Then
                Helper.SetIniEntryFromFile("EMail", "AktennummerStreng", IIf(chkFormatAkte.Checked = True, "1", "0").ToString, lstrINIfile)
            End If

            ' Colours are saved only while the colour group is shown. Unchecking writes empty
            ' strings, which makes Load disable both pickers next time.
            If Helper.AufParameterAktiv(70405, 0) Then
                If (chkColorSettings.Checked) Then
                    Helper.SetIniEntryFromFile("EMail", "LabelFontColor", OutlookLabelColorPicker.Color.R.ToString + ";" + OutlookLabelColorPicker.Color.G.ToString + ";" + OutlookLabelColorPicker.Color.B.ToString, lstrINIfile)
                    Helper.SetIniEntryFromFile("EMail", "ButtonFontColor", OutlookButtonColorPicker.Color.R.ToString + ";" + OutlookButtonColorPicker.Color.G.ToString + ";" + OutlookButtonColorPicker.Color.B.ToString, lstrINIfile)
                Else
                    Helper.SetIniEntryFromFile("EMail", "LabelFontColor", "", lstrINIfile)
                    Helper.SetIniEntryFromFile("EMail", "ButtonFontColor", "", lstrINIfile)
                End If
            End If

            Helper.SetIniEntryFromFile("EMail", "MitBriefanrede", IIf(chkBriefanrede.Checked = True, "1", "0").ToString, lstrINIfile)
        End If
    End Sub

    ''' <summary>
    ''' Closes with Abort and does not call SichereEinstellungen.
    ''' </summary>
    Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        DialogResult = Windows.Forms.DialogResult.Abort
        Me.Close()
    End Sub

    ''' <summary>
    ''' Settings are saved before the OK result is set and the form closes.
    ''' </summary>
    Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
        SichereEinstellungen()
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Reads the stored print format in upper case and maps it to RTF, DOC or DOCX. vbNonDefault is
    ''' ByRef and is only ever set to True, for RTF, or for DOC when DOCX is the default; otherwise
    ''' it keeps the caller's value.
    ''' </summary>
    Private Function GetDruckdateiformat(ByVal vsIniFile As String, ByRef vbNonDefault As Boolean, ByVal bWordDOCX As Boolean) As String
        Dim sDefault As String
        Dim sFmtDF As String

        If (bWordDOCX) Then
            sDefault = "DOCX"
        Else
            sDefault = "DOC"
        End If

        sFmtDF = RARuntime.Instance.RAGetProfile("Allgemein", "Druckdateiformat", String.Empty, vsIniFile).ToUpper
        ' A missing entry is written back as the default immediately, so the file changes during
        ' Load.
        If sFmtDF.Length = 0 Then
            Helper.SetIniEntryFromFile("Allgemein", "Druckdateiformat", sDefault, vsIniFile)
            sFmtDF = sDefault
        End If

        Select Case sFmtDF
            Case "RTF"
                vbNonDefault = True

            Case "DOC"
                If bWordDOCX Then
                    vbNonDefault = True
                End If

            ' If DOCX is not allowed, it is downgraded, e.g. "docx" with bWordDOCX False returns
            ' "DOC".
            Case "DOCX"
                If bWordDOCX = False Then
                    sFmtDF = "DOC"
                End If

            ' Unknown values such as "PDF" return the default but are not rewritten in the file.
            Case Else
                sFmtDF = sDefault

        End Select

        GetDruckdateiformat = sFmtDF
    End Function

    Private Sub XpToolBar1_ButtonHilfeClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XpToolBar1.ButtonHilfeClick
        ' Simulates F1 so the HelpProvider set up in Load opens the EinstellungenOutlook topic.
        SendKeys.Send("{F1}")
    End Sub

    Private Sub XpToolBar1_ButtonInfoClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XpToolBar1.ButtonInfoClick
        ' Runs only when the main menu is running: it passes Ctrl+Alt+F1 and the text "32word" to
        ' RA_Keys.
        If Helper.HauptmenueGestartet Then
            Dim loRAKeys As New RAclsRAKeys
            Dim shifttasten As String = "32word"

            loRAKeys.RA_Keys(False, New KeyEventArgs(Keys.F1 Or (Keys.Control Or Keys.Alt)), shifttasten)
        End If
    End Sub

    Private Sub cboEBriefkopf_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboEBriefkopf.SelectedIndexChanged
        ' Index -1 is ignored so that clearing the text keeps the last real choice for Validating.
        If cboEBriefkopf.SelectedIndex <> -1 Then zuletztWahl = cboEBriefkopf.SelectedIndex
    End Sub

    Private Sub cboEBriefkopf_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cboEBriefkopf.Validating
        ' Typed text must match an entry exactly. For example, "xyz" with zuletztWahl 2 restores
        ' index 2, and an empty list clears the combo instead.
        Dim idx As Integer = cboEBriefkopf.FindStringExact(cboEBriefkopf.Text)
        If idx < 0 Then
            If (CType(cboEBriefkopf.DataSource, List(Of clsBKsWW.ComboFeldEintrag)).Count > 0) Then
                cboEBriefkopf.SelectedIndex = zuletztWahl
            Else
                cboEBriefkopf.SelectedIndex = -1
                cboEBriefkopf.Text = String.Empty
            End If
        End If
    End Sub

    Private Sub frmOutlookOptions_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If (mbFreigeschaltet) Then
            ' Runs after the form is shown so the current checkbox widths are used; each info icon
            ' is placed 10 pixels to the right of its checkbox.
            picInfo.Left = chkFormatAkte.Left + chkFormatAkte.Width + 10
            picInfoAnrede.Left = chkBriefanrede.Left + chkBriefanrede.Width + 10
        End If
    End Sub

    Private Sub chkColorSettings_CheckedChanged(sender As Object, e As EventArgs) Handles chkColorSettings.CheckedChanged
        ' Keeps the pickers' enabled state in step with the checkbox, the same way Load sets it.
        If chkColorSettings.Checked = True Then
            OutlookButtonColorPicker.Enabled = True
            OutlookLabelColorPicker.Enabled = True
        Else
            OutlookButtonColorPicker.Enabled = False
            OutlookLabelColorPicker.Enabled = False
        End If
    End Sub
End Class
End Namespace
