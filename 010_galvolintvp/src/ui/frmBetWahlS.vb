Option Explicit On
Imports Selvolio.Central.Help
Imports galvolin.stm
Imports galvolin.tvp.TVBeteiligten
Imports galvolin.tvp.TVBeteiligten.BeteiligtenStrukturen
Imports galvolin.tvp.TVBeteiligten.TVBeteiligtenAuswahl

Namespace ui
Public Class frmBetWahlS
    ' Event :: OnScreenUpdate
    '-------------------------------------------------------------------------------

    Public Event OnScreenUpdate As OnScreenUpdateEventHandler
    Public Delegate Sub OnScreenUpdateEventHandler(sender As Object, e As ScreenUpdateEventArgs)

    ' Event :: OnAktenbeteiligterAuswahl
    '
    ' Beschreibung:
    ' ein Event, das bei der Auswahl eines Aktenbeteiligten signalisiert wird
    '
    ' usage:
    ' im event-procedure OnAktenbeteiligterAuswahl
    '    Text zurueckgeben (e.Text)
    '-------------------------------------------------------------------------------
    Public Event OnAktenbeteiligterAuswahl As OnAktenbeteiligterAuswahlEventHandler
    ''' <summary>
    ''' Raised only in rubrum mode, on click or double-click of a participant, with the tree control
    ''' as sender. The handler writes e.Text, which becomes the status text once a leading
    ''' "Ausgewählt: " is cut off; on double-click its e.Kürzel is also read back.
    ''' </summary>
    Public Delegate Sub OnAktenbeteiligterAuswahlEventHandler(sender As Object, e As BeteiligterAusgewähltEventArgs)


    ' Event :: OnCenterDialog
    '
    ' Beschreibung:
    ' ein Event, das kurz vor der Anzeige des eigenen Dialogs ausgelöst wird
    ' um aufrufenden Programm die Möglichkeit zu bieten fremde aufgerufene
    ' Dialoge darüberzulegen.
    ' Usage : fremden (eigenen) Dialog zentriert über aktiven Dialog legen
    '     e.DialogActive.Show(e.Dialog)
    '-------------------------------------------------------------------------------
    Public Event OnCenterDialog As OnCenterDialogHandler
    ''' <summary>
    ''' Raised with the nested search dialogs (address search, name search) and with the form itself
    ''' in rubrum mode, always before ShowDialog, so the caller can position the dialog first.
    ''' </summary>
    Public Delegate Sub OnCenterDialogHandler(sender As Object, e As CenterFormEventArgs)

    ' Event :: OnDialogAppearing
    '
    ' Beschreibung:
    ' ein Event, das beim Start anfragt ob Änderungen an DialogIcon/Titelzeile
    ' vorgenommen werden sollen
    '
    '-------------------------------------------------------------------------------
    Public Event OnDialogAppearing As OnDialogAppearingEventHandler
    ''' <summary>
    ''' The event is raised only in rubrum mode; the constructor instead calls the delegate passed
    ''' to it directly, because no handler can be attached to the event before New returns.
    ''' </summary>
    Public Delegate Sub OnDialogAppearingEventHandler(sender As Object, e As DialogAppearingEventArgs)

    ''' <summary>
    ''' True only while GibAktenbeteiligtenFuerRubrum is running; it switches click, double-click
    ''' and OK from filling the result arrays to building the return string sReturnRubrum.
    ''' </summary>
    Private bRubrumModus As Boolean
    Private sKennzeichen As String
    Private sBetreff As String
    ''' <summary>
    ''' sKennzeichen, sBetreff and this return string are filled by the tree click handlers in
    ''' rubrum mode and joined by the OK handler; GibAktenbeteiligtenFuerRubrum resets all three
    ''' around each call.
    ''' </summary>
    Private sReturnRubrum As String
    Private sAdressNummer As String
    Private sKuerzel As String
    ''' <summary>
    ''' Index of the last valid letterhead selection; cbBriefkopfnummer_Validating falls back to it
    ''' when the typed text matches no entry.
    ''' </summary>
    Private zuletztWahl As Integer
    ''' <summary>
    ''' Set from the HTMLBK constructor argument. It chooses the HTML letterhead list, skips the
    ''' numeric letterhead preselection in Load and forces single selection in the tree.
    ''' </summary>
    Private HTMLModus As Boolean = False

    ''' <summary>
    ''' Starts True and is cleared by the first tick of tmrNoKeyEvent, which Shown starts; until
    ''' then XpComfo1_KeyUp ignores Enter and Return.
    ''' </summary>
    Private noKey As Boolean = True
    ''' <summary>
    ''' Time of the last completed validation. Both KeyUp and the automatic Validating handler
    ''' compare against it, so a second validation within the same second is suppressed.
    ''' </summary>
    Private dtMerk As DateTime = Now()
    Private miAufrufArt As TVAufrufart = TVAufrufart.Normal
    ''' <summary>
    ''' Number of the file whose participants the tree shows; empty means no file is loaded.
    ''' Validating compares it with the input so that an unchanged number only moves focus instead
    ''' of reloading.
    ''' </summary>
    Private sAktuellAkte As String = String.Empty
    ''' <summary>
    ''' Initial input from the constructor, consumed and cleared by Load; rubrum mode sets it again
    ''' before showing the form.
    ''' </summary>
    Private sNBReturn As String = String.Empty
    Private sIniFile As String = String.Empty

    ''' <summary>
    ''' Result array filled by the OK and double-click paths. ReDim n creates slots 0..n and entries
    ''' start at index 1, so slot 0 stays empty.
    ''' </summary>
    Private arrBeteiligtenAktendaten() As TVBeteiligterZurAkte
    ''' <summary>
    ''' Filled instead of the Aktendaten array when a normal call selects more than one participant;
    ''' the OK handler then sets the Aktendaten array to Nothing.
    ''' </summary>
    Private arrBeteiligtenRS() As BeteiligtenRSdata = Nothing

    Private oXPTrace As galvolin.common.xptrace.XPTrace
    '++Event - Konstruktor
    Public Sub New(sEingabe As String, sIniDatei As String, sHilfedatei As String, Optional AufrufArt As TVAufrufart = TVAufrufart.Normal, Optional ByVal oDialogAppearingHandler As OnDialogAppearingEventHandler = Nothing, Optional HTMLBK As Boolean = False)


        ' Must run first, because every statement below reads or changes controls that
        ' InitializeComponent creates.
        Me.InitializeComponent()
        miAufrufArt = AufrufArt
        ' Add any initialization after the InitializeComponent() call.

        oXPTrace = New galvolin.common.xptrace.XPTrace("frmBetWahlS", galvolin.common.contracts.XPtraceAssemblyDebug.Maximum)
        ' Sets the form icon; the handler passed to the constructor can replace it further down.
        Me.Icon = GetActualIconWord(False)

        Me.BackColor = Color.White
        Me.XpsAbschluss1.BackColor = Color.White
        Me.XpToolBar1.BackColor = Color.White
        Me.txtAdresse.BorderColor = Color.Black
        Me.txtZusatzAdresse.BorderColor = Color.Black
        Me.txtZusatzAdresse.BackColor = Color.White

        ' In touch mode the form fills the working area of the primary screen.
        If IsTouchWanted() Then
            Me.MaximizedBounds = Screen.PrimaryScreen.WorkingArea
            Me.WindowState = FormWindowState.Maximized
        End If

        ' The help button is hidden in this environment; F1 help through RaHelpProvider1 is
        ' configured regardless.
        If IsRMMobilBox() Then
            Me.XpToolBar1.Button(galvolin.ui.BtnIds.idHilfe).Visible = False
        End If

        ' Enlarges the layout only at 144 dpi and only when the program parameter checked below is
        ' active; at any other dpi the designer sizes apply unchanged.
        If Me.CreateGraphics().DpiX = 144 Then

            If AufParameterAktiv(60023, 0) Then


                ' Each listed control gets a font 3 points larger and is scaled by 1.35 in both
                ' directions; the form is widened by 1.32 and heightened by 1.64, so a 500 × 400
                ' form becomes 660 × 656.
                Dim cf As New SizeF(1.35, 1.35)

                Dim changeFormControls() As Control = {Me.Label1, Me.Label2, Me.txtAdresse, Me.lblAdresse, Me.lblAktenkurzbez, Me.chkAktenBezDrehen, Me.cbBriefkopfnummer, Me.AktenBeteiligtenBaum1,
                Me.txtZusatzAdresse, Me.XpsAbschluss1, Me.XpToolBar1}

                For Each ctrl In changeFormControls
                    ctrl.Font = New Font(ctrl.Font.Name, ctrl.Font.Size + 3, ctrl.Font.Style)
                    ctrl.Scale(cf)
                Next

                Me.Width = Me.Width * 1.32
                Me.Height = Me.Height * 1.64

                ' After scaling, the address label moves down 10 pixels and the additional-address
                ' box is aligned to the label's new top.
                Me.lblAdresse.Location = New Point(Me.lblAdresse.Location.X, Me.lblAdresse.Location.Y + 10)
                Me.txtZusatzAdresse.Location = New Point(Me.txtZusatzAdresse.Location.X, Me.lblAdresse.Location.Y)
                Me.StartPosition = FormStartPosition.CenterScreen

            End If


        End If

        ' Set the MinimumSize to the auto-scaled size.
        Me.MinimumSize = Me.Size

        ' A Nothing argument leaves sNBReturn empty, which makes Load fall back to the last file
        ' number stored in the runtime.
        If Not sEingabe Is Nothing Then
            sNBReturn = sEingabe
        End If
        If Not sIniDatei Is Nothing Then
            sIniFile = sIniDatei
        End If

        HTMLModus = HTMLBK

        ' The letterhead list is loaded once per form and the loader is disposed right away; in
        ' normal mode the entries are copied into a new list used as DataSource.
        Using von_Access = New clsBKsWW("frmBetWahlS")

            If HTMLModus = False Then
                Me.cbBriefkopfnummer.DataSource = New List(Of clsBKsWW.ComboFeldEintrag)(von_Access.LoadBriefkopfNummer())
            Else
                Me.cbBriefkopfnummer.DataSource = von_Access.LoadBriefkopfNummerHTML
            End If
        End Using

        ' SelectedValue thus carries the letterhead number (BKNr) that Load sets and
        ' GibGewaehltenBK reads, while the user sees the Anzeige text.
        Me.cbBriefkopfnummer.DisplayMember = "Anzeige"
        Me.cbBriefkopfnummer.ValueMember = "BKNr"

        If HTMLBK Then

            ' In HTML mode the last HTML letterhead from the ini file is preselected by prefix
            ' match; FindString gives -1 when nothing matches, which leaves the combo without a
            ' selection. The combo stays enabled only when the list has entries.
            Dim letzter_BK As String = GetIniEntryGgfMobil("Briefkopf", "HTMLBriefkopf", String.Empty, sIniDatei)

            Me.cbBriefkopfnummer.SelectedIndex = Me.cbBriefkopfnummer.FindString(letzter_BK)
            Me.cbBriefkopfnummer.Enabled = CType(Me.cbBriefkopfnummer.DataSource, List(Of clsBKsWW.ComboFeldEintrag)).Count > 0

        End If


        ' The help file is optional; without it the help provider keeps its designer namespace.
        If sHilfedatei IsNot Nothing Then
            Me.RaHelpProvider1.HelpNamespace = sHilfedatei
        End If
        ' F1 on the form opens help topic id 2500; the name search dialog is given the same topic.
        With Me.RaHelpProvider1
            .SetHelpKeyword(Me, "2500")
            .SetHelpNavigator(Me, HelpNavigator.TopicId)
            .SetShowHelp(Me, True)
        End With


        Dim ea As DialogAppearingEventArgs

        ' The delegate is called synchronously with the current title and icon. Changes are taken
        ' over only when the handler sets Changed, and a Nothing title or icon keeps the current
        ' one.
        If oDialogAppearingHandler IsNot Nothing Then

            ea = New DialogAppearingEventArgs(Me.Text, Me.Icon)
            oDialogAppearingHandler(Me, ea)

            If ea.Changed Then

                If ea.DialogText IsNot Nothing Then
                    Me.Text = ea.DialogText
                End If
                If ea.DialogIcon IsNot Nothing Then
                    Me.Icon = ea.DialogIcon
                End If
                ' Multiauswahl defaults to True in DialogAppearingEventArgs, so a handler that
                ' sets Changed without touching it turns multiple selection on; HTML mode and the
                ' special call type turn it off again below.
                Me.AktenBeteiligtenBaum1.Multipleselection = ea.Multiauswahl


            End If

        End If


        ' Reads the stored letterhead number through Val and CInt, so "" becomes "0" and "3abc"
        ' becomes "3"; Load later raises any value below 1 to 1.
        Me.msBKNr = CInt(Val(GetIniEntryGgfMobil("Briefkopf", "Briefkopfnummer", "", sIniFile))).ToString()
        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("New", "BK = " & Me.msBKNr)

        ' Ansprechpartner-Anzeige und -Auswahl
        Me.AktenBeteiligtenBaum1.VertreterAnsprechpartnerAnzeigen = True

        ' das zählt alles zum Modus - Zusatzadresse T-Online / DE-Mail
        Me.ToolStripZusätzlicheAdresse.Visible = False
        Me.txtZusatzAdresse.Enabled = False
        ' The tree reaches down to 6 pixels above the address label; with the label at top 300 and
        ' the tree at top 40 the tree gets height 254.
        Me.AktenBeteiligtenBaum1.Height = Me.lblAdresse.Top - Me.AktenBeteiligtenBaum1.Top - 6
        Me.lblAdresse.Enabled = False
        Me.lblAdresse.Visible = True

        ' HTML mode and the special call type always work with single selection, whatever the
        ' appearing handler asked for.
        If Me.HTMLModus Or Me.miAufrufArt = TVAufrufart.Sonderform Then
            Me.AktenBeteiligtenBaum1.Multipleselection = False
        End If

    End Sub

    ''' <summary>
    ''' Filled only on the normal multi-selection path with more than one participant; otherwise
    ''' Nothing or left from an earlier OK.
    ''' </summary>
    Public ReadOnly Property BeteiligtenRS As BeteiligtenRSdata()
        Get
            Return Me.arrBeteiligtenRS
        End Get

    End Property

    ''' <summary>
    ''' Entries start at index 1; slot 0 is never filled by this form.
    ''' </summary>
    Public ReadOnly Property BeteiligtenAktendaten As TVBeteiligterZurAkte()
        Get
            Return Me.arrBeteiligtenAktendaten
        End Get

    End Property

    ''' <summary>
    ''' Prefers the RS array, then the Aktendaten array, and subtracts one in both cases because
    ''' slot 0 is left unused. Example: three selected participants give an array of length 4 and a
    ''' count of 3; with neither array set the count is 0.
    ''' </summary>
    Public ReadOnly Property AnzahlAdressen As Integer
        Get
            If Me.arrBeteiligtenRS IsNot Nothing Then
                Return Me.arrBeteiligtenRS.Length - 1
            ElseIf Me.arrBeteiligtenAktendaten IsNot Nothing Then
                Return Me.arrBeteiligtenAktendaten.Length - 1
            Else
                Return 0
            End If
        End Get
    End Property

    Private msBKNr As String = String.Empty


    ''' <summary>
    ''' Getter returns the number set by the constructor, by OK or by a click; it is a string of
    ''' digits without leading zeros.
    ''' </summary>
    Public Property BKNr As String
        Get
            Return Me.msBKNr
        End Get
        Set(value As String)

            ' Only numeric values above zero are taken over; "04" is stored as "4", while "0",
            ' "-2" and "abc" leave the old value. CInt rounds decimals, so "2.7" becomes "3".
            If IsNumeric(value) AndAlso Val(value) > 0.0 Then
                Me.msBKNr = CInt(value).ToString
            End If

        End Set
    End Property

    ''' <summary>
    ''' Returns the displayed text of the letterhead combo, not its numeric value.
    ''' </summary>
    Public ReadOnly Property EBriefBK As String
        Get
            Return Me.cbBriefkopfnummer.Text
        End Get
    End Property

    ''' <summary>
    ''' The file loaded when the dialog closed; empty if none was loaded.
    ''' </summary>
    Public ReadOnly Property AktenNummer As String
        Get

            Return Me.sAktuellAkte

        End Get
    End Property

    Private oAkteOnOK As stm.clsAkte = Nothing

    ''' <summary>
    ''' Set only by the OK handler from the tree's file or a fresh read; Nothing until OK has run.
    ''' </summary>
    Public ReadOnly Property Akte As stm.clsAkte
        Get
            Return Me.oAkteOnOK
        End Get
    End Property

    ''' <summary>
    ''' Sets the remembered address number and puts the same text into the input box, so the next
    ''' validation treats it as address input.
    ''' </summary>
    Public WriteOnly Property Barcode As String
        Set(value As String)
            Me.sBarcodeAdrNr = value
            Me.txtAdresse.Text = Me.sBarcodeAdrNr
        End Set
    End Property

    ''' <summary>
    ''' Reads the checkbox live, so it reflects the state at the time of access.
    ''' </summary>
    Public ReadOnly Property AktenbezeichnungDrehen As Boolean
        Get
            Return Me.chkAktenBezDrehen.Checked
        End Get
    End Property

    Private sAktenNr As String
    ''' <summary>
    ''' Guard flag set while code writes into txtAdresse or the combo and while a file is loaded;
    ''' TextChanged, Validating and the combo's Leave do nothing while it is True.
    ''' </summary>
    Private bInit As Boolean = False

    ''' <summary>
    ''' Set once a 13-digit barcode has been read; afterwards the click handler no longer turns a
    ''' single click into a selection.
    ''' </summary>
    Private bBarcodeModus As Boolean = False

    Private sBarcodeAdrNr As String = String.Empty
    Private sBarcodeAPNr As String = String.Empty

    ''' <summary>
    ''' Stores the number in sAktenNr, which Shown uses to preselect the matching combo entry;
    ''' Nothing only clears the input box.
    ''' </summary>
    Public Sub SetAktenNummer(sNummer As String)
        If Not sNummer Is Nothing Then

            Me.txtAdresse.Text = sNummer
            sAktenNr = sNummer
        Else
            Me.txtAdresse.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Focuses the input box on activation only while no sub-file combo is filled and the box is
    ''' visible and enabled.
    ''' </summary>
    Private Sub frmBetWahlS_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        If (Me.XpComfo1.Items.Count = 0) AndAlso Me.txtAdresse.Visible AndAlso Me.txtAdresse.Enabled Then Me.txtAdresse.Focus()
    End Sub


    ''' <summary>
    ''' Forwards key-up to the combo handler when the combo has focus, then passes Return on to the
    ''' shared key handling of the runtime.
    ''' </summary>
    Private Sub frmBetWahlS_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp

        If Me.ActiveControl Is Me.XpComfo1 Then
            XpComfo1_KeyUp(sender, e)
        End If
        If e.KeyCode = System.Windows.Forms.Keys.Return Then
            Dim oRAkey = New galvolin.common.ramain.RAclsRAKeys()
            oRAkey.RA_Keys(True, e)
        End If
    End Sub

    ''' <summary>
    ''' Load turns the initial input into text for the input box and validates it at once, so the
    ''' tree can already be filled when the form first shows. OK stays disabled until a selection
    ''' exists.
    ''' </summary>
    Private Sub frmBetWahlS_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Dim obj As galvolin.common.ramain.RARuntime
        Dim iPos As Integer

        Me.lblAktenkurzbez.Text = String.Empty
        Me.lblAktenkurzbez.UseMnemonic = False

        Me.XpsAbschluss1.ButtonOKEnabled = False

        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Load", "NBReturn = " & sNBReturn)
        ' Anything from "#" on is cut off the initial input, leaving only the number before it.
        iPos = InStr(sNBReturn, "#")

        If iPos <> 0 Then
            Dim sAPgimmick As String = Mid(sNBReturn, iPos + 1)

            Dim apNr As Integer = CInt(Val(sAPgimmick))
            sNBReturn = Strings.Left(sNBReturn, iPos - 1)
        End If

        ' With no initial input the last file number remembered by the runtime is filled in, but
        ' only if the input box is still empty; SetAktenNummer or Barcode may have filled it
        ' before.
        If Len(sNBReturn) = 0 Then

            If (Me.txtAdresse.Text = String.Empty) Then
                obj = galvolin.common.ramain.RARuntime.Instance
                Me.txtAdresse.Text = obj.RALetzte_Aktennummer_holen
                obj = Nothing

            End If

        Else

            ' A leading "*EB" marker is removed; if nothing is left, the last remembered file
            ' number is used instead.
            If sNBReturn.StartsWith("*EB") Then sNBReturn = sNBReturn.Substring(3)

            If Len(sNBReturn) = 0 Then
                obj = galvolin.common.ramain.RARuntime.Instance
                sNBReturn = obj.RALetzte_Aktennummer_holen
                obj = Nothing
            End If

            Me.txtAdresse.Text = sNBReturn
            sNBReturn = Nothing
        End If

        ' A lone "?" is not validated, so it stays in the box for the user.
        If (Me.txtAdresse.Text <> String.Empty) AndAlso
           Me.txtAdresse.Text <> "?" Then

            txtAdresse_Validating(sender, New System.ComponentModel.CancelEventArgs())

        End If

        Dim iBK As Integer

        ' The stored letterhead number is clamped to at least 1 and selected by value. If the
        ' combo has no such entry its first entry is chosen, so a missing letterhead 7 falls back
        ' to index 0.
        If (Me.HTMLModus = False) Then

            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Load", "BK = " & Me.msBKNr)
            iBK = CInt(Val(Me.msBKNr))
            If iBK < 1 Then iBK = 1
            Me.cbBriefkopfnummer.SelectedValue = iBK

            If (Me.cbBriefkopfnummer.SelectedIndex = -1) AndAlso
               (Me.cbBriefkopfnummer.Items.Count > 0) Then
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Load", "BK" & iBK.ToString & " nicht da")
                Me.cbBriefkopfnummer.SelectedIndex = 0
            End If
        End If

        ' Participants without entries are hidden and contacts are shown as child nodes, which
        ' makes contacts selectable on their own.
        Me.AktenBeteiligtenBaum1.LeereBeteiligteAusblenden = True ' allow print selection of only Anprechpartner
        Me.AktenBeteiligtenBaum1.AnsprechpartnerAnzeigen = True
        If Me.HTMLModus Then
            Me.AktenBeteiligtenBaum1.Multipleselection = False

            Me.XpsAbschluss1.Button(galvolin.ui.XPSAbschluss.btnIds.idOK).Enabled = False

        End If
        '--------------------------------------------------------------------------
        ' PJT 386
        ' die beschriebene Formattierung kann evtl. dazu führen, daß der 
        ' Fokus unmittelbar wieder beim ersten Feld per Validating landet.
        ' Darum wird bei Aktivierung eine Property gesetzt
        ' 
        Me.txtZusatzAdresse.bAdresselesen = True

    End Sub

    ''' <summary>
    ''' Empties the tree, clears the loaded file number and disables the additional address and OK.
    ''' The short file label is cleared only when a caller name is passed; the name is also traced.
    ''' </summary>
    Private Sub SetzeTreeLeer(sAufrufer As String)

        Try
            If Not String.IsNullOrEmpty(sAufrufer) Then
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("SetzeTreeLeer", sAufrufer)
                Me.lblAktenkurzbez.Text = String.Empty
            End If
            ' Daten leeren
            Me.sAktuellAkte = String.Empty
            Me.DisableZusatzAdresse()
            Me.AktenBeteiligtenBaum1.ClearTree()
            Me.XpsAbschluss1.ButtonOKEnabled = False
        Catch ex As Exception
            Call GenerateError("SetzeTreeLeer")
        End Try

    End Sub

    ''' <summary>
    ''' Cancel only hides the form, so the caller can still read properties afterwards.
    ''' </summary>
    Private Sub XpsAbschluss1_ButtonAbbruchClick(sender As Object, e As EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        Me.DialogResult = DialogResult.Cancel
        Me.Hide()
    End Sub


    ''' <summary>
    ''' Turns the current tree selection into the results read by the caller. Rubrum mode builds a
    ''' string; multi-selection walks the checked tree items; single selection rereads the file and
    ''' converts each selected item. The form then closes with OK on every path, including after an
    ''' exception.
    ''' </summary>
    Private Sub XpsAbschluss1_ButtonOKClick(sender As Object, e As EventArgs) Handles XpsAbschluss1.ButtonOKClick

        Dim iAuswahlAnzahl, iZaehler, iAnzM, iAnzG As Integer

        Dim oBeteiligter As stm.clsAktenbeteiligter
        Dim oAkte As stm.clsAkte
        Dim oBetAuswahl As TVBeteiligtenAuswahl = Nothing
        Dim oITM, oItemAP As stm.ui.XPABTree.ABTreeItem
        Dim colAPs As String
        Dim iAware As Integer

        Try

            If Me.bRubrumModus = True Then

                ' Rubrum result has the form "file;address*code"; file 123/24, address 42 and code
                ' K give "123/24;42*K".
                sReturnRubrum = Me.AktenBeteiligtenBaum1.Akte.sAktennummer & ";" & sAdressNummer & "*" & sKennzeichen
                ' Problem: entweder wird eine Liste übergeben in folgender Form:
                ' <OldString>;BETREFF;3*<KennzeichenDerAusgewaehltenAdresse>
                ' oder aber das Ergebnis geht in ein multi liner rein. Da muss ich dann mit LF und CR
                ' formatieren statt * und ; ....

                If Len(sBetreff) Then
                    ' In the subject lines ";" becomes LF and "*" becomes CR, so they cannot be
                    ' mistaken for the separators of the first part; the lines follow after an LF.
                    sBetreff = Replace(sBetreff, ";", vbLf)
                    sBetreff = Replace(sBetreff, "*", vbCr)
                    sReturnRubrum &= vbLf & sBetreff
                End If


            ElseIf Me.AktenBeteiligtenBaum1.Multipleselection Then
                ' Beim Multiselektor muss unterschieden werden nach Mensch und Geldadresse um die neu
                ' signierte Vertretungseigenschaft zu übergeben

                iAuswahlAnzahl = Me.AktenBeteiligtenBaum1.GetAusgewaehlteBeteiligte.Count

                ' A non-zero count counts as True here; a count of 0 drops to the double-click or
                ' "nothing selected" branches.
                If iAuswahlAnzahl Then

                    ' Sized to the number of selected participants plus the unused slot 0; it is
                    ' shrunk after the loop when some items were skipped.
                    ReDim arrBeteiligtenAktendaten(iAuswahlAnzahl)

                    oAkte = Me.AktenBeteiligtenBaum1.Akte
                    Me.oAkteOnOK = oAkte
                    oBetAuswahl = New TVBeteiligtenAuswahl(oAkte, sIniFile, Me.RaHelpProvider1.HelpNamespace, Me.Name)
                    ' Counts mandates and money addresses of the file; both counts are passed to
                    ' every transfer call below.
                    Call BestimmeAnzahlMundG(oAkte, iAnzM, iAnzG)

                    iZaehler = 0

                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Abschl1_BtnOKClk", "Anz Bet = " & iAuswahlAnzahl.ToString)

                    ' iZaehler counts only participant items that are actually taken over, so it
                    ' is also the target index in the result array.
                    For Each oITM In Me.AktenBeteiligtenBaum1.GetAusgewaehlteABTreeItems
                        iAware = 0
                        If oITM.ItemType = stm.ui.XPABTree.ABTreeItem.eABTreeItemType.Aktenbeteiligter Then

                            iZaehler += 1
                            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Abschl1_BtnOKClk", iZaehler.ToString & ".TYPE: " & oITM.ItemType.ToString)

                            colAPs = String.Empty

                            ' Checked contact children are collected as ";nr;nr"; a representative
                            ' child replaces the whole collection with "V", which makes this item
                            ' be skipped.
                            If oITM.ChildItems IsNot Nothing Then
                                'evtl. werden weitere APs gewählt
                                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Abschl1_BtnOKClk", "Children = " & oITM.ChildItems.Count.ToString)
                                For Each oItemAP In oITM.ChildItems

                                    If oItemAP.ItemType = stm.ui.XPABTree.ABTreeItem.eABTreeItemType.Ansprechpartner Then

                                        If oItemAP.Checked Then colAPs &= ";" & oItemAP.ToAnsprechpartner.lAnsprechpartnerNr.ToString

                                    ElseIf oItemAP.ItemType = stm.ui.XPABTree.ABTreeItem.eABTreeItemType.Aktenbeteiligter Then

                                        If oItemAP.ToAktenbeteiligter.lBeteiligtenArt = RABeteiligtenArt.VERTRETER Then
                                            colAPs = "V"
                                            Exit For
                                        End If
                                    End If


                                Next
                                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Abschl1_BtnOKClk", "APs = " & colAPs)
                            Else
                                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Abschl1_BtnOKClk", "Children = keine")
                            End If
                            ' Vertreter nicht der Liste hinzufügen sondern die Adresse des Vertretenen & APs als Vertreter
                            ' wählen
                            If colAPs = "V" Then
                                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Abschl1_BtnOKClk", "skip for Vertreter")
                                ' The represented party with a representative below it is not
                                ' added itself, so the counter is stepped back.
                                iZaehler -= 1
                                oBeteiligter = Nothing
                                Continue For
                            Else

                                oBeteiligter = oITM.ToAktenbeteiligter()
                            End If



                            ' wenn der "Beteiligte" ein Vertreter ist, wird der vertretene Beteiligte
                            ' (Parent) übernommen und die Adresse des Vertreters gemerkt
                            If oITM.Parent IsNot Nothing Then

                                ' A checked representative is replaced by the nearest ancestor
                                ' that is not a representative, walking up as many levels as
                                ' needed; the representative's own address number goes to iAware
                                ' and later to lAdressNrVertreter.
                                If oBeteiligter.lBeteiligtenArt = RABeteiligtenArt.VERTRETER Then

                                    Dim nextParent As stm.ui.XPABTree.ABTreeItem = oITM

                                    Do
                                        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Abschl1_BtnOKClk", "Vertreter= choose parent")
                                        nextParent = nextParent.Parent
                                        oBeteiligter = nextParent.ToAktenbeteiligter
                                    Loop While oBeteiligter.lBeteiligtenArt = RABeteiligtenArt.VERTRETER

                                    iAware = CInt(Val(oITM.Adresse.Nr))
                                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Abschl1_BtnOKClk", "Parent = Address " & oBeteiligter.lAdressnummer.ToString)
                                Else
                                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Abschl1_BtnOKClk", "keep Beteiligten")
                                End If

                            Else

                                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Abschl1_BtnOKClk", "Auswahl eindeutig")

                            End If

                            ' Example: ";3;7" has its last ";" at 2, so contact number 255 plus
                            ' the list ";3;7" is stored; ";3" has its only ";" at 0, so contact 3
                            ' is stored directly.
                            If colAPs.Length > 0 Then
                                If colAPs.LastIndexOf(";") > 0 Then
                                    oBeteiligter.lAnsprechpartnerNr = 255 'gewählte Reihenfolge, mehrere APs sind gewählt
                                    oBeteiligter.sAusgewaehlteAnsprechpartner = colAPs  ' 255 steht für mehrere gewählte APs
                                Else
                                    oBeteiligter.lAnsprechpartnerNr = CInt(Val(colAPs.Substring(1))) ' PJT 82349 10
                                End If
                            End If


                            ' Guards the array bound if more participant items are counted than
                            ' the selection count reported; such an item is traced and dropped.
                            If iZaehler > iAuswahlAnzahl Then
                                ' PJT 18133 W20 ('out of range' in Abschluss, wenn mehr Positionen gewählt werden)
                                If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.ErrorLevel) Then oXPTrace.Monitor("Abschl1_BtnOKClk", "too much", "Auswahl ungültig")
                            Else


                                ' Prepares the participant's contact choice before its data are
                                ' copied into the array slot at the counter's index.
                                oBetAuswahl.AnsprechpartnerAuswahlKeinerBleibtKeiner(oBeteiligter)
                                If iAware > 0 Then
                                    arrBeteiligtenAktendaten(iZaehler).lAdressNrVertreter = iAware
                                End If


                                oBetAuswahl.UebertrageBeteiligtendaten(arrBeteiligtenAktendaten(iZaehler), oBeteiligter, 0, iAnzM, iAnzG)
                            End If
                        ElseIf oITM.ItemType = stm.ui.XPABTree.ABTreeItem.eABTreeItemType.Ansprechpartner Then
                            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Abschl1_BtnOKClk", "skip Ansprechpartner")
                        Else
                            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Abschl1_BtnOKClk", "MY NAME IS NOBODY")
                        End If

                    Next

                    ' Skipped items would leave empty slots at the end; the array is shrunk to the
                    ' number actually filled, keeping the existing entries.
                    If iZaehler < iAuswahlAnzahl Then
                        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Abschl1_BtnOKClk", "korrigiere Anzahl!")
                        iAuswahlAnzahl = iZaehler
                        ReDim Preserve arrBeteiligtenAktendaten(iZaehler)
                    End If

                    ' A normal call with more than one participant returns BeteiligtenRS read from
                    ' the tree instead, and the Aktendaten array is set to Nothing so the caller
                    ' sees only one result.
                    If Me.miAufrufArt = TVAufrufart.Normal AndAlso iAuswahlAnzahl > 1 Then
                        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Abschl1_BtnOKClk", "lies neu für BetRS(neu)")
                        arrBeteiligtenAktendaten = Nothing
                        arrBeteiligtenRS = LiesBeteiligte(Me.AktenBeteiligtenBaum1, oXPTrace)

                    End If

                    ' The letterhead chosen in the combo becomes BKNr, or "0" when none is
                    ' selected.
                    Me.msBKNr = Me.GibGewaehltenBK

                ElseIf iAuswahlAnzahl = 0 AndAlso Me.oBetAusgewähltDoppelClick IsNot Nothing Then
                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Abschl1_BtnOKClk", "Beteiligter doubleclicked")
                    ' Nothing is checked but a participant was double-clicked: it alone is
                    ' converted into slot 1.
                    ReDim Me.arrBeteiligtenAktendaten(1)

                    oAkte = Me.AktenBeteiligtenBaum1.Akte
                    Me.oAkteOnOK = oAkte
                    oBetAuswahl = New TVBeteiligtenAuswahl(oAkte, sIniFile, Me.RaHelpProvider1.HelpNamespace, Me.Name)

                    Call BestimmeAnzahlMundG(oAkte, iAnzM, iAnzG)
                    oBetAuswahl.AnsprechpartnerAuswahlKeinerBleibtKeiner(Me.oBetAusgewähltDoppelClick)
                    oBetAuswahl.UebertrageBeteiligtendaten(Me.arrBeteiligtenAktendaten(1), Me.oBetAusgewähltDoppelClick, 0, iAnzM, iAnzG)
                Else
                    ' kein rekursiver Aufruf von XpsAbschluss1_ButtonOKClick (SELVOLIO-11501)
                    Me.XpsAbschluss1.StatusText = "Es wurde kein Beteiligter ausgewählt"
                    ' Only sets the status text and focus; the form still closes with OK below.
                    If Me.AktenBeteiligtenBaum1.Enabled Then Me.AktenBeteiligtenBaum1.Focus()
                End If

                ' The typed file number is remembered in the runtime as the last file, which Load
                ' offers on the next start.
                Dim rma As galvolin.common.ramain.RARuntime
                rma = galvolin.common.ramain.RARuntime.Instance()
                rma.RALetzte_Aktennummer_schreiben(Me.txtAdresse.Text)
                rma = Nothing

            Else

                ' Single selection counts all selected tree items, contacts included, and rereads
                ' the file from the typed number rather than using the tree's file object.
                iAuswahlAnzahl = Me.AktenBeteiligtenBaum1.GetAusgewaehlteABTreeItems.Count
                ' das übergeordnete Programm ruft die Eigenschaft BeteiligtenAktendaten auf
                If iAuswahlAnzahl Then

                    ReDim arrBeteiligtenAktendaten(iAuswahlAnzahl)

                    ' With the program parameter active the file is read through the
                    ' trust-checking reader, which may show its own message; otherwise it is read
                    ' without a record lock.
                    If AufParameterAktiv(20365, 0) Then
                        ' es wird aus dem Baum heraus ein Vertrauen der Akte erzwungen
                        oAkte = (New AktenLesenMitVertrauensstellung With {.MitMeldung = True}).GetAkte(Me.txtAdresse.Text)
                    Else
                        With New stm.clsAktenroutinen
                            .AktenDLL_KeinenDatensatzLock = True
                            oAkte = .getakte_net(Me.txtAdresse.Text, stm.clsAktenroutinen.raEnumlleseart.RaLesePB, True)
                        End With

                    End If
                    Me.oAkteOnOK = oAkte

                    oBetAuswahl = New TVBeteiligtenAuswahl(oAkte, sIniFile, Me.RaHelpProvider1.HelpNamespace, Me.Name)
                    Call BestimmeAnzahlMundG(oAkte, iAnzM, iAnzG)

                    iZaehler = 0

                    ' A contact item is converted into its parent participant carrying that
                    ' contact's number; a contact without a parent gives Nothing, which is still
                    ' passed on.
                    For Each oITM In Me.AktenBeteiligtenBaum1.GetAusgewaehlteABTreeItems
                        If oITM.ItemType = stm.ui.XPABTree.ABTreeItem.eABTreeItemType.Ansprechpartner Then
                            If oITM.Parent IsNot Nothing Then
                                oBeteiligter = oITM.Parent.ToAktenbeteiligter()
                                oBeteiligter.lAnsprechpartnerNr = oITM.ToAnsprechpartner.lAnsprechpartnerNr
                            Else
                                oBeteiligter = Nothing
                            End If
                        Else
                            oBeteiligter = oITM.ToAktenbeteiligter()
                        End If
                        iZaehler += 1
                        oBetAuswahl.AnsprechpartnerAuswahlKeinerBleibtKeiner(oBeteiligter)
                        oBetAuswahl.UebertrageBeteiligtendaten(arrBeteiligtenAktendaten(iZaehler), oBeteiligter, 0, iAnzM, iAnzG)
                    Next

                    Me.msBKNr = Me.GibGewaehltenBK

                End If


            End If

        Catch ex As Exception
            ' if you want to stay - do so silently
            If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.ErrorLevel) Then oXPTrace.Monitor("Abschl1_BtnOKClk", "Fehler", ex.Message)
        End Try

        'call the DialogResult OK branch
        Me.DialogResult = DialogResult.OK
        ' Hiding instead of closing keeps the form and its results alive for the caller.
        Me.Hide()
        '
        If oBetAuswahl IsNot Nothing Then
            ' The selection helper is disposed only after the results have been copied out of it.
            oBetAuswahl.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' Enter or Return in the input box validates at most once per second after the last validation
    ''' and then moves to the tree; within that second only focus is kept. An empty box clears the
    ''' tree instead.
    ''' </summary>
    Private Sub txtAdresse_KeyUp(sender As Object, e As KeyEventArgs) Handles txtAdresse.KeyUp
        If e.KeyCode = System.Windows.Forms.Keys.Enter Or e.KeyCode = System.Windows.Forms.Keys.Return Then
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("txtAdr_KeyUp", "enter or return")

            If Me.txtAdresse.Text.Length > 0 Then
                Dim dtNow As DateTime = Now()
                ' Seconds is the seconds part of the elapsed span, so 0.8 s gives 0 and keeps the
                ' input, while 2.5 s gives 2 and validates.
                Dim delay As Integer = dtNow.Subtract(dtMerk).Seconds
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("txtAdr_KeyUp", "delay = " & delay.ToString)
                If delay > 0 Then ' das unterbindet die Validating-Events, die Ursache unbekannt
                    Me.txtAdresse_Validating(sender, New System.ComponentModel.CancelEventArgs())
                    Me.SetFocusOnTheTree(False)
                Else
                    Me.txtAdresse.Focus()
                End If
                e.Handled = True
            Else
                SetzeTreeLeer("txtAdresse_KeyUp")
                e.Handled = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Focuses the tree only if it can take focus, optionally lets pending messages run, then sends
    ''' Home so the first node becomes current.
    ''' </summary>
    Private Sub SetFocusOnTheTree(Optional bDoEvents As Boolean = False)
        If Me.AktenBeteiligtenBaum1.CanFocus Then

            Me.AktenBeteiligtenBaum1.Focus()
            If bDoEvents Then
                Application.DoEvents()
            End If
            SendKeys.SendWait("{Home}")

        End If

    End Sub

    ''' <summary>
    ''' Leaving an empty input box clears the tree and the loaded file.
    ''' </summary>
    Private Sub txtAdresse_Leave(sender As Object, e As EventArgs) Handles txtAdresse.Leave
        If Me.txtAdresse.Text.Length = 0 Then
            SetzeTreeLeer("txtAdresse_Leave")
        End If
    End Sub

    ''' <summary>
    ''' Typed text without "/" moves the caret to the end and starts the barcode timer, which waits
    ''' for the input to stop growing before evaluating it. Text with "/" is a file number and does
    ''' not start the timer.
    ''' </summary>
    Private Sub txtAdresse_TextChanged(sender As Object, e As EventArgs) Handles txtAdresse.TextChanged
        If Not bInit Then

            'gehe zum Ende
            If Not Me.txtAdresse.Text.Contains("/") Then
                SendKeys.SendWait("{End}")
                ' also gerade eingegeben, kein Laden
                Me.tmrBarcode.Start()
            End If

        End If

    End Sub


    ''' <summary>
    ''' Normalises typed text into "number/yy[-n]"; returns Nothing when the text is not a file
    ''' number, which sends the caller to the name search, and "#" when a sub-file part is invalid
    ''' or an error occurs, with the reason in the status text.
    ''' </summary>
    Private Function GetAktennummerFromInput(sEingabe As String) As String

        Dim iPositionSlash As Integer
        Dim iPositionBindestrich As Integer
        Dim sTeilAktennummer As String
        Dim sTeilNachSlash As String
        Dim sResult As String = Nothing
        Dim sFehlertext As String = Nothing

        Try

            ' Without a slash, "." and "," count as slashes, so "12.5" is read as "12/5".
            If Not sEingabe.Contains("/") Then
                'Korrektur der Aktennummer bei Vergessen des Slash
                sEingabe = sEingabe.Replace(".", "/").Replace(",", "/") ' korrigiere die Eingabe
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Valid.Akte", "Korrektur1", sEingabe)
            End If


            iPositionSlash = sEingabe.IndexOf("/")
            ' The slash must have at least one character on each side; the part before it must be
            ' numeric and above 0.
            If iPositionSlash > 0 AndAlso iPositionSlash < (sEingabe.Length - 1) Then

                sTeilAktennummer = sEingabe.Substring(0, iPositionSlash)
                ' 0 wird als ungültig für Anzahl gekennzeichnet:
                If IsNumeric(sTeilAktennummer) AndAlso Val(sTeilAktennummer) > 0 Then

                    ' A one-digit year is padded with 0, so "12/5" becomes "12/05".
                    sTeilNachSlash = sEingabe.Substring(iPositionSlash + 1)

                    If sTeilNachSlash.Length = 1 Then 'Slash hinzugefügt
                        ' "12/5-3" has "5-" as its first two characters after the slash; Val gives
                        ' 5, which is below 10 and does not start with 0, so it becomes "12/05-3".
                        sEingabe = sEingabe.Substring(0, iPositionSlash + 1) & "0" & sTeilNachSlash
                    ElseIf Val(sTeilNachSlash.Substring(0, 2)) < 10 AndAlso sTeilNachSlash.Substring(0, 1) <> "0" Then 'Nullen hinzugefügt
                        sEingabe = sEingabe.Substring(0, iPositionSlash + 1) & "0" & sTeilNachSlash
                        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Valid.Akte", "Korrektur2", sEingabe)
                    End If

                    ' The two characters after the slash must now be digits, otherwise the text is
                    ' not a file number.
                    sTeilAktennummer = sEingabe.Substring(iPositionSlash + 1, 2)

                    If IsNumeric(sTeilAktennummer) Then

                        ' Da ist ein Slash, er ist an der richtigen Stelle UND ist von zwei Ziffern gefolgt...
                        ' also Unteraktennummerntest:
                        iPositionBindestrich = sEingabe.IndexOf("-")
                        ' A hyphen must follow directly after the two year digits, three places
                        ' after the slash; "12/05-3" passes with the slash at 2 and the hyphen at
                        ' 5.
                        If iPositionBindestrich > -1 Then
                            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Valid.Akte", "Unterakte?")

                            If iPositionBindestrich <> iPositionSlash + 3 Then
                                sFehlertext = "ungültige Unteraktennummer"
                            Else
                                ' Unteraktennummer muss sein!
                                sTeilAktennummer = sEingabe.Substring(iPositionBindestrich + 1)

                                ' Sub-file numbers must lie between 1 and 99. "-03" is cut to
                                ' "-3"; "-12" is cut to its first two digits and is accepted only
                                ' when up to 99 sub-files are allowed, otherwise it is an error.
                                If IsNumeric(sTeilAktennummer) Then
                                    Dim i As Double
                                    i = Val(sTeilAktennummer)
                                    If i < 1.0 Then
                                        sFehlertext = "ungültige Unteraktennummer 0"
                                    ElseIf i > 99.0 Then
                                        sFehlertext = "ungültige Unteraktennummer > 99"
                                    ElseIf i > 9.0 Then ' soll eine 10 lesen
                                        If GibMaximaleAnzahlUnterakten() = 99 Then    ' 0601

                                            sEingabe = sEingabe.Substring(0, iPositionBindestrich + 1) & sTeilAktennummer.Substring(0, 2)
                                            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Valid.Akte", "Korrektur3", sEingabe)
                                        Else
                                            sFehlertext = "ungültige Unteraktennummer > 9"
                                        End If
                                    ElseIf sTeilAktennummer.Length > 1 Then ' soll 01 lesen
                                        ' nochmal die Unteraktennummer kappen
                                        sEingabe = sEingabe.Substring(0, iPositionBindestrich + 1) & sTeilAktennummer.Substring(sTeilAktennummer.Length - 1)
                                        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Valid.Akte", "Korrektur3", sEingabe)
                                    End If
                                Else
                                    sFehlertext = "ungültige Unteraktennummer"
                                End If
                            End If

                            If String.IsNullOrEmpty(sFehlertext) Then

                                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Validating Unterakte", "ok")

                            Else

                                ' "#" marks invalid input; the caller stops there and the user
                                ' sees the status text.
                                sEingabe = "#"
                                Me.XpsAbschluss1.StatusText = sFehlertext
                                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Validating Unterakte", sFehlertext)
                            End If
                        End If

                        sResult = sEingabe
                    Else
                        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Valid.Akte", "keine Aktennummer (Jg)")

                    End If

                Else
                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Valid.Akte", "keine Aktennummer (Nr)")

                End If

            Else
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Valid.Akte", "keine Aktennummer (/)")
            End If

        Catch ex As Exception
            If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.ErrorLevel) Then oXPTrace.Monitor("Valid.Akte", "fromInput", ex.Message)
            ' Any exception is reported as "#", so the caller does not go on to the name search.
            sResult = "#"
            Me.XpsAbschluss1.StatusText = "Fehler bei Auswertung Akte"
        End Try

        ' Without a hyphen the normalised text is returned as it is, for example "12/05".
        Return sResult

    End Function

    ''' <summary>
    ''' Tries the input as an address number. Returns Nothing when it has a slash or is not numeric,
    ''' so the caller continues with the other interpretations; returns a file number or "#"
    ''' otherwise.
    ''' </summary>
    Private Function GetAkteFromAdressInput(sEingabe As String) As String

        Dim sResult As String = Nothing

        Try

            ' The same "." and "," substitution as for file numbers; a result with a slash is left
            ' to the file number parser.
            sEingabe = sEingabe.Replace(".", "/").Replace(",", "/") ' korrigiere die Eingabe

            If Not sEingabe.Contains("/") Then

                If IsNumeric(sEingabe) Then
                    Dim iAnzahl As Integer
                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Valid.Adressnr", sEingabe)

                    ' Up to 7 digits are an address number: no file gives "#", exactly one file is
                    ' taken without showing the dialog, and several files open the dialog so the
                    ' user can choose.
                    If sEingabe.Length < 8 Then

                        Me.XpsAbschluss1.StatusText = "Suche Akten zur Adresse " & sEingabe & "..."
                        Using frmAkten As frmAktenZuAdresse = New frmAktenZuAdresse(CInt(Val(sEingabe)), Me.Name)
                            frmAkten.Icon = Me.Icon

                            iAnzahl = frmAkten.AnzahlGefunden

                            If iAnzahl = 0 Then

                                ' Internal marker for "nothing found", turned into "#" after the
                                ' dialog has been disposed.
                                sResult = "ßß"  ' wenn keine Akte gefunden
                                Me.XpsAbschluss1.StatusText = ""

                            ElseIf iAnzahl = 1 Then

                                sResult = frmAkten.AktennummerAusAktensuche
                                Me.XpsAbschluss1.StatusText = "gefunden"

                            Else
                                RaiseEvent OnCenterDialog(Me, New CenterFormEventArgs(frmAkten))
                                frmAkten.ShowDialog()
                                sResult = frmAkten.AktennummerAusAktensuche
                                Me.XpsAbschluss1.StatusText = String.Empty
                            End If

                        End Using
                        If sResult = "ßß" Then
                            sResult = "#"
                        End If

                    Else

                        ' 13 or more digits are treated as barcode input and left to the barcode
                        ' timer; 8 to 12 digits are reported as an invalid address number. Both
                        ' return "#".
                        If sEingabe.Length >= 13 Then

                            Me.XpsAbschluss1.StatusText = "Erkennung Barcode läuft..."
                            Me.tmrBarcode.Start()


                        Else
                            Me.XpsAbschluss1.StatusText = sEingabe & " ist keine gültige Adressnummer"
                        End If

                        sResult = "#"

                    End If


                Else
                    ' keine Ziffern empfangen: ins Such-Formular

                End If

            Else
                ' Slash da: weiter suchen
            End If

        Catch ex As Exception
            If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.ErrorLevel) Then oXPTrace.Monitor("Valid.Adressnr", "err", ex.Message)
            sResult = "#"
            Me.XpsAbschluss1.StatusText = "Fehler bei Auswertung Adresse"
        End Try


        Return sResult

    End Function


    ''' <summary>
    ''' Opens the name search with the input as search text and returns the chosen file number on
    ''' OK, "#" on cancel or error. The status text is cleared in all cases.
    ''' </summary>
    Private Function GetAkteFromSucheInput(sEingabe As String) As String
        ' Das ist die Suche im Aktennamen...

        Dim sResult As String
        Dim frmSuche As frmAktenZuNamen = Nothing

        Try

            Me.XpsAbschluss1.StatusText = "Suche in Aktenkurzbezeichnung..."

            ' das "*" wird in der Aktenkurzbezeichnungssuche als 1. Zeichen voll akzeptiert.
            frmSuche = New frmAktenZuNamen(Me.RaHelpProvider1.HelpNamespace, "2500", sEingabe, Me.Name)

            ' Callers may place the search dialog before it is shown; the dialog then gets the
            ' form's icon.
            RaiseEvent OnCenterDialog(Me, New CenterFormEventArgs(frmSuche))

            frmSuche.Icon = Me.Icon

            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("GetAkteFrSuchInput", "vor ShowDialog")
            If frmSuche.ShowDialog() = System.Windows.Forms.DialogResult.OK Then


                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("GetAkteFrSuchInput", "ShowDialog ok")

                sResult = frmSuche.Auswahl
            Else
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("GetAkteFrSuchInput", "ShowDialog cancelled")
                sResult = "#"

            End If

        Catch ex As Exception
            If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.ErrorLevel) Then oXPTrace.Monitor("Aktensuche", "err", ex.Message)
            sResult = "#"
            Me.XpsAbschluss1.StatusText = "Fehler bei Aktensuche"
        End Try


        ' The dialog is disposed after an exception as well, since disposal sits outside the Try.
        If frmSuche IsNot Nothing Then

            frmSuche.Dispose()
        End If

        Me.XpsAbschluss1.StatusText = String.Empty
        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("GetAkteFrSuchInput", "Result = " & sResult)

        Return sResult

    End Function
    ''' <summary>
    ''' Input text of the last completed validation; the automatic Validating handler skips text
    ''' that has not changed since.
    ''' </summary>
    Private alteAuswahl As String = String.Empty

    ''' <summary>
    ''' Handler of the framework's Validating event. It validates only when more than one second has
    ''' passed since the last validation and the text differs from the last validated text; within
    ''' that time it only refocuses the input box when no file is loaded.
    ''' </summary>
    Private Sub txtAdresse_ValidatingAUTO(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtAdresse.Validating
        Dim dtNow As DateTime
        Dim delay As Integer

        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("txtAdr_ValAUTO")

        dtNow = Now()
        ' Seconds part of the elapsed span: 2.5 s gives 2, which passes; 1.9 s gives 1, which does
        ' not.
        delay = dtNow.Subtract(dtMerk).Seconds
        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("txtAdr_ValAUTO", "delay = " & delay.ToString)
        If delay > 1 Then ' das unterbindet die Validating-Events, die Ursache unbekannt
            If alteAuswahl <> Me.txtAdresse.Text Then
                Me.txtAdresse_Validating(sender, e)
            End If
        ElseIf String.IsNullOrEmpty(Me.sAktuellAkte) Then
            Me.FokusEingabefeld()
        End If


    End Sub

    ''' <summary>
    ''' Central input evaluation, called directly from several handlers as well. An unchanged file
    ''' number only moves focus to the tree; other input clears the tree and is tried as address
    ''' number, then as file number, then as name search. A result with "/" is loaded.
    ''' </summary>
    Private Sub txtAdresse_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs)

        If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.FunctionEnterLeaveMessages) Then oXPTrace.Monitor("txtAdr_Validating")
        If bInit = False Then
            Try

                Dim sText As String

                sText = Me.txtAdresse.Text.Trim()
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("txtAdr_Validating", "sText:", sText)

                ' Empty input returns focus to the box only while the additional address is
                ' disabled, so focus can still move into that field.
                If sText.Length = 0 Then

                    'soll nur bei Fokus aus Zusatzadresse passieren
                    If (Not Me.txtZusatzAdresse.Enabled) Then
                        Me.txtAdresse.Focus()
                    End If

                Else


                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("txtAdr_Validating", "sText;sAktuellAkte", sText & ";" & sAktuellAkte)
                    If sText = sAktuellAkte Then

                        SetFocusOnTheTree(False)
                        Exit Try

                    Else
                        SetzeTreeLeer("txtAdresse_Validating")

                        ' zuerst als Adressnummer auswerten
                        Dim sA As String = GetAkteFromAdressInput(sText)

                        ' A non-Nothing result without a slash ("#") ends the evaluation; the
                        ' status text has been set by the called method.
                        If sA IsNot Nothing Then

                            If sA.Contains("/") Then
                                sText = sA
                            Else
                                ' die Eingabe war eine Adressnummer ohne Akte
                                Exit Try
                            End If

                        Else
                            ' dann als Aktennummer auswerten

                                sA = GetAktennummerFromInput(sText)
                                ' Neither an address nor a file number: the name search runs with
                                ' bInit set, so events raised while its dialog is open do not
                                ' validate again. A cancelled search clears the text and refocuses
                                ' the input.
                                If String.IsNullOrEmpty(sA) Then

                                    ' Aktensuche
                                    bInit = True
                                    sA = GetAkteFromSucheInput(sText)
                                    bInit = False
                                    If sA.Contains("/") Then
                                        sText = sA
                                    Else
                                        sText = String.Empty
                                        ' also reaktivieren des Eingabefeldes
                                        Me.FokusEingabefeld()
                                    End If
                                Else
                                    If sA.Contains("/") Then
                                        sText = sA
                                    Else
                                        ' die Eingabe war ungültig.
                                        Exit Try
                                    End If
                                End If


                        End If

                        If sText.Contains("/") Then

                            ' Allowing up to 99 sub-files selects the list-based loader; otherwise
                            ' the loader for the older sub-file structure is used.
                            If Helper.GibMaximaleAnzahlUnterakten() = 99 Then
                                LiesAktendatenNEU(sText)
                            Else

                                LiesAktendaten(sText)

                            End If
                            If Me.AktenBeteiligtenBaum1.Enabled Then
                                Me.AktenBeteiligtenBaum1.Focus()
                                ' Called with Nothing only to recompute whether OK is enabled for
                                ' the freshly loaded tree.
                                Me.AktenBeteiligtenBaum1_ClickBeteiligter(Nothing)
                            End If
                        End If

                    End If

                End If

                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("txtAdr_Validating", "sText nach Untersuchung:", sText)

            Catch ex As Exception
                If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.ErrorLevel) Then oXPTrace.Monitor("txtAdr_Validating", "Fehler", ex.Message)
                GenerateError("txtAdr_Validating")

            End Try
            ' Timestamp and last text are set after every run, successful or not, which feeds the
            ' one-second throttle in both callers.
            dtMerk = Now
            Me.alteAuswahl = Me.txtAdresse.Text
        Else
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("txtAdr_Validating", "do not validate")
        End If
        If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.FunctionLeaveMessages) Then oXPTrace.Monitor("txtAdr_Validating")


    End Sub


    ''' <summary>
    ''' Loads the file chosen in the sub-file combo and shows its participants; an unchanged number
    ''' is ignored. bInit is set for the whole run and reset at the end, also after an exception.
    ''' </summary>
    Private Sub LiesUnteraktenDaten(sAkte As String)

        Dim oAkte As stm.clsAkte
        Dim sErrortext As String
        Dim sErrMsg As String = Nothing

        sErrortext = Nothing
        Try

            ' bInit verhindert die Reaktion des Baums
            bInit = True
            If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.FunctionEnterLeaveMessages) Then oXPTrace.Monitor("LiesUnteraktData", sAkte)
            If sAkte = sAktuellAkte Then

                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("LiesUnteraktData", "Akte nicht geändert")

            Else

                If sAkte.Contains("-") Then
                    Me.XpsAbschluss1.StatusText = "lies Unterakte..."
                Else
                    Me.XpsAbschluss1.StatusText = "lies Hauptakte..."
                End If

                ' Same reader choice as the other loaders: with the program parameter active the
                ' trust-checking reader, whose permission message is shown in a message box;
                ' otherwise a lock-free read where an empty number means the file does not exist.
                If AufParameterAktiv(20365, 0) Then

                    Dim aclsealero = New AktenLesenMitVertrauensstellung()
                    oAkte = aclsealero.GetAkte(sAkte)
                    sErrortext = aclsealero.ErrorTextShort

                    If aclsealero.FehlendeBerechtigungDokument > 0 Then
                        sErrMsg = aclsealero.ErrorMessageText

                    End If

                Else
                    Dim clsealero = New galvolin.stm.clsAktenroutinen()
                    clsealero.AktenDLL_KeinenDatensatzLock = True
                    oAkte = clsealero.getakte_net(sAkte, stm.clsAktenroutinen.raEnumlleseart.RaLesePB, False)

                    If String.IsNullOrEmpty(oAkte.sAktennummer) Then
                        sErrortext = "Akte nicht angelegt"
                    End If

                End If
                ' On failure the tree is emptied and the status text shows the short error.
                If Not String.IsNullOrEmpty(sErrortext) Then

                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("LiesUnteraktData", "Akte NICHT gelesen")
                    Me.XpsAbschluss1.StatusText = sErrortext

                    If Not String.IsNullOrEmpty(sErrMsg) Then
                        ZeigeRAMsgBox(sErrMsg, True, "SELVOLIO Datenschnittstelle - Hinweis")
                    End If

                    SetzeTreeLeer("LiesUnteraktenDaten")

                Else

                    sAktuellAkte = sAkte
                    Me.lblAktenkurzbez.Text = oAkte.sAktenkurzinfo
                    ' zeigt alle Typen des Enum außer "Ansprechpartner"
                    Me.AktenBeteiligtenBaum1.BeteiligteAnzeigen(oAkte, stm.ui.XPABTree.eBeteiligtenArten.AlleBeteiligten)
                    Me.XpsAbschluss1.StatusText = String.Empty
                    ' Writing the number into the hidden input box happens under bInit, so
                    ' TextChanged does not start the barcode timer.
                    Me.txtAdresse.Text = sAkte
                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("LiesUnteraktData", "ok")

                End If

            End If

        Catch ex As Exception
            If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.ErrorLevel) Then oXPTrace.Monitor("LiesUnteraktData", "Fehler", ex.Message)
        End Try

        bInit = False
        If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.FunctionLeaveMessages) Then oXPTrace.Monitor("LiesUnteraktData")

    End Sub


    ''' <summary>
    ''' Loader for the list-based sub-file structure. It always reads the main file, lists its
    ''' sub-files in the combo, and selects the entered sub-file, falling back to the main file when
    ''' that is missing. bInit stays set while it runs.
    ''' </summary>
    Private Sub LiesAktendatenNEU(sAkte As String)
        Dim i As Integer = 0
        Dim idx As Integer = -1
        Dim sH As String
        Dim sR As String
        Dim oAkte As stm.clsAkte
        Dim sErrortext As String = Nothing
        Dim sErr As String = Nothing

        bInit = True

        Try

            If sAkte Is Nothing Then
                sAkte = Me.txtAdresse.Text
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("LiesAktendaten2", "txtAdresse.Text = " & sAkte)
            Else
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("LiesAktendaten2", "Akte = " & sAkte)
            End If

            Me.XpsAbschluss1.StatusText = "lese Akte..."

            If sAkte.Contains("-") Then
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("LiesAktendaten2", "Input Unterakte")
                ' The part before the first hyphen is the main file: "123/24-2" gives "123/24".
                sH = sAkte.Substring(0, sAkte.IndexOf("-"))
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("LiesAktendaten2", "Hauptakte = " & sH)
            Else
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("LiesAktendaten2", "Input Hauptakte")
                sH = sAkte
            End If

            If AufParameterAktiv(20365, 0) Then

                Dim aclsealero = New AktenLesenMitVertrauensstellung()
                oAkte = aclsealero.GetAkte(sH)
                sErrortext = aclsealero.ErrorTextShort

                If aclsealero.FehlendeBerechtigungDokument > 0 Then
                    sErr = aclsealero.ErrorMessageText
                End If


            Else

                ' zunächst nur die Basisdaten der Mutterakte lesen
                Dim clsealero = New galvolin.stm.clsAktenroutinen()
                clsealero.AktenDLL_KeinenDatensatzLock = True
                oAkte = clsealero.getakte_net(sH, stm.clsAktenroutinen.raEnumlleseart.RaLesePB, False)

                If String.IsNullOrEmpty(oAkte.sAktennummer) Then
                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("LiesAktendaten2", "Akte nicht angelegt")
                    sErrortext = "Akte nicht angelegt"
                End If


            End If
            ' A failed read leaves the tree empty (Validating cleared it) and selects the input
            ' text so it can be retyped.
            If Not String.IsNullOrEmpty(sErrortext) Then

                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("LiesAktendaten2", sErrortext)
                Me.XpsAbschluss1.StatusText = sErrortext


                If Not String.IsNullOrEmpty(sErr) Then
                    ZeigeRAMsgBox(sErr, True, "SELVOLIO Datenschnittstelle - Hinweis")

                End If

                txtAdresse.SelectAll()

            Else


                ' Combo leeren!
                Me.XpsAbschluss1.StatusText = ""
                ' The combo is cleared first so entries of a previous file never mix with the new
                ' list, and so SelectedIndex is -1 before it is set again below.
                If Me.XpComfo1.Items.Count > 0 Then
                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("LiesAktendaten2", "Unterakten", "Lösche Combo-Einträge")
                    'Werden Unterakten bei einer Aktenauswahl durch klicken in den Baum angezeigt, müssen diese angeklickten nicht wieder aufgelistet werden
                    Me.XpComfo1.Items.Clear()
                End If

                'Combo füllen mit Unterakten zur Hauptakte

                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("LiesAktendaten2", "use AdrInAkte")
                Using Dialogdatenspeicher As New stm.AdrInAkte()

                    Dim Unterakten_list As List(Of stm.adrAkte) = Dialogdatenspeicher.Get_UnteraktenZurHauptAkte(oAkte.sAktennummer)

                    ' A list with at most one entry counts as "no sub-files" and the combo stays
                    ' empty.
                    If ((Unterakten_list Is Nothing) OrElse (Unterakten_list.Count <= 1)) Then
                        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("LiesAktendaten2", "keine Unterakten")

                    Else

                        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("LiesAktendaten2", (Unterakten_list.Count - 1).ToString & " Unterakten")
                        For Each unterakte In Unterakten_list



                            sR = unterakte.Akte

                            If Not String.IsNullOrEmpty(sR) Then
                                'Der Index dient der Fehlererkennung oder wenn Unterakten fehlen
                                i = XpComfo1.Items.Add(sR)
                                If sR = sAkte Then idx = i

                            End If

                        Next

                    End If
                End Using

                ' With sub-files but no match the main file is shown with a status message;
                ' without sub-files a hyphenated input is reduced to its main file. Both cases use
                ' index 0.
                If i > 0 Then
                    'Unterakte vorhanden
                    If idx = -1 Then
                        Me.XpsAbschluss1.StatusText = "Unterakte " & sAkte & " nicht angelegt, zeige Hauptakte"
                        idx = 0
                        Me.txtAdresse.Text = sH
                    End If
                Else
                    If Not sH = sAkte Then
                        Me.XpsAbschluss1.StatusText = "Keine Unterakten vorhanden, zeige Hauptakte"
                        Me.txtAdresse.Text = sH
                    End If
                    idx = 0
                End If

                ' Index 0 loads the tree directly from the main file read above; any other index
                ' leaves loading to SelectedIndexChanged, which the SelectedIndex assignment below
                ' triggers.
                If idx = 0 Then
                    ' bei Eingabe Unterakte Unterakte lesen aber Darstellung Hauptakte
                    ' oder Hauptakte = Unterakte
                    ' oder sonstige Fehler in den Unterakten

                    sAktuellAkte = sH
                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("LiesAktendaten2", "sAktuellAkte= " & sAktuellAkte)
                    Me.lblAktenkurzbez.Text = oAkte.sAktenkurzinfo
                    Me.AktenBeteiligtenBaum1.BeteiligteAnzeigen(oAkte, stm.ui.XPABTree.eBeteiligtenArten.AlleBeteiligten) ' zeigt alle Typen des Enum außer "Ansprechpartner"
                End If

                If i > 0 Then
                    Me.XpComfo1.Visible = True
                    Me.txtAdresse.Visible = False

                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("LiesAktendaten2", "txtAdresse ausblenden")
                    ' Setting SelectedIndex raises SelectedIndexChanged, which calls
                    ' LiesUnteraktenDaten; that call returns at once when the entry equals
                    ' sAktuellAkte, and it resets bInit to False when it ends.
                    Me.XpComfo1.SelectedIndex = idx

                Else
                    Me.XpComfo1.Visible = False
                    Me.txtAdresse.Visible = True
                    ' Without sub-files the visible input box shows the loaded main file number.
                    Me.txtAdresse.Text = sAktuellAkte
                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("LiesAktendaten2", "XpComfo1 ausblenden")
                End If

            End If

        Catch ex As Exception
            If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.ErrorLevel) Then oXPTrace.Monitor("LiesAktendaten2", "Fehler", ex.Message)
            GenerateError("LiesAktendaten2")
        End Try

        bInit = False

    End Sub

    ''' <summary>
    ''' Loader for the older sub-file structure. It reads the entered file, switches to its main
    ''' file when needed, fills the combo with the main file and its sub-files, and always shows the
    ''' file it ended with in the tree.
    ''' </summary>
    Private Sub LiesAktendaten(sAkte As String)

        Dim idx As Integer
        Dim sAkte_Haupt As String
        Dim clsealero1 As galvolin.stm.clsAktenroutinen = Nothing
        Dim reader As AktenLesenMitVertrauensstellung = Nothing

        Dim oAkte As stm.clsAkte
        Dim oH As stm.clsAkte
        Dim arrUAktendaten() As String
        Dim sErrortext As String = Nothing
        Dim sErr As String = Nothing

        bInit = True

        Try


            If sAkte Is Nothing Then
                sAkte = Me.txtAdresse.Text
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("LiesAktendaten", "txtAdresse.Text = " & sAkte)
            Else
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("LiesAktendaten", "Akte = " & sAkte)
            End If

            Me.XpsAbschluss1.StatusText = "lese Akte..."

            If AufParameterAktiv(20365, 0) Then

                reader = New AktenLesenMitVertrauensstellung()
                oAkte = reader.GetAkte(sAkte)
                sErrortext = reader.ErrorTextShort

                If reader.FehlendeBerechtigungDokument > 0 Then
                    sErr = reader.ErrorMessageText
                End If

                ' The trust-checking reader can return Nothing; an empty file object is used
                ' instead so the member accesses below cannot fail.
                If oAkte Is Nothing Then
                    oAkte = New stm.clsAkte
                End If
            Else
                ' zunächst nur die Basisdaten der Mutterakte lesen
                clsealero1 = New galvolin.stm.clsAktenroutinen()
                clsealero1.AktenDLL_KeinenDatensatzLock = True

                oAkte = clsealero1.getakte_net(sAkte, stm.clsAktenroutinen.raEnumlleseart.RaLesePB, False)

                If String.IsNullOrEmpty(oAkte.sAktennummer) Then
                    sErrortext = "Akte nicht angelegt"
                End If


            End If

            If Not String.IsNullOrEmpty(sErrortext) Then

                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("LiesAktendaten", sErrortext)
                Me.XpsAbschluss1.StatusText = sErrortext


                If Not String.IsNullOrEmpty(sErr) Then
                    ZeigeRAMsgBox(sErr, True, "SELVOLIO Datenschnittstelle - Hinweis")
                End If


                Me.txtAdresse.SelectAll()

            Else

                If oAkte.sAktennummer.Contains("-") Then

                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("LiesAktendaten", "Input Unterakte")

                    ' A sub-file with no main file recorded is replaced by the main file read by
                    ' number, using whichever reader was chosen above.
                    If oAkte.sHauptAkteZurUnterakte Is Nothing Then

                        sAkte = oAkte.sAktennummer.Substring(0, oAkte.sAktennummer.IndexOf("-"))
                        If reader Is Nothing Then
                            oAkte = clsealero1.getakte_net(sAkte, stm.clsAktenroutinen.raEnumlleseart.RaLesePB, False)
                        Else
                            oAkte = reader.GetAkte(sAkte)
                        End If

                        If oAkte Is Nothing Then

                            oAkte = New stm.clsAkte

                        End If
                    Else
                        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("LiesAktendaten", "HauptAkteZurUnterakte = " & oAkte.sHauptAkteZurUnterakte)
                    End If


                Else
                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("LiesAktendaten", "Input Hauptakte")

                End If


                ' Combo leeren!
                Me.XpsAbschluss1.StatusText = String.Empty
                If Me.XpComfo1.Items.Count > 0 Then
                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("LiesAktendaten", "Unterakten", "Lösche Combo-Einträge")
                    'Werden Unterakten bei einer Aktenauswahl durch klicken in den Baum angezeigt, müssen diese angeklickten nicht wieder aufgelistet werden
                    Me.XpComfo1.Items.Clear()
                End If

                'Combo füllen mit Akten..
                'Wenn Akte Unterakte ist, Hauptakte ermitteln

                If oAkte.bUnterAktenAlteStruktur Then

                    XpComfo1.Items.Add(oAkte.sAktennummer)

                    arrUAktendaten = GetUnterAkten(clsealero1, oAkte, oXPTrace)

                    If Not arrUAktendaten Is Nothing Then
                        Me.XpComfo1.Items.AddRange(arrUAktendaten)
                    End If

                    ' Pruefung, ob Unterakte dabei ist und nicht angelegt ist (19408)
                    idx = InStr(sAkte, "-")

                    ' A hyphen still present in sAkte at this point means the entered sub-file was
                    ' not found among them.
                    If idx <> 0 Then
                        XpsAbschluss1.StatusText = "Unterakte " & sAkte & " nicht angelegt, zeige Hauptakte"
                    End If

                    Me.XpComfo1.SelectedIndex = 0
                Else

                    idx = InStr(sAkte, "-")
                    If idx <> 0 Then 'vermeide nicht benötigte Zugriffe

                        ' InStr is 1-based, so for "123/24-2" it returns 7 and Substring(0, 6)
                        ' gives the main file "123/24".
                        sAkte_Haupt = sAkte.Substring(0, idx - 1)

                        If reader Is Nothing Then
                            oH = clsealero1.getakte_net(sAkte_Haupt, stm.clsAktenroutinen.raEnumlleseart.RaLesePB, False)
                        Else

                            oH = reader.GetAkte(sAkte_Haupt)

                            If oH Is Nothing Then

                                oH = New stm.clsAkte

                            End If
                        End If

                        ' The main file is read only to fill the combo; the tree keeps showing the
                        ' entered file.
                        If oH.sAktennummer.Length > 0 Then

                            If oH.bUnterAktenAlteStruktur Then

                                XpComfo1.Items.Add(oH.sAktennummer)

                                arrUAktendaten = GetUnterAkten(clsealero1, oH, oXPTrace)

                                If Not arrUAktendaten Is Nothing Then
                                    Me.XpComfo1.Items.AddRange(arrUAktendaten)
                                End If
                            Else
                                Me.XpsAbschluss1.StatusText = "Keine Unterakten vorhanden, zeige Hauptakte"
                                Me.XpComfo1.Text = oH.sAktennummer
                            End If

                        Else
                            Me.XpsAbschluss1.StatusText = "Keine Hauptakte zur Unterakte vorhanden!?"

                        End If
                        oH = Nothing

                    End If

                End If

            End If

            ' Runs after both the success and the error path, so after a failed read the input box
            ' and the tree show the empty file object's values.
            sAktuellAkte = oAkte.sAktennummer
            Me.txtAdresse.Text = sAktuellAkte

            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("LiesAktendaten", "sAktuellAkte: " & sAktuellAkte)

            Me.lblAktenkurzbez.Text = oAkte.sAktenkurzinfo
            Me.AktenBeteiligtenBaum1.BeteiligteAnzeigen(oAkte, stm.ui.XPABTree.eBeteiligtenArten.AlleBeteiligten) ' zeigt alle Typen des Enum außer "Ansprechpartner"

            ' A filled combo replaces the input box and shows the same number; otherwise the input
            ' box is shown again.
            If Me.XpComfo1.Items.Count > 0 Then
                Me.XpComfo1.Text = Me.txtAdresse.Text
                Me.XpComfo1.Visible = True
                Me.txtAdresse.Visible = False

                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("LiesAktendaten", "txtAdresse ausblenden")
            Else
                Me.XpComfo1.Visible = False
                Me.txtAdresse.Visible = True
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("LiesAktendaten", "XpComfo1 ausblenden")
            End If

        Catch ex As Exception
            If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.ErrorLevel) Then oXPTrace.Monitor("LiesAktendaten", "Fehler", ex.Message)
            GenerateError("LiesAktendaten")
        End Try

        bInit = False

    End Sub

    ''' <summary>
    ''' The additional address field is enabled only while a file is loaded.
    ''' </summary>
    Private Sub AktenBeteiligtenBaum1_BeteiligteLoaded() Handles AktenBeteiligtenBaum1.BeteiligteLoaded
        'Adressfeld einblenden
        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("AktenBeteilBaum1", "BeteiligteLoaded")
        Me.lblAdresse.Enabled = Not String.IsNullOrEmpty(Me.sAktuellAkte)
        Me.txtZusatzAdresse.Enabled = Me.lblAdresse.Enabled

    End Sub

    ''' <summary>
    ''' Set by a double-click and cleared by every click or check change, so OK uses it only when
    ''' the most recent tree event was a double-click.
    ''' </summary>
    Private oBetAusgewähltDoppelClick As stm.clsAktenbeteiligter
    ''' <summary>
    ''' Shared handler for click, check and uncheck of a participant. In rubrum mode a click selects
    ''' at once and closes through OK; otherwise it moves focus toward OK for some participant
    ''' kinds, or selects a single participant when nothing is checked. Ends by recomputing whether
    ''' OK is enabled.
    ''' </summary>
    Private Sub AktenBeteiligtenBaum1_ClickBeteiligter(Beteiligter As stm.clsAktenbeteiligter) Handles AktenBeteiligtenBaum1.ClickBeteiligter, AktenBeteiligtenBaum1.CheckBeteiligter, AktenBeteiligtenBaum1.UncheckBeteiligter

        Me.oBetAusgewähltDoppelClick = Nothing
        Try
            If Me.bRubrumModus Then

                If Beteiligter IsNot Nothing Then
                    Dim sReturn As String

                    Dim ea As BeteiligterAusgewähltEventArgs
                    ea = New BeteiligterAusgewähltEventArgs(Beteiligter, Me.sKuerzel)
                    RaiseEvent OnAktenbeteiligterAuswahl(Me.AktenBeteiligtenBaum1, ea)
                    sReturn = ea.Text

                    ' The three subject lines are joined with ChrW(1); the OK handler later swaps
                    ' ";" and "*" inside them.
                    Me.sBetreff = Beteiligter.sBetreffzeile1 & ChrW(1) _
                        & Beteiligter.sBetreffzeile2 & ChrW(1) _
                        & Beteiligter.sBetreffzeile3
                    Me.sKennzeichen = Beteiligter.sKennzeichen
                    ' "Ausgewählt: " has 12 characters, so Mid from 13 keeps the rest:
                    ' "Ausgewählt: Müller" gives "Müller".
                    If Strings.Left(sReturn, 12) = "Ausgewählt: " Then sReturn = Mid(sReturn, 13)
                    Me.XpsAbschluss1.StatusText() = sReturn
                    Me.sAdressNummer = Beteiligter.lAdressnummer
                    Me.txtAdresse.Clear()
                    Me.XpsAbschluss1.ButtonOKEnabled = True
                    ' Calling the OK handler directly closes the dialog with the rubrum string
                    ' just prepared.
                    Me.XpsAbschluss1_ButtonOKClick(Me.AktenBeteiligtenBaum1, System.EventArgs.Empty)

                End If

            Else
                ' After a barcode read the checks set by the barcode stay as they are and no
                ' single selection is made.
                If Me.bBarcodeModus = False Then

                    If Beteiligter IsNot Nothing Then
                        If Me.AktenBeteiligtenBaum1.GetAusgewaehlteBeteiligte.Count <> 0 Then
                            ' Neu 1706
                            If Beteiligter.lAnsprechpartnerNr <> 0 Then
                                ' dann kann ein Ansprechpartner gewählt worden sein
                            Else

                                ' Neu 17.10.2019 SELVOLIO-12267
                                If Beteiligter.lUnterbeteiligte > 0 Then
                                    ' A participant with sub-participants and no contact chosen
                                    ' moves focus to the closing buttons, as do opponent's
                                    ' representatives, third parties, mandates and money
                                    ' addresses; other kinds keep focus.
                                    Me.XpsAbschluss1.Focus() ' if this is a representative who has no direct ap to choose
                                Else
                                    Select Case Beteiligter.lBeteiligtenArt
                                        Case RABeteiligtenArt.GEGNERVERTRETER, RABeteiligtenArt.DRITTBETEILIGTER
                                            Me.XpsAbschluss1.Focus()
                                        Case RABeteiligtenArt.MANDANT
                                            Me.XpsAbschluss1.Focus()
                                        Case RABeteiligtenArt.GELDADRESSE
                                            Me.XpsAbschluss1.Focus()
                                        Case Else

                                    End Select
                                End If

                            End If

                        ElseIf Beteiligter IsNot Nothing Then

                            ' Nothing checked: the clicked participant alone becomes slot 1 of the
                            ' result, and the letterhead from the combo is taken over.
                            Me.AuswahlSingleNEU(Beteiligter)

                            Me.msBKNr = Me.GibGewaehltenBK
                        End If

                    End If

                End If

            End If

        Catch ex As Exception
            Call GenerateError("AktenbeteiligtenBaum1_BeteiligterMitClickAusgewählt")
        End Try

        ' OK needs an enabled letterhead combo and at least one checked participant or contact.
        Me.XpsAbschluss1.ButtonOKEnabled = Me.cbBriefkopfnummer.Enabled AndAlso (Me.AktenBeteiligtenBaum1.GetAusgewaehlteBeteiligte.Count > 0 OrElse Me.AktenBeteiligtenBaum1.GetAusgewaehlteAnsprechpartner.Count > 0)
    End Sub

    ''' <summary>
    ''' Returns the selected letterhead value as a string, or "0" when nothing is selected or the
    ''' value cannot be converted.
    ''' </summary>
    Private Function GibGewaehltenBK() As String

        Dim intBK As Integer = 0

        Try
            If Me.cbBriefkopfnummer.SelectedValue IsNot Nothing Then
                intBK = CInt(Val(Me.cbBriefkopfnummer.SelectedValue))
            End If
        Catch
        End Try

        Return intBK.ToString

    End Function

    ''' <summary>
    ''' Makes the given participant the only result: the array gets slots 0 and 1, and slot 1 is
    ''' filled with the file's mandate and money address counts.
    ''' </summary>
    Private Sub AuswahlSingleNEU(ByRef Beteiligter As stm.clsAktenbeteiligter)
        ReDim Me.arrBeteiligtenAktendaten(1)
        Dim iAnzahlM, iAnzahlGeldadressen As Integer

        BestimmeAnzahlMundG(Me.AktenBeteiligtenBaum1.Akte, iAnzahlM, iAnzahlGeldadressen)
        Using oBetAuswahl As TVBeteiligtenAuswahl = New TVBeteiligtenAuswahl(Me.AktenBeteiligtenBaum1.Akte, sIniFile, Me.RaHelpProvider1.HelpNamespace, Me.Name)


            If (oBetAuswahl IsNot Nothing) Then
                oBetAuswahl.UebertrageBeteiligtendaten(Me.arrBeteiligtenAktendaten(1), Beteiligter, 0, iAnzahlM, iAnzahlGeldadressen)
            End If
        End Using
    End Sub


    ''' <summary>
    ''' Counts mandates and money addresses of the file, skipping entries that are Nothing or have
    ''' address number 0; both counts restart at zero on each call.
    ''' </summary>
    Private Sub BestimmeAnzahlMundG(oAkte As stm.clsAkte, ByRef iAnzM As Integer, ByRef iAnzG As Integer)
        Dim bet As stm.clsAktenbeteiligter

        iAnzM = 0
        iAnzG = 0

        For Each bet In oAkte.colAktenbeteiligte
            If bet IsNot Nothing Then
                ' Any non-zero address number converts to True here.
                If bet.lAdressnummer Then
                    Select Case bet.lBeteiligtenArt
                        Case RABeteiligtenArt.MANDANT
                            iAnzM += 1
                        Case RABeteiligtenArt.GELDADRESSE
                            iAnzG += 1
                    End Select
                End If
            End If
        Next

    End Sub


    ''' <summary>
    ''' Enter in the sub-file combo moves focus to the tree (letting pending messages run first)
    ''' when a file is shown; an empty combo clears the tree. Keys are ignored until the first tick
    ''' of tmrNoKeyEvent.
    ''' </summary>
    Private Sub XpComfo1_KeyUp(sender As Object, e As KeyEventArgs) Handles XpComfo1.KeyUp
        If Not Me.noKey Then
            If e.KeyCode = System.Windows.Forms.Keys.Enter Or e.KeyCode = System.Windows.Forms.Keys.Return Then
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("XpComfo1_KeyUp", "enter or return (" & Me.XpComfo1.SelectedIndex.ToString & ")")
                If Me.XpComfo1.Text.Length > 0 Then
                    SetFocusOnTheTree(True)
                    e.Handled = True
                Else
                    Me.SetzeTreeLeer("XpComfo1_KeyUp")
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' On leaving the combo, text that matches no entry (SelectedIndex -1) is treated as a new file
    ''' number: the form switches back to the input box and validates it. A hidden combo or a valid
    ''' entry is left as it is.
    ''' </summary>
    Private Sub XpComfo1_Leave(sender As Object, e As EventArgs) Handles XpComfo1.Leave
        If bInit = False Then
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("XpComfo1_Leave", "SelIndex = " & Me.XpComfo1.SelectedIndex.ToString)
            If Me.XpComfo1.Visible = False Then

                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("XpComfo1_Leave", "ignore (invisible)")

            Else

                If Me.XpComfo1.SelectedIndex = -1 Then

                    ' ganz offensichtlich ist die Akte verändert
                    Dim sNeu As String
                    sNeu = Me.XpComfo1.Text
                    ' bInit is set so clearing the combo and writing into the input box do not
                    ' trigger TextChanged or the barcode timer; it is reset before the validation,
                    ' which would otherwise do nothing.
                    bInit = True
                    Me.SetzeTreeLeer("XpComfo1_Leave")

                    Me.XpComfo1.Items.Clear()
                    Me.XpComfo1.Visible = False 'versteckt wenn TextChanged nach Validating
                    Me.txtAdresse.Visible = True  'wird beim TextChanged wieder angezeigt
                    Me.txtAdresse.Text = sNeu 'ohne TextChanged
                    bInit = False

                    txtAdresse_Validating(sender, New System.ComponentModel.CancelEventArgs())


                Else
                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("XpComfo1_Leave", "mache jarnüscht")

                End If

            End If

        End If

    End Sub


    '------------------------------------------------------------
    ' Eingabe in Akten-Kombobox
    ' zuerst SelectedIndexChanged dann TextChanged dann Validating
    '------------------------------------------------------------

    Private Sub XpComfo1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles XpComfo1.SelectedIndexChanged

        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("XpComf1_SelIdxChngd", "SelIndex = " & Me.XpComfo1.SelectedIndex.ToString)

        ' Only a real entry loads; -1 appears while the combo is cleared or its text edited.
        If Me.XpComfo1.SelectedIndex > -1 Then
            LiesUnteraktenDaten(Me.XpComfo1.Text)
        End If

    End Sub

    ''' <summary>
    ''' Text changes in the combo have no effect; new text is handled on Leave.
    ''' </summary>
    Private Sub XpComfo1_TextChanged(sender As Object, e As EventArgs) Handles XpComfo1.TextChanged

        If Not bInit Then
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("XpComf1_TextChngd", "wird ignoriert")
        End If

    End Sub


    '------------------------------------------------------------
    ' Validating der Akten-Kombobox wird ignoriert
    '------------------------------------------------------------
    Private Sub XpComfo1_Validating(sender As Object, e As EventArgs) Handles XpComfo1.Validating
        ' The combo's Validating is only traced; checking happens in XpComfo1_Leave.
        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("XpComfo1_Validating", "ignored (" & Me.XpComfo1.SelectedIndex.ToString & ")")
    End Sub

    ''' <summary>
    ''' Selects the first combo entry that starts with the given text and reports whether one was
    ''' found; selecting it loads that file through SelectedIndexChanged. Empty or Nothing text
    ''' selects nothing.
    ''' </summary>
    Private Function IsInList(sEintrag As String) As Boolean

        Dim bResult As Boolean = False

        If Not String.IsNullOrEmpty(sEintrag) Then

            For i = 0 To XpComfo1.Items.Count - 1
                If XpComfo1.Items(i).ToString.StartsWith(sEintrag) Then
                    XpComfo1.SelectedIndex = i
                    bResult = True
                    Exit For
                End If
            Next

        End If
        Return bResult

    End Function

    ''' <summary>
    ''' Double-click completes a selection at once: in rubrum mode like a click, otherwise the
    ''' participant alone becomes the result. Both paths call the OK handler, which closes the
    ''' dialog.
    ''' </summary>
    Private Sub AktenBeteiligtenBaum1_DoubleClickBeteiligter(Beteiligter As stm.clsAktenbeteiligter) Handles AktenBeteiligtenBaum1.DoubleClickBeteiligter
        Try

            'Ausgewählte Datensätze ins Rubrum übergeben
            Me.oBetAusgewähltDoppelClick = Beteiligter

            If Beteiligter IsNot Nothing Then
                Dim sReturn As String
                If Me.bRubrumModus Then
                    Dim ea As New BeteiligterAusgewähltEventArgs(Beteiligter, sKuerzel)
                    RaiseEvent OnAktenbeteiligterAuswahl(Me.AktenBeteiligtenBaum1, ea)
                    sReturn = ea.Text
                    ' Takes back a short code the handler may have changed; the next rubrum event
                    ' starts with it.
                    Me.sKuerzel = ea.Kürzel
                    Me.sBetreff = Beteiligter.sBetreffzeile1 & ChrW(1) & Beteiligter.sBetreffzeile2 & ChrW(1) & Beteiligter.sBetreffzeile3
                    Me.sKennzeichen = Beteiligter.sKennzeichen
                    If sReturn.StartsWith("Ausgewählt: ") Then
                        sReturn = Mid(sReturn, 13)
                    End If
                    Me.XpsAbschluss1.StatusText() = sReturn
                    Me.sAdressNummer = CStr(Beteiligter.lAdressnummer)
                    Dim tmp As String = Me.txtAdresse.Text
                    Me.txtAdresse.Clear()
                    ' The file number is taken before the input box is cleared and kept in
                    ' sAktuellAkte, so the loaded file is still known after the clear.
                    Me.sAktuellAkte = tmp
                    Me.XpsAbschluss1.ButtonOKEnabled = True
                    Me.XpsAbschluss1_ButtonOKClick(Me.AktenBeteiligtenBaum1, System.EventArgs.Empty)

                Else
                    Dim tmp As String = Me.txtAdresse.Text
                    Me.AuswahlSingleNEU(Beteiligter)

                    Me.msBKNr = Me.GibGewaehltenBK
                    Me.sAktuellAkte = tmp
                    ' The OK handler is passed the OK button as sender, as if the user had clicked
                    ' it.
                    Me.XpsAbschluss1_ButtonOKClick(Me.XpsAbschluss1.Button(galvolin.ui.XPSAbschluss.btnIds.idOK), System.EventArgs.Empty)

                End If
            End If

        Catch ex As Exception
            Call GenerateError("AktenBeteiligtenBaum1_DoubleClickBeteiligter")
        End Try
    End Sub


    ''' <summary>
    ''' Clears every check mark in the tree. A second sweep runs only when the first cleared at
    ''' least one item; its count is only traced.
    ''' </summary>
    Private Sub EntsetzeAlleHaken()

        Dim i As Integer = 0


        For Each ITM In AktenBeteiligtenBaum1.ABTreeItems
            If ITM.Checked Then
                ITM.Checked = False
                i += 1
            End If
        Next

        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("EntsetzeAlleHaken", "1.Round: " & i.ToString)

        ' In diesem Falle dann einmal stark drüber
        If i > 0 Then
            i = 0
            For Each ITM In AktenBeteiligtenBaum1.ABTreeItems
                If ITM.Checked Then
                    ITM.Checked = False
                    i += 1
                End If
            Next
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("EntsetzeAlleHaken", "2.Round: " & i.ToString)
        End If

    End Sub


    ''' <summary>
    ''' Public entry for rubrum mode. It takes a file number, shows the form modally, and returns
    ''' "file;address*code" with the subject lines appended after an LF, or Nothing when the dialog
    ''' was left without a selection.
    ''' </summary>
    Public Function GibAktenbeteiligtenFuerRubrum( _
          ByVal vsAktennummer As String) As String

        Dim sResult As String = Nothing

        Try
            Me.sNBReturn = vsAktennummer
            sReturnRubrum = Nothing

            ' Asks the caller to update its screen before the dialog appears.
            RaiseEvent OnScreenUpdate(Me, _
                                      New ScreenUpdateEventArgs(True, _
                                                                ScreenUpdateEventArgs.ACTION.ACTION_SET))
            bRubrumModus = True
            sKennzeichen = Nothing
            sBetreff = Nothing

            Me.Text = "Aktenbeteiligter (für Betreff im Rubrum)"

            ' Raised with the form itself, so the caller can position it before the appearing
            ' handler may change title and icon.
            RaiseEvent OnCenterDialog(Me, New CenterFormEventArgs(Me))

            Dim ea = New DialogAppearingEventArgs(Me.Text, Me.Icon)
            RaiseEvent OnDialogAppearing(Me, ea)
            If ea.Changed Then
                Me.Text = ea.DialogText
                Me.Icon = ea.DialogIcon
            End If


            ' Load picks up the file number from sNBReturn and validates it; the click handlers
            ' fill sReturnRubrum and close the form.
            Me.ShowDialog()
            sResult = Me.sReturnRubrum


        Catch ex As Exception

            Call GenerateError("GibAktenbeteiligtenFuerRubrum")

        End Try

        ' Mode and state are reset after every call, also after an exception, so a later normal
        ' use of the form is not affected.
        Me.sNBReturn = Nothing
        Me.sReturnRubrum = Nothing
        Me.bRubrumModus = False

        Return sResult

    End Function


    ' Eventhandler ZusatzadresseAuswahlErfolgt
    ' wird ignoriert
    Private Sub txtZusatzAdresse_AuswahlErfolgt() Handles txtZusatzAdresse.AuswahlErfolgt
        ' The additional address box's selection event is not used; its Validated event does the
        ' work.
        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("txtZusatzAdresse", "ignore AuswahlErfolgt")
    End Sub

    ''' <summary>
    ''' Checks the tree entries that belong to the address number in the additional address box and
    ''' enables OK when anything is selected.
    ''' </summary>
    Private Sub SchlageBeteiligtenVor(sAufrufer As String)
        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("SchlageBeteiligtenVor", sAufrufer, Me.txtZusatzAdresse.AdressNummer.ToString)
        ' Val makes a non-numeric address number 0.
        Me.AktenBeteiligtenBaum1.BeteiligterVorschlagenAdresse(CLng(Val(Me.txtZusatzAdresse.AdressNummer)), stm.ui.XPABTree.eBeteiligtenArten.AlleBeteiligten, True)
        Me.XpsAbschluss1.ButtonOKEnabled = (Me.AktenBeteiligtenBaum1.GetAusgewaehlteABTreeItems.Count > 0)
    End Sub

    ''' <summary>
    ''' A valid additional address is suggested in the tree and the box is cleared for the next
    ''' entry; an invalid one leaves its text and shows its own error text or a default message.
    ''' Empty input is ignored.
    ''' </summary>
    Private Sub txtZusatzAdresse_Validated(sender As Object, e As EventArgs) Handles txtZusatzAdresse.Validated

        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("txtZusatzAdresse", "Validated:" & txtZusatzAdresse.Text)

        If Me.txtZusatzAdresse.TextLength = 0 Then
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("txtZusAdr_Vali", "ignore empty")
        ElseIf Me.txtZusatzAdresse.IsOk Then
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("txtZusatzAdresse", "Validated OK")
            Me.SchlageBeteiligtenVor("Validated")
            Me.txtZusatzAdresse.Clear()
        Else
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("txtZusatzAdresse", "Validated NotOK")
            Dim sError As String = Me.txtZusatzAdresse.AdresseFehlertext
            If String.IsNullOrEmpty(sError) Then
                Me.XpsAbschluss1.StatusText = "Adresse nicht vorhanden"
            Else
                Me.XpsAbschluss1.StatusText = sError
            End If


        End If
    End Sub

    Private Sub txtZusatzAdresse_Enter(sender As Object, e As EventArgs) Handles txtZusatzAdresse.Enter
        ' Entering the box clears only status messages that contain "Adresse", such as the one set
        ' after a failed address.
        If Me.XpsAbschluss1.StatusText.Contains("Adresse") Then Me.XpsAbschluss1.StatusText = String.Empty
    End Sub

    ' Event :: Shown
    '-------------------------------------------------------------------------------
    Private Sub frmBetWahlS_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ' Rubrum mode always works with single selection.
        If Me.bRubrumModus Then
            Me.AktenBeteiligtenBaum1.Multipleselection = False
        End If
        Me.BringToFront()
        Me.Activate()
        If oXPTrace.RADebugFlag Then
            oXPTrace.Monitor("Shown", "XpComfo1.Items = " & Me.XpComfo1.Items.Count.ToString)
            oXPTrace.Monitor("Shown", "XpComfo1.Visib = " & Me.XpComfo1.Visible.ToString)
            oXPTrace.Monitor("Shown", "txtAdr Visible = " & Me.txtAdresse.Visible.ToString)
        End If

        'Adresszeile einblenden
        If Me.XpComfo1.Items.Count > 0 Then
            Me.XpComfo1.Visible = True
            Me.txtAdresse.Visible = False
            If Me.XpComfo1.Enabled Then
                Me.XpComfo1.Focus()
            Else
                Me.Focus()
            End If
        ElseIf Me.txtAdresse.Enabled Then
            Me.txtAdresse.Focus()
        Else
            Me.Focus()
        End If
        ' Starts the timer whose first tick lets the combo react to Enter.
        Me.tmrNoKeyEvent.Start()
        Application.DoEvents()
        ' If the number passed to SetAktenNummer matches no combo entry, the combo shows the input
        ' box text instead.
        If XpComfo1.ListCount > 0 AndAlso Not IsInList(Me.sAktenNr) Then
            Me.XpComfo1.Text = Me.txtAdresse.Text
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Shown", "XpCmf1.Text = " & Me.XpComfo1.Text)
        End If
        If (Me.XpComfo1.Text.Length > 0) OrElse
         (Me.txtAdresse.TextLength > 0) Then
            ' With a file shown, focus goes briefly to the tree, which puts it on its first node,
            ' and then back to the input control.
            Me.SetFocusOnTheTree()
            If Me.XpComfo1.Text.Length > 0 Then
                Me.XpComfo1.Focus()
            Else
                Me.txtAdresse.Focus()

            End If
        End If

    End Sub

    ' Event :: CheckAnsprechpartner
    ' Beschr. ::
    ' wie bei einem Beteiligten - siehe dort
    '-------------------------------------------------------------------------------
    Private Sub AktenBeteiligtenBaum1_CheckAnsprechpartner(Ansprechpartner As stm.clsAnsprechpartner) Handles AktenBeteiligtenBaum1.CheckAnsprechpartner
        ' A checked contact only needs the OK button state recomputed; with Nothing the click
        ' handler does nothing else.
        Me.AktenBeteiligtenBaum1_ClickBeteiligter(Nothing)
    End Sub

    ''' <summary>
    ''' Barcode scanners type quickly, so each tick compares the length with the previous tick and
    ''' evaluates only once it has stopped changing. Example: tick one sees 13 characters against 0
    ''' and stores 13; tick two sees 13 again, stops the timer and evaluates.
    ''' </summary>
    Private Sub tmrBarcode_Tick(sender As Object, e As EventArgs) Handles tmrBarcode.Tick

        Static iLetzteLaenge As Integer
        Dim sAdrPunkt_BB As String
        Dim i As Integer
        Dim bAsNumber As Boolean = True

        If Me.txtAdresse.TextLength = iLetzteLaenge Then

            Me.tmrBarcode.Stop()
            If oXPTrace.RADebugFlag Then
                oXPTrace.Monitor("tmrBarcode_Tick", "bar chord ritual (" & iLetzteLaenge.ToString & ")")
            End If
            ' A 13-digit code without its last digit splits into five digits for the file number,
            ' two for the year and five for the address number. Example: "0012324000427" gives
            ' address 42 and file "123/24".
            If Me.txtAdresse.TextLength = 13 Then

                If IsNumeric(Me.txtAdresse.Text) Then

                    sAdrPunkt_BB = Me.txtAdresse.Text.Substring(0, Me.txtAdresse.TextLength - 1)
                    Me.sBarcodeAdrNr = Val(CInt(sAdrPunkt_BB.Substring(7, 5))).ToString
                    ' zur Akten-Nr RICHTIG interpretieren
                    Dim sAkte As String = sAdrPunkt_BB.Substring(0, 7)
                    sAkte = Val(CInt(sAkte.Substring(0, 5))).ToString & "/" & Val(CInt(sAkte.Substring(5, 2))).ToString
                    ' dieselbe Akte: zuerst leeren
                    If (Me.AktenBeteiligtenBaum1.Akte IsNot Nothing) AndAlso (Me.AktenBeteiligtenBaum1.Akte.sAktennummer = sAkte) Then
                        Me.txtAdresse.Clear()
                        Me.txtAdresse_Validating(sender, New System.ComponentModel.CancelEventArgs())
                        Me.sAktuellAkte = String.Empty
                        Me.DisableZusatzAdresse()
                        Me.AktenBeteiligtenBaum1.ClearTree()

                    End If
                    Me.txtAdresse.Text = sAkte
                    Me.bBarcodeModus = True

                    ' Loads the barcode's file with sBarcodeAdrNr already set; bBarcodeModus is
                    ' set beforehand, so the click handler keeps the selection unchanged.
                    Me.txtAdresse_Validating(sender, New System.ComponentModel.CancelEventArgs())

                End If

            ElseIf Me.txtAdresse.TextLength >= 20 Then

                ' Only input of at least 20 characters that are all digits is decoded further;
                ' anything else stays as typed.
                For i = 0 To Me.txtAdresse.TextLength - 1
                    If Not IsNumeric(Me.txtAdresse.Text.Substring(i, 1)) Then
                        bAsNumber = False
                        Exit For
                    End If
                Next

                If bAsNumber Then
                    Dim sAkte As String = String.Empty
                    Dim sAP As String = String.Empty
                    Dim sAdr As String = String.Empty

                    ' The decoded file, address and contact numbers are read from sAkte, sAdr and
                    ' sAP after the call.
                    galvolin.tvp.Barcode.clsBarcode.DecodeBarcode(Me.txtAdresse.Text, sAkte, sAdr, sAP)
                    Me.sBarcodeAdrNr = sAdr
                    Me.sBarcodeAPNr = sAP

                    ' The text is set under bInit so TextChanged does not restart the barcode
                    ' timer.
                    Me.bInit = True
                    Me.txtAdresse.Text = sAkte
                    Me.bInit = False
                    Me.txtAdresse_Validating(sender, New System.ComponentModel.CancelEventArgs())

                    'Baumeinträge selektieren
                    Me.MarkiereEinträgeNEU(CInt(Val(sAdr)), sAP)
                    Me.SetFocusOnTheTree()
                    Me.XpsAbschluss1.ButtonOKEnabled = (Me.AktenBeteiligtenBaum1.GetAusgewaehlteABTreeItems.Count() > 0)

                End If

            End If

        Else
            ' wir sind noch am Lesen.
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("tmrBarcode_Tick", "changed waiting: " & iLetzteLaenge.ToString)
            ' The Static variable keeps the length between ticks; it also holds the last length
            ' after the timer stops.
            iLetzteLaenge = Me.txtAdresse.TextLength
        End If

    End Sub

    ' Erweitert um die Mehrfachauswahl
    '
    Private Sub MarkiereEinträgeNEU(iAdressNr As Integer, AP As String)

        ' Checks every tree participant with the given address number, and each contact of that
        ' address whose number appears in the contact list; address 0 checks nothing.
        Dim APafterAdr As stm.clsAnsprechpartner = Nothing
        Dim collAPs As List(Of Integer) = Nothing

        Try

            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("MarkEinträgeNEU", "AdrNr = " & iAdressNr.ToString, "AP = " & AP)

            If iAdressNr = 0 Then
                Exit Sub
            End If

            ' ";3;7" splits into "", "3" and "7", of which only values above 0 are kept, giving
            ' {3, 7}; a list that stays empty becomes Nothing, so no contact is checked.
            If AP.Contains(";") Then
                Dim arr() As String = AP.Split(New String() {";"}, StringSplitOptions.None)
                collAPs = New List(Of Integer)
                For Each item As String In arr
                    If Val(item) > 0 Then
                        collAPs.Add(CInt(item))
                    End If
                Next
                If collAPs.Count = 0 Then collAPs = Nothing
            Else
                If Val(AP) > 0 Then   'PJT 82349 9
                    collAPs = New List(Of Integer)
                    collAPs.Add(CInt(AP))
                End If
            End If

            For Each itm In Me.AktenBeteiligtenBaum1.ABTreeItems

                If itm.ItemType = stm.ui.XPABTree.ABTreeItem.eABTreeItemType.Aktenbeteiligter Then
                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("MarkEinträgeNEU", "next Beteiligter")
                    If itm.ToAktenbeteiligter.lAdressnummer = iAdressNr Then
                        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("MarkEinträgeNEU", "Adresse found")
                        itm.Checked = True
                    End If
                ElseIf itm.ItemType = stm.ui.XPABTree.ABTreeItem.eABTreeItemType.Ansprechpartner Then
                    If collAPs IsNot Nothing Then
                        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("MarkEinträgeNEU", "next Ansprechpartner")
                        APafterAdr = itm.ToAnsprechpartner()
                        If APafterAdr.lAnsprechpartnerZurAdresse = iAdressNr AndAlso collAPs.Contains(APafterAdr.lAnsprechpartnerNr) Then
                            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("MarkEinträgeNEU", "AP found")
                            itm.Checked = True
                        End If
                    End If
                End If

            Next

        Catch ex As Exception
            If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.ErrorLevel) Then oXPTrace.Monitor("MarkEinträgeNEU", "Err", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Single-shot: stops itself and moves focus into the additional address box only if that box
    ''' is enabled.
    ''' </summary>
    Private Sub tmrZusatzadresse_Tick(sender As Object, e As EventArgs) Handles tmrZusatzadresse.Tick

        Me.tmrZusatzadresse.Stop()
        If Me.txtZusatzAdresse.Enabled Then
            Me.txtZusatzAdresse.Focus()
        End If

    End Sub

    Private Sub XpToolBar1_ButtonHilfeClick(sender As Object, e As EventArgs) Handles XpToolBar1.ButtonHilfeClick
        ' The help button simulates F1 so the help provider opens the form's help topic.
        SendKeys.SendWait("{F1}")
    End Sub

    Private Sub XpToolBar1_ButtonInfoClick(sender As Object, e As EventArgs) Handles XpToolBar1.ButtonInfoClick

        If HauptmenueGestartet() Then
            Dim oRAkey = New galvolin.common.ramain.RAclsRAKeys()
            ' Only when the main menu is running, the info button passes a Ctrl+Alt+F1 key
            ' combination to the shared key handling.
            oRAkey.RA_Keys(False, New System.Windows.Forms.KeyEventArgs(System.Windows.Forms.Keys.Control Or
                                     System.Windows.Forms.Keys.F1 Or
                                     System.Windows.Forms.Keys.Alt), "32word")
        End If
    End Sub


    ''' <summary>
    ''' A double-click on a contact or representative clears all checks first, then checks the item
    ''' and its parent; for a representative the check goes to the party it represents.
    ''' </summary>
    Private Sub AktenBeteiligtenBaum1_DoubleClickABItem(item As stm.ui.XPABTree.ABTreeItem) Handles AktenBeteiligtenBaum1.DoubleClickABItem
        If item.ItemType = stm.ui.XPABTree.ABTreeItem.eABTreeItemType.Ansprechpartner Then
            Me.EntsetzeAlleHaken()
            item.Checked = True
            If item.Parent IsNot Nothing Then
                item.Parent.Checked = True
            End If
        ElseIf item.ItemType = stm.ui.XPABTree.ABTreeItem.eABTreeItemType.Aktenbeteiligter Then
            Me.EntsetzeAlleHaken()
            If item.ToAktenbeteiligter.lBeteiligtenArt = RABeteiligtenArt.VERTRETER Then
                item.Checked = True
                item.Parent.Checked = True
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ABTr_DblClkABItem", "Vertreter switch to Parent")
            End If
        Else
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ABTr_DblClkABItem", "my name is NOBODY")
        End If
    End Sub

    ''' <summary>
    ''' Clears the additional address and disables it together with its label; called whenever the
    ''' tree is emptied.
    ''' </summary>
    Private Sub DisableZusatzAdresse()
        Me.lblAdresse.Enabled = False
        Me.txtZusatzAdresse.Clear()
        Me.txtZusatzAdresse.Enabled = False
    End Sub

    ''' <summary>
    ''' Puts the caret at the end of the input box and focuses it, but only if it can take focus and
    ''' does not have it yet.
    ''' </summary>
    Private Sub FokusEingabefeld()

        Try
            If Me.txtAdresse.CanFocus And Not Me.txtAdresse.Focused Then
                Me.txtAdresse.SelectionStart = Me.txtAdresse.Text.Length
                Me.txtAdresse.SelectionLength = 0
                Me.txtAdresse.Focus()
            End If
        Catch ex As Exception
            If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.ErrorLevel) Then oXPTrace.Monitor("FokusEingabefeld", "err", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' One tick only: it frees the combo's Enter handling and stops.
    ''' </summary>
    Private Sub tmrNoKeyEvent_Tick(sender As Object, e As EventArgs) Handles tmrNoKeyEvent.Tick
        noKey = False
        tmrNoKeyEvent.Stop()
    End Sub


    Private Sub cbBriefkopfnummer_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbBriefkopfnummer.SelectedIndexChanged
        If Me.cbBriefkopfnummer.SelectedIndex > -1 Then
            ' Only valid indexes are remembered, so the Validating fallback never goes back to -1
            ' through this field.
            Me.zuletztWahl = Me.cbBriefkopfnummer.SelectedIndex
        End If
    End Sub

    ''' <summary>
    ''' Typed letterhead text that matches no entry exactly is replaced by the last valid selection,
    ''' or cleared when the list is empty.
    ''' </summary>
    Private Sub cbBriefkopfnummer_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cbBriefkopfnummer.Validating
        If Me.cbBriefkopfnummer.FindStringExact(Me.cbBriefkopfnummer.Text) < 0 Then
            If CType(Me.cbBriefkopfnummer.DataSource, List(Of clsBKsWW.ComboFeldEintrag)).Count > 0 Then
                'ungültige BK einfach nicht nehmen
                Me.cbBriefkopfnummer.SelectedIndex = Me.zuletztWahl
            Else
                Me.cbBriefkopfnummer.SelectedIndex = -1
                Me.cbBriefkopfnummer.Text = String.Empty
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enter in the additional address box acts like Tab, moving on so Validated runs.
    ''' </summary>
    Private Sub txtZusatzAdresse_KeyUp(sender As Object, e As KeyEventArgs) Handles txtZusatzAdresse.KeyUp

        If e.KeyCode = Keys.Enter Then
            System.Windows.Forms.SendKeys.SendWait("{Tab}")
            e.Handled = True
        End If

    End Sub


    ''' <summary>
    ''' True only for a participant item of representative type; contacts, other kinds and
    ''' conversion errors give False.
    ''' </summary>
    Private Function IsVertreter(ByVal Item As stm.ui.XPABTree.ABTreeItem) As Boolean
        Dim bResult As Boolean = False
        Try
            If Item.ItemType = stm.ui.XPABTree.ABTreeItem.eABTreeItemType.Aktenbeteiligter Then
                bResult = Item.ToAktenbeteiligter.lBeteiligtenArt = RABeteiligtenArt.VERTRETER
            End If
        Catch ex As Exception
            If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.ErrorLevel) Then oXPTrace.Monitor("IsVertreter", "ToAktenbeteiligter", ex.Message)
        End Try

        Return bResult

    End Function

    ''' <summary>
    ''' Applies a check state to the children of a participant: unchecking clears its contacts, and
    ''' both checking and unchecking pass down to representative children, recursively through
    ''' further representatives.
    ''' </summary>
    Private Sub CheckChildren(ByVal ABTItem As stm.ui.XPABTree.ABTreeItem, ByVal bCheck As Boolean)
        'Alle Kinder checken..
        Try
            If ABTItem.ItemType = stm.ui.XPABTree.ABTreeItem.eABTreeItemType.Aktenbeteiligter Then
                If ABTItem.ChildItemCount > 0 Then
                    For Each Kind As stm.ui.XPABTree.ABTreeItem In ABTItem.ChildItems
                        If Not bCheck AndAlso Kind.ItemType = stm.ui.XPABTree.ABTreeItem.eABTreeItemType.Ansprechpartner Then
                            Kind.Checked = bCheck
                        ElseIf IsVertreter(Kind) Then 'Wenn der Beteiligte der Vertreter ist..
                            Kind.Checked = bCheck
                            CheckChildren(Kind, bCheck)
                        End If
                    Next

                End If
            End If

        Catch ex As Exception
            If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.ErrorLevel) Then oXPTrace.Monitor("CheckChildren", bCheck.ToString, ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Sets the check state and, when the item is a representative, continues with its parent, so a
    ''' chain of representatives and the first non-representative above them get the same state.
    ''' </summary>
    Private Sub CheckNextAndParentIfVertreter(ByVal ABTItem As stm.ui.XPABTree.ABTreeItem, ByVal bCheck As Boolean)
        'Zum Nächsten und Parent..
        Try
            ABTItem.Checked = bCheck

            If IsVertreter(ABTItem) Then
                CheckNextAndParentIfVertreter(ABTItem.Parent, bCheck)
            End If
        Catch ex As Exception
            If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.ErrorLevel) Then oXPTrace.Monitor("CheckNext+Parent", bCheck.ToString, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Toggles the clicked item. Unchecking also clears its contacts and representative children
    ''' and, for a representative, its parents; checking a contact or representative also checks the
    ''' chain above it, and checking a participant checks its representative children. Example:
    ''' checking a contact checks its participant as well.
    ''' </summary>
    Private Sub AktenBeteiligtenBaum1_ClickABItem(item As stm.ui.XPABTree.ABTreeItem) Handles AktenBeteiligtenBaum1.ClickABItem


        If item.Checked Then
            item.Checked = False
            CheckChildren(item, False)
            If item.Parent IsNot Nothing AndAlso IsVertreter(item) Then
                CheckNextAndParentIfVertreter(item.Parent, False)
            End If
        Else
            'Mehrfachauswahl: Haken auch bei den Eltern setzen
            item.Checked = True
            If item.Parent IsNot Nothing Then
                If item.ItemType = stm.ui.XPABTree.ABTreeItem.eABTreeItemType.Ansprechpartner OrElse IsVertreter(item) Then
                    CheckNextAndParentIfVertreter(item.Parent, True)
                End If
            End If
            CheckChildren(item, True)

        End If

    End Sub

    ' EventArgs :: OnScreenUpdate
    '-------------------------------------------------------------------------------
    Public Class ScreenUpdateEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' ACTION_SET is the only value this form passes; ACTION_QUERY is never used by it.
        ''' </summary>
        Public Enum ACTION
            ACTION_QUERY
            ACTION_SET
        End Enum

        ''' <summary>
        ''' bUpdate can be changed by the handler; the direction is fixed by the constructor.
        ''' </summary>
        Private bUpdate As Boolean
        Private iSet As ACTION

        Public Property Update() As Boolean
            Get
                Return bUpdate
            End Get
            Set(value As Boolean)
                bUpdate = value
            End Set
        End Property

        Public ReadOnly Property Direction() As ACTION
            Get
                Return iSet
            End Get
        End Property

        Public Sub New(bFlag As Boolean, iDirection As ACTION)
            bUpdate = bFlag
            iSet = iDirection
        End Sub

    End Class
    ' EventArgs :: OnDialogAppearing
    '
    ' Beschreibung:
    ' fragt beim Start an, ob Änderungen an DialogIcon/Titelzeile
    ' vorgenommen werden sollen
    '
    '-------------------------------------------------------------------------------

    Public Class DialogAppearingEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' Carries title and icon to the handler and brings back its changes; the form applies them
        ''' only when Changed is set.
        ''' </summary>
        Private oIcon As System.Drawing.Icon
        Private sDialogText As String
        Private bMultiAuswahl As Boolean
        Private bChanged As Boolean

        Public Property DialogIcon As System.Drawing.Icon
            Get
                Return Me.oIcon
            End Get
            Set(value As System.Drawing.Icon)
                Me.oIcon = value
            End Set
        End Property

        Public Property DialogText As String
            Get
                Return Me.sDialogText
            End Get
            Set(value As String)
                Me.sDialogText = value
            End Set
        End Property

        Public Property Changed As Boolean
            Get
                Return Me.bChanged
            End Get
            Set(value As Boolean)
                Me.bChanged = value
            End Set
        End Property

        Public Property Multiauswahl As Boolean
            Get
                Return Me.bMultiAuswahl
            End Get
            Set(value As Boolean)
                Me.bMultiAuswahl = value
            End Set
        End Property

        Public Sub New(sTitle As String, oDialogIcon As System.Drawing.Icon)

            Me.oIcon = oDialogIcon
            Me.sDialogText = sTitle
            Me.bChanged = False
            ' Multiple selection defaults to True, so the constructor enables it for any handler
            ' that sets Changed and leaves this property alone.
            Me.bMultiAuswahl = True

        End Sub

    End Class

    ' EventArgs :: OnAktenbeteiligterAuswahl

    Public Class BeteiligterAusgewähltEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' Carries the clicked participant and the current short code to the handler; Text starts
        ''' as Nothing and is filled by the handler.
        ''' </summary>
        Private oBeteiligter As stm.clsAktenbeteiligter
        Private sKürzel As String
        Private sReturn As String

        Public Property Aktenbeteiligter() As stm.clsAktenbeteiligter
            Get
                Return Me.oBeteiligter
            End Get
            Set(value As stm.clsAktenbeteiligter)
                Me.oBeteiligter = value
            End Set
        End Property

        Public Property Kürzel() As String
            Get
                Return Me.sKürzel
            End Get
            Set(value As String)
                Me.sKürzel = value
            End Set
        End Property

        Public Property Text() As String
            Get
                Return Me.sReturn
            End Get
            Set(value As String)
                Me.sReturn = value
            End Set
        End Property


        Public Sub New(oBet As stm.clsAktenbeteiligter, sKuerzel As String)
            Me.sKürzel = sKuerzel
            Me.oBeteiligter = oBet
            Me.sReturn = Nothing

        End Sub

    End Class

End Class
End Namespace
