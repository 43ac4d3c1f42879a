' Shows a modal selection dialog in one of three modes: picking a greeting formula, a letterhead
' number, or one or several contacts. Each entry function (ZeigeAnsprechpartnerAuswahl,
' FuegeGrussformelEin, ZeigeAuswahlBKs) sets eModus, fills or configures XPComfo1, calls
' GreatWhite for layout and then calls ShowDialog. The OK handler reads XPComfo1 according to
' eModus and writes iAuswahl and sAuswahlMulti. The entry functions return these values, and
' callers can also read them through Auswahl and AuswahlMulti once the dialog has closed. The
' constructor must run first, because it sets up tracing, help, the optional title and icon
' override, and DPI scaling.
Imports Selvolio.Central.Help
Imports galvolin.common
Imports galvolin.ui

Namespace ui
Public Class frmMultiAuswahlf
    Inherits System.Windows.Forms.Form
    Public Delegate Sub OnCenterForm(sender As Object, e As CenterFormEventArgs)
    Public Event CenterForm As OnCenterForm
    ''' <summary>
    ''' Event argument that carries the dialog which is to be centred; the constructor passes the
    ''' form itself.
    ''' </summary>
    Public Class CenterFormEventArgs
        Inherits System.EventArgs
        Dim oForm As System.Windows.Forms.Form
        Public ReadOnly Property Form As System.Windows.Forms.Form
            Get
                Return oForm
            End Get
        End Property
        Sub New(oDialog As System.Windows.Forms.Form)
            Me.oForm = oDialog
        End Sub
    End Class

    ''' <summary>
    ''' The mode decides the layout in GreatWhite and how the OK handler turns the list state into
    ''' iAuswahl and sAuswahlMulti.
    ''' </summary>
    Enum e_gfModus
        e_gfMod_Grussformel = 0
        e_gfMod_Briefkopf = 1
        e_gfMod_Ansprechpartner = 2
        e_gfMod_AnsprechpartnerMulti = 4
    End Enum
    ''' <summary>
    ''' Each entry function sets this value before it shows the dialog, so a value assigned through
    ''' Modus is overwritten there.
    ''' </summary>
    Dim eModus As e_gfModus
    ''' <summary>
    ''' The result depends on the mode: the list index (greeting), the letterhead number, the
    ''' contact id, 255 for several contacts, or -1 after Cancel.
    ''' </summary>
    Dim iAuswahl As Integer
    ''' <summary>
    ''' Holds the chosen greeting text, or a contact id list in which each id has a leading ";", for
    ''' example ";17;23".
    ''' </summary>
    Dim sAuswahlMulti As String = String.Empty
    Dim sIniFile As String = String.Empty
    Dim oXPTrace As xptrace.XPTrace
    ''' <summary>
    ''' Caller identifier that is written to the trace; a non-Nothing sAufrufInstanz in the
    ''' constructor replaces it.
    ''' </summary>
    Dim sAufrufer As String = "32WORD"

    Public Property Aufrufer As String
        Get
            Return sAufrufer
        End Get
        Set(value As String)
            sAufrufer = value
        End Set
    End Property
    Public Property Modus As e_gfModus
        Get
            Return eModus
        End Get
        Set(value As e_gfModus)
            eModus = value
        End Set
    End Property
    ''' <summary>
    ''' Meaningful only after OK in greeting or multi-contact mode; ZeigeAnsprechpartnerAuswahl sets
    ''' it to Nothing before it shows the dialog.
    ''' </summary>
    Public ReadOnly Property AuswahlMulti As String
        Get
            Return sAuswahlMulti
        End Get
    End Property
    Public ReadOnly Property Auswahl As Integer
        Get
            Return iAuswahl
        End Get
    End Property

    Public Event OnDialogAppearing As frmBetWahlS.OnDialogAppearingEventHandler
    Protected Overridable Overloads Function ShowDialog() As System.Windows.Forms.DialogResult
        Return MyBase.ShowDialog()
    End Function
    Protected Overridable Overloads Function ShowDialog(owner As System.Windows.Forms.IWin32Window) As System.Windows.Forms.DialogResult
        Return MyBase.ShowDialog(owner)
    End Function
    ''' <summary>
    ''' These Show overloads have empty bodies, and the entry functions display the form modally
    ''' through ShowDialog.
    ''' </summary>
    Protected Overridable Overloads Sub Show(owner As System.Windows.Forms.IWin32Window)

    End Sub
    Protected Overridable Overloads Sub Show()

    End Sub
    ''' <summary>
    ''' The first argument is never read, because each entry function sets the mode.
    ''' InitializeComponent has to run first, since the steps that follow use the designer controls
    ''' RaHelpProvider1 and Me.Icon.
    ''' </summary>
    Sub New(ByVal iEgalWirdIgnoriert As e_gfModus, ByVal IniFile As String, ByVal sHilfe As String, Optional sAufrufInstanz As String = Nothing,
        Optional oDialogAppearingHandler As frmBetWahlS.OnDialogAppearingEventHandler = Nothing)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        If (sAufrufInstanz IsNot Nothing) Then
            sAufrufer = sAufrufInstanz
        End If

        ' Trace initialisieren
        Me.oXPTrace = New xptrace.XPTrace(Me.Name, common.contracts.XPtraceAssemblyDebug._XPTrcRADMonitorSammelTrace)
        If (Me.oXPTrace.RADebugFlag(common.contracts.XPtraceSysDebug._XPTrcRADMonitor)) Then
            Me.oXPTrace.Monitor("New", Me.sAufrufer)
        End If

        Me.sIniFile = IniFile

        ' The handler receives the current title and icon and may replace them; a replacement is
        ' applied only when Changed is set and the new value is not Nothing. The Load handler
        ' assigns Me.Icon again later.
        If Not oDialogAppearingHandler Is Nothing Then
            'Das Icon und der Titel werden breitgestellt
            'um ggf. durch die Überladung geändert zu werden
            Dim oArgs As New frmBetWahlS.DialogAppearingEventArgs(Me.Text, Me.Icon)
            oDialogAppearingHandler.Invoke(Me, oArgs)
            If (oArgs.Changed) Then
                'falls durch Aufruf geändert:
                If (Not oArgs.DialogText Is Nothing) Then Me.Text = oArgs.DialogText
                If (Not oArgs.DialogIcon Is Nothing) Then Me.Icon = oArgs.DialogIcon
            End If
        End If

        RaiseEvent CenterForm(Me, New CenterFormEventArgs(Me))

        ' Help topic 850 is the default; the contact and greeting modes switch it to 860 and 900,
        ' while the letterhead mode keeps 850.
        Dim oHelp As RAHelpProvider = RaHelpProvider1
        oHelp.HelpNamespace = sHilfe

        oHelp.SetHelpNavigator(Me, HelpNavigator.TopicId)
        oHelp.SetHelpKeyword(Me, "850")
        oHelp.SetShowHelp(Me, True)

        'Groß-Modus ist PFLICHT wenn sich >100% DPI eingestellt sind
        If CreateGraphics.DpiX = 144 OrElse Helper.AufParameterAktiv(60023, 0) Then
            Helper.SetFormgroßMitProportional(CType(Me, Windows.Forms.Form), 1.35, CType(Me.Controls, Form.ControlCollection), 3, Nothing)
        End If

    End Sub
#Region "Funktionen zum Anzeigen der einzelnen Modi"
    ''' <summary>
    ''' arrAP(0) holds the address line, optionally written as "address:suffix", and each later
    ''' element is "text[TAB id[TAB flag]]". Returns -1 if an exception occurs.
    ''' </summary>
    Function ZeigeAnsprechpartnerAuswahl(ByRef arrAP() As String) As Integer
        Dim i As Integer
        Dim Line As Integer
        Dim iId As Integer
        Dim iItemId As Integer

        Dim sAdressenzusatz As String
        Dim bActive As Boolean

        ZeigeAnsprechpartnerAuswahl = -1

        Try
            RaHelpProvider1.SetHelpKeyword(Me, "860")

            Me.eModus = e_gfModus.e_gfMod_Ansprechpartner
            Me.Text = "Auswahl Ansprechpartner"

            ' InStr is 1-based. For "Firma AG:MULTI", Line is 9, the label becomes Substring(0, 8)
            ' = "Firma AG" and the suffix is "MULTI".
            Line = InStr(arrAP(0), ":")

            If Line <> 0 Then
                sAdressenzusatz = Trim(Mid(arrAP(0), Line + 1))
                If sAdressenzusatz = "MULTI" Then
                    ' Multi-select is enabled only when there are at least two contact lines
                    ' (UBound > 1); with a single contact, MULTI falls back to single selection.
                    If UBound(arrAP) > 1 Then
                        Me.eModus = e_gfModus.e_gfMod_AnsprechpartnerMulti
                        XPComfo1.MultiSelect = True
                    End If
                Else
                    XpsAbschluss1.StatusText = sAdressenzusatz
                    XpsAbschluss1.StatusTextVisible = True
                End If

                Me.lblAdresse.Text = arrAP(0).Substring(0, Line - 1)
            Else
                Me.lblAdresse.Text = arrAP(0)
            End If

            If Me.eModus = e_gfModus.e_gfMod_AnsprechpartnerMulti Then
                ' In multi mode the first list item stands for "all", which is why the OK handler
                ' reads contacts from index 1 onwards.
                Me.XPComfo1.ErsterEintragAlle = True
            End If

            For i = 1 To UBound(arrAP)
                ' Empty lines are skipped but still advance i, so later entries without an id
                ' field keep their array position as id.
                If Len(arrAP(i)) Then
                    If oXPTrace.RADebugFlag() Then
                        oXPTrace.Monitor("ZeigeApAuswahl", arrAP(i).Replace(vbTab, "-"))
                    End If
                    Dim arrTeile() As String
                    arrTeile = Split(arrAP(i), vbTab)

                    ' Gewollte Kombination
                    If UBound(arrTeile) = 2 Then
                        bActive = arrTeile(2) <> "F"
                    Else
                        bActive = True
                    End If

                    ' Id ermitteln
                    If UBound(arrTeile) >= 1 Then
                        ' Val returns 0 for non-numeric text, so such an entry gets id 0.
                        iId = Val(arrTeile(1))
                    Else
                        iId = i
                    End If

                    'In Eintrag speichern
                    iItemId = Me.XPComfo1.Add(arrTeile(0))
                    CType(XPComfo1.Items(iItemId), XPComfoItem).ItemData = iId
                    XPComfo1.SetItemChecked(i, bActive, True, False)
                End If
            Next i

            Me.lblAdresse.Visible = True

            Me.XPComfo1.ErsterEintragLeer = False

            ' Ensures that at least one item is checked and selects the first item, so OK always
            ' has something to read.
            If Me.XPComfo1.Items.Count > 0 Then
                If Me.XPComfo1.GetCheckedItems().Count = 0 Then
                    CType(Me.XPComfo1.Items(0), XPComfoItem).Checked = True
                End If
                Me.XPComfo1.SelectedIndex = 0
            End If

            ' Resets the results so that values from an earlier run cannot be returned.
            iAuswahl = 0
            sAuswahlMulti = Nothing
            Call GreatWhite()
            If oXPTrace.RADebugFlag() Then
                oXPTrace.Monitor("ZeigeApAuswahl", "before show...")
            End If
            Dim resDlg As System.Windows.Forms.DialogResult = Me.ShowDialog()
            If oXPTrace.RADebugFlag() Then
                oXPTrace.Monitor("ZeigeApAuswahl", "...after show")
            End If
            ' Clears the window handle that the Load handler stored for the contact modes.
            Helper.WriteHwndForm(IntPtr.Zero, "HWndThread")
            ' When ErsterEintragAlle is false, Cancel returns 0 and OK returns the contact id;
            ' after OK, iAuswahl is then raised by one, so with id 17 the function returns 17 and
            ' Auswahl reports 18. In multi mode iAuswahl is returned unchanged: 255, a single id,
            ' 0, or -1 after Cancel.
            ZeigeAnsprechpartnerAuswahl = iAuswahl
            If Not XPComfo1.ErsterEintragAlle Then
                If resDlg = System.Windows.Forms.DialogResult.Cancel Then
                    ZeigeAnsprechpartnerAuswahl = 0
                ElseIf ZeigeAnsprechpartnerAuswahl >= 0 Then
                    iAuswahl += 1
                End If
            End If

        Catch ex As System.Exception
            GenerateError("ZeigeAnsprechpartnerAuswahl")
            If (Me.oXPTrace.RADebugFlag(common.contracts.XPtraceSysDebug._XPTrcRADError)) Then
                Me.oXPTrace.Monitor("ZeigeApAuswahl", "Fehler", ex.Message)
            End If
        End Try
    End Function
    ''' <summary>
    ''' Gives the dialog a white background and shrinks its height by a factor of 1.14, so 228
    ''' becomes 200, before placing the list between the toolbar and the closing bar.
    ''' </summary>
    Private Sub GreatWhite()
        Me.BackColor = Color.White

        Dim newHeight As Double = Math.Round(Me.Height / 1.14, 0, MidpointRounding.AwayFromZero)
        Me.Height = newHeight

        Dim iMiddle As Integer
        If Me.eModus = e_gfModus.e_gfMod_AnsprechpartnerMulti Or Me.eModus = e_gfModus.e_gfMod_Ansprechpartner Then
            Me.lblAdresse.Font = New Font("Segoe UI", 10)
            ' In the contact modes the list starts just below the middle of the band and the label
            ' sits directly above it; for example, with a toolbar height of 40 and
            ' XpsAbschluss1.Top of 200, iMiddle is 120 and the list top is 121.
            iMiddle = ((Me.XpsAbschluss1.Top - Me.XpToolBar1.Height) \ 2) + Me.XpToolBar1.Height
            Me.XPComfo1.Top = iMiddle + 1
            Me.lblAdresse.Top = Me.XPComfo1.Top - Me.lblAdresse.Height - 2
        Else
            ' Other modes centre the list itself; with the same values and a list height of 20,
            ' iMiddle is (200-40-20)\2+40 = 110.
            iMiddle = ((Me.XpsAbschluss1.Top - Me.XpToolBar1.Height - Me.XPComfo1.Height) \ 2) + Me.XpToolBar1.Height
            Me.XPComfo1.Top = iMiddle
        End If

        If Helper.IsRMMobilBox() Then
            XpToolBar1.Button(BtnIds.idHilfe).Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Sets up XPComfo1 for a single choice using the greeting mask and digit selection. It
    ''' preselects the item that matches the stored default and returns the DialogResult, while the
    ''' OK handler stores the text and index.
    ''' </summary>
    Function FuegeGrussformelEin() As Windows.Forms.DialogResult
        Dim sGruss As String

        eModus = e_gfModus.e_gfMod_Grussformel
        With XPComfo1
            .ErsterEintragLeer = False
            .ErsterEintragAlle = False
            .MultiSelect = False
            .Maske = common.contracts.XPMasken._XPBriefAnrede
            .Ziffernwahl = True
        End With

        Call GreatWhite()

        ' Reads key "Standard" in section "Grussformel" of the INI file; an empty result skips the
        ' matching.
        sGruss = common.ramain.RARuntime.Instance.RAGetProfile("Grussformel", "Standard", "", Me.sIniFile)

        If Len(sGruss) > 0 Then
            'Vorbelegte Grußformel markieren
            Dim i As Int32
            With XPComfo1
                For i = 0 To .Items.Count - 1
                    ' The first item whose text ends with the stored value is selected; if no item
                    ' matches, the first item is selected.
                    If CType(.Items(i), XPComfoItem).Text.EndsWith(sGruss) Then
                        .SelectedIndex = i
                        Exit For
                    End If
                Next i
                If .SelectedIndex = -1 Then .SelectedIndex = 0
            End With
        Else
            XPComfo1.SelectedIndex = 0
        End If
        Me.lblAdresse.Visible = False

        RaHelpProvider1.SetHelpKeyword(Me, "900")

        FuegeGrussformelEin = Me.ShowDialog()
    End Function

    ''' <summary>
    ''' Returns the chosen letterhead number, -1 after Cancel, or 0 when no letterheads exist,
    ''' because the function value is then never assigned.
    ''' </summary>
    Function ZeigeAuswahlBKs() As Integer
        Dim i As Integer
        Dim iBK As Integer
        Try
            Me.eModus = e_gfModus.e_gfMod_Briefkopf

            If LoadBKList() = 0 Then
                MsgBox("Es sind keine Briefköpfe vorhanden.", MsgBoxStyle.Exclamation, "SELVOLIO Datenschnittstelle - Hinweis")
            Else
                iAuswahl = 0
                Me.Text = "Auswahl Briefkopf"
                Me.lblAdresse.Visible = False

                ' The stored number is compared with the leading number of each item text; Val("12
                ' Hauptsitz") gives 12.
                iBK = Val(Helper.GetIniEntryGgfMobil("Briefkopf", "Briefkopfnummer", "0", Me.sIniFile))
                If iBK <> 0 Then
                    'In MRU-Liste suchen
                    For i = 0 To XPComfo1.ListCount - 1
                        If Val(CType(Me.XPComfo1.Items(i), XPComfoItem).Text) = iBK Then
                            XPComfo1.SelectedIndex = i
                            Exit For
                        End If
                    Next
                    If XPComfo1.SelectedIndex = -1 Then
                        XPComfo1.SelectedIndex = 0
                    End If
                Else
                    XPComfo1.SelectedIndex = 0
                End If

                Call GreatWhite()

                Me.ShowDialog()
                ZeigeAuswahlBKs = iAuswahl
            End If
            ' Puts the mode back to the greeting formula once the dialog has closed.
            Me.eModus = e_gfModus.e_gfMod_Grussformel
        Catch ex As System.Exception
            GenerateError("ZeigeAuswahlBKs")
            If (Me.oXPTrace.RADebugFlag(common.contracts.XPtraceSysDebug._XPTrcRADError)) Then
                Me.oXPTrace.Monitor("ZeigeAuswahlBK", "Fehler", ex.Message)
            End If
        End Try
    End Function

    ' Briefköpfe aus Datenbank laden
    Private Function LoadBKList() As Integer
        ' Adds each display text to the list and stores its letterhead number in ItemData. Returns
        ' the count, which is 0 when the list is empty, or -1 if an exception occurs.
        Dim iCount As Integer
        Dim iBKItem As Integer
        Dim iBKNr As Integer
        Dim sAnzeige As String

        LoadBKList = -1
        Try
            Using oBkW As New clsBKsWW("frmMultiAuswahlf")
                oBkW.MitDruckschema = False
                Dim liste As System.Collections.Generic.List(Of clsBKsWW.ComboFeldEintrag) = oBkW.LoadBriefkopfNummer
                iCount = liste.Count
                If iCount Then
                    For iBKItem = 0 To iCount - 1
                        sAnzeige = liste(iBKItem).Anzeige
                        iBKNr = liste(iBKItem).BKNr

                        XPComfo1.Add(sAnzeige)
                        ' The new item is the last one, so its index is ListCount - 1.
                        CType(XPComfo1.Items(XPComfo1.ListCount - 1), XPComfoItem).ItemData = iBKNr
                    Next
                End If


                LoadBKList = iCount
            End Using
        Catch ex As Exception
            Call GenerateError("LoadBKList")
            If (Me.oXPTrace.RADebugFlag(common.contracts.XPtraceSysDebug._XPTrcRADError)) Then
                Me.oXPTrace.Monitor("LoadBKList", "Fehler", ex.Message)
            End If
        End Try
    End Function

