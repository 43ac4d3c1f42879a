' A Windows Forms dialog that gathers filing data for a document: file number, remark, keyword,
' category, subfolder, sender or recipient, processing status and, when the document marking
' system is active, a direction and route value. Callers construct it with a trace instance and a
' help file path, preset values through the properties, show it, then read the properties after it
' hides. Several setters only buffer into private fields, and Load copies those fields into the
' combo boxes, so presets must be set before the form loads. The getters mostly read the controls
' directly. OK and Cancel set DialogResult and hide the form, so the control values stay readable
' afterwards.
Imports galvolin.ui
Imports galvolin.stm
Imports galvolin.bu.dms
Imports galvolin.stm.ui
Imports galvolin.common.contracts

Imports Selvolio.Central.Help

Namespace ui
Public Class frmAktenInfoSpeichern

    Public Event OnSaveDokuVW As OnSaveDokuVWEventHandler

    ''' <summary>
    ''' Comes straight from the AktenNr control and can be Nothing when no file is resolved.
    ''' </summary>
    Public ReadOnly Property Akte() As clsAkte
        Get
            Return AktenNr.Akte
        End Get
    End Property
    Private sFilename As String
    Public Property Filename() As String
        Get
            Return sFilename
        End Get
        Set(value As String)
            sFilename = value
            Dateiname.Text = sFilename
        End Set
    End Property
    Public Property Status() As String
        Get
            Return lblStatus.Text
        End Get
        Set(value As String)
            lblStatus.Text = value
        End Set
    End Property
    ''' <summary>
    ''' The getter returns Nothing unless the control holds an Akte and reports IsOk. The setter
    ''' writes the text and, if an Akte exists, overwrites its number and validates again.
    ''' </summary>
    Public Property AktenNummer() As String
        Get
            Dim strAkte As String = Nothing
            If AktenNr.Akte IsNot Nothing Then
                If AktenNr.IsOk Then
                    strAkte = AktenNr.Akte.sAktennummer
                Else
                    strAkte = Nothing
                End If
            End If
            Return strAkte
        End Get
        Set(value As String)
            AktenNr.Text = value
            If AktenNr.Akte IsNot Nothing Then
                AktenNr.Akte.sAktennummer = value
                AktenNr.Validate()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The route chosen in CmbDKSWeg1 is copied into the value object before TheStoringValue is
    ''' read, so the result reflects the current route. When the marking system is off, the result
    ''' is an empty string.
    ''' </summary>
    Public ReadOnly Property DKSvonAn() As String
        Get
            If Helper.IsDokumentenkennsystemAktiv Then
                CtrlDKSVonAn1.TheDKSValueObject.TheWeg = CmbDKSWeg1.TheDKSValueObject

                Return CtrlDKSVonAn1.TheDKSValueObject.TheStoringValue
            Else
                Return String.Empty
            End If
        End Get
    End Property
    Private sEmpfänger As String
    ''' <summary>
    ''' The setter only buffers the value for Load to place into the combo. The getter always
    ''' returns the combo text.
    ''' </summary>
    Public Property AbsenderEmpfänger() As String
        Get
            Return cboAbsenderEmpfaenger.Text
        End Get
        Set(value As String)

            sEmpfänger = value
        End Set
    End Property
    Private msBemerkung As String = Nothing
    ''' <summary>
    ''' While msBemerkung is not Nothing it takes precedence over the combo. Load pushes it into the
    ''' combo and clears it, and OK captures the combo text back into it. After OK, the getter
    ''' therefore returns the confirmed text.
    ''' </summary>
    Public Property Bemerkung() As String
        Get
            If msBemerkung Is Nothing Then
                Return cboBemerkung.Text
            Else
                Return msBemerkung
            End If
        End Get
        Set(value As String)
            msBemerkung = value
        End Set
    End Property
    Private sRubrik As String
    Public Property Rubrik() As String
        Get
            Return cboRubrik.Text
        End Get
        Set(value As String)

            sRubrik = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the selected ID of the subfolder combo, not its displayed text.
    ''' </summary>
    Public ReadOnly Property Unterordner() As String
        Get
            Return cboUnterordner.SelectedID
        End Get
    End Property

    Private sSchlagwort As String
    Public Property Schlagwort() As String
        Get
            Return cboSchlagwort.Text
        End Get
        Set(value As String)

            sSchlagwort = value
        End Set
    End Property
    Public ReadOnly Property EmpfängerArt() As galvolin.bu.dms.EmpfaengerArt
        Get
            Return cboAbsenderEmpfaenger.SelectedEmpfaengerArt
        End Get
    End Property
    ''' <summary>
    ''' Always empty; the clerk combo is hidden and disabled in Load.
    ''' </summary>
    Public ReadOnly Property Sachbearbeiter() As String
        Get
            Return String.Empty
        End Get
    End Property
    Public ReadOnly Property BearbeitungsStatus As Integer

        Get
            Return cmbDokStatus.DokumentBearbeitungStatus
        End Get
    End Property

    ''' <summary>
    ''' Assigned once in the constructor, which rejects Nothing, so every handler uses it without a
    ''' null check.
    ''' </summary>
    Protected oXPTrace As common.xptrace.XPTrace
    Private sHelpfile As String
    ''' <summary>
    ''' The steps run in a fixed order. First the DMS enable flags are set and the file is
    ''' validated, so the combos are bound to the file. Then the buffered presets are written in,
    ''' and finally the layout is adapted to the marking-system setting.
    ''' </summary>
    Private Sub frmAktenInfoSpeichern_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim oTraceDebug As common.contracts.XPtraceSysDebug = common.contracts.XPtraceSysDebug.SHOWEVENTS
        If oXPTrace.RADebugFlag(oTraceDebug) Then oXPTrace.Monitor("frmAktenInfoSave", "Load")

        lblStatus.Text = String.Empty
        lblAkteKurzbez.UseMnemonic = False

        EnableDMSControls(True)

        ''Akteninfo aktualisieren..
        AktenNr.Validate()
        ' The handler is called directly so that the short-info label and the Akte of the
        ' recipient and subfolder combos are set during Load, without relying on a Validating
        ' event being raised.
        AktenNr_Validating(sender, New System.ComponentModel.CancelEventArgs)

        If Not String.IsNullOrEmpty(msBemerkung) Then
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("frmAktenInfoSave", "Put Bem:", msBemerkung)
            cboBemerkung.Text = msBemerkung

        End If
        ' From here on the Bemerkung getter reads the combo, until OK stores the text again.
        msBemerkung = Nothing

        If Not String.IsNullOrEmpty(sSchlagwort) Then
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("frmAktenInfoSave", "Put SW:", sSchlagwort)
            cboSchlagwort.Text = sSchlagwort
        End If
        ' This is set before any preset category is written, so the empty first entry is present
        ' in the list.
        cboRubrik.ErsterEintragLeer = True  ''immer anzeigen...

        If Not String.IsNullOrEmpty(sRubrik) Then
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("frmAktenInfoSave", "Put Rubrik:", sRubrik)
            cboRubrik.Text = sRubrik
        End If

        If Not String.IsNullOrEmpty(sEmpfänger) Then
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("frmAktenInfoSave", "Put Empfänger:", sEmpfänger)

            ' If the preset name is not found in the list (index -1), it is entered as free text
            ' instead.
            cboAbsenderEmpfaenger.ListIndex = galvolin.tvp.Helper.GetEmpfängerIndex(sEmpfänger, cboAbsenderEmpfaenger, 0)
            If cboAbsenderEmpfaenger.ListIndex = -1 Then
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("frmAktenInfoSave", "Empfänger nicht in Liste")
                cboAbsenderEmpfaenger.Text = sEmpfänger
            End If
        End If

        '' Helpfile einklinken
        With RaHelpProvider1
            ' With the TopicId navigator, F1 on the form opens the topic named by the keyword in
            ' the help file passed to the constructor.
            .HelpNamespace = sHelpfile  ''Hilfedatei festlegen, falls Hilfe angefordert wird
            .SetHelpKeyword(Me, "3500")    ''<<< Hier Hilfe-Schlüssel für das Formular eintragen
            .SetHelpNavigator(Me, HelpNavigator.TopicId)
            .SetShowHelp(Me, True)
        End With

        lblSachbearbeiter.Visible = False
        cboSachbearbeiter.Visible = False
        cboSachbearbeiter.Enabled = False

        ''Situation DKS oder normal???
        If Not Helper.IsDokumentenkennsystemAktiv Then
            ' Without the marking system, the direction and route controls are cleared and hidden.
            ' The route is reset to Kein in both branches.
            lblDK.Visible = False
            CtrlDKSVonAn1.TheAbsenderEmpfaengerV2 = Nothing
            CtrlDKSVonAn1.TheDKSKeyEx = String.Empty
            CtrlDKSVonAn1.Visible = False

            CmbDKSWeg1.TheDKSWeg = TEnumDKSWeg.Kein    ''kein Weg

            CmbDKSWeg1.Visible = False
            lblVersandweg.Visible = False

            ' The status pair takes the place of the hidden route pair.
            lblDokStat.Location = lblVersandweg.Location
            cmbDokStatus.Location = CmbDKSWeg1.Location

            ''Aufrücken
            lblUnterordner.Location = lblRubrik.Location
            cboUnterordner.Location = cboRubrik.Location

            lblRubrik.Location = lblSchlagwort.Location
            cboRubrik.Location = cboSchlagwort.Location

            lblSchlagwort.Location = lblBemerkung.Location
            cboSchlagwort.Location = cboBemerkung.Location

            lblBemerkung.Location = lblEmpfänger.Location
            cboBemerkung.Location = cboAbsenderEmpfaenger.Location

            lblEmpfänger.Location = lblDK.Location
            cboAbsenderEmpfaenger.Location = CtrlDKSVonAn1.Location

            ' The form height is computed from a fixed base plus the heights of the two hidden DKS
            ' controls.
            Me.Height = 327 + CtrlDKSVonAn1.Height + CmbDKSWeg1.Height + 7

        Else
            CmbDKSWeg1.TheDKSWeg = TEnumDKSWeg.Kein    ''kein Weg

            ' With the marking system active, the direction starts in selection mode so the user
            ' picks incoming or outgoing.
            CtrlDKSVonAn1.TheDKSValueObject.TheRichtung = New CDKSRichtung(EingangAusgangModi.SelectionMode)


        End If

        Me.Icon = galvolin.tvp.Helper.GetActualIconWord(False)
        ' The closing trace entry is gated by the method-call flag rather than the event flag used
        ' at the start.
        oTraceDebug = common.contracts.XPtraceSysDebug.SHOWMETHODCALLS ' &H10 _

        If oXPTrace.RADebugFlag(oTraceDebug) Then oXPTrace.Monitor("frmAktenInfoSave", "Load")


    End Sub

    ''' <summary>
    ''' Activating, raising and focusing the form keeps the dialog in front when it is opened from
    ''' another window.
    ''' </summary>
    Private Sub frmAktenInfoSpeichern_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Me.Activate()
        Me.BringToFront()
        Me.Focus()

    End Sub

