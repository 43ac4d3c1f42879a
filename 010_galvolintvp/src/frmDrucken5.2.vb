' Runs the print dialog: it picks a print scheme, the printer settings and how attachments are
' handled, and hands the choices back to the caller through DialogResult and public properties.
' The constructor reads rights and INI settings and builds the printer-info cache and the scheme
' manager in that order, because the cache needs the computed standard mode. Load then lays out
' the borderless window and calls InitFormular. OK writes the profiles and scheme settings before
' hiding. Both OK and cancel only hide the form, so the caller can still read its properties
' afterwards.
Option Explicit On
Option Strict Off

Imports talrevik.central.global.definitions
Imports talrevik.central.routines
Imports System.Threading
Imports talrevik.business.windowsdatamanager
Imports galvolin.common.ramain
Imports galvolin.common.contracts

Partial Public Class frmDrucken5
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Public WithEvents designer controls, so code outside the form can reach them.
    ''' </summary>
    Public WithEvents XpCheckButton1 As galvolin.ui.XPCheckButton
    Public WithEvents XpCheckButton2 As galvolin.ui.XPCheckButton
    Public WithEvents XpCheckButton3 As galvolin.ui.XPCheckButton
    Public WithEvents XpCheckButton4 As galvolin.ui.XPCheckButton
    Public WithEvents XpCheckButton5 As galvolin.ui.XPCheckButton
    Public WithEvents Label19 As System.Windows.Forms.Label
    Public WithEvents Label13 As System.Windows.Forms.Label
    Public WithEvents XpCheckButton6 As galvolin.ui.XPCheckButton
    Public WithEvents XpCheckButton7 As galvolin.ui.XPCheckButton
    Public WithEvents TextBox2 As System.Windows.Forms.TextBox

    Private bInit As Boolean = False
    Private bSetDuplex As Boolean = False
    Private bStandardModus As Boolean = False
    Private MoeglicheSpeichereien As SaveOptions = SaveOptions.none
    Private iTVPrintMode As TV_PrintMode = TV_PrintMode.TV_PrintMode_Standard
    Private iAnzahltETB As Integer = 0

    Private WithEvents oDruckschemen As printword.DruckschemenVerwaltung

    ''' <summary>
    ''' Defaults to one page; the AnzahlSeiten property stores any value unchecked.
    ''' </summary>
    Private miAnzahlSeiten As Integer = 1
    Private miAnzahlAbschriftOld As Integer = -1
    Private miAnzahlBeglOld As Integer = -1
    Private miAnzahlOrigOld As Integer = -1


    ''' <summary>
    ''' Returns Nothing when there is no scheme manager, which is the case after the form is
    ''' disposed.
    ''' </summary>
    Public ReadOnly Property Faxdrucker As String
        Get
            If oDruckschemen IsNot Nothing Then
                Return oDruckschemen.Faxdrucker
            End If
            Return Nothing
        End Get
    End Property

    Public WriteOnly Property AdressNummer As String
        Set(ByVal Value As String)
            sAdressNummer = Value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before the form loads, because Load passes the file number to the
    ''' Zusatzschreiben it creates.
    ''' </summary>
    Public WriteOnly Property AktenNummer As String
        Set(ByVal Value As String)
            sAktennummer = Value
        End Set
    End Property

    Public Property AnzahlSeiten As Integer
        Get
            Return miAnzahlSeiten
        End Get
        Set(value As Integer)
            miAnzahlSeiten = value
        End Set
    End Property

    Public WriteOnly Property AltGrFunktions As Boolean
        Set(value As Boolean)
            bAltGrFkt = value
        End Set
    End Property

    Public WriteOnly Property AbschriftPHvorhanden As Boolean
        Set(value As Boolean)
            mbAbschriftPHvorhanden = value
        End Set
    End Property

    Public ReadOnly Property Zusatzschreiben As printword.Zusatzschreiben
        Get
            Return oZusatzschreiben
        End Get
    End Property

    Public Property Anlagedateien As List(Of EGVPDocumentsItem)
        Set(value As List(Of EGVPDocumentsItem))
            _Anlagedateien = value
        End Set
        Get
            Return _Anlagedateien
        End Get
    End Property

    Public Property AnlagedateienString As String
        Set(value As String)
            _AnlagedateienString = value
        End Set
        Get
            Return _AnlagedateienString
        End Get
    End Property



    ''' <summary>
    ''' Unlike Faxdrucker, this and the next three properties do not check oDruckschemen for
    ''' Nothing. They only work between construction and disposal.
    ''' </summary>
    Public Property AnlageBemerkung As Boolean
        Get
            Return oDruckschemen.AnlageBemerkungAlsStempel
        End Get
        Set(value As Boolean)
            oDruckschemen.AnlageBemerkungAlsStempel = value
        End Set
    End Property

    Public Property AnlageEinPDF As Boolean
        Get
            Return oDruckschemen.AnlageGesammeltEinePDF
        End Get
        Set(value As Boolean)
            oDruckschemen.AnlageGesammeltEinePDF = value
        End Set
    End Property

    Public Property AnlageImmerPDF As Boolean
        Get
            Return oDruckschemen.AnlagenImmerPDF
        End Get
        Set(value As Boolean)
            oDruckschemen.AnlagenImmerPDF = value
        End Set
    End Property

    Public Property AnlageWieOriginal As Boolean
        Get
            Return oDruckschemen.AnlageWieOriginal
        End Get
        Set(value As Boolean)
            oDruckschemen.AnlageWieOriginal = value
        End Set
    End Property

    Public Sub New(ByVal PrintModus As TV_PrintMode,
                   ByVal sLocalIniFile As String,
                   ByVal sBKDruckschema As String,
                   ByVal oTracer As common.xptrace.XPTrace,
                   ByVal sHelp As String,
                   _PrinterCache As Dictionary(Of String, PrinterInfo),
                   Rechtebuendel As clsRechte)
        ' A tracer is required up front because the printer cache and the scheme manager are both
        ' built with it.
        If oTracer Is Nothing Then
            Throw New Exception("Keine Trace-Objekt vorhanden")
        End If
        oXPTrace = oTracer
        Dim bRechtDruckschemenpflege As Boolean
        ' Without a rights bundle, the scheme-maintenance right is read from the runtime;
        ' otherwise the bundle's GetRecht_VW decides.
        If Rechtebuendel Is Nothing Then
            bRechtDruckschemenpflege = RARuntime.Instance.RAIsRecht(Rechtvariable.FreigabeTVSchemenverwaltung)
        Else
            bRechtDruckschemenpflege = Rechtebuendel.GetRecht_VW
        End If
        InitializeComponent()
        sIniFile = sLocalIniFile
        iTVPrintMode = PrintModus
        ' These menu items exist only after InitializeComponent. Option Strict Off lets the INI
        ' value convert implicitly to Boolean, so the default "0" leaves them unchecked.
        ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem.Checked = Helper.GetIniEntryGgfMobil("Abschrift", "DoNotPrintDrawingObjects", "0", sIniFile)
        ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem.Checked = Helper.GetIniEntryGgfMobil("Abschrift", "DoNotPrintDrawingObjectsA", "0", sIniFile)

        If DruckersteuerungVoreinstellung() Then
            bStandardModus = False
        Else
            ' Standard mode is on unless the "Komplett" entry equals 2. For example, "1" gives
            ' True, "2" gives False, and a non-numeric value gives Val 0, so True.
            bStandardModus = (CInt(Val(RARuntime.Instance.RAGetProfile("Abschrift", "Komplett", "1", sIniFile))) <> 2)
        End If

        PrinterCache = _PrinterCache
        ' bStandardModus must already be decided here, since the cache takes it as a constructor
        ' argument.
        oDruckerInfo = New printword.PrinterInfoCache(oXPTrace, bStandardModus, PrinterCache)
        oDruckschemen = New printword.DruckschemenVerwaltung(sIniFile, oXPTrace, sBKDruckschema, bRechtDruckschemenpflege)
        ' In this mode the tray labels read first sheet / following sheets instead of their
        ' designer text.
        If PrintModus = TV_PrintMode.TV_PrintMode_SelvoLio Then
            lblOriginalSchachtS1.Text = "1. Blatt"
            lblAbschriftSchachtS1.Text = "1. Blatt"
            lblLAbschriftSchachtS1.Text = "1. Blatt"
            lblOriginalSchachtF.Text = "Folgeblätter"
            lblAbschriftSchachtF.Text = "Folgeblätter"
            lblLAbschriftSchachtF.Text = "Folgeblätter"
        End If

        With RaHelpProvider1
            .HelpNamespace = sHelp
            sHelpfile = sHelp
            .SetHelpNavigator(Me, HelpNavigator.TopicId)
            .SetHelpKeyword(Me, "1800")
            .SetShowHelp(Me, True)
        End With
        ToolTip1.InitialDelay = 500
        ToolTip1.ReshowDelay = 500
    End Sub

    '[] FormLoad --------------------------------------------------------------
    Private Sub Me_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Zeichenflaechen vorbereiten, damit sich das Form richtig malt
        panLine.Size = New Size(Me.Width - 2, 33)
        ' The strips are two pixels narrower than the form, so the one-pixel frame drawn in
        ' OnPaintBackground stays visible.
        panLine.BackColor = Color.DimGray

        panTitle.Size = New Size(panLine.Width, 32)
        picTitle.Location = New Point(5, 1)
        lblTitle.Text = "SELVOLIO Drucken"
        ' Centres the title. For example, with a form width of 600 and a label width of 120, x =
        ' 300 - 60 = 240.
        lblTitle.Location = New Point(CInt(Me.Width / 2) - CInt(lblTitle.Width / 2), 7)
        picCancel.Location = New Point(Me.Width - picCancel.Width, 0)

        XpToolBar1.Location = New Point(1, 34)
        XpToolBar1.Size = New Size(Me.Width - 2, XpToolBar1.Height)

        ' Pins the button strip to the bottom edge, one pixel above the frame.
        XpsAbschluss1.Location = New Point(1, Me.Height - XpsAbschluss1.Height - 1)
        XpsAbschluss1.Size = New Size(Me.Width - 2, XpsAbschluss1.Height)

        XPComboAZ.Font = New Font("Segoe UI", 10)
        XPComboAZ.Height = 25

        ' Built here rather than in the constructor, so it gets the file number set through
        ' AktenNummer after construction; InitFormular runs after it.
        oZusatzschreiben = New printword.Zusatzschreiben(sIniFile, sAktennummer, oXPTrace, Nothing)
        InitFormular()

    End Sub
    '[] FormLoad --------------------------------------------------------------


    '[] FormShown -------------------------------------------------------------
    Private Sub Me_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        Me.BringToFront()
        Me.Activate()
        Me.Focus()
        ' The save button starts disabled each time the dialog is shown.
        btnDruckschemaSpeichern.Enabled = False

        ' Schemen Konvertierungstext in MessageBox anzeigen
        Dim sMessage As String = oDruckschemen.Konvertierungstext
        ' Shows the scheme manager's conversion notice only when it has text.
        If Not String.IsNullOrEmpty(sMessage) Then
            MsgBox(sMessage)
        End If
        If cmbDruckschema.Enabled Then cmbDruckschema.Focus()

    End Sub
    '[] FormShown -------------------------------------------------------------

    Private Sub Me_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

    End Sub

    Private Sub Me_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

    End Sub

    Private Sub Me_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed

        oDruckschemen = Nothing

    End Sub

    Private Sub Me_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        Dim rakey As New common.ramain.RAclsRAKeys
        ' The forwarded event is built from KeyCode alone, so the modifier bits of e.KeyData are
        ' not part of it.
        rakey.RA_Keys(True, New System.Windows.Forms.KeyEventArgs(e.KeyCode), "32word")

    End Sub


    '[] Zeichenroutinen -------------------------------------------------------
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaintBackground(e)

        ' Width-1 and Height-1 keep the outline inside the client area, because DrawRectangle
        ' includes the right and bottom edges. A 600×400 form gets a frame on pixels 0..599 and
        ' 0..399.
        Dim re As New Rectangle(0, 0, Me.Width - 1, Me.Height - 1)
        e.Graphics.DrawRectangle(Pens.DimGray, re)

    End Sub

    Private Sub picCancel_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles picCancel.MouseHover

        picCancel.BackColor = Color.LightGray
        ToolTip2.SetToolTip(picCancel, "Abbruch + Schließen")
    End Sub

    Private Sub picCancel_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles picCancel.MouseLeave

        picCancel.BackColor = Color.White
        ToolTip2.SetToolTip(picCancel, Nothing)
    End Sub

    ''' <summary>
    ''' Drag state for moving the borderless window by its title area.
    ''' </summary>
    Dim bSchieb As Boolean = False
    '[] Zeichenroutinen -------------------------------------------------------


    Private Sub Title_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles panTitle.MouseMove, lblTitle.MouseMove, picTitle.MouseMove

        'Fenster verschieben-----------------------------------------------
        If e.Button = MouseButtons.Left Then
            ' The first move with the left button down records the grab point. Later moves shift
            ' the form by the difference, for example a grab at X=50 and a move to X=58 gives Left
            ' + 8. Because e.X is relative to the moving control, the grab point stays valid as
            ' the window follows.
            If Not bSchieb Then
                bSchieb = True
                iXstart = e.X
                iYstart = e.Y
            Else
                Location = New Point(Me.Left + e.X - iXstart, Me.Top + e.Y - iYstart)
            End If
        Else
            ' Any move without the left button ends the drag, so the next press records a fresh
            ' grab point.
            bSchieb = False
        End If
        'Fenster verschieben-----------------------------------------------

    End Sub

    Private Sub XpToolBar1_ButtonInfoClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpToolBar1.ButtonInfoClick
        ' Sends Ctrl+Alt+F1 to the key handler only when Helper.HauptmenueGestartet() returns
        ' True.
        If Helper.HauptmenueGestartet() Then
            Dim rakey As New common.ramain.RAclsRAKeys
            rakey.RA_Keys(False, New System.Windows.Forms.KeyEventArgs(Keys.Control Or Keys.Alt Or Keys.F1), "32word")
        End If
    End Sub

    Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick, picCancel.Click
        ' Shared by the cancel button and the close picture. Hiding instead of closing keeps the
        ' form alive for the caller.
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        ' --> keine Abspeicherung der temporär vorgenommenen Änderungen
        Me.Hide()
    End Sub

    Private Sub XpsAbschluss1_ButtonOkClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
        ' The attachment string is turned into the list before the printer profiles and scheme
        ' settings are written.
        WandleAnlagenStringInListe()
        SavePrinterProfiles()

        If oDruckschemen IsNot Nothing Then
            ' Records the chosen scheme both in the scheme manager and, below, in the INI section
            ' AktuellesPrinterProfile.
            oDruckschemen.SchemaLastUsed_Set(cmbDruckschema.Text)
            oDruckschemen.SchreibEinstellungenAnlagen()
        End If

        'Letzter Schema-Wahl merken!
        RARuntime.Instance.RAPutProfile("AktuellesPrinterProfile", "Wahl", cmbDruckschema.Text, sIniFile)

        ' DialogResult is set only after all settings are written, so a caller seeing OK gets the
        ' saved state.
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub


    Private Sub cmbDruckschema_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDruckschema.TextChanged

        If oXPTrace.RADebugFlag() Then
            oXPTrace.Monitor("cmbDruckschema", "TextChanged")
        End If
        ' While a new scheme name is being typed, autocompletion is skipped. Otherwise the call
        ' repeats until it returns True.
        If Not bNeuesDruckschema Then
            Do While (Helper.CboAutoVervollständigen(cmbDruckschema, True) = False)
            Loop
        End If
    End Sub


End Class
