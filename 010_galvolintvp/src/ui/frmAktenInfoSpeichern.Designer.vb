Namespace ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAktenInfoSpeichern
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim CDKSVonAnValue1 As galvolin.bu.dms.Data.CDKSVonAnValue = New galvolin.bu.dms.Data.CDKSVonAnValue()
        Dim CDKSKuerzel3 As galvolin.bu.dms.Data.CDKSKuerzel = New galvolin.bu.dms.Data.CDKSKuerzel()
        Dim CDKSRichtung4 As galvolin.bu.dms.Data.CDKSRichtung = New galvolin.bu.dms.Data.CDKSRichtung()
        Dim CDKSWeg1 As galvolin.bu.dms.Data.CDKSWeg = New galvolin.bu.dms.Data.CDKSWeg()
        Dim CDKSWeg2 As galvolin.bu.dms.Data.CDKSWeg = New galvolin.bu.dms.Data.CDKSWeg()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAktenInfoSpeichern))
        Me.XpToolBar1 = New galvolin.ui.XPToolBar()
        Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss()
        Me.lblAkteKurzbez = New System.Windows.Forms.Label()
        Me.cboSachbearbeiter = New talrevik.stm.ui.XPSachbearbeiterCombo()
        Me.lblUnterordner = New System.Windows.Forms.Label()
        Me.cboUnterordner = New galvolin.bu.dms.ui.EATreeCombo()
        Me.cboRubrik = New galvolin.ui.XPComfo()
        Me.cboSchlagwort = New galvolin.ui.XPComfo()
        Me.cboBemerkung = New galvolin.ui.XPComfo()
        Me.lblRubrik = New System.Windows.Forms.Label()
        Me.lblSchlagwort = New System.Windows.Forms.Label()
        Me.lblBemerkung = New System.Windows.Forms.Label()
        Me.lblEmpfänger = New System.Windows.Forms.Label()
        Me.lblSachbearbeiter = New System.Windows.Forms.Label()
        Me.AktenNr = New galvolin.stm.ui.XPAktenNr()
        Me.lblAktennummer = New System.Windows.Forms.Label()
        Me.lblDateiname = New System.Windows.Forms.Label()
        Me.Dateiname = New System.Windows.Forms.Label()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.cboAbsenderEmpfaenger = New galvolin.bu.dms.ui.AbsenderEmpfaengerV2()
        Me.lblDokStat = New System.Windows.Forms.Label()
        Me.lblDK = New System.Windows.Forms.Label()
        Me.CtrlDKSVonAn1 = New galvolin.bu.dms.ui.ctrlDKSVonAn()
        Me.cmbDokStatus = New galvolin.bu.dms.ui.DMSDocumentBearbeitungsstatus2()
        Me.lblVersandweg = New System.Windows.Forms.Label()
        Me.CmbDKSWeg1 = New galvolin.bu.dms.ui.cmbDKSWeg()
        Me.RaHelpProvider1 = New Selvolio.Central.Help.RAHelpProvider()
        Me.SuspendLayout()
        '
        'XpToolBar1
        '
        Me.XpToolBar1.BackColor = System.Drawing.Color.White
        Me.XpToolBar1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.XpToolBar1.ForeColor = System.Drawing.Color.Black
        Me.XpToolBar1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.XpToolBar1.Location = New System.Drawing.Point(0, 0)
        Me.XpToolBar1.MinimumSize = New System.Drawing.Size(0, 26)
        Me.XpToolBar1.Name = "XpToolBar1"
        Me.XpToolBar1.Padding = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.XpToolBar1.Size = New System.Drawing.Size(553, 26)
        Me.XpToolBar1.TabIndex = 25
        Me.XpToolBar1.Text = "XpToolBar1"
        '
        'XpsAbschluss1
        '
        Me.XpsAbschluss1.BackColor = System.Drawing.Color.White
        Me.XpsAbschluss1.CausesValidation = False
        Me.XpsAbschluss1.CheckBoxDruckenChecked = False
        Me.XpsAbschluss1.CheckBoxDruckenVisible = False
        Me.XpsAbschluss1.CheckBoxEAkteChecked = False
        Me.XpsAbschluss1.CheckBoxEAkteVisible = False
        Me.XpsAbschluss1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 341)
        Me.XpsAbschluss1.Name = "XpsAbschluss1"
        Me.XpsAbschluss1.Size = New System.Drawing.Size(553, 35)
        Me.XpsAbschluss1.TabIndex = 24
        Me.XpsAbschluss1.TabStop = False
        Me.XpsAbschluss1.Text = "XpsAbschluss1"
        '
        'lblAkteKurzbez
        '
        Me.lblAkteKurzbez.AutoSize = True
        Me.lblAkteKurzbez.Location = New System.Drawing.Point(290, 42)
        Me.lblAkteKurzbez.Name = "lblAkteKurzbez"
        Me.lblAkteKurzbez.Size = New System.Drawing.Size(77, 13)
        Me.lblAkteKurzbez.TabIndex = 2
        Me.lblAkteKurzbez.Text = "lblAkteKurzbez"
        '
        'cboSachbearbeiter
        '
        Me.cboSachbearbeiter.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cboSachbearbeiter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSachbearbeiter.ErsterEintragAlleText = "Alle" & Global.Microsoft.VisualBasic.ChrW(9) & "Sachbearbeiter"
        Me.cboSachbearbeiter.IntegralHeight = False
        Me.cboSachbearbeiter.Location = New System.Drawing.Point(486, 38)
        Me.cboSachbearbeiter.Name = "cboSachbearbeiter"
        Me.cboSachbearbeiter.NoDel = False
        Me.cboSachbearbeiter.NoEdit = False
        Me.cboSachbearbeiter.NoInsert = False
        Me.cboSachbearbeiter.NoMove = False
        Me.cboSachbearbeiter.SachbearbeiterArt = talrevik.stm.ui.EnumSachbearbeiterArt.Bearbeiter
        Me.cboSachbearbeiter.Size = New System.Drawing.Size(53, 21)
        Me.cboSachbearbeiter.SortOrder = talrevik.stm.ui.EnumSachbearbeiterSortOrder.Code
        Me.cboSachbearbeiter.TabIndex = 4
        '
        'lblUnterordner
        '
        Me.lblUnterordner.AutoSize = True
        Me.lblUnterordner.Location = New System.Drawing.Point(12, 240)
        Me.lblUnterordner.Name = "lblUnterordner"
        Me.lblUnterordner.Size = New System.Drawing.Size(66, 13)
        Me.lblUnterordner.TabIndex = 17
        Me.lblUnterordner.Text = "&Unterordner:"
        '
        'cboUnterordner
        '
        Me.cboUnterordner.Akte = ""
        Me.cboUnterordner.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboUnterordner.ItemHeight = 20
        Me.cboUnterordner.Location = New System.Drawing.Point(158, 237)
        Me.cboUnterordner.Margin = New System.Windows.Forms.Padding(4)
        Me.cboUnterordner.MinimumSize = New System.Drawing.Size(60, 21)
        Me.cboUnterordner.Name = "cboUnterordner"
        Me.cboUnterordner.SelectedID = ""
        Me.cboUnterordner.Size = New System.Drawing.Size(302, 26)
        Me.cboUnterordner.TabIndex = 18
        '
        'cboRubrik
        '
        Me.cboRubrik.AfterEditFindOldEntryInColNr = 0
        Me.cboRubrik.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRubrik.DropDownWidth = 300
        Me.cboRubrik.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cboRubrik.IntegralHeight = False
        Me.cboRubrik.Location = New System.Drawing.Point(158, 179)
        Me.cboRubrik.Margin = New System.Windows.Forms.Padding(0)
        Me.cboRubrik.Maske = galvolin.common.contracts.XPMasken.RubrikMaske
        Me.cboRubrik.Name = "cboRubrik"
        Me.cboRubrik.Size = New System.Drawing.Size(381, 21)
        Me.cboRubrik.TabIndex = 14
        Me.cboRubrik.Ziffernwahl = True
        '
        'cboSchlagwort
        '
        Me.cboSchlagwort.AfterEditFindOldEntryInColNr = 0
        Me.cboSchlagwort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSchlagwort.DropDownWidth = 300
        Me.cboSchlagwort.ErsterEintragLeer = True
        Me.cboSchlagwort.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cboSchlagwort.IntegralHeight = False
        Me.cboSchlagwort.Location = New System.Drawing.Point(158, 151)
        Me.cboSchlagwort.Margin = New System.Windows.Forms.Padding(0)
        Me.cboSchlagwort.Maske = galvolin.common.contracts.XPMasken.Schlagwort
        Me.cboSchlagwort.Name = "cboSchlagwort"
        Me.cboSchlagwort.Size = New System.Drawing.Size(381, 21)
        Me.cboSchlagwort.TabIndex = 12
        Me.cboSchlagwort.Ziffernwahl = True
        '
        'cboBemerkung
        '
        Me.cboBemerkung.AfterEditFindOldEntryInColNr = 0
        Me.cboBemerkung.DropDownWidth = 300
        Me.cboBemerkung.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cboBemerkung.IntegralHeight = False
        Me.cboBemerkung.Location = New System.Drawing.Point(158, 123)
        Me.cboBemerkung.Margin = New System.Windows.Forms.Padding(0)
        Me.cboBemerkung.Maske = galvolin.common.contracts.XPMasken.Bemerkung70
        Me.cboBemerkung.Name = "cboBemerkung"
        Me.cboBemerkung.Size = New System.Drawing.Size(381, 21)
        Me.cboBemerkung.TabIndex = 10
        Me.cboBemerkung.Ziffernwahl = True
        '
        'lblRubrik
        '
        Me.lblRubrik.AutoSize = True
        Me.lblRubrik.Location = New System.Drawing.Point(12, 183)
        Me.lblRubrik.Name = "lblRubrik"
        Me.lblRubrik.Size = New System.Drawing.Size(41, 13)
        Me.lblRubrik.TabIndex = 13
        Me.lblRubrik.Text = "&Rubrik:"
        '
        'lblSchlagwort
        '
        Me.lblSchlagwort.AutoSize = True
        Me.lblSchlagwort.Location = New System.Drawing.Point(12, 154)
        Me.lblSchlagwort.Name = "lblSchlagwort"
        Me.lblSchlagwort.Size = New System.Drawing.Size(63, 13)
        Me.lblSchlagwort.TabIndex = 11
        Me.lblSchlagwort.Text = "Schlag&wort:"
        '
        'lblBemerkung
        '
        Me.lblBemerkung.AutoSize = True
        Me.lblBemerkung.Location = New System.Drawing.Point(12, 126)
        Me.lblBemerkung.Name = "lblBemerkung"
        Me.lblBemerkung.Size = New System.Drawing.Size(64, 13)
        Me.lblBemerkung.TabIndex = 9
        Me.lblBemerkung.Text = "&Bemerkung:"
        '
        'lblEmpfänger
        '
        Me.lblEmpfänger.AutoSize = True
        Me.lblEmpfänger.Location = New System.Drawing.Point(12, 98)
        Me.lblEmpfänger.Name = "lblEmpfänger"
        Me.lblEmpfänger.Size = New System.Drawing.Size(56, 13)
        Me.lblEmpfänger.TabIndex = 7
        Me.lblEmpfänger.Text = "Beteiligter:"
        '
        'lblSachbearbeiter
        '
        Me.lblSachbearbeiter.AutoSize = True
        Me.lblSachbearbeiter.Location = New System.Drawing.Point(401, 42)
        Me.lblSachbearbeiter.Name = "lblSachbearbeiter"
        Me.lblSachbearbeiter.Size = New System.Drawing.Size(79, 13)
        Me.lblSachbearbeiter.TabIndex = 3
        Me.lblSachbearbeiter.Text = "Sach&bearbeiter"
        '
        'AktenNr
        '
        Me.AktenNr.Location = New System.Drawing.Point(158, 40)
        Me.AktenNr.MinimumSize = New System.Drawing.Size(81, 20)
        Me.AktenNr.Name = "AktenNr"
        Me.AktenNr.Padding = New System.Windows.Forms.Padding(0, 0, 2, 0)
        Me.AktenNr.Size = New System.Drawing.Size(121, 21)
        Me.AktenNr.TabIndex = 1
        '
        'lblAktennummer
        '
        Me.lblAktennummer.AutoSize = True
        Me.lblAktennummer.Location = New System.Drawing.Point(12, 42)
        Me.lblAktennummer.Name = "lblAktennummer"
        Me.lblAktennummer.Size = New System.Drawing.Size(32, 13)
        Me.lblAktennummer.TabIndex = 0
        Me.lblAktennummer.Text = "&Akte:"
        '
        'lblDateiname
        '
        Me.lblDateiname.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblDateiname.AutoSize = True
        Me.lblDateiname.Location = New System.Drawing.Point(12, 300)
        Me.lblDateiname.Name = "lblDateiname"
        Me.lblDateiname.Size = New System.Drawing.Size(61, 13)
        Me.lblDateiname.TabIndex = 21
        Me.lblDateiname.Text = "Dateiname:"
        '
        'Dateiname
        '
        Me.Dateiname.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Dateiname.AutoSize = True
        Me.Dateiname.Location = New System.Drawing.Point(155, 300)
        Me.Dateiname.Name = "Dateiname"
        Me.Dateiname.Size = New System.Drawing.Size(70, 13)
        Me.Dateiname.TabIndex = 22
        Me.Dateiname.Text = "<Dateiname>"
        '
        'lblStatus
        '
        Me.lblStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(155, 313)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(49, 13)
        Me.lblStatus.TabIndex = 23
        Me.lblStatus.Text = "<Status>"
        '
        'cboAbsenderEmpfaenger
        '
        Me.cboAbsenderEmpfaenger.Akte = Nothing
        Me.cboAbsenderEmpfaenger.BackColor = System.Drawing.SystemColors.Control
        Me.cboAbsenderEmpfaenger.DefaultEingangAusgangMode = galvolin.bu.dms.ui.AbsenderEmpfaenger.EingangAusgangKombiModi.SelectionMode
        Me.cboAbsenderEmpfaenger.DefaultEmpfaengerArt = galvolin.bu.dms.EmpfaengerArt.Keine
        Me.cboAbsenderEmpfaenger.DoNotCallDoEvents = False
        Me.cboAbsenderEmpfaenger.EingangAusgangModi = galvolin.bu.dms.ui.AbsenderEmpfaenger.EingangAusgangKombiModi.Eingang Or galvolin.bu.dms.ui.AbsenderEmpfaenger.EingangAusgangKombiModi.Ausgang Or galvolin.bu.dms.ui.AbsenderEmpfaenger.EingangAusgangKombiModi.Keine
        Me.cboAbsenderEmpfaenger.ItemHeight = 15
        Me.cboAbsenderEmpfaenger.ListIndex = -1
        Me.cboAbsenderEmpfaenger.Location = New System.Drawing.Point(158, 95)
        Me.cboAbsenderEmpfaenger.Margin = New System.Windows.Forms.Padding(0)
        Me.cboAbsenderEmpfaenger.Name = "cboAbsenderEmpfaenger"
        Me.cboAbsenderEmpfaenger.NODKSSupport = True
        Me.cboAbsenderEmpfaenger.SelectedEmpfaengerArt = galvolin.bu.dms.EmpfaengerArt.Keine
        Me.cboAbsenderEmpfaenger.Size = New System.Drawing.Size(381, 21)
        Me.cboAbsenderEmpfaenger.Style = galvolin.ui.XPCombo.enumComboStyle.Dropdown_Kombinationsfeld
        Me.cboAbsenderEmpfaenger.TabIndex = 8
        Me.cboAbsenderEmpfaenger.TheDKSKeyEx = "#;$;@"
        '
        'lblDokStat
        '
        Me.lblDokStat.AutoSize = True
        Me.lblDokStat.Location = New System.Drawing.Point(12, 269)
        Me.lblDokStat.Name = "lblDokStat"
        Me.lblDokStat.Size = New System.Drawing.Size(99, 13)
        Me.lblDokStat.TabIndex = 19
        Me.lblDokStat.Text = "Dokumentenstatus:"
        '
        'lblDK
        '
        Me.lblDK.AutoSize = True
        Me.lblDK.Location = New System.Drawing.Point(12, 72)
        Me.lblDK.Name = "lblDK"
        Me.lblDK.Size = New System.Drawing.Size(132, 13)
        Me.lblDK.TabIndex = 5
        Me.lblDK.Text = "Dokumentenkennzeichen:"
        '
        'CtrlDKSVonAn1
        '
        Me.CtrlDKSVonAn1.BackColor = System.Drawing.Color.Transparent
        Me.CtrlDKSVonAn1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.CtrlDKSVonAn1.DKSDirectionLock = False
        Me.CtrlDKSVonAn1.Location = New System.Drawing.Point(158, 68)
        Me.CtrlDKSVonAn1.Margin = New System.Windows.Forms.Padding(0)
        Me.CtrlDKSVonAn1.Name = "CtrlDKSVonAn1"
        Me.CtrlDKSVonAn1.NOWegSupport = True
        Me.CtrlDKSVonAn1.Size = New System.Drawing.Size(381, 21)
        Me.CtrlDKSVonAn1.TabIndex = 6
        Me.CtrlDKSVonAn1.TheAbsenderEmpfaenger = Nothing
        Me.CtrlDKSVonAn1.TheAbsenderEmpfaengerV2 = Me.cboAbsenderEmpfaenger
        Me.CtrlDKSVonAn1.TheDKSKeyEx = "#;$;@"
        CDKSVonAnValue1.TheDisplayBackColor = System.Drawing.Color.White
        CDKSVonAnValue1.TheDisplayForeColor = System.Drawing.Color.Black
        CDKSKuerzel3.TheDisplayBackColor = System.Drawing.Color.White
        CDKSKuerzel3.TheDisplayForeColor = System.Drawing.Color.Black
        CDKSKuerzel3.TheValue = ""
        CDKSVonAnValue1.TheKuerzel = CDKSKuerzel3
        CDKSRichtung4.TheDisplayBackColor = System.Drawing.Color.White
        CDKSRichtung4.TheDisplayForeColor = System.Drawing.Color.Black
        CDKSRichtung4.TheValue = galvolin.bu.dms.EingangAusgangModi.Ausgang
        CDKSVonAnValue1.TheRichtung = CDKSRichtung4
        CDKSVonAnValue1.TheValue = "#;$;@"
        CDKSWeg1.TheDisplayBackColor = System.Drawing.Color.White
        CDKSWeg1.TheDisplayForeColor = System.Drawing.Color.Black
        CDKSWeg1.TheValue = galvolin.bu.dms.TEnumDKSWeg.Kein
        CDKSVonAnValue1.TheWeg = CDKSWeg1
        Me.CtrlDKSVonAn1.TheDKSValueObject = CDKSVonAnValue1
        '
        'cmbDokStatus
        '
        Me.cmbDokStatus.DokumentBearbeitungStatus = 0
        Me.cmbDokStatus.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbDokStatus.ItemHeight = 20
        Me.cmbDokStatus.Location = New System.Drawing.Point(158, 266)
        Me.cmbDokStatus.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.cmbDokStatus.Name = "cmbDokStatus"
        Me.cmbDokStatus.Size = New System.Drawing.Size(302, 27)
        Me.cmbDokStatus.TabIndex = 20
        '
        'lblVersandweg
        '
        Me.lblVersandweg.AutoSize = True
        Me.lblVersandweg.Location = New System.Drawing.Point(12, 211)
        Me.lblVersandweg.Name = "lblVersandweg"
        Me.lblVersandweg.Size = New System.Drawing.Size(69, 13)
        Me.lblVersandweg.TabIndex = 15
        Me.lblVersandweg.Text = "&Versandweg:"
        '
        'CmbDKSWeg1
        '
        Me.CmbDKSWeg1.BackColor = System.Drawing.Color.Transparent
        Me.CmbDKSWeg1.Location = New System.Drawing.Point(158, 208)
        Me.CmbDKSWeg1.Name = "CmbDKSWeg1"
        Me.CmbDKSWeg1.Size = New System.Drawing.Size(302, 21)
        Me.CmbDKSWeg1.TabIndex = 16
        CDKSWeg2.TheDisplayBackColor = System.Drawing.Color.White
        CDKSWeg2.TheDisplayForeColor = System.Drawing.Color.Black
        CDKSWeg2.TheValue = galvolin.bu.dms.TEnumDKSWeg.Kein
        Me.CmbDKSWeg1.TheDKSValueObject = CDKSWeg2
        Me.CmbDKSWeg1.TheDKSWeg = galvolin.bu.dms.TEnumDKSWeg.Kein
        Me.CmbDKSWeg1.TheDKSWegAsString = "#"
        '
        'frmAktenInfoSpeichern
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(553, 376)
        Me.Controls.Add(Me.CmbDKSWeg1)
        Me.Controls.Add(Me.lblVersandweg)
        Me.Controls.Add(Me.CtrlDKSVonAn1)
        Me.Controls.Add(Me.cmbDokStatus)
        Me.Controls.Add(Me.lblDK)
        Me.Controls.Add(Me.lblDokStat)
        Me.Controls.Add(Me.cboAbsenderEmpfaenger)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.Dateiname)
        Me.Controls.Add(Me.lblDateiname)
        Me.Controls.Add(Me.lblAkteKurzbez)
        Me.Controls.Add(Me.cboSachbearbeiter)
        Me.Controls.Add(Me.lblUnterordner)
        Me.Controls.Add(Me.cboUnterordner)
        Me.Controls.Add(Me.cboRubrik)
        Me.Controls.Add(Me.cboSchlagwort)
        Me.Controls.Add(Me.cboBemerkung)
        Me.Controls.Add(Me.lblRubrik)
        Me.Controls.Add(Me.lblSchlagwort)
        Me.Controls.Add(Me.lblBemerkung)
        Me.Controls.Add(Me.lblEmpfänger)
        Me.Controls.Add(Me.lblSachbearbeiter)
        Me.Controls.Add(Me.AktenNr)
        Me.Controls.Add(Me.lblAktennummer)
        Me.Controls.Add(Me.XpsAbschluss1)
        Me.Controls.Add(Me.XpToolBar1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAktenInfoSpeichern"
        Me.Text = "Akteninfo & Dokumentverwaltung speichern"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents XpToolBar1 As galvolin.ui.XPToolBar
    Friend WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
    Friend WithEvents lblAkteKurzbez As System.Windows.Forms.Label
    Friend WithEvents cboSachbearbeiter As talrevik.stm.ui.XPSachbearbeiterCombo
    Friend WithEvents lblUnterordner As System.Windows.Forms.Label
    Friend WithEvents cboUnterordner As galvolin.bu.dms.ui.EATreeCombo
    Friend WithEvents cboRubrik As galvolin.ui.XPComfo
    Friend WithEvents cboSchlagwort As galvolin.ui.XPComfo
    Friend WithEvents cboBemerkung As galvolin.ui.XPComfo
    Friend WithEvents lblRubrik As System.Windows.Forms.Label
    Friend WithEvents lblSchlagwort As System.Windows.Forms.Label
    Friend WithEvents lblBemerkung As System.Windows.Forms.Label
    Friend WithEvents lblEmpfänger As System.Windows.Forms.Label
    Friend WithEvents lblSachbearbeiter As System.Windows.Forms.Label
    Friend WithEvents AktenNr As galvolin.stm.ui.XPAktenNr
    Friend WithEvents lblAktennummer As System.Windows.Forms.Label
    Friend WithEvents lblDateiname As System.Windows.Forms.Label
    Friend WithEvents Dateiname As System.Windows.Forms.Label
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents cboAbsenderEmpfaenger As galvolin.bu.dms.ui.AbsenderEmpfaengerV2
    Friend WithEvents lblDokStat As System.Windows.Forms.Label
    Friend WithEvents lblDK As System.Windows.Forms.Label
    Friend WithEvents CtrlDKSVonAn1 As galvolin.bu.dms.ui.ctrlDKSVonAn
    Friend WithEvents cmbDokStatus As galvolin.bu.dms.ui.DMSDocumentBearbeitungsstatus2
    Friend WithEvents lblVersandweg As System.Windows.Forms.Label
    Friend WithEvents CmbDKSWeg1 As galvolin.bu.dms.ui.cmbDKSWeg
    Friend WithEvents RaHelpProvider1 As Selvolio.Central.Help.RAHelpProvider
End Class
End Namespace