#Region " Enter wie Tabulator "
    Private Sub frmDruckdateiSpeichern_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown

    End Sub
#End Region
    ''' <summary>
    ''' The subfolder combo is rebound only when the control reports IsOk. Validating binds it even
    ''' when IsOk is false.
    ''' </summary>
    Private Sub AktenNr_Validated(sender As Object, e As EventArgs) Handles AktenNr.Validated

        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("frmAktenInfoSave", "AktenNr_Validated")

        If AktenNr.IsOk AndAlso AktenNr.Akte IsNot Nothing Then
            ''Unterordner
            cboUnterordner.Akte = AktenNr.Akte.sAktennummer
        End If
    End Sub

    ''' <summary>
    ''' e.Cancel is never set, so focus can always leave the field. Any exception is swallowed and
    ''' only logged when the exception trace flag is on.
    ''' </summary>
    Private Sub AktenNr_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles AktenNr.Validating
        Try
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("frmAktenInfoSave", "AktenNr_Validating")

            If AktenNr.Akte IsNot Nothing Then
                ''Akteninfo anzeigen
                If AktenNr.Akte.sAktennummer = AktenNr.Text Then
                    lblAkteKurzbez.Text = AktenNr.Akte.sAktenkurzinfo
                Else
                    ' If the typed number differs from the Akte's number, the short-info label
                    ' keeps its previous text.
                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("AktenNr_Validating", "Akte suspekt", AktenNr.Akte.sAktennummer & "<->" & AktenNr.Text)

                End If
                cboAbsenderEmpfaenger.Akte = AktenNr.Akte.sAktennummer ''#176#
                ''Unterordner
                cboUnterordner.Akte = AktenNr.Akte.sAktennummer
            Else
                lblAkteKurzbez.Text = "Aktennummer fehlt"
            End If
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSLOG_EXCEPTIONS) Then
                oXPTrace.Monitor("AktenNr_Validating", "Fehler", ex.Message)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Each of the three combos follows bEnalbe only when its DMS setting is on. Otherwise it is
    ''' disabled whatever the argument.
    ''' </summary>
    Private Sub EnableDMSControls(bEnalbe As Boolean)

        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("frmAktenInfoSave", "EnableDMSControls: " & bEnalbe.ToString)

        If DMSSettings.UseDMSSchlagwort Then
            cboSchlagwort.Enabled = bEnalbe
        Else
            cboSchlagwort.Enabled = False
        End If
        If DMSSettings.UseDMSRubrik Then
            cboRubrik.Enabled = bEnalbe
        Else
            cboRubrik.Enabled = False
        End If
        If DMSSettings.UseDMSSubDirs Then
            cboUnterordner.Enabled = bEnalbe
        Else
            cboUnterordner.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Cancel leaves msBemerkung untouched, so the Bemerkung getter keeps reading the combo text.
    ''' </summary>
    Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("frmAktenInfoSave", "XpsAbschluss1_ButtonAbbruchClick")
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

        Me.Hide()
    End Sub
    Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("frmAktenInfoSave", "XpsAbschluss1_ButtonOKClick")

        ' The remark is captured before hiding, so later reads of Bemerkung return this value.
        msBemerkung = cboBemerkung.Text
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub
    ''' <summary>
    ''' A missing trace instance is rejected at once, because every handler calls oXPTrace
    ''' unconditionally. The help path is kept for Load.
    ''' </summary>
    Public Sub New(oTrace As common.xptrace.XPTrace, sHilfe As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        If oTrace Is Nothing Then
            Throw New Exception("Keine Trace-Instanz vorhanden")
        End If
        oXPTrace = oTrace
        sHelpfile = sHilfe


        'To DrawBorder
        cboAbsenderEmpfaenger.BackColor = Color.White
        XpsAbschluss1.BackColor = Color.White
        XpToolBar1.BackColor = Color.White
        Me.BackColor = Color.White
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle

        AktenNr.BackColor = Color.Transparent
        cboUnterordner.BorderStyle = BorderStyle.None
    End Sub

    Private Sub XpToolBar1_ButtonHilfeClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpToolBar1.ButtonHilfeClick
        ' Sending F1 lets the help provider open the form's topic, exactly as a key press would.
        SendKeys.Send("{F1}")

    End Sub
    Private Sub XpToolBar1_ButtonInfoClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpToolBar1.ButtonInfoClick
        ' This only runs when the main menu has been started. The call passes a Ctrl+Alt+F1 key
        ' event and the module name to RA_Keys.
        If Helper.HauptmenueGestartet Then
            Dim oRaKeys As New common.ramain.RAclsRAKeys
            Dim sModule As String = "32word"
            oRaKeys.RA_Keys(False, New System.Windows.Forms.KeyEventArgs(Keys.Control Or Keys.Alt Or Keys.F1), sModule)
        End If
    End Sub

    ''' <summary>
    ''' Handlers receive the sender and plain EventArgs.
    ''' </summary>
    Public Delegate Sub OnSaveDokuVWEventHandler(ByVal sender As Object, ByVal e As EventArgs)


End Class
End Namespace
