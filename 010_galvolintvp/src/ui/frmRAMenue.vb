' Shows the menu entries from a menu engine as a grid of buttons and lets the user pick one,
' either by clicking a button or by typing its escape number into a small text box; the chosen key
' is exposed through ButtonKey together with DialogResult OK. Load builds the label and text box,
' pre-fills the text box with the stored preselection, and then sorts and lays out the buttons
' using the stored sort setting. Typed text is resolved through two list predicates that share the
' sMatschki field, so that field must be set just before each Find and cleared afterwards.
' Changing the sort from the toolbar rebuilds every button and writes the choice to the ini file,
' where the next Load reads it. Centering, film playback and the film-running query are handed to
' whoever handles the form's events.
Imports Selvolio.Central.Global
Imports galvolin.common


Namespace ui
''' <summary>
''' Das Fenster, das entweder als Menü oder zur Auswahl beim kleinen Menü geöffnet wird.
''' Eine einmal ausgewählte Sortierung soll für die Menüaufrufe von ruafen und vom WINT
''' gemeinsam gelten; deshalb wird diese Einstellung in der persönlichen Konfiguration geleistet
''' </summary>
Partial Public Class frmRAMenue
    Public Event OnCenterDialog As CenterParent
    Public Event OnShowFilm As OnShowFilmEventHandler
    Public Event OnAskForRunningFilm As OnAskForRunningFilmEventHandler

    ''' <summary>
    ''' Filled once in Load and then only reordered by SortierMal; it stays Nothing until Load has
    ''' run, which SortierMal checks for.
    ''' </summary>
    Private oButtonList As List(Of clsMenueEscapeOnly.MenuInfo) = Nothing
    Private bWebAkte As Boolean = False
    ''' <summary>
    ''' Set just before DialogResult becomes OK: a menu key from a button Tag or from typed input,
    ''' or "Quit"/"Quitt" for the typed letters e and q.
    ''' </summary>
    Private sButtonKey As String = Nothing
    Private oTextBox As System.Windows.Forms.TextBox
    Private sIniFile As String = String.Empty
    Private iLizArt As Helper.RALizenzModell = Helper.RALizenzModell.lizStandard
    Private oOriginalFormSize As Size
    ''' <summary>
    ''' The constructor replaces "keine" with the trimmed stored preselection when one exists; Load
    ''' later rereads the untrimmed value into the text box.
    ''' </summary>
    Private sVoraus As String = "keine"
    ''' <summary>
    ''' While True, TextChange ignores the text, so Vorauswahl_Click can write the text box without
    ''' selecting an entry.
    ''' </summary>
    Private bInit As Boolean = False
    Private sHelpfile As String

    Public ReadOnly Property ButtonKey As String
        Get
            Return sButtonKey
        End Get
    End Property

    Private Sub SetFokusOnTextbox()
        ' oTextBox exists only after Load, and Activated can fire before or without it.
        If (Not oTextBox Is Nothing) AndAlso oTextBox.Enabled Then
            oTextBox.Focus()
        End If
    End Sub

    Private Sub frmRAMenue_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        SetFokusOnTextbox()
    End Sub


    Private Sub frmRAMenue_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        ' Enter only moves focus to the OK button; the KeyUp handler then clicks it, so the typed
        ' number is resolved in the same way as a mouse click on OK.
        If e.KeyChar = Convert.ToChar(13) Or e.KeyChar = Convert.ToChar(13) Then
            e.Handled = True
            XpsAbschluss1.Button(galvolin.ui.XPSAbschluss.btnIds.OK).Focus()

        ElseIf e.KeyChar = Convert.ToChar(27) Then
            e.Handled = True

            ' Setting DialogResult on a modally shown form closes it, so Escape and the further
            ' character code both dismiss the menu with Abort.
            Me.DialogResult = System.Windows.Forms.DialogResult.Abort
        ElseIf e.KeyChar = Convert.ToChar(69) Then
            e.Handled = True

            Me.DialogResult = System.Windows.Forms.DialogResult.Abort
        End If
    End Sub


    Private Sub frmRAMenue_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        If e.KeyCode = Keys.Enter Then

            CType(XpsAbschluss1.Button(galvolin.ui.XPSAbschluss.btnIds.OK), Button).PerformClick()
            e.Handled = True
        End If
    End Sub


    Private Sub frmRAMenue_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim bTouchDpi As Boolean = False

        Text += " Word-Schnittstelle"

        ' Touch layout is used at a horizontal resolution of 120 DPI or when the TVP7 menu
        ' parameter is active; CreateButtons repeats the same test.
        bTouchDpi = Me.CreateGraphics.DpiX = 120 Or Helper.AufParameterAktiv(Params.MenueInTVP7, 0)

        If bTouchDpi AndAlso Not Text.Contains("[Touch]") Then
            Text += "   [Touch]"
        End If


        'Originale Breite, Tiefe und Position auffangen
        oOriginalFormSize = Me.Size

        'Einlesen und anzeigen der vorhandenen Buttons
        Dim oMenuEngine As New clsMenueEscapeOnly(iLizArt, bWebAkte, Nothing)
        ' A Nothing result is the only failure that is detected; an empty list still builds an
        ' empty menu.
        oButtonList = oMenuEngine.LeseDatenFuerUebersicht(False)
        oMenuEngine = Nothing

        If oButtonList Is Nothing Then
            MsgBox("Fehler beim Laden des Menüs")
            ' Exit Sub follows Close because the code below uses oButtonList.
            Me.Close()
            Exit Sub
        End If


        ''Beschriftung Escape-Zeichen
        Dim oLabel As New Label
        oLabel.Anchor = AnchorStyles.Bottom
        ' Bottom anchoring keeps the label and text box at the bottom edge while CreateButtons
        ' increases the form height.
        oLabel.Top = Me.Height - oLabel.Height - CInt(IIf(bTouchDpi, 34, 26))
        oLabel.Left = 70
        oLabel.Width = CInt(IIf(bTouchDpi, 62.5, 50))
        oLabel.Text = "Gewählt:"
        Me.Controls.Add(oLabel)
        Me.Controls.SetChildIndex(oLabel, 0)
        Me.UpdateZOrder()

        'Textbox einbauen
        oTextBox = New System.Windows.Forms.TextBox
        With oTextBox
            .Anchor = AnchorStyles.Bottom
            .Top = oLabel.Top - 4
            .Width = 30
            ' Two characters is the longest input that IsTextInputUnique evaluates.
            .MaxLength = 2
            .Left = oLabel.Left + oLabel.Width
        End With

        If Helper.AufParameterAktiv(galvolin.common.Params.MenueInTVP7, 0) Then
            oLabel.BackColor = Color.White
            ' In the TVP7 layout the label and text box move down by 8 and 11 pixels, which also
            ' puts the text box 1 pixel below the label instead of 4 pixels above it.
            oLabel.Top += 8
            oTextBox.Top += 11
            BackColor = Color.White
            XpFrame1.BackColor = Color.White
            XpFrame1.Style = galvolin.ui.XPFameStyle.Abgerundet

            oTextBox.BorderStyle = BorderStyle.FixedSingle
            oTextBox.BackColor = Color.White
            Icon = My.Resources.Word_FensterNeu
        End If


        sVoraus = ramain.RARuntime.Instance.RAGetProfile("Allgemein", "BEFVOR", "", sIniFile)
        oTextBox.Text = sVoraus

        ' The handler is attached only after the preselection has been written, so a stored value
        ' such as "3" is shown but not selected at once.
        AddHandler oTextBox.TextChanged, AddressOf TextChange

        Me.Controls.Add(oTextBox)
        Me.Controls.SetChildIndex(oTextBox, 1)
        Me.UpdateZOrder()


        'Defaultsortierung: Nummerische oder Alphabetische Ansicht
        Dim sSortierung As String = ramain.RARuntime.Instance.RAGetProfile("Allgemein", "NummKonfig", "", sIniFile)
        ' Val yields 0 for an empty or non-numeric setting, so "" leads to alphabetical order and
        ' "1" to numeric order.
        Dim iSortierung As Double = Val(sSortierung)

        If iSortierung <> 0 Then
            ' Goes through the same handlers as the menu entries, whose guards skip the sort only
            ' when that entry is already checked.
            SortNumber(sender, e)
        Else
            SortAlpha(sender, e)
        End If

        With RaHelpProvider1
            .HelpNamespace = sHelpfile
            .SetHelpKeyword(Me, "5200")
            .SetHelpNavigator(Me, HelpNavigator.TopicId)
            .SetShowHelp(Me, True)
        End With


        CenterDialog()
    End Sub

    ''' <summary>
    ''' Wir brauchen bei momentan 43.05 eine Möglichkeit, den Dialog in den Mittelpunkt seines Vaters zu bekommen.
    ''' Also feuern wir ein Event ab, bei dem als Paramternachrutsch unser Dialog durchgereicht wird. Dort kann dann
    ''' CenterDialog pro Dialog aufgerufen werden
    ''' </summary>
    Private Sub CenterDialog()
        ' Without a handler nothing happens and the form keeps its default position.
        RaiseEvent OnCenterDialog(New OnCenterDialogEventArgs(Me))
    End Sub

    ''' <summary>Nur zum Aussortieren der Liste mit bereits übergebenem Array benötigt</summary>
    Private sMatschki As String = Nothing

    Private Function PredicateEscapeMatch(oItem As clsMenueEscapeOnly.MenuInfo) As Boolean
        Dim bAntwort As Boolean
        If oItem.Useable Then
            ' A two-character input with a leading zero is compared without the zero: "03" matches
            ' an entry whose number is "3", not one whose number is "03".
            If sMatschki.Length = 2 And sMatschki.StartsWith("0") Then
                'wenn '03' eingegeben wurde - '3' wäre möglich - dann bitte '03'
                bAntwort = (sMatschki.Substring(1) = oItem.NummerEscape)
            Else
                bAntwort = (oItem.NummerEscape = sMatschki)
            End If
        Else
            bAntwort = False
        End If

        Return bAntwort
    End Function


    Private Function PredicateEscapePossible(oItem As clsMenueEscapeOnly.MenuInfo) As Boolean
        ' A prefix test: "1" is possible for the numbers "1", "12" and "15"; disabled entries
        ' never count.
        Return (oItem.NummerEscape.StartsWith(sMatschki)) And oItem.Useable 'kann sogar sein, das oItem.NummerEscape leer ist und bei '02' auch '02' rauskommen soll
    End Function


    ''' <summary>
    ''' Button-Key zu übergebenem Escape-Zeichen aus Button-Liste ermitteln. Aber nur, wenn Useable...
    ''' </summary>
    ''' <returns>Keys.Aktion oder Nothing</returns>
    Private Function GetKeyFromTextInput() As String
        Dim sReturn As String = Nothing
        Dim sInput As String

        sInput = oTextBox.Text.Trim
        If Not String.IsNullOrEmpty(sInput) Then
            Try
                sMatschki = sInput
                ' Any exception from the lookup is swallowed by the empty Catch, leaving sReturn
                ' as Nothing.
                sReturn = oButtonList.Find(AddressOf Me.PredicateEscapeMatch).Key
            Catch
            End Try
            ' The shared field is cleared so that the next predicate call always starts from
            ' freshly set input.
            sMatschki = Nothing
        End If

        Return sReturn
    End Function


    ''' <summary>
    ''' One character counts as unique when exactly one usable entry's number starts with it, and
    ''' sKey then receives the exact match, if any; two characters must match exactly. With the
    ''' numbers "3" and "31", typing "3" finds two candidates and waits for a second character.
    ''' </summary>
    Private Function IsTextInputUnique(ByRef sKey As String) As Boolean
        Dim bBingo As Boolean = False
        Dim sInput As String
        Dim oList As List(Of clsMenueEscapeOnly.MenuInfo)

        sInput = oTextBox.Text.Trim
        If Not String.IsNullOrEmpty(sInput) Then

            Try
                sMatschki = sInput

                If sMatschki.Length = 1 Then
                    oList = oButtonList.FindAll(AddressOf Me.PredicateEscapePossible)
                    If Not oList Is Nothing AndAlso oList.Count = 1 Then
                        bBingo = True
                        sKey = GetKeyFromTextInput()
                    End If

                ElseIf sMatschki.Length = 2 Then
                    ' Longer input cannot reach this branch because the text box is limited to two
                    ' characters.
                    sKey = GetKeyFromTextInput()
                    bBingo = Not String.IsNullOrEmpty(sKey)
                End If
            Catch
            Finally
                ' Cleared even if the lookup throws, because the predicates read this field.
                sMatschki = Nothing
            End Try

        End If


        Return bBingo
    End Function


    Private Sub TextChange(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sKey As String = Nothing

        If Not bInit Then
            If IsTextInputUnique(sKey) Then
                ' A unique prefix without an exact match, for example "3" when only "31" exists,
                ' returns True with an empty key and selects nothing.
                If Not String.IsNullOrEmpty(sKey) Then
                    sButtonKey = sKey
                    Me.DialogResult = System.Windows.Forms.DialogResult.OK
                End If
            Else
                'Quit bei 2 X ESC bei 'e' oder 'E'
                If oTextBox.Text.ToLower = "e" Then
                    sButtonKey = "Quit"
                    Me.DialogResult = System.Windows.Forms.DialogResult.OK
                ElseIf oTextBox.Text.ToLower = "q" Then
                    sButtonKey = "Quitt"
                    Me.DialogResult = System.Windows.Forms.DialogResult.OK
                End If
            End If
        End If

    End Sub


    Private Sub CreateButtons(ByVal oList As List(Of clsMenueEscapeOnly.MenuInfo))
        Dim oButton As Button
        Dim oLabel As Label
        Dim iLoops As Integer = 0
        Dim iButtons As Integer = 0
        Dim oMenuEntry As clsMenueEscapeOnly.MenuInfo
        Dim sSchnellwahl As String
        Dim iLabelWidth As Integer = 24
        Dim iButtonsPerColumn As Integer
        Dim iButtonWidth As Integer = 0
        Dim iButtonMargin As Integer = 4
        Dim iColumnHeight As Integer = 0
        Dim bTouchDpi As Boolean = False
        Dim bTVP7 As Boolean = Helper.AufParameterAktiv(Params.MenueInTVP7, 0)
        Dim fontSegoe As Font = New Font("Verdana", 11.0, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel) 'neuer Font

        bTouchDpi = Me.CreateGraphics.DpiX = 120 Or bTVP7

        Me.SuspendLayout()

        If bTouchDpi Then
            ' Touch mode takes a fifth of the entries per column, capped at 10 (42 entries give 8
            ' per column, 60 give 10); otherwise a quarter (42 give 10). With fewer entries than
            ' the divisor this is 0, and each button then starts its own column.
            iButtonsPerColumn = Math.Min(oList.Count \ 5, 10)
        Else
            iButtonsPerColumn = oList.Count \ 4
        End If

        ' The height grows from the size restored by SortierMal, so repeated sorts do not keep
        ' enlarging the form.
        Me.Height += 4

        If bTouchDpi Then iButtonMargin *= 4 'Damit die Funktion auch bei Abweichung von 120dpi noch passt

        For Each oMenuEntry In oList
            sSchnellwahl = oMenuEntry.NummerEscape
            oButton = New Button
            oLabel = New Label

            If iColumnHeight = 0 Then
                'Imagehöhe berücksichtigen und berechnen
                iColumnHeight = oButton.Height
            End If

            If bTouchDpi Then
                oButton.Height *= 2
                ' In touch mode every button is twice as high, and rows are 11 pixels taller than
                ' the button.
                iColumnHeight = oButton.Height + 11
            End If

            With oLabel
                .Text = sSchnellwahl
                .TextAlign = ContentAlignment.MiddleRight
                .Top = (iLoops * iColumnHeight) + CInt(IIf(bTouchDpi, 9, 6)) + 4 + iButtonMargin '2 Pixel Linienstärke
                ' iButtonWidth is still 0 for the first button, but that button is in column 0, so
                ' the product is 0 in either case.
                .Left = (iButtons * iButtonWidth) + 4
                .Width = iLabelWidth
                XpFrame1.Controls.Add(oLabel)
            End With

            'Buttonaufbau
            With oButton
                .Left = (iButtons * iButtonWidth) + iLabelWidth + 4
                .Top = (iLoops * iColumnHeight) + 4 + 4 + iButtonMargin
                ' The width is scaled from the default button width, by 2.9 in touch mode and 2.5
                ' otherwise.
                .Width = CInt(oButton.Width * CDbl(IIf(bTouchDpi, 2.9, 2.5)))
                .Text = oMenuEntry.Bezeichnung

                .TextAlign = ContentAlignment.MiddleRight ' Textausrichtung auf "rechts" 

                If bTVP7 Then
                    .BackColor = Color.White
                    .FlatStyle = FlatStyle.Flat
                    .Font = fontSegoe  'neue Schriftart
                    oButton.Top -= 6
                    oLabel.Left -= 2
                Else
                    .Font = New Font(Font.FontFamily, 7.5) 'neue Schriftart bei altem Layout
                End If

                'Image zuweisen
                Dim oBild As System.Drawing.Icon
                ' When the resource is missing no image is set and only the text is shown.
                oBild = HoleBildDirekt(CStr(oMenuEntry.BildName))
                If Not oBild Is Nothing Then
                    .Image = oBild.ToBitmap
                    .ImageAlign = ContentAlignment.MiddleLeft
                End If

                'Button grau, wenn nicht useable:
                .Enabled = oMenuEntry.Useable

                ' ButtonClick reads the key back from Tag.
                .Tag = oMenuEntry.Key
                AddHandler oButton.Click, AddressOf Me.ButtonClick
                XpFrame1.Controls.Add(oButton)
            End With

            ' The column pitch is fixed by the first label and button and used for every later
            ' column.
            If iButtonWidth = 0 Then iButtonWidth = oLabel.Width + oButton.Width + 4

            ' The form gets taller only while the first column is filled, because later columns
            ' reuse those rows.
            If iButtons = 0 Then Me.Height += iColumnHeight

            iLoops += 1

            ' When a column reaches iButtonsPerColumn, the row counter restarts and the next
            ' column begins.
            If iLoops >= iButtonsPerColumn Then
                If iButtons = 0 Then
                    Me.Height += 4
                End If
                iLoops = 0
                iButtons += 1
            End If
        Next

        ' iButtons counts completed columns, and one more is added for the last one: 42 entries at
        ' 10 per column end with iButtons 4, giving 5 column widths plus 20 pixels.
        Me.Width = (iButtonWidth * (iButtons + 1)) + 20 'Breite des Buttonwidth * Buttonanzahl

        Me.ResumeLayout()

    End Sub


    ''' <summary>
    ''' Click eines der Menü-Buttons abarbeiten
    ''' </summary>
    Private Sub ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' An exact type check, so only plain Button senders are handled.
        If sender.GetType Is GetType(Button) Then
            Dim oButton As Button = DirectCast(sender, Button)

            If Not oButton.Tag Is Nothing Then
                sButtonKey = oButton.Tag.ToString
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            End If

        End If
    End Sub


    Private Function HoleBildDirekt(ByVal sName As String) As System.Drawing.Icon
        Dim oReturn As System.Drawing.Icon = Nothing

        Try
            ' If the resource exists but is not an Icon, the cast throws; the error is reported
            ' and Nothing is returned.
            oReturn = CType(My.Resources.ResourceManager.GetObject(sName), System.Drawing.Icon)
        Catch
            GenerateError("frmRAMenue")
        End Try

        Return oReturn
    End Function

    Private Sub XpsAbschluss1_ButtonAbbruchClick(sender As Object, e As EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        ' Hide is called as well, so the form is also hidden when it is not shown modally.
        Me.DialogResult = System.Windows.Forms.DialogResult.Abort
        Me.Hide()

    End Sub

    Private Sub XpsAbschluss1_ButtonOKClick(sender As Object, e As EventArgs) Handles XpsAbschluss1.ButtonOKClick
        Dim sKey As String

        ' When the typed text matches no usable entry, the dialog stays open and the text box gets
        ' the focus again.
        sKey = GetKeyFromTextInput()
        If Not sKey Is Nothing Then
            sButtonKey = sKey
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Else
            SetFokusOnTextbox()
        End If
    End Sub


    Public Sub New(ByVal IniFile As String, ByVal bWAkte As Boolean, ByVal iLizenzart As Helper.RALizenzModell, ByVal sHilfe As String)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        sIniFile = IniFile
        bWebAkte = bWAkte
        iLizArt = iLizenzart
        ' Registers the Ansicht entries A2 and A3, which SortierMal checks and unchecks, and the
        ' Extras entry E1 for the preselection.
        XpToolBar1.AddTool(galvolin.ui.XPToolBar.TBControlTyp.tbtButtonCombo, "&Ansicht", galvolin.ui.XPButton.BtnStdType.User, Nothing, "Ansicht", Nothing)
        XpToolBar1.AddSubMenuEintrag("Ansicht", "Sortierung &alphabetisch", "A2", AddressOf SortAlpha)
        XpToolBar1.AddSubMenuEintrag("Ansicht", "Sortierung nach &Nummern", "A3", AddressOf SortNumber)

        XpToolBar1.AddTool(galvolin.ui.XPToolBar.TBControlTyp.tbtButtonCombo, Nothing, galvolin.ui.XPButton.BtnStdType.Extras, Nothing, "Extras", Nothing)

        sVoraus = ramain.RARuntime.Instance.RAGetProfile("Allgemein", "BEFVOR", "", sIniFile).Trim
        If sVoraus = String.Empty Then sVoraus = "keine"
        XpToolBar1.AddSubMenuEintrag("Extras", "&Vorauswahl", "E1", AddressOf Vorauswahl_Click)

        sHelpfile = sHilfe
    End Sub


    Private Sub Vorauswahl_Click(sender As Object, e As EventArgs)
        Dim sNeu As String

        sNeu = InputBox("Ihre Vorauswahl?", "Vorauswahl einstellen", sVoraus)
        ' InputBox returns an empty string on Cancel, so the preselection is cleared by entering
        ' "keine", not by leaving the input empty.
        If sNeu = String.Empty Then Exit Sub 'Abbruch

        If sNeu = "keine" Then sNeu = String.Empty

        ' Numeric input is normalised through Int32, for example "07" becomes "7"; anything else
        ' stores an empty preselection.
        If IsNumeric(sNeu) Then
            sVoraus = Convert.ToInt32(sNeu).ToString.Trim
            sNeu = sVoraus
        Else
            sNeu = String.Empty
        End If

        Helper.SetIniEntryFromFile("Allgemein", "BEFVOR", sNeu, sIniFile)

        If Not oTextBox Is Nothing Then
            ' The text box shows the new value without that value selecting an entry.
            bInit = True
            oTextBox.Text = sNeu
            SetFokusOnTextbox()
            bInit = False
        End If

    End Sub

    Private Sub SortAlpha(sender As Object, e As EventArgs)
        If Not XpToolBar1.Get_SubMenuChecked("Ansicht", "A2") Then 'Nur was tun, wenn Mausklick nicht auf IHM-Wahl-Eintrag passiert
            SortierMal(True)
        End If
    End Sub

    ''' <summary>
    ''' Sortierung ändern
    ''' </summary>
    Private Sub SortierMal(bNachBezeichnung As Boolean)
        If oButtonList Is Nothing Then Exit Sub

        Me.Cursor = Cursors.WaitCursor

        Dim oComparer As CompareMenuEntry
        Dim eSortArt As CompareMenuEntry.Sortierfeld

        'Alle Controls, d.h. alle Buttons löschen
        For i As Integer = Me.XpFrame1.Controls.Count - 1 To 0 Step -1
            ' Removes every label and button from the frame, going backwards so the remaining
            ' indices stay valid.
            Me.XpFrame1.Controls.RemoveAt(i)
        Next
        ' CreateButtons grows the form from this original size.
        Me.Size = oOriginalFormSize

        'Aufstellen der Sortierung
        If oButtonList.Count > 0 Then
            If bNachBezeichnung Then
                eSortArt = CompareMenuEntry.Sortierfeld.E_SORT_BEZEICHNUNG
            Else
                eSortArt = CompareMenuEntry.Sortierfeld.E_SORT_NUMMER
            End If

            oComparer = New CompareMenuEntry(eSortArt)
            ' The list is sorted in place, so the new order remains for later rebuilds.
            oButtonList.Sort(oComparer)
            oComparer = Nothing

        End If

        CreateButtons(oButtonList)
        ' The check marks drive the guards in SortAlpha and SortNumber, so choosing the current
        ' order again does nothing.
        XpToolBar1.Set_SubMenuChecked("Ansicht", "A3", Not bNachBezeichnung)
        XpToolBar1.Set_SubMenuChecked("Ansicht", "A2", bNachBezeichnung)
        SpeichereEinstellung(Not bNachBezeichnung)
        Me.Cursor = Cursors.Default

        SetFokusOnTextbox()
    End Sub


    Private Sub SortNumber(sender As Object, e As EventArgs)
        If Not XpToolBar1.Get_SubMenuChecked("Ansicht", "A3") Then 'Nur was tun, wenn Mausklick nicht auf IHM-Wahl-Eintrag passiert
            SortierMal(False)
        End If
    End Sub

    ''' <summary>
    ''' Speichern der Einstellung
    ''' </summary>
    Private Sub SpeichereEinstellung(bSortNumber As Boolean)
        ' Stores "1" or an empty value, which Load reads back through Val as numeric or
        ' alphabetical order.
        Helper.SetIniEntryFromFile("Allgemein", "NummKonfig", CStr(IIf(bSortNumber, "1", String.Empty)), sIniFile)
    End Sub

    Private Sub XpToolBar1_ButtonHilfeClick(sender As Object, e As EventArgs) Handles XpToolBar1.ButtonHilfeClick
        ' The simulated F1 lets the help provider open topic 5200, as set up in Load.
        SendKeys.Send("{F1}")
    End Sub

    Private Sub XpToolBar1_ButtonKurzfilmClick(sender As Object, e As EventArgs) Handles XpToolBar1.ButtonKurzfilmClick
        RaiseEvent OnShowFilm(Me, EventArgs.Empty)
        ' Kept disabled until tmrFilm finds that the film has ended.
        XpToolBar1.Button(galvolin.ui.BtnIds.idKurzfilm).Enabled = False
        tmrFilm.Enabled = True
    End Sub

    Private Sub XpToolBar1_ButtonInfoClick(sender As Object, e As EventArgs) Handles XpToolBar1.ButtonInfoClick
        If Helper.HauptmenueGestartet Then
            Dim r As New common.ramain.RAclsRAKeys
            Call r.RA_Keys(False, New KeyEventArgs(Keys.Alt Or Keys.Control Or Keys.F1), "32word")
        End If
    End Sub

    Private Sub tmrFilm_Tick(sender As Object, e As EventArgs) Handles tmrFilm.Tick
        ' Errors in the timer tick are skipped, so the polling never raises an exception.
        On Error Resume Next

        ' A status of 0 ends polling at once; otherwise the event handlers are asked, and if none
        ' sets IsRunning, its default False also re-enables the button.
        If common.ramain.RARuntime.Instance.RARMXStatus = 0 Then
            'beendet
            tmrFilm.Enabled = False
            XpToolBar1.Button(galvolin.ui.BtnIds.idKurzfilm).Enabled = True
        Else
            Dim oEventArg As New OnAskForRunningFilmEventArgs()
            RaiseEvent OnAskForRunningFilm(Me, oEventArg)

            If Not oEventArg.IsRunning Then
                'beendet
                tmrFilm.Enabled = False
                XpToolBar1.Button(galvolin.ui.BtnIds.idKurzfilm).Enabled = True
            End If

        End If

    End Sub

    Private Sub frmRAMenue_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        On Error Resume Next

        Me.BringToFront()
        Activate()
        Focus()
        SetFokusOnTextbox()
    End Sub

    ''' <summary>
    ''' Orders menu entries either by their trimmed name, ignoring case in the current culture, or
    ''' by their escape number converted to Integer, so "3" comes before "12".
    ''' </summary>
    Private Class CompareMenuEntry
        Implements IComparer(Of clsMenueEscapeOnly.MenuInfo)

        Public Enum Sortierfeld As Int16
            E_SORT_BEZEICHNUNG = 1
            E_SORT_NUMMER = 2
        End Enum

        Private iSortfield As Sortierfeld = Sortierfeld.E_SORT_BEZEICHNUNG

        Public Sub New(iSortierfeld As Sortierfeld)
            iSortfield = iSortierfeld
        End Sub

        Public Function Compare(x As clsMenueEscapeOnly.MenuInfo, y As clsMenueEscapeOnly.MenuInfo) As Integer Implements IComparer(Of clsMenueEscapeOnly.MenuInfo).Compare
            Dim iReturn As Integer = 0

            If iSortfield = Sortierfeld.E_SORT_BEZEICHNUNG Then
                iReturn = String.Compare(x.Bezeichnung.Trim, y.Bezeichnung.Trim, StringComparison.CurrentCultureIgnoreCase)
            Else
                iReturn = CInt(x.NummerEscape).CompareTo(CInt(y.NummerEscape))
            End If

            Return iReturn
        End Function


    End Class

    ''' <summary>
    ''' Handlers of OnAskForRunningFilm set IsRunning when a film is still playing; it starts out
    ''' False.
    ''' </summary>
    Public Class OnAskForRunningFilmEventArgs

        Private bIsRunninig As Boolean = False

        Public Property IsRunning As Boolean
            Get
                Return bIsRunninig
            End Get
            Set(value As Boolean)
                bIsRunninig = value
            End Set
        End Property

    End Class

    Public Delegate Sub OnAskForRunningFilmEventHandler(sender As Object, e As OnAskForRunningFilmEventArgs)

    ''' <summary>
    ''' Carries this form to the OnCenterDialog handler, which positions it over its parent.
    ''' </summary>
    Public Class OnCenterDialogEventArgs
        Inherits EventArgs

        Private oForm As Form

        Public ReadOnly Property Dialog As Form
            Get
                Return oForm
            End Get
        End Property

        Public Sub New(oDialog As Form)
            oForm = oDialog
        End Sub

    End Class

    Public Delegate Sub CenterParent(oEvntArg As OnCenterDialogEventArgs)
    Public Delegate Sub OnShowFilmEventHandler(sender As Object, e As EventArgs)

End Class
End Namespace