#End Region

#Region "Abschlusssteuerfelder"
    ''' <summary>
    ''' Setting DialogResult closes the modal dialog; -1 marks the cancel for the entry functions.
    ''' </summary>
    Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        iAuswahl = -1
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub
    Private Sub XPSAbschluss1_ButtonOKClick() Handles XpsAbschluss1.ButtonOKClick
        ' With On Error Resume Next, a failing statement (for example when SelectedIndex is -1) is
        ' skipped, and DialogResult OK is still set at the end.
        On Error Resume Next
        Dim iPos As Integer
        Select Case eModus
            Case e_gfModus.e_gfMod_Grussformel
                sAuswahlMulti = XPComfo1.Text
                iAuswahl = XPComfo1.SelectedIndex

            Case e_gfModus.e_gfMod_Briefkopf
                ' The number is taken from the text before the first tab, or before the first
                ' space if there is no tab; "12\tHauptsitz" gives iPos 3 and Left(..., 2) = "12".
                iPos = InStr(XPComfo1.Text, vbTab)
                If iPos = 0 Then
                    iPos = InStr(XPComfo1.Text, " ")
                End If
                If iPos Then
                    iAuswahl = Val(Strings.Left(XPComfo1.Text, iPos - 1))
                Else
                    ' nicht nach XPComfo1.Text gehen, wg. Sprache
                    iAuswahl = CInt(CType(XPComfo1.Items(XPComfo1.SelectedIndex), XPComfoItem).ItemData)
                End If

            Case e_gfModus.e_gfMod_Ansprechpartner
                iAuswahl = CInt(CType(XPComfo1.Items(XPComfo1.SelectedIndex), XPComfoItem).ItemData)
            Case e_gfModus.e_gfMod_AnsprechpartnerMulti
                'Einträge sammeln
                iAuswahl = 255
                sAuswahlMulti = String.Empty

                Dim iItem As Integer

                ' When the "all" item is checked, every contact id is collected, whatever its own
                ' check state.
                If CType(XPComfo1.Items(0), XPComfoItem).Checked Then
                    'Erster Eintrag "alle ausgewählt wählen"
                    For iItem = 1 To XPComfo1.Items.Count - 1
                        sAuswahlMulti += ";" & CType(XPComfo1.Items(iItem), XPComfoItem).ItemData.ToString()
                    Next
                Else
                    Dim oItem As XPComfoItem
                    Dim iCounter As Integer = 0
                    'Erster Eintrag "alle ausgewählt" nicht gewählt
                    For iItem = 1 To XPComfo1.Items.Count - 1
                        oItem = CType(XPComfo1.Items(iItem), XPComfoItem)
                        If oItem.Checked Then
                            sAuswahlMulti += ";" & oItem.ItemData.ToString()
                            iCounter += 1
                        End If
                    Next
                    If iCounter = 1 Then 'Einzeleintrag in Einzelauswahl-Int homogenisieren
                        iAuswahl = Val(sAuswahlMulti.Replace(";", String.Empty))
                    End If
                End If
                If sAuswahlMulti.Length = 0 Then
                    iAuswahl = 0 'Nichts selektiert
                End If
        End Select
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub
#End Region
    ''' <summary>
    ''' Alt+Return and Return without Shift both trigger OK, Shift+Return is ignored, and Escape
    ''' triggers Cancel.
    ''' </summary>
    Private Sub frmMultiAuswahl_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.Alt Then
            Select Case e.KeyCode
                Case Keys.Return
                    e.Handled = True
                    Me.ButtonClickOK()
                    Exit Sub
            End Select
        Else
            If Not e.Shift And e.KeyCode = Keys.Return Then
                e.Handled = True
                Me.ButtonClickOK()
            ElseIf e.KeyCode = Keys.Escape Then
                XpsAbschluss1.Button(XPSAbschluss.btnIds.idAbbruch).PerformClick()
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clicking the button runs the same OK handler as a mouse click.
    ''' </summary>
    Private Sub ButtonClickOK()
        Me.XpsAbschluss1.Button(XPSAbschluss.btnIds.idOK).PerformClick()
    End Sub

    Private Sub frmMultiAuswahl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        If Me.oXPTrace IsNot Nothing Then
            If Me.oXPTrace.RADebugFlag Then Me.oXPTrace.Monitor("Load", Me.sAufrufer, Me.eModus.ToString)
        End If
        ' Stores the window handle under "HWndThread" for the contact modes;
        ' ZeigeAnsprechpartnerAuswahl resets it to zero after the dialog closes.
        If eModus = e_gfModus.e_gfMod_Ansprechpartner OrElse eModus = e_gfModus.e_gfMod_AnsprechpartnerMulti Then Helper.WriteHwndForm(Me.Handle, "HWndThread")
        Me.Icon = Helper.GetActualIconWord(False)
    End Sub

    ''' <summary>
    ''' Brings the dialog to the front and moves focus to the list, so keyboard selection works at
    ''' once.
    ''' </summary>
    Private Sub frmMultiAuswahl_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Me.BringToFront()
        Me.Activate()
        Me.Focus()
        If Me.XPComfo1.Enabled Then Me.XPComfo1.Focus()
    End Sub

    Private Sub XpToolBar1_ButtonHilfeClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpToolBar1.ButtonHilfeClick
        ' Moves focus off the list before sending F1, so the key is not delivered to the list
        ' control.
        If Me.XPComfo1.Focused Then Me.XpToolBar1.Focus()
        System.Windows.Forms.SendKeys.Send("{F1}")
    End Sub

    Private Sub XpToolBar1_ButtonInfoClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpToolBar1.ButtonInfoClick
        ' Runs only when Helper.HauptmenueGestartet returns true and passes Ctrl+Alt+F1 to
        ' RA_Keys.
        If Helper.HauptmenueGestartet() Then Call New galvolin.common.ramain.RAclsRAKeys().RA_Keys(False, New KeyEventArgs(Keys.Control Or Keys.Alt Or Keys.F1), "32word")
    End Sub

End Class
End Namespace
