Namespace ui
Partial Class frmWordOptions
    Inherits System.Windows.Forms.Form

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWordOptions))
        Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss()
        Me.XpToolBar1 = New galvolin.ui.XPToolBar()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.XPFraA2 = New System.Windows.Forms.GroupBox()
        Me.chkBetreffAdrLangKurz = New galvolin.ui.XPCheckButton()
        Me.chkRubrumVertreter = New galvolin.ui.XPCheckButton()
        Me.chkStoppstelleAutomatisch = New galvolin.ui.XPCheckButton()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.chkAlwaysAskPR = New galvolin.ui.XPCheckButton()
        Me.XPchkERV = New galvolin.ui.XPCheckButton()
        Me.txtTextverzeichnis = New System.Windows.Forms.TextBox()
        Me.lblBezTxt = New System.Windows.Forms.Label()
        Me.lblDiktatAenderung = New System.Windows.Forms.Label()
        Me.txtDiktatzeichen = New System.Windows.Forms.TextBox()
        Me.lblBezDZ = New System.Windows.Forms.Label()
        Me.chkAltGr = New galvolin.ui.XPCheckButton()
        Me.chkDictanet2000 = New galvolin.ui.XPCheckButton()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.picVorlageInfo = New System.Windows.Forms.PictureBox()
        Me.chkVorlage = New galvolin.ui.XPCheckButton()
        Me.chkTxtBaustein = New galvolin.ui.XPCheckButton()
        Me.lblAnlagepos = New System.Windows.Forms.Label()
        Me.txtAnlStrich = New System.Windows.Forms.TextBox()
        Me.Label6a = New System.Windows.Forms.Label()
        Me.optTextInsert2 = New galvolin.ui.XPRadioButton()
        Me.optTextInsert1 = New galvolin.ui.XPRadioButton()
        Me.optTextInsert0 = New galvolin.ui.XPRadioButton()
        Me.XPFraA1 = New System.Windows.Forms.GroupBox()
        Me.optDDdocX = New galvolin.ui.XPRadioButton()
        Me.optDDdoc = New galvolin.ui.XPRadioButton()
        Me.optDDrtf = New galvolin.ui.XPRadioButton()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.btnLegend = New System.Windows.Forms.Button()
        Me.chkGerichtsanrede = New galvolin.ui.XPCheckButton()
        Me.chkZuHänden = New galvolin.ui.XPCheckButton()
        Me.chkLeereBetreffzeilen = New galvolin.ui.XPCheckButton()
        Me.chkLeerePlatzhalter = New galvolin.ui.XPCheckButton()
        Me.chkJURAemailMitAkte = New galvolin.ui.XPCheckButton()
        Me.chkInSachen1 = New galvolin.ui.XPCheckButton()
        Me.chkInSachen0 = New galvolin.ui.XPCheckButton()
        Me.chkBMandantenbetreff = New galvolin.ui.XPCheckButton()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.chkDNAutor = New galvolin.ui.XPCheckButton()
        Me.cmbDollar73 = New galvolin.ui.XPComfo()
        Me.cmbDollar74 = New galvolin.ui.XPComfo()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.optDollar102 = New galvolin.ui.XPRadioButton()
        Me.optDollar101 = New galvolin.ui.XPRadioButton()
        Me.optDollar100 = New galvolin.ui.XPRadioButton()
        Me.lblDollar10 = New System.Windows.Forms.Label()
        Me.lblStandardR = New System.Windows.Forms.Label()
        Me.txtRechtsschutz = New System.Windows.Forms.TextBox()
        Me.optRS2 = New galvolin.ui.XPRadioButton()
        Me.optRS1 = New galvolin.ui.XPRadioButton()
        Me.optRS0 = New galvolin.ui.XPRadioButton()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.cmbDollar72 = New galvolin.ui.XPComfo()
        Me.cmbDollar71 = New galvolin.ui.XPComfo()
        Me.cmbDollar70 = New galvolin.ui.XPComfo()
        Me.chkDollarSieben = New galvolin.ui.XPCheckButton()
        Me.XPchkAktK = New galvolin.ui.XPCheckButton()
        Me.XPchkAktVerschl = New galvolin.ui.XPCheckButton()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.cboEBriefkopf = New System.Windows.Forms.ComboBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.chkBKAustausch = New galvolin.ui.XPCheckButton()
        Me.lblBKPfadBeschreibung = New System.Windows.Forms.Label()
        Me.lblBriefkopfPfad = New System.Windows.Forms.Label()
        Me.cbBriefkopfNummer = New System.Windows.Forms.ComboBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.chkNoMenues = New galvolin.ui.XPCheckButton()
        Me.chkLeaveMyKontextmenuInRuh = New galvolin.ui.XPCheckButton()
        Me.chkMeldung = New galvolin.ui.XPCheckButton()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.lblAuslagerungsverzeichnis = New System.Windows.Forms.Label()
        Me.lblDruckdateiverzeichnis = New System.Windows.Forms.Label()
        Me.lblPoolverzeichnis = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label17a = New System.Windows.Forms.Label()
        Me.lblBenutzerNummer = New System.Windows.Forms.Label()
        Me.Label15a = New System.Windows.Forms.Label()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.grpPrintMenu = New System.Windows.Forms.GroupBox()
        Me.chkDruckdialogEx = New galvolin.ui.XPCheckButton()
        Me.GroupBox12 = New System.Windows.Forms.GroupBox()
        Me.XPButOeffnen = New galvolin.ui.XPButton()
        Me.XPButOeff3 = New galvolin.ui.XPButton()
        Me.XPButOeff2 = New galvolin.ui.XPButton()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lblD43 = New System.Windows.Forms.Label()
        Me.lblD46 = New System.Windows.Forms.Label()
        Me.lblD42 = New System.Windows.Forms.Label()
        Me.lblD44 = New System.Windows.Forms.Label()
        Me.XPComboGFM = New galvolin.ui.XPComfo()
        Me.XPComboKB = New galvolin.ui.XPComfo()
        Me.XPComboEMFBEK = New galvolin.ui.XPComfo()
        Me.XPComboGFA = New galvolin.ui.XPComfo()
        Me.XPComboZU = New galvolin.ui.XPComfo()
        Me.chkAnschreibAorO = New galvolin.ui.XPCheckButton()
        Me.lblBKPfadKB = New System.Windows.Forms.Label()
        Me.cbBKNrKB = New System.Windows.Forms.ComboBox()
        Me.lblD41 = New System.Windows.Forms.Label()
        Me.optZustell2 = New galvolin.ui.XPRadioButton()
        Me.optZustell1 = New galvolin.ui.XPRadioButton()
        Me.optZustell0 = New galvolin.ui.XPRadioButton()
        Me.lblD45 = New System.Windows.Forms.Label()
        Me.GroupBox11 = New System.Windows.Forms.GroupBox()
        Me.XPcmdAnlage = New System.Windows.Forms.Button()
        Me.GroupBox10 = New System.Windows.Forms.GroupBox()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.optBeglAutoWeiblich = New galvolin.ui.XPRadioButton()
        Me.optBeglAutoMann = New galvolin.ui.XPRadioButton()
        Me.optBeglAutoRechts = New galvolin.ui.XPRadioButton()
        Me.optBeglAutoLinks = New galvolin.ui.XPRadioButton()
        Me.chkBeglGrau = New galvolin.ui.XPCheckButton()
        Me.chkBeglRahm = New galvolin.ui.XPCheckButton()
        Me.chkBeglAuto = New galvolin.ui.XPCheckButton()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.GroupBox14 = New System.Windows.Forms.GroupBox()
        Me.cmbPrinterFaxN1 = New System.Windows.Forms.ComboBox()
        Me.cmbPrinterFaxN55 = New galvolin.ui.XPComfo()
        Me.chkAutoSpeich = New galvolin.ui.XPCheckButton()
        Me.chkFaxClipbrd = New galvolin.ui.XPCheckButton()
        Me.optFaxT = New galvolin.ui.XPRadioButton()
        Me.optFaxK = New galvolin.ui.XPRadioButton()
        Me.GroupBox13 = New System.Windows.Forms.GroupBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.picInfo = New System.Windows.Forms.PictureBox()
        Me.optPDF1 = New galvolin.ui.XPRadioButton()
        Me.optPDF0 = New galvolin.ui.XPRadioButton()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.XpChkPDFSeitenbereich = New galvolin.ui.XPCheckButton()
        Me.XpPrintProcessor = New System.Windows.Forms.Panel()
        Me.XpOptRAPrint = New galvolin.ui.XPRadioButton()
        Me.XpOptWordPrint = New galvolin.ui.XPRadioButton()
        Me.chkTextbausteinVW = New galvolin.ui.XPCheckButton()
        Me.chkDDNonlyLast = New galvolin.ui.XPCheckButton()
        Me.chkAnlStrichDuplex = New galvolin.ui.XPCheckButton()
        Me.chkKopienAlt = New galvolin.ui.XPCheckButton()
        Me.optTermin = New galvolin.ui.XPRadioButton()
        Me.optWV = New galvolin.ui.XPRadioButton()
        Me.chkWVöffnen = New galvolin.ui.XPCheckButton()
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.GroupBox17 = New System.Windows.Forms.GroupBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.chkFehlerDetailliert = New galvolin.ui.XPCheckButton()
        Me.chkFehlerHinweis = New galvolin.ui.XPCheckButton()
        Me.GroupBox16 = New System.Windows.Forms.GroupBox()
        Me.chkLeerzeichenErsetzen = New galvolin.ui.XPCheckButton()
        Me.StampIt = New System.Windows.Forms.TabPage()
        Me.EPorto = New System.Windows.Forms.TabPage()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.btnEPortTestLogin = New System.Windows.Forms.Button()
        Me.XpTxtEKennwort = New galvolin.ui.XPTextBox()
        Me.XpTxtEBenutzer = New galvolin.ui.XPTextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.XpChkEPortoAktiv = New galvolin.ui.XPCheckButton()
        Me.XPcmbEPostAuslagen = New galvolin.ui.XPComfo()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.chkEPortoAuslagen = New galvolin.ui.XPCheckButton()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.lblEPorto6 = New System.Windows.Forms.TextBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.lblEPorto5 = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.XpCmbEPortoStd = New galvolin.ui.XPComboSimple()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblEPorto4 = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.lblEPorto3 = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.lblEPorto2 = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.lblEPorto0 = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.TabPage7 = New System.Windows.Forms.TabPage()
        Me.GrpPDFAusgabe = New System.Windows.Forms.GroupBox()
        Me.radGhostlib = New System.Windows.Forms.RadioButton()
        Me.radXPDF = New System.Windows.Forms.RadioButton()
        Me.radPDFExchange = New System.Windows.Forms.RadioButton()
        Me.GrpPrintProcessor = New System.Windows.Forms.GroupBox()
        Me.chkDruckerCache = New galvolin.ui.XPCheckButton()
        Me.radStandardPrintProcessor = New System.Windows.Forms.RadioButton()
        Me.radExtendedPrintProcessor = New System.Windows.Forms.RadioButton()
        Me.GrpBarcode = New System.Windows.Forms.GroupBox()
        Me.xpCode128 = New galvolin.ui.XPRadioButton()
        Me.xpCode39 = New galvolin.ui.XPRadioButton()
        Me.chkTextspeicherLöschen = New galvolin.ui.XPCheckButton()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.XpCheckButton5 = New galvolin.ui.XPCheckButton()
        Me.XpCheckButton4 = New galvolin.ui.XPCheckButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.XpRadioButton6 = New galvolin.ui.XPRadioButton()
        Me.XpRadioButton5 = New galvolin.ui.XPRadioButton()
        Me.XpRadioButton4 = New galvolin.ui.XPRadioButton()
        Me.XpCheckButton3 = New galvolin.ui.XPCheckButton()
        Me.XpCheckButton2 = New galvolin.ui.XPCheckButton()
        Me.XpCheckButton1 = New galvolin.ui.XPCheckButton()
        Me.XpRadioButton3 = New galvolin.ui.XPRadioButton()
        Me.XpRadioButton2 = New galvolin.ui.XPRadioButton()
        Me.XpRadioButton1 = New galvolin.ui.XPRadioButton()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolTip2 = New System.Windows.Forms.ToolTip(Me.components)
        Me.RaHelpProvider1 = New Selvolio.Central.Help.RAHelpProvider()
        Me.ToolTip3 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.XPFraA2.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.picVorlageInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XPFraA1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage3.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.grpPrintMenu.SuspendLayout()
        Me.GroupBox12.SuspendLayout()
        Me.GroupBox11.SuspendLayout()
        Me.GroupBox10.SuspendLayout()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.GroupBox14.SuspendLayout()
        Me.GroupBox13.SuspendLayout()
        Me.Panel3.SuspendLayout()
        CType(Me.picInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XpPrintProcessor.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        Me.GroupBox17.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox16.SuspendLayout()
        Me.EPorto.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.TabPage7.SuspendLayout()
        Me.GrpPDFAusgabe.SuspendLayout()
        Me.GrpPrintProcessor.SuspendLayout()
        Me.GrpBarcode.SuspendLayout()
        Me.SuspendLayout()
        '
        'XpsAbschluss1
        '
        Me.XpsAbschluss1.BackColor = System.Drawing.Color.White
        Me.XpsAbschluss1.CausesValidation = False
        Me.XpsAbschluss1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.XpsAbschluss1.IsEinstellungenDialogAbschluss = True
        Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 550)
        Me.XpsAbschluss1.Name = "XpsAbschluss1"
        Me.XpsAbschluss1.Size = New System.Drawing.Size(686, 35)
        Me.XpsAbschluss1.TabIndex = 0
        Me.XpsAbschluss1.TabStop = False
        Me.XpsAbschluss1.Text = "XpsAbschluss1"
        '
        'XpToolBar1
        '
        Me.XpToolBar1.BackColor = System.Drawing.Color.White
        Me.XpToolBar1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.XpToolBar1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.XpToolBar1.ForeColor = System.Drawing.Color.Black
        Me.XpToolBar1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.XpToolBar1.Location = New System.Drawing.Point(0, 0)
        Me.XpToolBar1.MinimumSize = New System.Drawing.Size(0, 26)
        Me.XpToolBar1.Name = "XpToolBar1"
        Me.XpToolBar1.Padding = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.XpToolBar1.Size = New System.Drawing.Size(686, 26)
        Me.XpToolBar1.TabIndex = 1
        Me.XpToolBar1.Text = "XpToolBar1"
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Controls.Add(Me.TabPage6)
        Me.TabControl1.Controls.Add(Me.StampIt)
        Me.TabControl1.Controls.Add(Me.EPorto)
        Me.TabControl1.Controls.Add(Me.TabPage7)
        Me.TabControl1.Location = New System.Drawing.Point(2, 31)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(684, 517)
        Me.TabControl1.TabIndex = 2
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.XPFraA2)
        Me.TabPage1.Controls.Add(Me.GroupBox4)
        Me.TabPage1.Controls.Add(Me.GroupBox3)
        Me.TabPage1.Controls.Add(Me.XPFraA1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(676, 491)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Allgemein"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'XPFraA2
        '
        Me.XPFraA2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XPFraA2.Controls.Add(Me.chkBetreffAdrLangKurz)
        Me.XPFraA2.Controls.Add(Me.chkRubrumVertreter)
        Me.XPFraA2.Controls.Add(Me.chkStoppstelleAutomatisch)
        Me.XPFraA2.Location = New System.Drawing.Point(3, 52)
        Me.XPFraA2.Name = "XPFraA2"
        Me.XPFraA2.Size = New System.Drawing.Size(672, 93)
        Me.XPFraA2.TabIndex = 5
        Me.XPFraA2.TabStop = False
        Me.XPFraA2.Text = "Bearbeiten"
        '
        'chkBetreffAdrLangKurz
        '
        Me.chkBetreffAdrLangKurz.AutoSize = True
        Me.chkBetreffAdrLangKurz.BoxTextSpacing = 3
        Me.chkBetreffAdrLangKurz.ForeColor = System.Drawing.Color.Red
        Me.chkBetreffAdrLangKurz.Location = New System.Drawing.Point(7, 66)
        Me.chkBetreffAdrLangKurz.Name = "chkBetreffAdrLangKurz"
        Me.chkBetreffAdrLangKurz.Size = New System.Drawing.Size(235, 19)
        Me.chkBetreffAdrLangKurz.TabIndex = 2
        Me.chkBetreffAdrLangKurz.Text = "&Einzeiliger Adressaufruf mit Betreffzeilen "
        Me.chkBetreffAdrLangKurz.UseVisualStyleBackColor = True
        '
        'chkRubrumVertreter
        '
        Me.chkRubrumVertreter.AutoSize = True
        Me.chkRubrumVertreter.BoxTextSpacing = 3
        Me.chkRubrumVertreter.ForeColor = System.Drawing.Color.Blue
        Me.chkRubrumVertreter.Location = New System.Drawing.Point(7, 42)
        Me.chkRubrumVertreter.Name = "chkRubrumVertreter"
        Me.chkRubrumVertreter.Size = New System.Drawing.Size(198, 19)
        Me.chkRubrumVertreter.TabIndex = 1
        Me.chkRubrumVertreter.Text = "&Vertretungsverhältnis im Rubrum"
        Me.chkRubrumVertreter.UseVisualStyleBackColor = True
        '
        'chkStoppstelleAutomatisch
        '
        Me.chkStoppstelleAutomatisch.AutoSize = True
        Me.chkStoppstelleAutomatisch.BoxTextSpacing = 3
        Me.chkStoppstelleAutomatisch.ForeColor = System.Drawing.Color.Blue
        Me.chkStoppstelleAutomatisch.Location = New System.Drawing.Point(7, 18)
        Me.chkStoppstelleAutomatisch.Name = "chkStoppstelleAutomatisch"
        Me.chkStoppstelleAutomatisch.Size = New System.Drawing.Size(195, 19)
        Me.chkStoppstelleAutomatisch.TabIndex = 0
        Me.chkStoppstelleAutomatisch.Text = "Sto&ppstellenmodus automatisch"
        Me.chkStoppstelleAutomatisch.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox4.Controls.Add(Me.chkAlwaysAskPR)
        Me.GroupBox4.Controls.Add(Me.XPchkERV)
        Me.GroupBox4.Controls.Add(Me.txtTextverzeichnis)
        Me.GroupBox4.Controls.Add(Me.lblBezTxt)
        Me.GroupBox4.Controls.Add(Me.lblDiktatAenderung)
        Me.GroupBox4.Controls.Add(Me.txtDiktatzeichen)
        Me.GroupBox4.Controls.Add(Me.lblBezDZ)
        Me.GroupBox4.Controls.Add(Me.chkAltGr)
        Me.GroupBox4.Controls.Add(Me.chkDictanet2000)
        Me.GroupBox4.Location = New System.Drawing.Point(3, 318)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(672, 167)
        Me.GroupBox4.TabIndex = 7
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Extras"
        '
        'chkAlwaysAskPR
        '
        Me.chkAlwaysAskPR.AutoSize = True
        Me.chkAlwaysAskPR.BoxTextSpacing = 3
        Me.chkAlwaysAskPR.ForeColor = System.Drawing.Color.Blue
        Me.chkAlwaysAskPR.Location = New System.Drawing.Point(6, 142)
        Me.chkAlwaysAskPR.Name = "chkAlwaysAskPR"
        Me.chkAlwaysAskPR.Size = New System.Drawing.Size(232, 19)
        Me.chkAlwaysAskPR.TabIndex = 10
        Me.chkAlwaysAskPR.Text = "A&bfrage der Parteirollen immer anzeigen"
        Me.chkAlwaysAskPR.UseVisualStyleBackColor = True
        '
        'XPchkERV
        '
        Me.XPchkERV.AutoSize = True
        Me.XPchkERV.BoxTextSpacing = 3
        Me.XPchkERV.ForeColor = System.Drawing.Color.Red
        Me.XPchkERV.Location = New System.Drawing.Point(6, 117)
        Me.XPchkERV.Name = "XPchkERV"
        Me.XPchkERV.Size = New System.Drawing.Size(231, 19)
        Me.XPchkERV.TabIndex = 9
        Me.XPchkERV.Text = "Versa&nd ERV automatisch vorschlagen"
        Me.XPchkERV.UseVisualStyleBackColor = True
        '
        'txtTextverzeichnis
        '
        Me.txtTextverzeichnis.Location = New System.Drawing.Point(120, 91)
        Me.txtTextverzeichnis.Name = "txtTextverzeichnis"
        Me.txtTextverzeichnis.Size = New System.Drawing.Size(402, 20)
        Me.txtTextverzeichnis.TabIndex = 8
        '
        'lblBezTxt
        '
        Me.lblBezTxt.AutoSize = True
        Me.lblBezTxt.ForeColor = System.Drawing.Color.Blue
        Me.lblBezTxt.Location = New System.Drawing.Point(3, 94)
        Me.lblBezTxt.Name = "lblBezTxt"
        Me.lblBezTxt.Size = New System.Drawing.Size(84, 13)
        Me.lblBezTxt.TabIndex = 7
        Me.lblBezTxt.Text = "Te&xtverzeichnis:"
        '
        'lblDiktatAenderung
        '
        Me.lblDiktatAenderung.AutoSize = True
        Me.lblDiktatAenderung.Location = New System.Drawing.Point(169, 68)
        Me.lblDiktatAenderung.Name = "lblDiktatAenderung"
        Me.lblDiktatAenderung.Size = New System.Drawing.Size(278, 13)
        Me.lblDiktatAenderung.TabIndex = 6
        Me.lblDiktatAenderung.Text = "Achtung : Änderung gilt nur für die aktuelle Word-Sitzung!"
        '
        'txtDiktatzeichen
        '
        Me.txtDiktatzeichen.Location = New System.Drawing.Point(120, 65)
        Me.txtDiktatzeichen.MaxLength = 5
        Me.txtDiktatzeichen.Name = "txtDiktatzeichen"
        Me.txtDiktatzeichen.Size = New System.Drawing.Size(42, 20)
        Me.txtDiktatzeichen.TabIndex = 5
        '
        'lblBezDZ
        '
        Me.lblBezDZ.AutoSize = True
        Me.lblBezDZ.Location = New System.Drawing.Point(5, 68)
        Me.lblBezDZ.Name = "lblBezDZ"
        Me.lblBezDZ.Size = New System.Drawing.Size(75, 13)
        Me.lblBezDZ.TabIndex = 2
        Me.lblBezDZ.Text = "Diktat&zeichen:"
        Me.lblBezDZ.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkAltGr
        '
        Me.chkAltGr.AutoSize = True
        Me.chkAltGr.BoxTextSpacing = 3
        Me.chkAltGr.ForeColor = System.Drawing.Color.Blue
        Me.chkAltGr.Location = New System.Drawing.Point(6, 44)
        Me.chkAltGr.Name = "chkAltGr"
        Me.chkAltGr.Size = New System.Drawing.Size(443, 19)
        Me.chkAltGr.TabIndex = 1
        Me.chkAltGr.Text = "Tastaturkürzel mit Alt&Gr nutzen (Änderung wird erst nach Winword-Neustart wirksam" &
            ")"
        Me.chkAltGr.UseVisualStyleBackColor = True
        '
        'chkDictanet2000
        '
        Me.chkDictanet2000.AutoSize = True
        Me.chkDictanet2000.BoxTextSpacing = 3
        Me.chkDictanet2000.ForeColor = System.Drawing.Color.Blue
        Me.chkDictanet2000.Location = New System.Drawing.Point(6, 20)
        Me.chkDictanet2000.Name = "chkDictanet2000"
        Me.chkDictanet2000.Size = New System.Drawing.Size(216, 19)
        Me.chkDictanet2000.TabIndex = 0
        Me.chkDictanet2000.Text = "DictaNet Pla&yer mit Winword starten"
        Me.chkDictanet2000.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox3.Controls.Add(Me.picVorlageInfo)
        Me.GroupBox3.Controls.Add(Me.chkVorlage)
        Me.GroupBox3.Controls.Add(Me.chkTxtBaustein)
        Me.GroupBox3.Controls.Add(Me.lblAnlagepos)
        Me.GroupBox3.Controls.Add(Me.txtAnlStrich)
        Me.GroupBox3.Controls.Add(Me.Label6a)
        Me.GroupBox3.Controls.Add(Me.optTextInsert2)
        Me.GroupBox3.Controls.Add(Me.optTextInsert1)
        Me.GroupBox3.Controls.Add(Me.optTextInsert0)
        Me.GroupBox3.Location = New System.Drawing.Point(3, 149)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(672, 165)
        Me.GroupBox3.TabIndex = 6
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Einfügen"
        '
        'picVorlageInfo
        '
        Me.picVorlageInfo.Image = My.Resources.Resources.info
        Me.picVorlageInfo.Location = New System.Drawing.Point(241, 92)
        Me.picVorlageInfo.Name = "picVorlageInfo"
        Me.picVorlageInfo.Size = New System.Drawing.Size(18, 18)
        Me.picVorlageInfo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picVorlageInfo.TabIndex = 6
        Me.picVorlageInfo.TabStop = False
        '
        'chkVorlage
        '
        Me.chkVorlage.AutoSize = True
        Me.chkVorlage.BoxTextSpacing = 3
        Me.chkVorlage.ForeColor = System.Drawing.Color.Red
        Me.chkVorlage.Location = New System.Drawing.Point(7, 91)
        Me.chkVorlage.Name = "chkVorlage"
        Me.chkVorlage.Size = New System.Drawing.Size(195, 19)
        Me.chkVorlage.TabIndex = 3
        Me.chkVorlage.Text = "Textbaustein als Vorlage öffnen"
        Me.chkVorlage.UseVisualStyleBackColor = True
        '
        'chkTxtBaustein
        '
        Me.chkTxtBaustein.AutoSize = True
        Me.chkTxtBaustein.BoxTextSpacing = 3
        Me.chkTxtBaustein.ForeColor = System.Drawing.Color.Blue
        Me.chkTxtBaustein.Location = New System.Drawing.Point(7, 114)
        Me.chkTxtBaustein.Name = "chkTxtBaustein"
        Me.chkTxtBaustein.Size = New System.Drawing.Size(192, 19)
        Me.chkTxtBaustein.TabIndex = 4
        Me.chkTxtBaustein.Text = "Mit &&&&* ganzen Absatz l&öschen"
        Me.chkTxtBaustein.UseVisualStyleBackColor = True
        '
        'lblAnlagepos
        '
        Me.lblAnlagepos.AutoSize = True
        Me.lblAnlagepos.ForeColor = System.Drawing.Color.Blue
        Me.lblAnlagepos.Location = New System.Drawing.Point(149, 139)
        Me.lblAnlagepos.Name = "lblAnlagepos"
        Me.lblAnlagepos.Size = New System.Drawing.Size(238, 13)
        Me.lblAnlagepos.TabIndex = 5
        Me.lblAnlagepos.Text = "mm vom linken Rand positionieren (Standard: 12)"
        '
        'txtAnlStrich
        '
        Me.txtAnlStrich.Location = New System.Drawing.Point(108, 137)
        Me.txtAnlStrich.Name = "txtAnlStrich"
        Me.txtAnlStrich.Size = New System.Drawing.Size(35, 20)
        Me.txtAnlStrich.TabIndex = 5
        '
        'Label6a
        '
        Me.Label6a.AutoSize = True
        Me.Label6a.ForeColor = System.Drawing.Color.Blue
        Me.Label6a.Location = New System.Drawing.Point(9, 139)
        Me.Label6a.Name = "Label6a"
        Me.Label6a.Size = New System.Drawing.Size(71, 13)
        Me.Label6a.TabIndex = 5
        Me.Label6a.Text = "&Anlagenstrich"
        '
        'optTextInsert2
        '
        Me.optTextInsert2.AutoSize = True
        Me.optTextInsert2.ForeColor = System.Drawing.Color.Blue
        Me.optTextInsert2.Location = New System.Drawing.Point(7, 66)
        Me.optTextInsert2.Name = "optTextInsert2"
        Me.optTextInsert2.Size = New System.Drawing.Size(228, 19)
        Me.optTextInsert2.TabIndex = 2
        Me.optTextInsert2.TabStop = True
        Me.optTextInsert2.Text = "Textbaustein mit Formatierungen einfügen"
        Me.optTextInsert2.UseVisualStyleBackColor = True
        '
        'optTextInsert1
        '
        Me.optTextInsert1.AutoSize = True
        Me.optTextInsert1.ForeColor = System.Drawing.Color.Blue
        Me.optTextInsert1.Location = New System.Drawing.Point(7, 42)
        Me.optTextInsert1.Name = "optTextInsert1"
        Me.optTextInsert1.Size = New System.Drawing.Size(294, 19)
        Me.optTextInsert1.TabIndex = 1
        Me.optTextInsert1.TabStop = True
        Me.optTextInsert1.Text = "Textbaustein mit Schriftart und Formatierungen einfügen"
        Me.optTextInsert1.UseVisualStyleBackColor = True
        '
        'optTextInsert0
        '
        Me.optTextInsert0.AutoSize = True
        Me.optTextInsert0.ForeColor = System.Drawing.Color.Blue
        Me.optTextInsert0.Location = New System.Drawing.Point(7, 18)
        Me.optTextInsert0.Name = "optTextInsert0"
        Me.optTextInsert0.Size = New System.Drawing.Size(363, 19)
        Me.optTextInsert0.TabIndex = 0
        Me.optTextInsert0.TabStop = True
        Me.optTextInsert0.Text = "Textbaustein einf&ügen ohne Übernahme Schriftart und Formatierungen"
        Me.optTextInsert0.UseVisualStyleBackColor = True
        '
        'XPFraA1
        '
        Me.XPFraA1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XPFraA1.Controls.Add(Me.optDDdocX)
        Me.XPFraA1.Controls.Add(Me.optDDdoc)
        Me.XPFraA1.Controls.Add(Me.optDDrtf)
        Me.XPFraA1.Location = New System.Drawing.Point(3, 3)
        Me.XPFraA1.Name = "XPFraA1"
        Me.XPFraA1.Size = New System.Drawing.Size(672, 46)
        Me.XPFraA1.TabIndex = 4
        Me.XPFraA1.TabStop = False
        Me.XPFraA1.Text = "Format"
        '
        'optDDdocX
        '
        Me.optDDdocX.AutoSize = True
        Me.optDDdocX.ForeColor = System.Drawing.Color.Blue
        Me.optDDdocX.Location = New System.Drawing.Point(458, 18)
        Me.optDDdocX.Name = "optDDdocX"
        Me.optDDdocX.Size = New System.Drawing.Size(68, 19)
        Me.optDDdocX.TabIndex = 2
        Me.optDDdocX.TabStop = True
        Me.optDDdocX.Text = "*.DOCX"
        Me.optDDdocX.UseVisualStyleBackColor = True
        '
        'optDDdoc
        '
        Me.optDDdoc.AutoSize = True
        Me.optDDdoc.ForeColor = System.Drawing.Color.Blue
        Me.optDDdoc.Location = New System.Drawing.Point(203, 18)
        Me.optDDdoc.Name = "optDDdoc"
        Me.optDDdoc.Size = New System.Drawing.Size(196, 19)
        Me.optDDdoc.TabIndex = 1
        Me.optDDdoc.TabStop = True
        Me.optDDdoc.Text = "*.D&OC  (Winword-Dokumentformat)"
        Me.optDDdoc.UseVisualStyleBackColor = True
        '
        'optDDrtf
        '
        Me.optDDrtf.AutoSize = True
        Me.optDDrtf.ForeColor = System.Drawing.Color.Blue
        Me.optDDrtf.Location = New System.Drawing.Point(7, 18)
        Me.optDDrtf.Name = "optDDrtf"
        Me.optDDrtf.Size = New System.Drawing.Size(152, 19)
        Me.optDDrtf.TabIndex = 0
        Me.optDDrtf.TabStop = True
        Me.optDDrtf.Text = "*.RT&F  (Rich Text Format)"
        Me.optDDrtf.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.GroupBox7)
        Me.TabPage2.Controls.Add(Me.GroupBox5)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(676, 491)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Briefkopf"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'GroupBox7
        '
        Me.GroupBox7.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox7.Controls.Add(Me.btnLegend)
        Me.GroupBox7.Controls.Add(Me.chkGerichtsanrede)
        Me.GroupBox7.Controls.Add(Me.chkZuHänden)
        Me.GroupBox7.Controls.Add(Me.chkLeereBetreffzeilen)
        Me.GroupBox7.Controls.Add(Me.chkLeerePlatzhalter)
        Me.GroupBox7.Controls.Add(Me.chkJURAemailMitAkte)
        Me.GroupBox7.Controls.Add(Me.chkInSachen1)
        Me.GroupBox7.Controls.Add(Me.chkInSachen0)
        Me.GroupBox7.Controls.Add(Me.chkBMandantenbetreff)
        Me.GroupBox7.Controls.Add(Me.PictureBox3)
        Me.GroupBox7.Controls.Add(Me.chkDNAutor)
        Me.GroupBox7.Controls.Add(Me.cmbDollar73)
        Me.GroupBox7.Controls.Add(Me.cmbDollar74)
        Me.GroupBox7.Controls.Add(Me.Panel1)
        Me.GroupBox7.Controls.Add(Me.lblStandardR)
        Me.GroupBox7.Controls.Add(Me.txtRechtsschutz)
        Me.GroupBox7.Controls.Add(Me.optRS2)
        Me.GroupBox7.Controls.Add(Me.optRS1)
        Me.GroupBox7.Controls.Add(Me.optRS0)
        Me.GroupBox7.Controls.Add(Me.Label9)
        Me.GroupBox7.Controls.Add(Me.cmbDollar72)
        Me.GroupBox7.Controls.Add(Me.cmbDollar71)
        Me.GroupBox7.Controls.Add(Me.cmbDollar70)
        Me.GroupBox7.Controls.Add(Me.chkDollarSieben)
        Me.GroupBox7.Controls.Add(Me.XPchkAktK)
        Me.GroupBox7.Controls.Add(Me.XPchkAktVerschl)
        Me.GroupBox7.Location = New System.Drawing.Point(4, 105)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(671, 383)
        Me.GroupBox7.TabIndex = 2
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Ersetzung von Platzhaltern"
        '
        'btnLegend
        '
        Me.btnLegend.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnLegend.Location = New System.Drawing.Point(9, 345)
        Me.btnLegend.Name = "btnLegend"
        Me.btnLegend.Size = New System.Drawing.Size(191, 25)
        Me.btnLegend.TabIndex = 31
        Me.btnLegend.Text = "Legende Platzhalter"
        Me.btnLegend.UseVisualStyleBackColor = True
        '
        'chkGerichtsanrede
        '
        Me.chkGerichtsanrede.AutoSize = True
        Me.chkGerichtsanrede.BoxTextSpacing = 3
        Me.chkGerichtsanrede.ForeColor = System.Drawing.Color.Red
        Me.chkGerichtsanrede.Location = New System.Drawing.Point(9, 318)
        Me.chkGerichtsanrede.Name = "chkGerichtsanrede"
        Me.chkGerichtsanrede.Size = New System.Drawing.Size(222, 19)
        Me.chkGerichtsanrede.TabIndex = 30
        Me.chkGerichtsanrede.Text = "Gerich&tsadressen mit Briefanrede ($9)"
        Me.chkGerichtsanrede.UseVisualStyleBackColor = True
        '
        'chkZuHänden
        '
        Me.chkZuHänden.AutoSize = True
        Me.chkZuHänden.BoxTextSpacing = 3
        Me.chkZuHänden.ForeColor = System.Drawing.Color.Red
        Me.chkZuHänden.Location = New System.Drawing.Point(9, 299)
        Me.chkZuHänden.Name = "chkZuHänden"
        Me.chkZuHänden.Size = New System.Drawing.Size(196, 19)
        Me.chkZuHänden.TabIndex = 29
        Me.chkZuHänden.Text = "Ansprec&hpartner mit ""z. H."" ($5)"
        Me.chkZuHänden.UseVisualStyleBackColor = True
        '
        'chkLeereBetreffzeilen
        '
        Me.chkLeereBetreffzeilen.AutoSize = True
        Me.chkLeereBetreffzeilen.BoxTextSpacing = 3
        Me.chkLeereBetreffzeilen.ForeColor = System.Drawing.Color.Red
        Me.chkLeereBetreffzeilen.Location = New System.Drawing.Point(9, 261)
        Me.chkLeereBetreffzeilen.Name = "chkLeereBetreffzeilen"
        Me.chkLeereBetreffzeilen.Size = New System.Drawing.Size(174, 19)
        Me.chkLeereBetreffzeilen.TabIndex = 28
        Me.chkLeereBetreffzeilen.Text = "Leere Betreffzeilen l&öschen"
        Me.chkLeereBetreffzeilen.UseVisualStyleBackColor = True
        '
        'chkLeerePlatzhalter
        '
        Me.chkLeerePlatzhalter.AutoSize = True
        Me.chkLeerePlatzhalter.BoxTextSpacing = 3
        Me.chkLeerePlatzhalter.ForeColor = System.Drawing.Color.Red
        Me.chkLeerePlatzhalter.Location = New System.Drawing.Point(9, 242)
        Me.chkLeerePlatzhalter.Name = "chkLeerePlatzhalter"
        Me.chkLeerePlatzhalter.Size = New System.Drawing.Size(214, 19)
        Me.chkLeerePlatzhalter.TabIndex = 27
        Me.chkLeerePlatzhalter.Text = "&Leere Briefkopfplatzhalter entfernen"
        Me.chkLeerePlatzhalter.UseVisualStyleBackColor = True
        '
        'chkJURAemailMitAkte
        '
        Me.chkJURAemailMitAkte.AutoSize = True
        Me.chkJURAemailMitAkte.BoxTextSpacing = 3
        Me.chkJURAemailMitAkte.ForeColor = System.Drawing.Color.Purple
        Me.chkJURAemailMitAkte.Location = New System.Drawing.Point(361, 19)
        Me.chkJURAemailMitAkte.Name = "chkJURAemailMitAkte"
        Me.chkJURAemailMitAkte.Size = New System.Drawing.Size(257, 19)
        Me.chkJURAemailMitAkte.TabIndex = 26
        Me.chkJURAemailMitAkte.Text = "&JURA: E-Mail-Betreff immer mit Aktennummer"
        Me.chkJURAemailMitAkte.UseVisualStyleBackColor = True
        Me.chkJURAemailMitAkte.Visible = False
        '
        'chkInSachen1
        '
        Me.chkInSachen1.AutoSize = True
        Me.chkInSachen1.BoxTextSpacing = 3
        Me.chkInSachen1.ForeColor = System.Drawing.Color.Red
        Me.chkInSachen1.Location = New System.Drawing.Point(361, 280)
        Me.chkInSachen1.Name = "chkInSachen1"
        Me.chkInSachen1.Size = New System.Drawing.Size(265, 19)
        Me.chkInSachen1.TabIndex = 25
        Me.chkInSachen1.Text = "&zusätzlich Gerichtsbetreff in -...- ($11 oder $12)"
        Me.chkInSachen1.UseVisualStyleBackColor = True
        '
        'chkInSachen0
        '
        Me.chkInSachen0.AutoSize = True
        Me.chkInSachen0.BoxTextSpacing = 3
        Me.chkInSachen0.ForeColor = System.Drawing.Color.Red
        Me.chkInSachen0.Location = New System.Drawing.Point(9, 280)
        Me.chkInSachen0.Name = "chkInSachen0"
        Me.chkInSachen0.Size = New System.Drawing.Size(278, 19)
        Me.chkInSachen0.TabIndex = 24
        Me.chkInSachen0.Text = """In Sachen"" bei &Gerichtsadressen einfügen ($10)"
        Me.chkInSachen0.UseVisualStyleBackColor = True
        '
        'chkBMandantenbetreff
        '
        Me.chkBMandantenbetreff.AutoSize = True
        Me.chkBMandantenbetreff.BoxTextSpacing = 3
        Me.chkBMandantenbetreff.ForeColor = System.Drawing.Color.Red
        Me.chkBMandantenbetreff.Location = New System.Drawing.Point(9, 19)
        Me.chkBMandantenbetreff.Name = "chkBMandantenbetreff"
        Me.chkBMandantenbetreff.Size = New System.Drawing.Size(267, 19)
        Me.chkBMandantenbetreff.TabIndex = 23
        Me.chkBMandantenbetreff.Text = "Mandantenbetreff bei *B-A&ufruf ($11, $12, $18)"
        Me.chkBMandantenbetreff.UseVisualStyleBackColor = True
        '
        'PictureBox3
        '
        Me.PictureBox3.BackColor = System.Drawing.Color.Black
        Me.PictureBox3.Location = New System.Drawing.Point(342, 149)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(1, 85)
        Me.PictureBox3.TabIndex = 22
        Me.PictureBox3.TabStop = False
        '
        'chkDNAutor
        '
        Me.chkDNAutor.AutoSize = True
        Me.chkDNAutor.BoxTextSpacing = 3
        Me.chkDNAutor.ForeColor = System.Drawing.Color.Blue
        Me.chkDNAutor.Location = New System.Drawing.Point(9, 124)
        Me.chkDNAutor.Name = "chkDNAutor"
        Me.chkDNAutor.Size = New System.Drawing.Size(299, 19)
        Me.chkDNAutor.TabIndex = 21
        Me.chkDNAutor.Text = "Autor des Diktats dem Diktatzeichen ($8) voranstellen"
        Me.chkDNAutor.UseVisualStyleBackColor = True
        '
        'cmbDollar73
        '
        Me.cmbDollar73.AfterEditFindOldEntryInColNr = 0
        Me.cmbDollar73.DropDownWidth = 300
        Me.cmbDollar73.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbDollar73.IntegralHeight = False
        Me.cmbDollar73.Location = New System.Drawing.Point(379, 98)
        Me.cmbDollar73.Margin = New System.Windows.Forms.Padding(0)
        Me.cmbDollar73.Name = "cmbDollar73"
        Me.cmbDollar73.Size = New System.Drawing.Size(111, 21)
        Me.cmbDollar73.TabIndex = 7
        '
        'cmbDollar74
        '
        Me.cmbDollar74.AfterEditFindOldEntryInColNr = 0
        Me.cmbDollar74.DropDownWidth = 300
        Me.cmbDollar74.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbDollar74.IntegralHeight = False
        Me.cmbDollar74.Location = New System.Drawing.Point(442, 98)
        Me.cmbDollar74.Margin = New System.Windows.Forms.Padding(0)
        Me.cmbDollar74.Name = "cmbDollar74"
        Me.cmbDollar74.Size = New System.Drawing.Size(111, 21)
        Me.cmbDollar74.TabIndex = 20
        Me.cmbDollar74.Visible = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.optDollar102)
        Me.Panel1.Controls.Add(Me.optDollar101)
        Me.Panel1.Controls.Add(Me.optDollar100)
        Me.Panel1.Controls.Add(Me.lblDollar10)
        Me.Panel1.Location = New System.Drawing.Point(350, 149)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(231, 90)
        Me.Panel1.TabIndex = 18
        '
        'optDollar102
        '
        Me.optDollar102.AutoSize = True
        Me.optDollar102.Location = New System.Drawing.Point(11, 63)
        Me.optDollar102.Name = "optDollar102"
        Me.optDollar102.Size = New System.Drawing.Size(164, 19)
        Me.optDollar102.TabIndex = 21
        Me.optDollar102.TabStop = True
        Me.optDollar102.Text = "Kurz- und Langbezeichnung"
        Me.optDollar102.UseVisualStyleBackColor = True
        '
        'optDollar101
        '
        Me.optDollar101.AutoSize = True
        Me.optDollar101.Location = New System.Drawing.Point(11, 40)
        Me.optDollar101.Name = "optDollar101"
        Me.optDollar101.Size = New System.Drawing.Size(140, 19)
        Me.optDollar101.TabIndex = 20
        Me.optDollar101.TabStop = True
        Me.optDollar101.Text = "Aktenlangbezeichnung"
        Me.optDollar101.UseVisualStyleBackColor = True
        '
        'optDollar100
        '
        Me.optDollar100.AutoSize = True
        Me.optDollar100.Location = New System.Drawing.Point(11, 17)
        Me.optDollar100.Name = "optDollar100"
        Me.optDollar100.Size = New System.Drawing.Size(140, 19)
        Me.optDollar100.TabIndex = 19
        Me.optDollar100.TabStop = True
        Me.optDollar100.Text = "Aktenkurzbezei&chnung"
        Me.optDollar100.UseVisualStyleBackColor = True
        '
        'lblDollar10
        '
        Me.lblDollar10.AutoSize = True
        Me.lblDollar10.ForeColor = System.Drawing.Color.Red
        Me.lblDollar10.Location = New System.Drawing.Point(8, 0)
        Me.lblDollar10.Name = "lblDollar10"
        Me.lblDollar10.Size = New System.Drawing.Size(75, 13)
        Me.lblDollar10.TabIndex = 18
        Me.lblDollar10.Text = "Ersetzung $10"
        '
        'lblStandardR
        '
        Me.lblStandardR.AutoSize = True
        Me.lblStandardR.Location = New System.Drawing.Point(98, 190)
        Me.lblStandardR.Name = "lblStandardR"
        Me.lblStandardR.Size = New System.Drawing.Size(176, 13)
        Me.lblStandardR.TabIndex = 13
        Me.lblStandardR.Text = "(""Rechtsschutz-/Schadennummer"")"
        '
        'txtRechtsschutz
        '
        Me.txtRechtsschutz.Location = New System.Drawing.Point(159, 214)
        Me.txtRechtsschutz.Name = "txtRechtsschutz"
        Me.txtRechtsschutz.Size = New System.Drawing.Size(168, 20)
        Me.txtRechtsschutz.TabIndex = 12
        '
        'optRS2
        '
        Me.optRS2.AutoSize = True
        Me.optRS2.Location = New System.Drawing.Point(12, 212)
        Me.optRS2.Name = "optRS2"
        Me.optRS2.Size = New System.Drawing.Size(113, 19)
        Me.optRS2.TabIndex = 11
        Me.optRS2.TabStop = True
        Me.optRS2.Text = "B&enutzerdefiniert:"
        Me.optRS2.UseVisualStyleBackColor = True
        '
        'optRS1
        '
        Me.optRS1.AutoSize = True
        Me.optRS1.Location = New System.Drawing.Point(12, 188)
        Me.optRS1.Name = "optRS1"
        Me.optRS1.Size = New System.Drawing.Size(77, 19)
        Me.optRS1.TabIndex = 10
        Me.optRS1.TabStop = True
        Me.optRS1.Text = "St&andard:"
        Me.optRS1.UseVisualStyleBackColor = True
        '
        'optRS0
        '
        Me.optRS0.AutoSize = True
        Me.optRS0.Location = New System.Drawing.Point(12, 165)
        Me.optRS0.Name = "optRS0"
        Me.optRS0.Size = New System.Drawing.Size(52, 19)
        Me.optRS0.TabIndex = 9
        Me.optRS0.TabStop = True
        Me.optRS0.Text = "Kei&n"
        Me.optRS0.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.ForeColor = System.Drawing.Color.Red
        Me.Label9.Location = New System.Drawing.Point(9, 149)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(229, 13)
        Me.Label9.TabIndex = 8
        Me.Label9.Text = "Zusatz in 1.Betreffzeile ($11)  bei Rechtsschutz"
        '
        'cmbDollar72
        '
        Me.cmbDollar72.AfterEditFindOldEntryInColNr = 0
        Me.cmbDollar72.DropDownWidth = 300
        Me.cmbDollar72.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbDollar72.IntegralHeight = False
        Me.cmbDollar72.Location = New System.Drawing.Point(262, 98)
        Me.cmbDollar72.Margin = New System.Windows.Forms.Padding(0)
        Me.cmbDollar72.Name = "cmbDollar72"
        Me.cmbDollar72.Size = New System.Drawing.Size(111, 21)
        Me.cmbDollar72.TabIndex = 6
        '
        'cmbDollar71
        '
        Me.cmbDollar71.AfterEditFindOldEntryInColNr = 0
        Me.cmbDollar71.DropDownWidth = 300
        Me.cmbDollar71.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbDollar71.IntegralHeight = False
        Me.cmbDollar71.Location = New System.Drawing.Point(145, 98)
        Me.cmbDollar71.Margin = New System.Windows.Forms.Padding(0)
        Me.cmbDollar71.Name = "cmbDollar71"
        Me.cmbDollar71.Size = New System.Drawing.Size(111, 21)
        Me.cmbDollar71.TabIndex = 5
        '
        'cmbDollar70
        '
        Me.cmbDollar70.AfterEditFindOldEntryInColNr = 0
        Me.cmbDollar70.DropDownWidth = 300
        Me.cmbDollar70.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbDollar70.IntegralHeight = False
        Me.cmbDollar70.Location = New System.Drawing.Point(28, 98)
        Me.cmbDollar70.Margin = New System.Windows.Forms.Padding(0)
        Me.cmbDollar70.Name = "cmbDollar70"
        Me.cmbDollar70.Size = New System.Drawing.Size(111, 21)
        Me.cmbDollar70.TabIndex = 4
        '
        'chkDollarSieben
        '
        Me.chkDollarSieben.AutoSize = True
        Me.chkDollarSieben.BoxTextSpacing = 3
        Me.chkDollarSieben.ForeColor = System.Drawing.Color.Red
        Me.chkDollarSieben.Location = New System.Drawing.Point(9, 77)
        Me.chkDollarSieben.Name = "chkDollarSieben"
        Me.chkDollarSieben.Size = New System.Drawing.Size(400, 19)
        Me.chkDollarSieben.TabIndex = 3
        Me.chkDollarSieben.Text = "Benutzerdefiniertes &Format für Platzhalter $7 (z.B. SB/AktenNr/ReferatAKz)"
        Me.chkDollarSieben.UseVisualStyleBackColor = True
        '
        'XPchkAktK
        '
        Me.XPchkAktK.AutoSize = True
        Me.XPchkAktK.BoxTextSpacing = 3
        Me.XPchkAktK.ForeColor = System.Drawing.Color.Red
        Me.XPchkAktK.Location = New System.Drawing.Point(9, 57)
        Me.XPchkAktK.Name = "XPchkAktK"
        Me.XPchkAktK.Size = New System.Drawing.Size(346, 19)
        Me.XPchkAktK.TabIndex = 2
        Me.XPchkAktK.Text = "Aktenkennzeichen an SELVOLIO Aktennu&mmer anhängen ($7)"
        Me.XPchkAktK.UseVisualStyleBackColor = True
        '
        'XPchkAktVerschl
        '
        Me.XPchkAktVerschl.AutoSize = True
        Me.XPchkAktVerschl.BoxTextSpacing = 3
        Me.XPchkAktVerschl.ForeColor = System.Drawing.Color.Red
        Me.XPchkAktVerschl.Location = New System.Drawing.Point(9, 38)
        Me.XPchkAktVerschl.Name = "XPchkAktVerschl"
        Me.XPchkAktVerschl.Size = New System.Drawing.Size(330, 19)
        Me.XPchkAktVerschl.TabIndex = 1
        Me.XPchkAktVerschl.Text = "SELVOLIO Aktennummer in Schrifts&ätzen verschlüsseln ($7)"
        Me.XPchkAktVerschl.UseVisualStyleBackColor = True
        '
        'GroupBox5
        '
        Me.GroupBox5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox5.Controls.Add(Me.PictureBox2)
        Me.GroupBox5.Controls.Add(Me.cboEBriefkopf)
        Me.GroupBox5.Controls.Add(Me.Label20)
        Me.GroupBox5.Controls.Add(Me.chkBKAustausch)
        Me.GroupBox5.Controls.Add(Me.lblBKPfadBeschreibung)
        Me.GroupBox5.Controls.Add(Me.lblBriefkopfPfad)
        Me.GroupBox5.Controls.Add(Me.cbBriefkopfNummer)
        Me.GroupBox5.Controls.Add(Me.Label30)
        Me.GroupBox5.Location = New System.Drawing.Point(3, 6)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(672, 94)
        Me.GroupBox5.TabIndex = 0
        Me.GroupBox5.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.BackColor = System.Drawing.Color.Black
        Me.PictureBox2.Location = New System.Drawing.Point(332, 16)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(1, 68)
        Me.PictureBox2.TabIndex = 8
        Me.PictureBox2.TabStop = False
        '
        'cboEBriefkopf
        '
        Me.cboEBriefkopf.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cboEBriefkopf.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboEBriefkopf.DropDownWidth = 250
        Me.cboEBriefkopf.FormattingEnabled = True
        Me.cboEBriefkopf.Location = New System.Drawing.Point(348, 39)
        Me.cboEBriefkopf.Name = "cboEBriefkopf"
        Me.cboEBriefkopf.Size = New System.Drawing.Size(317, 21)
        Me.cboEBriefkopf.TabIndex = 7
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.ForeColor = System.Drawing.Color.Blue
        Me.Label20.Location = New System.Drawing.Point(345, 16)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(89, 13)
        Me.Label20.TabIndex = 6
        Me.Label20.Text = "Briefköpfe E-Brief"
        '
        'chkBKAustausch
        '
        Me.chkBKAustausch.AutoSize = True
        Me.chkBKAustausch.BoxTextSpacing = 3
        Me.chkBKAustausch.ForeColor = System.Drawing.Color.Blue
        Me.chkBKAustausch.Location = New System.Drawing.Point(10, 67)
        Me.chkBKAustausch.Name = "chkBKAustausch"
        Me.chkBKAustausch.Size = New System.Drawing.Size(300, 19)
        Me.chkBKAustausch.TabIndex = 4
        Me.chkBKAustausch.Text = "Briefk&opf des bestehenden Dokumentes austauschen"
        Me.chkBKAustausch.UseVisualStyleBackColor = True
        '
        'lblBKPfadBeschreibung
        '
        Me.lblBKPfadBeschreibung.AutoSize = True
        Me.lblBKPfadBeschreibung.Location = New System.Drawing.Point(127, 16)
        Me.lblBKPfadBeschreibung.Name = "lblBKPfadBeschreibung"
        Me.lblBKPfadBeschreibung.Size = New System.Drawing.Size(75, 13)
        Me.lblBKPfadBeschreibung.TabIndex = 3
        Me.lblBKPfadBeschreibung.Text = "Beschreibung:"
        '
        'lblBriefkopfPfad
        '
        Me.lblBriefkopfPfad.AutoSize = True
        Me.lblBriefkopfPfad.Location = New System.Drawing.Point(127, 42)
        Me.lblBriefkopfPfad.Name = "lblBriefkopfPfad"
        Me.lblBriefkopfPfad.Size = New System.Drawing.Size(126, 13)
        Me.lblBriefkopfPfad.TabIndex = 2
        Me.lblBriefkopfPfad.Text = "Kein Briefkopf eingestellt!"
        '
        'cbBriefkopfNummer
        '
        Me.cbBriefkopfNummer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbBriefkopfNummer.DropDownWidth = 250
        Me.cbBriefkopfNummer.FormattingEnabled = True
        Me.cbBriefkopfNummer.Location = New System.Drawing.Point(10, 39)
        Me.cbBriefkopfNummer.Name = "cbBriefkopfNummer"
        Me.cbBriefkopfNummer.Size = New System.Drawing.Size(49, 21)
        Me.cbBriefkopfNummer.TabIndex = 1
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.ForeColor = System.Drawing.Color.Blue
        Me.Label30.Location = New System.Drawing.Point(7, 16)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(89, 13)
        Me.Label30.TabIndex = 0
        Me.Label30.Text = "Brief&kopfnummer:"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.GroupBox9)
        Me.TabPage3.Controls.Add(Me.GroupBox8)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(676, 491)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Support-Info"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'GroupBox9
        '
        Me.GroupBox9.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox9.Controls.Add(Me.chkNoMenues)
        Me.GroupBox9.Controls.Add(Me.chkLeaveMyKontextmenuInRuh)
        Me.GroupBox9.Controls.Add(Me.chkMeldung)
        Me.GroupBox9.Location = New System.Drawing.Point(3, 157)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Size = New System.Drawing.Size(672, 331)
        Me.GroupBox9.TabIndex = 1
        Me.GroupBox9.TabStop = False
        '
        'chkNoMenues
        '
        Me.chkNoMenues.AutoSize = True
        Me.chkNoMenues.BoxTextSpacing = 3
        Me.chkNoMenues.ForeColor = System.Drawing.Color.Blue
        Me.chkNoMenues.Location = New System.Drawing.Point(10, 68)
        Me.chkNoMenues.Name = "chkNoMenues"
        Me.chkNoMenues.Size = New System.Drawing.Size(241, 19)
        Me.chkNoMenues.TabIndex = 2
        Me.chkNoMenues.Text = "Keine SELVOLIO Men&üeinträge zulassen"
        Me.chkNoMenues.UseVisualStyleBackColor = True
        '
        'chkLeaveMyKontextmenuInRuh
        '
        Me.chkLeaveMyKontextmenuInRuh.AutoSize = True
        Me.chkLeaveMyKontextmenuInRuh.BoxTextSpacing = 3
        Me.chkLeaveMyKontextmenuInRuh.ForeColor = System.Drawing.Color.Blue
        Me.chkLeaveMyKontextmenuInRuh.Location = New System.Drawing.Point(10, 44)
        Me.chkLeaveMyKontextmenuInRuh.Name = "chkLeaveMyKontextmenuInRuh"
        Me.chkLeaveMyKontextmenuInRuh.Size = New System.Drawing.Size(267, 19)
        Me.chkLeaveMyKontextmenuInRuh.TabIndex = 1
        Me.chkLeaveMyKontextmenuInRuh.Text = "&Keine SELVOLIO Funktionen im Kontext-Menü"
        Me.chkLeaveMyKontextmenuInRuh.UseVisualStyleBackColor = True
        '
        'chkMeldung
        '
        Me.chkMeldung.AutoSize = True
        Me.chkMeldung.BoxTextSpacing = 3
        Me.chkMeldung.ForeColor = System.Drawing.Color.Blue
        Me.chkMeldung.Location = New System.Drawing.Point(10, 20)
        Me.chkMeldung.Name = "chkMeldung"
        Me.chkMeldung.Size = New System.Drawing.Size(279, 19)
        Me.chkMeldung.TabIndex = 0
        Me.chkMeldung.Text = "Sch&nittstelle ohne SELVOLIO Hauptmenü starten"
        Me.chkMeldung.UseVisualStyleBackColor = True
        '
        'GroupBox8
        '
        Me.GroupBox8.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox8.Controls.Add(Me.lblVersion)
        Me.GroupBox8.Controls.Add(Me.lblAuslagerungsverzeichnis)
        Me.GroupBox8.Controls.Add(Me.lblDruckdateiverzeichnis)
        Me.GroupBox8.Controls.Add(Me.lblPoolverzeichnis)
        Me.GroupBox8.Controls.Add(Me.Label19)
        Me.GroupBox8.Controls.Add(Me.Label6)
        Me.GroupBox8.Controls.Add(Me.Label17a)
        Me.GroupBox8.Controls.Add(Me.lblBenutzerNummer)
        Me.GroupBox8.Controls.Add(Me.Label15a)
        Me.GroupBox8.Location = New System.Drawing.Point(3, 4)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(672, 147)
        Me.GroupBox8.TabIndex = 0
        Me.GroupBox8.TabStop = False
        '
        'lblVersion
        '
        Me.lblVersion.AutoSize = True
        Me.lblVersion.Location = New System.Drawing.Point(200, 40)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(0, 13)
        Me.lblVersion.TabIndex = 12
        '
        'lblAuslagerungsverzeichnis
        '
        Me.lblAuslagerungsverzeichnis.AutoSize = True
        Me.lblAuslagerungsverzeichnis.Location = New System.Drawing.Point(200, 110)
        Me.lblAuslagerungsverzeichnis.Name = "lblAuslagerungsverzeichnis"
        Me.lblAuslagerungsverzeichnis.Size = New System.Drawing.Size(134, 13)
        Me.lblAuslagerungsverzeichnis.TabIndex = 9
        Me.lblAuslagerungsverzeichnis.Text = "lblAuslagerungsverzeichnis"
        '
        'lblDruckdateiverzeichnis
        '
        Me.lblDruckdateiverzeichnis.AutoSize = True
        Me.lblDruckdateiverzeichnis.Location = New System.Drawing.Point(200, 80)
        Me.lblDruckdateiverzeichnis.Name = "lblDruckdateiverzeichnis"
        Me.lblDruckdateiverzeichnis.Size = New System.Drawing.Size(122, 13)
        Me.lblDruckdateiverzeichnis.TabIndex = 8
        Me.lblDruckdateiverzeichnis.Text = "lblDruckdateiverzeichnis"
        '
        'lblPoolverzeichnis
        '
        Me.lblPoolverzeichnis.AutoSize = True
        Me.lblPoolverzeichnis.Location = New System.Drawing.Point(200, 50)
        Me.lblPoolverzeichnis.Name = "lblPoolverzeichnis"
        Me.lblPoolverzeichnis.Size = New System.Drawing.Size(91, 13)
        Me.lblPoolverzeichnis.TabIndex = 7
        Me.lblPoolverzeichnis.Text = "lblPoolverzeichnis"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(7, 110)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(127, 13)
        Me.Label19.TabIndex = 4
        Me.Label19.Text = "Auslagerungsverzeichnis:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(7, 80)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(115, 13)
        Me.Label6.TabIndex = 3
        Me.Label6.Text = "Druckdateiverzeichnis:"
        '
        'Label17a
        '
        Me.Label17a.AutoSize = True
        Me.Label17a.Location = New System.Drawing.Point(7, 50)
        Me.Label17a.Name = "Label17a"
        Me.Label17a.Size = New System.Drawing.Size(84, 13)
        Me.Label17a.TabIndex = 2
        Me.Label17a.Text = "Poolverzeichnis:"
        '
        'lblBenutzerNummer
        '
        Me.lblBenutzerNummer.AutoSize = True
        Me.lblBenutzerNummer.Location = New System.Drawing.Point(200, 20)
        Me.lblBenutzerNummer.Name = "lblBenutzerNummer"
        Me.lblBenutzerNummer.Size = New System.Drawing.Size(89, 13)
        Me.lblBenutzerNummer.TabIndex = 1
        Me.lblBenutzerNummer.Text = "Benutzernummer:"
        '
        'Label15a
        '
        Me.Label15a.AutoSize = True
        Me.Label15a.Location = New System.Drawing.Point(7, 20)
        Me.Label15a.Name = "Label15a"
        Me.Label15a.Size = New System.Drawing.Size(89, 13)
        Me.Label15a.TabIndex = 0
        Me.Label15a.Text = "Benutzernummer:"
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.grpPrintMenu)
        Me.TabPage4.Controls.Add(Me.GroupBox12)
        Me.TabPage4.Controls.Add(Me.GroupBox11)
        Me.TabPage4.Controls.Add(Me.GroupBox10)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(676, 491)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Drucken 1"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'grpPrintMenu
        '
        Me.grpPrintMenu.Controls.Add(Me.chkDruckdialogEx)
        Me.grpPrintMenu.Location = New System.Drawing.Point(5, 146)
        Me.grpPrintMenu.Name = "grpPrintMenu"
        Me.grpPrintMenu.Size = New System.Drawing.Size(667, 67)
        Me.grpPrintMenu.TabIndex = 3
        Me.grpPrintMenu.TabStop = False
        Me.grpPrintMenu.Text = "Auswahl Druckmenü"
        Me.grpPrintMenu.Visible = False
        '
        'chkDruckdialogEx
        '
        Me.chkDruckdialogEx.AutoSize = True
        Me.chkDruckdialogEx.BoxTextSpacing = 3
        Me.chkDruckdialogEx.ForeColor = System.Drawing.Color.Red
        Me.chkDruckdialogEx.Location = New System.Drawing.Point(9, 28)
        Me.chkDruckdialogEx.Name = "chkDruckdialogEx"
        Me.chkDruckdialogEx.Size = New System.Drawing.Size(186, 19)
        Me.chkDruckdialogEx.TabIndex = 1
        Me.chkDruckdialogEx.Text = "SELVOLIO &Drucken erweitert"
        Me.chkDruckdialogEx.UseVisualStyleBackColor = True
        '
        'GroupBox12
        '
        Me.GroupBox12.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox12.Controls.Add(Me.XPButOeffnen)
        Me.GroupBox12.Controls.Add(Me.XPButOeff3)
        Me.GroupBox12.Controls.Add(Me.XPButOeff2)
        Me.GroupBox12.Controls.Add(Me.Label7)
        Me.GroupBox12.Controls.Add(Me.lblD43)
        Me.GroupBox12.Controls.Add(Me.lblD46)
        Me.GroupBox12.Controls.Add(Me.lblD42)
        Me.GroupBox12.Controls.Add(Me.lblD44)
        Me.GroupBox12.Controls.Add(Me.XPComboGFM)
        Me.GroupBox12.Controls.Add(Me.XPComboKB)
        Me.GroupBox12.Controls.Add(Me.XPComboEMFBEK)
        Me.GroupBox12.Controls.Add(Me.XPComboGFA)
        Me.GroupBox12.Controls.Add(Me.XPComboZU)
        Me.GroupBox12.Controls.Add(Me.chkAnschreibAorO)
        Me.GroupBox12.Controls.Add(Me.lblBKPfadKB)
        Me.GroupBox12.Controls.Add(Me.cbBKNrKB)
        Me.GroupBox12.Controls.Add(Me.lblD41)
        Me.GroupBox12.Controls.Add(Me.optZustell2)
        Me.GroupBox12.Controls.Add(Me.optZustell1)
        Me.GroupBox12.Controls.Add(Me.optZustell0)
        Me.GroupBox12.Controls.Add(Me.lblD45)
        Me.GroupBox12.Location = New System.Drawing.Point(4, 146)
        Me.GroupBox12.Name = "GroupBox12"
        Me.GroupBox12.Size = New System.Drawing.Size(669, 265)
        Me.GroupBox12.TabIndex = 2
        Me.GroupBox12.TabStop = False
        Me.GroupBox12.Text = "Abschriften mit Anschreiben"
        '
        'XPButOeffnen
        '
        Me.XPButOeffnen.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.XPButOeffnen.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.XPButOeffnen.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.XPButOeffnen.Location = New System.Drawing.Point(527, 160)
        Me.XPButOeffnen.Name = "XPButOeffnen"
        Me.XPButOeffnen.Size = New System.Drawing.Size(25, 25)
        Me.XPButOeffnen.StandardButtonMitText = False
        Me.XPButOeffnen.StandardButtonType = galvolin.ui.XPButton.BtnStdType.Hauptmenue
        Me.XPButOeffnen.TabIndex = 20
        Me.XPButOeffnen.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.XPButOeffnen.UseVisualStyleBackColor = True
        '
        'XPButOeff3
        '
        Me.XPButOeff3.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.XPButOeff3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.XPButOeff3.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.XPButOeff3.Location = New System.Drawing.Point(527, 131)
        Me.XPButOeff3.Name = "XPButOeff3"
        Me.XPButOeff3.Size = New System.Drawing.Size(25, 25)
        Me.XPButOeff3.StandardButtonMitText = False
        Me.XPButOeff3.StandardButtonType = galvolin.ui.XPButton.BtnStdType.Hauptmenue
        Me.XPButOeff3.TabIndex = 19
        Me.XPButOeff3.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.XPButOeff3.UseVisualStyleBackColor = True
        '
        'XPButOeff2
        '
        Me.XPButOeff2.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.XPButOeff2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.XPButOeff2.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.XPButOeff2.Location = New System.Drawing.Point(527, 73)
        Me.XPButOeff2.Name = "XPButOeff2"
        Me.XPButOeff2.Size = New System.Drawing.Size(25, 25)
        Me.XPButOeff2.StandardButtonMitText = False
        Me.XPButOeff2.StandardButtonType = galvolin.ui.XPButton.BtnStdType.Hauptmenue
        Me.XPButOeff2.TabIndex = 18
        Me.XPButOeff2.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.XPButOeff2.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.ForeColor = System.Drawing.Color.Blue
        Me.Label7.Location = New System.Drawing.Point(7, 194)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(115, 13)
        Me.Label7.TabIndex = 17
        Me.Label7.Text = "Grußform&el f. Mandant:"
        '
        'lblD43
        '
        Me.lblD43.AutoSize = True
        Me.lblD43.ForeColor = System.Drawing.Color.Blue
        Me.lblD43.Location = New System.Drawing.Point(6, 164)
        Me.lblD43.Name = "lblD43"
        Me.lblD43.Size = New System.Drawing.Size(122, 13)
        Me.lblD43.TabIndex = 16
        Me.lblD43.Text = "Kurzbriefte&xt f. Mandant:"
        '
        'lblD46
        '
        Me.lblD46.AutoSize = True
        Me.lblD46.ForeColor = System.Drawing.Color.Blue
        Me.lblD46.Location = New System.Drawing.Point(6, 135)
        Me.lblD46.Name = "lblD46"
        Me.lblD46.Size = New System.Drawing.Size(109, 13)
        Me.lblD46.TabIndex = 15
        Me.lblD46.Text = "Empfa&ngsbekenntnis:"
        '
        'lblD42
        '
        Me.lblD42.AutoSize = True
        Me.lblD42.ForeColor = System.Drawing.Color.Blue
        Me.lblD42.Location = New System.Drawing.Point(7, 103)
        Me.lblD42.Name = "lblD42"
        Me.lblD42.Size = New System.Drawing.Size(105, 13)
        Me.lblD42.TabIndex = 14
        Me.lblD42.Text = "Gru&ßformel f. Anwalt:"
        '
        'lblD44
        '
        Me.lblD44.AutoSize = True
        Me.lblD44.ForeColor = System.Drawing.Color.Blue
        Me.lblD44.Location = New System.Drawing.Point(7, 75)
        Me.lblD44.Name = "lblD44"
        Me.lblD44.Size = New System.Drawing.Size(142, 13)
        Me.lblD44.TabIndex = 13
        Me.lblD44.Text = "&Zustelltext Anwalt zu Anwalt:"
        '
        'XPComboGFM
        '
        Me.XPComboGFM.AfterEditFindOldEntryInColNr = 0
        Me.XPComboGFM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.XPComboGFM.DropDownWidth = 300
        Me.XPComboGFM.ErsterEintragLeer = True
        Me.XPComboGFM.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.XPComboGFM.IntegralHeight = False
        Me.XPComboGFM.Location = New System.Drawing.Point(198, 191)
        Me.XPComboGFM.Margin = New System.Windows.Forms.Padding(0)
        Me.XPComboGFM.Maske = galvolin.common.contracts.XPMasken.Memo
        Me.XPComboGFM.Name = "XPComboGFM"
        Me.XPComboGFM.Size = New System.Drawing.Size(322, 21)
        Me.XPComboGFM.TabIndex = 12
        Me.XPComboGFM.TabStopButton = False
        Me.XPComboGFM.Ziffernwahl = True
        '
        'XPComboKB
        '
        Me.XPComboKB.AfterEditFindOldEntryInColNr = 0
        Me.XPComboKB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.XPComboKB.DropDownWidth = 300
        Me.XPComboKB.ErsterEintragLeer = True
        Me.XPComboKB.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.XPComboKB.IntegralHeight = False
        Me.XPComboKB.Location = New System.Drawing.Point(198, 161)
        Me.XPComboKB.Margin = New System.Windows.Forms.Padding(0)
        Me.XPComboKB.Maske = galvolin.common.contracts.XPMasken.StrM
        Me.XPComboKB.Name = "XPComboKB"
        Me.XPComboKB.Size = New System.Drawing.Size(322, 21)
        Me.XPComboKB.TabIndex = 11
        Me.XPComboKB.TabStopButton = False
        Me.XPComboKB.Ziffernwahl = True
        '
        'XPComboEMFBEK
        '
        Me.XPComboEMFBEK.AfterEditFindOldEntryInColNr = 0
        Me.XPComboEMFBEK.DropDownWidth = 300
        Me.XPComboEMFBEK.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.XPComboEMFBEK.IntegralHeight = False
        Me.XPComboEMFBEK.Location = New System.Drawing.Point(198, 131)
        Me.XPComboEMFBEK.Margin = New System.Windows.Forms.Padding(0)
        Me.XPComboEMFBEK.Name = "XPComboEMFBEK"
        Me.XPComboEMFBEK.Size = New System.Drawing.Size(322, 21)
        Me.XPComboEMFBEK.TabIndex = 10
        '
        'XPComboGFA
        '
        Me.XPComboGFA.AfterEditFindOldEntryInColNr = 0
        Me.XPComboGFA.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.XPComboGFA.DropDownWidth = 300
        Me.XPComboGFA.ErsterEintragLeer = True
        Me.XPComboGFA.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.XPComboGFA.IntegralHeight = False
        Me.XPComboGFA.Location = New System.Drawing.Point(198, 100)
        Me.XPComboGFA.Margin = New System.Windows.Forms.Padding(0)
        Me.XPComboGFA.Maske = galvolin.common.contracts.XPMasken.Memo
        Me.XPComboGFA.Name = "XPComboGFA"
        Me.XPComboGFA.Size = New System.Drawing.Size(322, 21)
        Me.XPComboGFA.TabIndex = 9
        Me.XPComboGFA.TabStopButton = False
        Me.XPComboGFA.Ziffernwahl = True
        '
        'XPComboZU
        '
        Me.XPComboZU.AfterEditFindOldEntryInColNr = 0
        Me.XPComboZU.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.XPComboZU.DropDownWidth = 300
        Me.XPComboZU.ErsterEintragLeer = True
        Me.XPComboZU.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.XPComboZU.IntegralHeight = False
        Me.XPComboZU.Location = New System.Drawing.Point(198, 73)
        Me.XPComboZU.Margin = New System.Windows.Forms.Padding(0)
        Me.XPComboZU.Maske = galvolin.common.contracts.XPMasken.StrM
        Me.XPComboZU.Name = "XPComboZU"
        Me.XPComboZU.Size = New System.Drawing.Size(322, 21)
        Me.XPComboZU.TabIndex = 8
        Me.XPComboZU.TabStopButton = False
        Me.XPComboZU.Ziffernwahl = True
        '
        'chkAnschreibAorO
        '
        Me.chkAnschreibAorO.AutoSize = True
        Me.chkAnschreibAorO.BoxTextSpacing = 3
        Me.chkAnschreibAorO.ForeColor = System.Drawing.Color.Red
        Me.chkAnschreibAorO.Location = New System.Drawing.Point(487, 42)
        Me.chkAnschreibAorO.Name = "chkAnschreibAorO"
        Me.chkAnschreibAorO.Size = New System.Drawing.Size(163, 19)
        Me.chkAnschreibAorO.TabIndex = 7
        Me.chkAnschreibAorO.Text = "Wie &Abschriften drucken"
        Me.chkAnschreibAorO.UseVisualStyleBackColor = True
        '
        'lblBKPfadKB
        '
        Me.lblBKPfadKB.AutoSize = True
        Me.lblBKPfadKB.Location = New System.Drawing.Point(249, 46)
        Me.lblBKPfadKB.Name = "lblBKPfadKB"
        Me.lblBKPfadKB.Size = New System.Drawing.Size(126, 13)
        Me.lblBKPfadKB.TabIndex = 6
        Me.lblBKPfadKB.Text = "Kein Briefkopf eingestellt!"
        '
        'cbBKNrKB
        '
        Me.cbBKNrKB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbBKNrKB.FormattingEnabled = True
        Me.cbBKNrKB.Location = New System.Drawing.Point(198, 43)
        Me.cbBKNrKB.Name = "cbBKNrKB"
        Me.cbBKNrKB.Size = New System.Drawing.Size(45, 21)
        Me.cbBKNrKB.TabIndex = 5
        '
        'lblD41
        '
        Me.lblD41.AutoSize = True
        Me.lblD41.ForeColor = System.Drawing.Color.Blue
        Me.lblD41.Location = New System.Drawing.Point(6, 46)
        Me.lblD41.Name = "lblD41"
        Me.lblD41.Size = New System.Drawing.Size(92, 13)
        Me.lblD41.TabIndex = 4
        Me.lblD41.Text = "Briefko&pf (für alle):"
        '
        'optZustell2
        '
        Me.optZustell2.AutoSize = True
        Me.optZustell2.ForeColor = System.Drawing.Color.Red
        Me.optZustell2.Location = New System.Drawing.Point(487, 16)
        Me.optZustell2.Name = "optZustell2"
        Me.optZustell2.Size = New System.Drawing.Size(103, 19)
        Me.optZustell2.TabIndex = 3
        Me.optZustell2.TabStop = True
        Me.optZustell2.Text = "&2-fach drucken"
        Me.optZustell2.UseVisualStyleBackColor = True
        '
        'optZustell1
        '
        Me.optZustell1.AutoSize = True
        Me.optZustell1.ForeColor = System.Drawing.Color.Red
        Me.optZustell1.Location = New System.Drawing.Point(357, 16)
        Me.optZustell1.Name = "optZustell1"
        Me.optZustell1.Size = New System.Drawing.Size(103, 19)
        Me.optZustell1.TabIndex = 2
        Me.optZustell1.TabStop = True
        Me.optZustell1.Text = "&1-fach drucken"
        Me.optZustell1.UseVisualStyleBackColor = True
        '
        'optZustell0
        '
        Me.optZustell0.AutoSize = True
        Me.optZustell0.ForeColor = System.Drawing.Color.Red
        Me.optZustell0.Location = New System.Drawing.Point(286, 16)
        Me.optZustell0.Name = "optZustell0"
        Me.optZustell0.Size = New System.Drawing.Size(58, 19)
        Me.optZustell0.TabIndex = 1
        Me.optZustell0.TabStop = True
        Me.optZustell0.Text = "Ke&ine"
        Me.optZustell0.UseVisualStyleBackColor = True
        '
        'lblD45
        '
        Me.lblD45.AutoSize = True
        Me.lblD45.ForeColor = System.Drawing.Color.Red
        Me.lblD45.Location = New System.Drawing.Point(7, 20)
        Me.lblD45.Name = "lblD45"
        Me.lblD45.Size = New System.Drawing.Size(203, 13)
        Me.lblD45.TabIndex = 0
        Me.lblD45.Text = "Voreinstellung Anzahl Zustellanschreiben:"
        '
        'GroupBox11
        '
        Me.GroupBox11.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox11.Controls.Add(Me.XPcmdAnlage)
        Me.GroupBox11.Location = New System.Drawing.Point(4, 80)
        Me.GroupBox11.Name = "GroupBox11"
        Me.GroupBox11.Size = New System.Drawing.Size(669, 60)
        Me.GroupBox11.TabIndex = 1
        Me.GroupBox11.TabStop = False
        Me.GroupBox11.Text = "Anlagen"
        '
        'XPcmdAnlage
        '
        Me.XPcmdAnlage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XPcmdAnlage.Location = New System.Drawing.Point(246, 19)
        Me.XPcmdAnlage.Name = "XPcmdAnlage"
        Me.XPcmdAnlage.Size = New System.Drawing.Size(191, 25)
        Me.XPcmdAnlage.TabIndex = 1
        Me.XPcmdAnlage.Text = "Einstellungen Anlagenstempel"
        Me.XPcmdAnlage.UseVisualStyleBackColor = True
        '
        'GroupBox10
        '
        Me.GroupBox10.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox10.Controls.Add(Me.PictureBox4)
        Me.GroupBox10.Controls.Add(Me.Panel2)
        Me.GroupBox10.Controls.Add(Me.optBeglAutoRechts)
        Me.GroupBox10.Controls.Add(Me.optBeglAutoLinks)
        Me.GroupBox10.Controls.Add(Me.chkBeglGrau)
        Me.GroupBox10.Controls.Add(Me.chkBeglRahm)
        Me.GroupBox10.Controls.Add(Me.chkBeglAuto)
        Me.GroupBox10.Location = New System.Drawing.Point(4, 4)
        Me.GroupBox10.Name = "GroupBox10"
        Me.GroupBox10.Size = New System.Drawing.Size(669, 69)
        Me.GroupBox10.TabIndex = 0
        Me.GroupBox10.TabStop = False
        Me.GroupBox10.Text = "Beglaubigte Abschrift"
        '
        'PictureBox4
        '
        Me.PictureBox4.BackColor = System.Drawing.Color.Black
        Me.PictureBox4.Location = New System.Drawing.Point(406, 12)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(1, 50)
        Me.PictureBox4.TabIndex = 9
        Me.PictureBox4.TabStop = False
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.optBeglAutoWeiblich)
        Me.Panel2.Controls.Add(Me.optBeglAutoMann)
        Me.Panel2.Location = New System.Drawing.Point(412, 37)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(251, 25)
        Me.Panel2.TabIndex = 7
        '
        'optBeglAutoWeiblich
        '
        Me.optBeglAutoWeiblich.AutoSize = True
        Me.optBeglAutoWeiblich.ForeColor = System.Drawing.Color.Blue
        Me.optBeglAutoWeiblich.Location = New System.Drawing.Point(121, 3)
        Me.optBeglAutoWeiblich.Name = "optBeglAutoWeiblich"
        Me.optBeglAutoWeiblich.Size = New System.Drawing.Size(104, 19)
        Me.optBeglAutoWeiblich.TabIndex = 8
        Me.optBeglAutoWeiblich.TabStop = True
        Me.optBeglAutoWeiblich.Text = "Rechtsanw&ältin"
        Me.optBeglAutoWeiblich.UseVisualStyleBackColor = True
        '
        'optBeglAutoMann
        '
        Me.optBeglAutoMann.AutoSize = True
        Me.optBeglAutoMann.ForeColor = System.Drawing.Color.Blue
        Me.optBeglAutoMann.Location = New System.Drawing.Point(11, 3)
        Me.optBeglAutoMann.Name = "optBeglAutoMann"
        Me.optBeglAutoMann.Size = New System.Drawing.Size(96, 19)
        Me.optBeglAutoMann.TabIndex = 7
        Me.optBeglAutoMann.TabStop = True
        Me.optBeglAutoMann.Text = "Rechtsanwalt"
        Me.optBeglAutoMann.UseVisualStyleBackColor = True
        '
        'optBeglAutoRechts
        '
        Me.optBeglAutoRechts.AutoSize = True
        Me.optBeglAutoRechts.ForeColor = System.Drawing.Color.Red
        Me.optBeglAutoRechts.Location = New System.Drawing.Point(532, 18)
        Me.optBeglAutoRechts.Name = "optBeglAutoRechts"
        Me.optBeglAutoRechts.Size = New System.Drawing.Size(97, 19)
        Me.optBeglAutoRechts.TabIndex = 4
        Me.optBeglAutoRechts.TabStop = True
        Me.optBeglAutoRechts.Text = "Rechtsb&ündig"
        Me.optBeglAutoRechts.UseVisualStyleBackColor = True
        '
        'optBeglAutoLinks
        '
        Me.optBeglAutoLinks.AutoSize = True
        Me.optBeglAutoLinks.ForeColor = System.Drawing.Color.Red
        Me.optBeglAutoLinks.Location = New System.Drawing.Point(422, 18)
        Me.optBeglAutoLinks.Name = "optBeglAutoLinks"
        Me.optBeglAutoLinks.Size = New System.Drawing.Size(88, 19)
        Me.optBeglAutoLinks.TabIndex = 3
        Me.optBeglAutoLinks.TabStop = True
        Me.optBeglAutoLinks.Text = "&Linksbündig"
        Me.optBeglAutoLinks.UseVisualStyleBackColor = True
        '
        'chkBeglGrau
        '
        Me.chkBeglGrau.AutoSize = True
        Me.chkBeglGrau.BoxTextSpacing = 3
        Me.chkBeglGrau.ForeColor = System.Drawing.Color.Red
        Me.chkBeglGrau.Location = New System.Drawing.Point(274, 42)
        Me.chkBeglGrau.Name = "chkBeglGrau"
        Me.chkBeglGrau.Size = New System.Drawing.Size(115, 19)
        Me.chkBeglGrau.TabIndex = 2
        Me.chkBeglGrau.Text = "Grau hinterlegt"
        Me.chkBeglGrau.UseVisualStyleBackColor = True
        '
        'chkBeglRahm
        '
        Me.chkBeglRahm.AutoSize = True
        Me.chkBeglRahm.BoxTextSpacing = 3
        Me.chkBeglRahm.ForeColor = System.Drawing.Color.Red
        Me.chkBeglRahm.Location = New System.Drawing.Point(7, 42)
        Me.chkBeglRahm.Name = "chkBeglRahm"
        Me.chkBeglRahm.Size = New System.Drawing.Size(213, 19)
        Me.chkBeglRahm.TabIndex = 1
        Me.chkBeglRahm.Text = "Be&glaubigungsvermerk mit Rahmen"
        Me.chkBeglRahm.UseVisualStyleBackColor = True
        '
        'chkBeglAuto
        '
        Me.chkBeglAuto.AutoSize = True
        Me.chkBeglAuto.BoxTextSpacing = 3
        Me.chkBeglAuto.ForeColor = System.Drawing.Color.Red
        Me.chkBeglAuto.Location = New System.Drawing.Point(7, 20)
        Me.chkBeglAuto.Name = "chkBeglAuto"
        Me.chkBeglAuto.Size = New System.Drawing.Size(224, 19)
        Me.chkBeglAuto.TabIndex = 0
        Me.chkBeglAuto.Text = "Aut&omatischer Beglaubigungsvermerk"
        Me.chkBeglAuto.UseVisualStyleBackColor = True
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.GroupBox14)
        Me.TabPage5.Controls.Add(Me.GroupBox13)
        Me.TabPage5.Location = New System.Drawing.Point(4, 22)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New System.Drawing.Size(676, 491)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "Drucken 2"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'GroupBox14
        '
        Me.GroupBox14.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox14.Controls.Add(Me.cmbPrinterFaxN1)
        Me.GroupBox14.Controls.Add(Me.cmbPrinterFaxN55)
        Me.GroupBox14.Controls.Add(Me.chkAutoSpeich)
        Me.GroupBox14.Controls.Add(Me.chkFaxClipbrd)
        Me.GroupBox14.Controls.Add(Me.optFaxT)
        Me.GroupBox14.Controls.Add(Me.optFaxK)
        Me.GroupBox14.Location = New System.Drawing.Point(4, 221)
        Me.GroupBox14.Name = "GroupBox14"
        Me.GroupBox14.Size = New System.Drawing.Size(671, 100)
        Me.GroupBox14.TabIndex = 1
        Me.GroupBox14.TabStop = False
        Me.GroupBox14.Text = "Fax"
        '
        'cmbPrinterFaxN1
        '
        Me.cmbPrinterFaxN1.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbPrinterFaxN1.FormattingEnabled = True
        Me.cmbPrinterFaxN1.Location = New System.Drawing.Point(352, 19)
        Me.cmbPrinterFaxN1.Name = "cmbPrinterFaxN1"
        Me.cmbPrinterFaxN1.Size = New System.Drawing.Size(206, 21)
        Me.cmbPrinterFaxN1.TabIndex = 7
        '
        'cmbPrinterFaxN55
        '
        Me.cmbPrinterFaxN55.AfterEditFindOldEntryInColNr = 0
        Me.cmbPrinterFaxN55.DropDownWidth = 300
        Me.cmbPrinterFaxN55.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbPrinterFaxN55.IntegralHeight = False
        Me.cmbPrinterFaxN55.Location = New System.Drawing.Point(351, 19)
        Me.cmbPrinterFaxN55.Margin = New System.Windows.Forms.Padding(0)
        Me.cmbPrinterFaxN55.Name = "cmbPrinterFaxN55"
        Me.cmbPrinterFaxN55.Size = New System.Drawing.Size(207, 21)
        Me.cmbPrinterFaxN55.TabIndex = 5
        Me.cmbPrinterFaxN55.Visible = False
        '
        'chkAutoSpeich
        '
        Me.chkAutoSpeich.AutoSize = True
        Me.chkAutoSpeich.BoxTextSpacing = 3
        Me.chkAutoSpeich.ForeColor = System.Drawing.Color.Blue
        Me.chkAutoSpeich.Location = New System.Drawing.Point(8, 66)
        Me.chkAutoSpeich.Name = "chkAutoSpeich"
        Me.chkAutoSpeich.Size = New System.Drawing.Size(230, 19)
        Me.chkAutoSpeich.TabIndex = 4
        Me.chkAutoSpeich.Text = "&Automatische Speicherung beim Druck"
        Me.chkAutoSpeich.UseVisualStyleBackColor = True
        '
        'chkFaxClipbrd
        '
        Me.chkFaxClipbrd.AutoSize = True
        Me.chkFaxClipbrd.BoxTextSpacing = 3
        Me.chkFaxClipbrd.ForeColor = System.Drawing.Color.Blue
        Me.chkFaxClipbrd.Location = New System.Drawing.Point(8, 43)
        Me.chkFaxClipbrd.Name = "chkFaxClipbrd"
        Me.chkFaxClipbrd.Size = New System.Drawing.Size(241, 19)
        Me.chkFaxClipbrd.TabIndex = 3
        Me.chkFaxClipbrd.Text = "Faxnummer in &Zwischenablage speichern"
        Me.chkFaxClipbrd.UseVisualStyleBackColor = True
        '
        'optFaxT
        '
        Me.optFaxT.AutoSize = True
        Me.optFaxT.ForeColor = System.Drawing.Color.Blue
        Me.optFaxT.Location = New System.Drawing.Point(249, 20)
        Me.optFaxT.Name = "optFaxT"
        Me.optFaxT.Size = New System.Drawing.Size(80, 19)
        Me.optFaxT.TabIndex = 2
        Me.optFaxT.TabStop = True
        Me.optFaxT.Text = "Fa&xtreiber:"
        Me.optFaxT.UseVisualStyleBackColor = True
        '
        'optFaxK
        '
        Me.optFaxK.AutoSize = True
        Me.optFaxK.ForeColor = System.Drawing.Color.Blue
        Me.optFaxK.Location = New System.Drawing.Point(8, 20)
        Me.optFaxK.Name = "optFaxK"
        Me.optFaxK.Size = New System.Drawing.Size(52, 19)
        Me.optFaxK.TabIndex = 0
        Me.optFaxK.TabStop = True
        Me.optFaxK.Text = "Kei&n"
        Me.optFaxK.UseVisualStyleBackColor = True
        '
        'GroupBox13
        '
        Me.GroupBox13.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox13.Controls.Add(Me.Panel3)
        Me.GroupBox13.Controls.Add(Me.Label14)
        Me.GroupBox13.Controls.Add(Me.XpChkPDFSeitenbereich)
        Me.GroupBox13.Controls.Add(Me.XpPrintProcessor)
        Me.GroupBox13.Controls.Add(Me.chkTextbausteinVW)
        Me.GroupBox13.Controls.Add(Me.chkDDNonlyLast)
        Me.GroupBox13.Controls.Add(Me.chkAnlStrichDuplex)
        Me.GroupBox13.Controls.Add(Me.chkKopienAlt)
        Me.GroupBox13.Controls.Add(Me.optTermin)
        Me.GroupBox13.Controls.Add(Me.optWV)
        Me.GroupBox13.Controls.Add(Me.chkWVöffnen)
        Me.GroupBox13.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox13.Name = "GroupBox13"
        Me.GroupBox13.Size = New System.Drawing.Size(672, 217)
        Me.GroupBox13.TabIndex = 0
        Me.GroupBox13.TabStop = False
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.picInfo)
        Me.Panel3.Controls.Add(Me.optPDF1)
        Me.Panel3.Controls.Add(Me.optPDF0)
        Me.Panel3.Location = New System.Drawing.Point(30, 174)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(603, 27)
        Me.Panel3.TabIndex = 11
        Me.Panel3.Visible = False
        '
        'picInfo
        '
        Me.picInfo.Image = My.Resources.Resources.info
        Me.picInfo.Location = New System.Drawing.Point(379, 3)
        Me.picInfo.Name = "picInfo"
        Me.picInfo.Size = New System.Drawing.Size(18, 18)
        Me.picInfo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picInfo.TabIndex = 2
        Me.picInfo.TabStop = False
        '
        'optPDF1
        '
        Me.optPDF1.AutoSize = True
        Me.optPDF1.Checked = True
        Me.optPDF1.ForeColor = System.Drawing.Color.Red
        Me.optPDF1.Location = New System.Drawing.Point(139, 4)
        Me.optPDF1.Name = "optPDF1"
        Me.optPDF1.Size = New System.Drawing.Size(340, 19)
        Me.optPDF1.TabIndex = 1
        Me.optPDF1.TabStop = True
        Me.optPDF1.Text = "Word-Speicherformat (bessere Druckqualität, ca. doppelte Größe)"
        Me.optPDF1.UseVisualStyleBackColor = True
        '
        'optPDF0
        '
        Me.optPDF0.AutoSize = True
        Me.optPDF0.ForeColor = System.Drawing.Color.Red
        Me.optPDF0.Location = New System.Drawing.Point(4, 4)
        Me.optPDF0.Name = "optPDF0"
        Me.optPDF0.Size = New System.Drawing.Size(102, 19)
        Me.optPDF0.TabIndex = 0
        Me.optPDF0.Text = "Einfaches PDF"
        Me.optPDF0.UseVisualStyleBackColor = True
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.ForeColor = System.Drawing.Color.Red
        Me.Label14.Location = New System.Drawing.Point(14, 157)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(296, 13)
        Me.Label14.TabIndex = 10
        Me.Label14.Text = "PDF-Speicherung in E-Akte PDF/A (ISO 19005-1 kompatibel)"
        '
        'XpChkPDFSeitenbereich
        '
        Me.XpChkPDFSeitenbereich.AutoSize = True
        Me.XpChkPDFSeitenbereich.BoxTextSpacing = 3
        Me.XpChkPDFSeitenbereich.Enabled = False
        Me.XpChkPDFSeitenbereich.ForeColor = System.Drawing.Color.Blue
        Me.XpChkPDFSeitenbereich.Location = New System.Drawing.Point(195, 73)
        Me.XpChkPDFSeitenbereich.Name = "XpChkPDFSeitenbereich"
        Me.XpChkPDFSeitenbereich.Size = New System.Drawing.Size(183, 19)
        Me.XpChkPDFSeitenbereich.TabIndex = 9
        Me.XpChkPDFSeitenbereich.Text = "auf Seitenbereich &vergrößern"
        Me.XpChkPDFSeitenbereich.UseVisualStyleBackColor = True
        Me.XpChkPDFSeitenbereich.Visible = False
        '
        'XpPrintProcessor
        '
        Me.XpPrintProcessor.Controls.Add(Me.XpOptRAPrint)
        Me.XpPrintProcessor.Controls.Add(Me.XpOptWordPrint)
        Me.XpPrintProcessor.Location = New System.Drawing.Point(5, 40)
        Me.XpPrintProcessor.Name = "XpPrintProcessor"
        Me.XpPrintProcessor.Size = New System.Drawing.Size(493, 26)
        Me.XpPrintProcessor.TabIndex = 8
        '
        'XpOptRAPrint
        '
        Me.XpOptRAPrint.AutoSize = True
        Me.XpOptRAPrint.ForeColor = System.Drawing.Color.Blue
        Me.XpOptRAPrint.Location = New System.Drawing.Point(190, 3)
        Me.XpOptRAPrint.Name = "XpOptRAPrint"
        Me.XpOptRAPrint.Size = New System.Drawing.Size(172, 19)
        Me.XpOptRAPrint.TabIndex = 1
        Me.XpOptRAPrint.TabStop = True
        Me.XpOptRAPrint.Text = "&SELVOLIO Druckersteuerung"
        Me.XpOptRAPrint.UseVisualStyleBackColor = True
        '
        'XpOptWordPrint
        '
        Me.XpOptWordPrint.AutoSize = True
        Me.XpOptWordPrint.ForeColor = System.Drawing.Color.Blue
        Me.XpOptWordPrint.Location = New System.Drawing.Point(3, 3)
        Me.XpOptWordPrint.Name = "XpOptWordPrint"
        Me.XpOptWordPrint.Size = New System.Drawing.Size(145, 19)
        Me.XpOptWordPrint.TabIndex = 0
        Me.XpOptWordPrint.TabStop = True
        Me.XpOptWordPrint.Text = "Word &Druckersteuerung"
        Me.XpOptWordPrint.UseVisualStyleBackColor = True
        '
        'chkTextbausteinVW
        '
        Me.chkTextbausteinVW.AutoSize = True
        Me.chkTextbausteinVW.BoxTextSpacing = 3
        Me.chkTextbausteinVW.Enabled = False
        Me.chkTextbausteinVW.ForeColor = System.Drawing.Color.Blue
        Me.chkTextbausteinVW.Location = New System.Drawing.Point(325, 129)
        Me.chkTextbausteinVW.Name = "chkTextbausteinVW"
        Me.chkTextbausteinVW.Size = New System.Drawing.Size(268, 19)
        Me.chkTextbausteinVW.TabIndex = 7
        Me.chkTextbausteinVW.Text = "S&peichermöglichkeit in Textbausteinverwaltung"
        Me.chkTextbausteinVW.UseVisualStyleBackColor = True
        Me.chkTextbausteinVW.Visible = False
        '
        'chkDDNonlyLast
        '
        Me.chkDDNonlyLast.AutoSize = True
        Me.chkDDNonlyLast.BoxTextSpacing = 3
        Me.chkDDNonlyLast.ForeColor = System.Drawing.Color.Red
        Me.chkDDNonlyLast.Location = New System.Drawing.Point(8, 127)
        Me.chkDDNonlyLast.Name = "chkDDNonlyLast"
        Me.chkDDNonlyLast.Size = New System.Drawing.Size(243, 19)
        Me.chkDDNonlyLast.TabIndex = 6
        Me.chkDDNonlyLast.Text = "Dru&ckdateinummer nur auf letzte Abschrift"
        Me.chkDDNonlyLast.UseVisualStyleBackColor = True
        '
        'chkAnlStrichDuplex
        '
        Me.chkAnlStrichDuplex.AutoSize = True
        Me.chkAnlStrichDuplex.BoxTextSpacing = 3
        Me.chkAnlStrichDuplex.ForeColor = System.Drawing.Color.Red
        Me.chkAnlStrichDuplex.Location = New System.Drawing.Point(8, 100)
        Me.chkAnlStrichDuplex.Name = "chkAnlStrichDuplex"
        Me.chkAnlStrichDuplex.Size = New System.Drawing.Size(224, 19)
        Me.chkAnlStrichDuplex.TabIndex = 5
        Me.chkAnlStrichDuplex.Text = "Anlagenstrich bei Duplex am &Heftrand"
        Me.chkAnlStrichDuplex.UseVisualStyleBackColor = True
        '
        'chkKopienAlt
        '
        Me.chkKopienAlt.AutoSize = True
        Me.chkKopienAlt.BoxTextSpacing = 3
        Me.chkKopienAlt.ForeColor = System.Drawing.Color.Blue
        Me.chkKopienAlt.Location = New System.Drawing.Point(8, 73)
        Me.chkKopienAlt.Name = "chkKopienAlt"
        Me.chkKopienAlt.Size = New System.Drawing.Size(157, 19)
        Me.chkKopienAlt.TabIndex = 3
        Me.chkKopienAlt.Text = "&Kopien einzeln drucken"
        Me.chkKopienAlt.UseVisualStyleBackColor = True
        '
        'optTermin
        '
        Me.optTermin.AutoSize = True
        Me.optTermin.ForeColor = System.Drawing.Color.Blue
        Me.optTermin.Location = New System.Drawing.Point(321, 13)
        Me.optTermin.Name = "optTermin"
        Me.optTermin.Size = New System.Drawing.Size(78, 19)
        Me.optTermin.TabIndex = 2
        Me.optTermin.TabStop = True
        Me.optTermin.Text = "T&ermine..."
        Me.optTermin.UseVisualStyleBackColor = True
        '
        'optWV
        '
        Me.optWV.AutoSize = True
        Me.optWV.ForeColor = System.Drawing.Color.Blue
        Me.optWV.Location = New System.Drawing.Point(194, 13)
        Me.optWV.Name = "optWV"
        Me.optWV.Size = New System.Drawing.Size(100, 19)
        Me.optWV.TabIndex = 1
        Me.optWV.TabStop = True
        Me.optWV.Text = "&Wiedervorlage"
        Me.optWV.UseVisualStyleBackColor = True
        '
        'chkWVöffnen
        '
        Me.chkWVöffnen.AutoSize = True
        Me.chkWVöffnen.BoxTextSpacing = 3
        Me.chkWVöffnen.ForeColor = System.Drawing.Color.Blue
        Me.chkWVöffnen.Location = New System.Drawing.Point(8, 13)
        Me.chkWVöffnen.Name = "chkWVöffnen"
        Me.chkWVöffnen.Size = New System.Drawing.Size(156, 19)
        Me.chkWVöffnen.TabIndex = 0
        Me.chkWVöffnen.Text = "Beim Ausdruck &öffnen :"
        Me.chkWVöffnen.UseVisualStyleBackColor = True
        '
        'TabPage6
        '
        Me.TabPage6.Controls.Add(Me.GroupBox17)
        Me.TabPage6.Controls.Add(Me.GroupBox16)
        Me.TabPage6.Location = New System.Drawing.Point(4, 22)
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Size = New System.Drawing.Size(676, 491)
        Me.TabPage6.TabIndex = 5
        Me.TabPage6.Text = "Rechnende Textbausteine"
        Me.TabPage6.UseVisualStyleBackColor = True
        '
        'GroupBox17
        '
        Me.GroupBox17.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox17.Controls.Add(Me.PictureBox1)
        Me.GroupBox17.Controls.Add(Me.chkFehlerDetailliert)
        Me.GroupBox17.Controls.Add(Me.chkFehlerHinweis)
        Me.GroupBox17.Location = New System.Drawing.Point(4, 69)
        Me.GroupBox17.Name = "GroupBox17"
        Me.GroupBox17.Size = New System.Drawing.Size(671, 421)
        Me.GroupBox17.TabIndex = 1
        Me.GroupBox17.TabStop = False
        Me.GroupBox17.Text = "Verhalten bei Ersetzungs- oder Rechenfehlern"
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(262, 200)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(146, 50)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 2
        Me.PictureBox1.TabStop = False
        Me.PictureBox1.Visible = False
        '
        'chkFehlerDetailliert
        '
        Me.chkFehlerDetailliert.AutoSize = True
        Me.chkFehlerDetailliert.BoxTextSpacing = 3
        Me.chkFehlerDetailliert.ForeColor = System.Drawing.Color.Blue
        Me.chkFehlerDetailliert.Location = New System.Drawing.Point(7, 64)
        Me.chkFehlerDetailliert.Name = "chkFehlerDetailliert"
        Me.chkFehlerDetailliert.Size = New System.Drawing.Size(294, 19)
        Me.chkFehlerDetailliert.TabIndex = 1
        Me.chkFehlerDetailliert.Text = "An&weisungen durch  Problembeschreibung  ersetzen"
        Me.chkFehlerDetailliert.UseVisualStyleBackColor = True
        '
        'chkFehlerHinweis
        '
        Me.chkFehlerHinweis.AutoSize = True
        Me.chkFehlerHinweis.BoxTextSpacing = 3
        Me.chkFehlerHinweis.ForeColor = System.Drawing.Color.Blue
        Me.chkFehlerHinweis.Location = New System.Drawing.Point(7, 30)
        Me.chkFehlerHinweis.Name = "chkFehlerHinweis"
        Me.chkFehlerHinweis.Size = New System.Drawing.Size(173, 19)
        Me.chkFehlerHinweis.TabIndex = 0
        Me.chkFehlerHinweis.Text = "&Hinweismeldung ausgeben"
        Me.chkFehlerHinweis.UseVisualStyleBackColor = True
        '
        'GroupBox16
        '
        Me.GroupBox16.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox16.Controls.Add(Me.chkLeerzeichenErsetzen)
        Me.GroupBox16.Location = New System.Drawing.Point(4, 4)
        Me.GroupBox16.Name = "GroupBox16"
        Me.GroupBox16.Size = New System.Drawing.Size(671, 58)
        Me.GroupBox16.TabIndex = 0
        Me.GroupBox16.TabStop = False
        '
        'chkLeerzeichenErsetzen
        '
        Me.chkLeerzeichenErsetzen.AutoSize = True
        Me.chkLeerzeichenErsetzen.BoxTextSpacing = 3
        Me.chkLeerzeichenErsetzen.ForeColor = System.Drawing.Color.Red
        Me.chkLeerzeichenErsetzen.Location = New System.Drawing.Point(7, 20)
        Me.chkLeerzeichenErsetzen.Name = "chkLeerzeichenErsetzen"
        Me.chkLeerzeichenErsetzen.Size = New System.Drawing.Size(404, 19)
        Me.chkLeerzeichenErsetzen.TabIndex = 0
        Me.chkLeerzeichenErsetzen.Text = "U&nsichtbare Rechenanweisungen durch Leerzeichen ersetzen (!e1+e2=e3!)"
        Me.chkLeerzeichenErsetzen.UseVisualStyleBackColor = True
        '
        'StampIt
        '
        Me.StampIt.Location = New System.Drawing.Point(4, 22)
        Me.StampIt.Name = "StampIt"
        Me.StampIt.Size = New System.Drawing.Size(676, 491)
        Me.StampIt.TabIndex = 6
        Me.StampIt.Text = "STAMPIT"
        Me.StampIt.UseVisualStyleBackColor = True
        '
        'EPorto
        '
        Me.EPorto.Controls.Add(Me.GroupBox1)
        Me.EPorto.Controls.Add(Me.GroupBox2)
        Me.EPorto.Location = New System.Drawing.Point(4, 22)
        Me.EPorto.Name = "EPorto"
        Me.EPorto.Size = New System.Drawing.Size(676, 491)
        Me.EPorto.TabIndex = 8
        Me.EPorto.Text = "E-Porto"
        Me.EPorto.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.btnEPortTestLogin)
        Me.GroupBox1.Controls.Add(Me.XpTxtEKennwort)
        Me.GroupBox1.Controls.Add(Me.XpTxtEBenutzer)
        Me.GroupBox1.Controls.Add(Me.Label23)
        Me.GroupBox1.Controls.Add(Me.Label13)
        Me.GroupBox1.Controls.Add(Me.XpChkEPortoAktiv)
        Me.GroupBox1.Controls.Add(Me.XPcmbEPostAuslagen)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.chkEPortoAuslagen)
        Me.GroupBox1.Location = New System.Drawing.Point(2, 244)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(672, 242)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Zusatzfunktionen"
        '
        'btnEPortTestLogin
        '
        Me.btnEPortTestLogin.Location = New System.Drawing.Point(163, 185)
        Me.btnEPortTestLogin.Name = "btnEPortTestLogin"
        Me.btnEPortTestLogin.Size = New System.Drawing.Size(128, 29)
        Me.btnEPortTestLogin.TabIndex = 8
        Me.btnEPortTestLogin.Text = "Test Login"
        Me.btnEPortTestLogin.UseVisualStyleBackColor = True
        Me.btnEPortTestLogin.Visible = False
        '
        'XpTxtEKennwort
        '
        Me.XpTxtEKennwort.Location = New System.Drawing.Point(136, 159)
        Me.XpTxtEKennwort.Name = "XpTxtEKennwort"
        Me.XpTxtEKennwort.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.XpTxtEKennwort.Size = New System.Drawing.Size(189, 20)
        Me.XpTxtEKennwort.TabIndex = 7
        '
        'XpTxtEBenutzer
        '
        Me.XpTxtEBenutzer.Location = New System.Drawing.Point(136, 131)
        Me.XpTxtEBenutzer.Name = "XpTxtEBenutzer"
        Me.XpTxtEBenutzer.Size = New System.Drawing.Size(189, 20)
        Me.XpTxtEBenutzer.TabIndex = 6
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.ForeColor = System.Drawing.Color.Blue
        Me.Label23.Location = New System.Drawing.Point(28, 161)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(55, 13)
        Me.Label23.TabIndex = 5
        Me.Label23.Text = "&Kennwort:"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.ForeColor = System.Drawing.Color.Blue
        Me.Label13.Location = New System.Drawing.Point(27, 133)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(52, 13)
        Me.Label13.TabIndex = 4
        Me.Label13.Text = "B&enutzer:"
        '
        'XpChkEPortoAktiv
        '
        Me.XpChkEPortoAktiv.AutoSize = True
        Me.XpChkEPortoAktiv.BoxTextSpacing = 3
        Me.XpChkEPortoAktiv.Enabled = False
        Me.XpChkEPortoAktiv.ForeColor = System.Drawing.Color.Blue
        Me.XpChkEPortoAktiv.Location = New System.Drawing.Point(10, 103)
        Me.XpChkEPortoAktiv.Name = "XpChkEPortoAktiv"
        Me.XpChkEPortoAktiv.Size = New System.Drawing.Size(137, 19)
        Me.XpChkEPortoAktiv.TabIndex = 3
        Me.XpChkEPortoAktiv.Text = "E-Porto &verwenden"
        Me.XpChkEPortoAktiv.UseVisualStyleBackColor = True
        '
        'XPcmbEPostAuslagen
        '
        Me.XPcmbEPostAuslagen.AfterEditFindOldEntryInColNr = 0
        Me.XPcmbEPostAuslagen.DropDownWidth = 300
        Me.XPcmbEPostAuslagen.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.XPcmbEPostAuslagen.IntegralHeight = False
        Me.XPcmbEPostAuslagen.Location = New System.Drawing.Point(136, 55)
        Me.XPcmbEPostAuslagen.Margin = New System.Windows.Forms.Padding(0)
        Me.XPcmbEPostAuslagen.Name = "XPcmbEPostAuslagen"
        Me.XPcmbEPostAuslagen.Size = New System.Drawing.Size(189, 21)
        Me.XPcmbEPostAuslagen.TabIndex = 2
        Me.XPcmbEPostAuslagen.Ziffernwahl = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.ForeColor = System.Drawing.Color.Blue
        Me.Label8.Location = New System.Drawing.Point(27, 59)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(55, 13)
        Me.Label8.TabIndex = 1
        Me.Label8.Text = "Kostenart:"
        '
        'chkEPortoAuslagen
        '
        Me.chkEPortoAuslagen.AutoSize = True
        Me.chkEPortoAuslagen.BoxTextSpacing = 3
        Me.chkEPortoAuslagen.ForeColor = System.Drawing.Color.Blue
        Me.chkEPortoAuslagen.Location = New System.Drawing.Point(10, 32)
        Me.chkEPortoAuslagen.Name = "chkEPortoAuslagen"
        Me.chkEPortoAuslagen.Size = New System.Drawing.Size(209, 19)
        Me.chkEPortoAuslagen.TabIndex = 0
        Me.chkEPortoAuslagen.Text = "&Postauslagen automatisch buchen"
        Me.chkEPortoAuslagen.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.lblEPorto6)
        Me.GroupBox2.Controls.Add(Me.Label24)
        Me.GroupBox2.Controls.Add(Me.lblEPorto5)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.XpCmbEPortoStd)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.lblEPorto4)
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Controls.Add(Me.lblEPorto3)
        Me.GroupBox2.Controls.Add(Me.Label11)
        Me.GroupBox2.Controls.Add(Me.lblEPorto2)
        Me.GroupBox2.Controls.Add(Me.Label12)
        Me.GroupBox2.Controls.Add(Me.lblEPorto0)
        Me.GroupBox2.Controls.Add(Me.Label22)
        Me.GroupBox2.Location = New System.Drawing.Point(2, 3)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(672, 235)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Aktuelle Werte"
        '
        'lblEPorto6
        '
        Me.lblEPorto6.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblEPorto6.Location = New System.Drawing.Point(403, 208)
        Me.lblEPorto6.Name = "lblEPorto6"
        Me.lblEPorto6.ReadOnly = True
        Me.lblEPorto6.Size = New System.Drawing.Size(167, 13)
        Me.lblEPorto6.TabIndex = 15
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(313, 208)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(63, 13)
        Me.Label24.TabIndex = 14
        Me.Label24.Text = "Portokasse:"
        '
        'lblEPorto5
        '
        Me.lblEPorto5.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblEPorto5.Location = New System.Drawing.Point(136, 208)
        Me.lblEPorto5.Name = "lblEPorto5"
        Me.lblEPorto5.ReadOnly = True
        Me.lblEPorto5.Size = New System.Drawing.Size(167, 13)
        Me.lblEPorto5.TabIndex = 13
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(7, 208)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(51, 13)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "Preisliste:"
        '
        'XpCmbEPortoStd
        '
        Me.XpCmbEPortoStd.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.XpCmbEPortoStd.FormattingEnabled = True
        Me.XpCmbEPortoStd.Location = New System.Drawing.Point(136, 176)
        Me.XpCmbEPortoStd.Name = "XpCmbEPortoStd"
        Me.XpCmbEPortoStd.Size = New System.Drawing.Size(167, 21)
        Me.XpCmbEPortoStd.TabIndex = 11
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(7, 179)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(76, 13)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Voreinstellung:"
        '
        'lblEPorto4
        '
        Me.lblEPorto4.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblEPorto4.Location = New System.Drawing.Point(136, 110)
        Me.lblEPorto4.Multiline = True
        Me.lblEPorto4.Name = "lblEPorto4"
        Me.lblEPorto4.ReadOnly = True
        Me.lblEPorto4.Size = New System.Drawing.Size(336, 56)
        Me.lblEPorto4.TabIndex = 9
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(7, 110)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(75, 13)
        Me.Label10.TabIndex = 8
        Me.Label10.Text = "Beschreibung:"
        '
        'lblEPorto3
        '
        Me.lblEPorto3.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblEPorto3.Location = New System.Drawing.Point(136, 79)
        Me.lblEPorto3.Name = "lblEPorto3"
        Me.lblEPorto3.ReadOnly = True
        Me.lblEPorto3.Size = New System.Drawing.Size(167, 13)
        Me.lblEPorto3.TabIndex = 7
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(7, 79)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(49, 13)
        Me.Label11.TabIndex = 6
        Me.Label11.Text = "Vermerk:"
        '
        'lblEPorto2
        '
        Me.lblEPorto2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblEPorto2.Location = New System.Drawing.Point(136, 48)
        Me.lblEPorto2.Name = "lblEPorto2"
        Me.lblEPorto2.ReadOnly = True
        Me.lblEPorto2.Size = New System.Drawing.Size(167, 13)
        Me.lblEPorto2.TabIndex = 5
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(7, 48)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(61, 13)
        Me.Label12.TabIndex = 4
        Me.Label12.Text = "Produkt ID:"
        '
        'lblEPorto0
        '
        Me.lblEPorto0.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblEPorto0.Location = New System.Drawing.Point(136, 19)
        Me.lblEPorto0.Name = "lblEPorto0"
        Me.lblEPorto0.ReadOnly = True
        Me.lblEPorto0.Size = New System.Drawing.Size(167, 13)
        Me.lblEPorto0.TabIndex = 2
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(7, 20)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(63, 13)
        Me.Label22.TabIndex = 0
        Me.Label22.Text = "Preis/Porto:"
        '
        'TabPage7
        '
        Me.TabPage7.Controls.Add(Me.GrpPDFAusgabe)
        Me.TabPage7.Controls.Add(Me.GrpPrintProcessor)
        Me.TabPage7.Controls.Add(Me.GrpBarcode)
        Me.TabPage7.Controls.Add(Me.chkTextspeicherLöschen)
        Me.TabPage7.Location = New System.Drawing.Point(4, 22)
        Me.TabPage7.Name = "TabPage7"
        Me.TabPage7.Size = New System.Drawing.Size(676, 491)
        Me.TabPage7.TabIndex = 7
        Me.TabPage7.Text = "Einstellungen"
        Me.TabPage7.UseVisualStyleBackColor = True
        '
        'GrpPDFAusgabe
        '
        Me.GrpPDFAusgabe.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GrpPDFAusgabe.Controls.Add(Me.radGhostlib)
        Me.GrpPDFAusgabe.Controls.Add(Me.radXPDF)
        Me.GrpPDFAusgabe.Controls.Add(Me.radPDFExchange)
        Me.GrpPDFAusgabe.Location = New System.Drawing.Point(6, 153)
        Me.GrpPDFAusgabe.Name = "GrpPDFAusgabe"
        Me.GrpPDFAusgabe.Size = New System.Drawing.Size(662, 51)
        Me.GrpPDFAusgabe.TabIndex = 3
        Me.GrpPDFAusgabe.TabStop = False
        Me.GrpPDFAusgabe.Text = "PDF-Druckausgabe"
        '
        'radGhostlib
        '
        Me.radGhostlib.AutoSize = True
        Me.radGhostlib.ForeColor = System.Drawing.Color.Red
        Me.radGhostlib.Location = New System.Drawing.Point(206, 19)
        Me.radGhostlib.Name = "radGhostlib"
        Me.radGhostlib.Size = New System.Drawing.Size(63, 17)
        Me.radGhostlib.TabIndex = 2
        Me.radGhostlib.Text = "Ghostlib"
        Me.radGhostlib.UseVisualStyleBackColor = True
        '
        'radXPDF
        '
        Me.radXPDF.AutoSize = True
        Me.radXPDF.ForeColor = System.Drawing.Color.Red
        Me.radXPDF.Location = New System.Drawing.Point(135, 19)
        Me.radXPDF.Name = "radXPDF"
        Me.radXPDF.Size = New System.Drawing.Size(53, 17)
        Me.radXPDF.TabIndex = 1
        Me.radXPDF.Text = "XPDF"
        Me.radXPDF.UseVisualStyleBackColor = True
        '
        'radPDFExchange
        '
        Me.radPDFExchange.AutoSize = True
        Me.radPDFExchange.Checked = True
        Me.radPDFExchange.ForeColor = System.Drawing.Color.Red
        Me.radPDFExchange.Location = New System.Drawing.Point(6, 19)
        Me.radPDFExchange.Name = "radPDFExchange"
        Me.radPDFExchange.Size = New System.Drawing.Size(109, 17)
        Me.radPDFExchange.TabIndex = 0
        Me.radPDFExchange.TabStop = True
        Me.radPDFExchange.Text = "PDFTron (default)"
        Me.radPDFExchange.UseVisualStyleBackColor = True
        '
        'GrpPrintProcessor
        '
        Me.GrpPrintProcessor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GrpPrintProcessor.Controls.Add(Me.chkDruckerCache)
        Me.GrpPrintProcessor.Controls.Add(Me.radStandardPrintProcessor)
        Me.GrpPrintProcessor.Controls.Add(Me.radExtendedPrintProcessor)
        Me.GrpPrintProcessor.Location = New System.Drawing.Point(6, 96)
        Me.GrpPrintProcessor.Name = "GrpPrintProcessor"
        Me.GrpPrintProcessor.Size = New System.Drawing.Size(662, 51)
        Me.GrpPrintProcessor.TabIndex = 2
        Me.GrpPrintProcessor.TabStop = False
        Me.GrpPrintProcessor.Text = "Druckendialog"
        '
        'chkDruckerCache
        '
        Me.chkDruckerCache.AutoSize = True
        Me.chkDruckerCache.BoxTextSpacing = 3
        Me.chkDruckerCache.ForeColor = System.Drawing.Color.Blue
        Me.chkDruckerCache.Location = New System.Drawing.Point(407, 20)
        Me.chkDruckerCache.Name = "chkDruckerCache"
        Me.chkDruckerCache.Size = New System.Drawing.Size(192, 19)
        Me.chkDruckerCache.TabIndex = 2
        Me.chkDruckerCache.Text = "DruckerInfo-Cache verwenden"
        Me.chkDruckerCache.UseVisualStyleBackColor = True
        '
        'radStandardPrintProcessor
        '
        Me.radStandardPrintProcessor.AutoSize = True
        Me.radStandardPrintProcessor.ForeColor = System.Drawing.Color.Blue
        Me.radStandardPrintProcessor.Location = New System.Drawing.Point(6, 19)
        Me.radStandardPrintProcessor.Name = "radStandardPrintProcessor"
        Me.radStandardPrintProcessor.Size = New System.Drawing.Size(103, 17)
        Me.radStandardPrintProcessor.TabIndex = 0
        Me.radStandardPrintProcessor.TabStop = True
        Me.radStandardPrintProcessor.Text = "Druckendialog 2"
        Me.radStandardPrintProcessor.UseVisualStyleBackColor = True
        '
        'radExtendedPrintProcessor
        '
        Me.radExtendedPrintProcessor.AutoSize = True
        Me.radExtendedPrintProcessor.ForeColor = System.Drawing.Color.Blue
        Me.radExtendedPrintProcessor.Location = New System.Drawing.Point(199, 19)
        Me.radExtendedPrintProcessor.Name = "radExtendedPrintProcessor"
        Me.radExtendedPrintProcessor.Size = New System.Drawing.Size(103, 17)
        Me.radExtendedPrintProcessor.TabIndex = 1
        Me.radExtendedPrintProcessor.TabStop = True
        Me.radExtendedPrintProcessor.Text = "Druckendialog 3"
        Me.radExtendedPrintProcessor.UseVisualStyleBackColor = True
        '
        'GrpBarcode
        '
        Me.GrpBarcode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GrpBarcode.Controls.Add(Me.xpCode128)
        Me.GrpBarcode.Controls.Add(Me.xpCode39)
        Me.GrpBarcode.Location = New System.Drawing.Point(6, 41)
        Me.GrpBarcode.Name = "GrpBarcode"
        Me.GrpBarcode.Size = New System.Drawing.Size(662, 49)
        Me.GrpBarcode.TabIndex = 1
        Me.GrpBarcode.TabStop = False
        Me.GrpBarcode.Text = "Barcode-Format"
        '
        'xpCode128
        '
        Me.xpCode128.AutoSize = True
        Me.xpCode128.ForeColor = System.Drawing.Color.Blue
        Me.xpCode128.Location = New System.Drawing.Point(6, 19)
        Me.xpCode128.Name = "xpCode128"
        Me.xpCode128.Size = New System.Drawing.Size(77, 19)
        Me.xpCode128.TabIndex = 0
        Me.xpCode128.Text = "Code 128"
        Me.xpCode128.UseVisualStyleBackColor = True
        '
        'xpCode39
        '
        Me.xpCode39.AutoSize = True
        Me.xpCode39.ForeColor = System.Drawing.Color.Blue
        Me.xpCode39.Location = New System.Drawing.Point(135, 19)
        Me.xpCode39.Name = "xpCode39"
        Me.xpCode39.Size = New System.Drawing.Size(71, 19)
        Me.xpCode39.TabIndex = 1
        Me.xpCode39.Text = "Code 39"
        Me.xpCode39.UseVisualStyleBackColor = True
        '
        'chkTextspeicherLöschen
        '
        Me.chkTextspeicherLöschen.AutoSize = True
        Me.chkTextspeicherLöschen.BoxTextSpacing = 3
        Me.chkTextspeicherLöschen.ForeColor = System.Drawing.Color.Blue
        Me.chkTextspeicherLöschen.Location = New System.Drawing.Point(6, 18)
        Me.chkTextspeicherLöschen.Name = "chkTextspeicherLöschen"
        Me.chkTextspeicherLöschen.Size = New System.Drawing.Size(217, 19)
        Me.chkTextspeicherLöschen.TabIndex = 0
        Me.chkTextspeicherLöschen.Text = "Textspeicher löschen mit #-Funktion"
        Me.chkTextspeicherLöschen.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(5, 68)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(39, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Label3"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'XpCheckButton5
        '
        Me.XpCheckButton5.AutoSize = True
        Me.XpCheckButton5.BoxTextSpacing = 3
        Me.XpCheckButton5.Location = New System.Drawing.Point(6, 44)
        Me.XpCheckButton5.Name = "XpCheckButton5"
        Me.XpCheckButton5.Size = New System.Drawing.Size(423, 17)
        Me.XpCheckButton5.TabIndex = 1
        Me.XpCheckButton5.Text = "Tastaturkürzel mit Alt&Gr nutzen (Änderung wird erst nach Winword-Neustart wirksa" &
    "m)"
        Me.XpCheckButton5.UseVisualStyleBackColor = True
        '
        'XpCheckButton4
        '
        Me.XpCheckButton4.AutoSize = True
        Me.XpCheckButton4.BoxTextSpacing = 3
        Me.XpCheckButton4.Location = New System.Drawing.Point(6, 20)
        Me.XpCheckButton4.Name = "XpCheckButton4"
        Me.XpCheckButton4.Size = New System.Drawing.Size(196, 17)
        Me.XpCheckButton4.TabIndex = 0
        Me.XpCheckButton4.Text = "DictaNet Pla&yer mit Winword starten"
        Me.XpCheckButton4.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.Color.Blue
        Me.Label2.Location = New System.Drawing.Point(124, 95)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(238, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "mm vom linken Rand positionieren (Standard: 12)"
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(78, 91)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(42, 20)
        Me.TextBox1.TabIndex = 4
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.Color.Blue
        Me.Label1.Location = New System.Drawing.Point(8, 95)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(71, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "&Anlagenstrich"
        '
        'XpRadioButton6
        '
        Me.XpRadioButton6.AutoSize = True
        Me.XpRadioButton6.ForeColor = System.Drawing.Color.Blue
        Me.XpRadioButton6.Location = New System.Drawing.Point(7, 68)
        Me.XpRadioButton6.Name = "XpRadioButton6"
        Me.XpRadioButton6.Size = New System.Drawing.Size(222, 17)
        Me.XpRadioButton6.TabIndex = 2
        Me.XpRadioButton6.TabStop = True
        Me.XpRadioButton6.Text = "Textbaustein mit Formatierungen einfügen"
        Me.XpRadioButton6.UseVisualStyleBackColor = True
        '
        'XpRadioButton5
        '
        Me.XpRadioButton5.AutoSize = True
        Me.XpRadioButton5.ForeColor = System.Drawing.Color.Blue
        Me.XpRadioButton5.Location = New System.Drawing.Point(7, 44)
        Me.XpRadioButton5.Name = "XpRadioButton5"
        Me.XpRadioButton5.Size = New System.Drawing.Size(288, 17)
        Me.XpRadioButton5.TabIndex = 1
        Me.XpRadioButton5.TabStop = True
        Me.XpRadioButton5.Text = "Textbaustein mit Schriftart und Formatierungen einfügen"
        Me.XpRadioButton5.UseVisualStyleBackColor = True
        '
        'XpRadioButton4
        '
        Me.XpRadioButton4.AutoSize = True
        Me.XpRadioButton4.ForeColor = System.Drawing.Color.Blue
        Me.XpRadioButton4.Location = New System.Drawing.Point(7, 21)
        Me.XpRadioButton4.Name = "XpRadioButton4"
        Me.XpRadioButton4.Size = New System.Drawing.Size(357, 17)
        Me.XpRadioButton4.TabIndex = 0
        Me.XpRadioButton4.TabStop = True
        Me.XpRadioButton4.Text = "Textbaustein einf&ügen ohne Übernahme Schriftart und Formatierungen"
        Me.XpRadioButton4.UseVisualStyleBackColor = True
        '
        'XpCheckButton3
        '
        Me.XpCheckButton3.AutoSize = True
        Me.XpCheckButton3.BoxTextSpacing = 3
        Me.XpCheckButton3.ForeColor = System.Drawing.Color.Red
        Me.XpCheckButton3.Location = New System.Drawing.Point(7, 68)
        Me.XpCheckButton3.Name = "XpCheckButton3"
        Me.XpCheckButton3.Size = New System.Drawing.Size(215, 17)
        Me.XpCheckButton3.TabIndex = 2
        Me.XpCheckButton3.Text = "&Einzeiliger Adressaufruf mit Betreffzeilen "
        Me.XpCheckButton3.UseVisualStyleBackColor = True
        '
        'XpCheckButton2
        '
        Me.XpCheckButton2.AutoSize = True
        Me.XpCheckButton2.BoxTextSpacing = 3
        Me.XpCheckButton2.ForeColor = System.Drawing.Color.Blue
        Me.XpCheckButton2.Location = New System.Drawing.Point(7, 44)
        Me.XpCheckButton2.Name = "XpCheckButton2"
        Me.XpCheckButton2.Size = New System.Drawing.Size(178, 17)
        Me.XpCheckButton2.TabIndex = 1
        Me.XpCheckButton2.Text = "&Vertretungsverhältnis im Rubrum"
        Me.XpCheckButton2.UseVisualStyleBackColor = True
        '
        'XpCheckButton1
        '
        Me.XpCheckButton1.AutoSize = True
        Me.XpCheckButton1.BoxTextSpacing = 3
        Me.XpCheckButton1.ForeColor = System.Drawing.Color.Blue
        Me.XpCheckButton1.Location = New System.Drawing.Point(7, 20)
        Me.XpCheckButton1.Name = "XpCheckButton1"
        Me.XpCheckButton1.Size = New System.Drawing.Size(175, 17)
        Me.XpCheckButton1.TabIndex = 0
        Me.XpCheckButton1.Text = "Sto&ppstellenmodus automatisch"
        Me.XpCheckButton1.UseVisualStyleBackColor = True
        '
        'XpRadioButton3
        '
        Me.XpRadioButton3.AutoSize = True
        Me.XpRadioButton3.ForeColor = System.Drawing.Color.Blue
        Me.XpRadioButton3.Location = New System.Drawing.Point(355, 19)
        Me.XpRadioButton3.Name = "XpRadioButton3"
        Me.XpRadioButton3.Size = New System.Drawing.Size(62, 17)
        Me.XpRadioButton3.TabIndex = 2
        Me.XpRadioButton3.TabStop = True
        Me.XpRadioButton3.Text = "*.DOCX"
        Me.XpRadioButton3.UseVisualStyleBackColor = True
        '
        'XpRadioButton2
        '
        Me.XpRadioButton2.AutoSize = True
        Me.XpRadioButton2.ForeColor = System.Drawing.Color.Blue
        Me.XpRadioButton2.Location = New System.Drawing.Point(159, 20)
        Me.XpRadioButton2.Name = "XpRadioButton2"
        Me.XpRadioButton2.Size = New System.Drawing.Size(190, 17)
        Me.XpRadioButton2.TabIndex = 1
        Me.XpRadioButton2.TabStop = True
        Me.XpRadioButton2.Text = "*.D&OC  (Winword-Dokumentformat)"
        Me.XpRadioButton2.UseVisualStyleBackColor = True
        '
        'XpRadioButton1
        '
        Me.XpRadioButton1.AutoSize = True
        Me.XpRadioButton1.ForeColor = System.Drawing.Color.Blue
        Me.XpRadioButton1.Location = New System.Drawing.Point(7, 20)
        Me.XpRadioButton1.Name = "XpRadioButton1"
        Me.XpRadioButton1.Size = New System.Drawing.Size(146, 17)
        Me.XpRadioButton1.TabIndex = 0
        Me.XpRadioButton1.TabStop = True
        Me.XpRadioButton1.Text = "*.RT&F  (Rich Text Format)"
        Me.XpRadioButton1.UseVisualStyleBackColor = True
        '
        'ToolTip2
        '
        Me.ToolTip2.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.ToolTip2.ToolTipTitle = "Qualität"
        '
        'ToolTip3
        '
        Me.ToolTip3.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.ToolTip3.ToolTipTitle = "Qualität"
        '
        'frmWordOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(686, 585)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.XpToolBar1)
        Me.Controls.Add(Me.XpsAbschluss1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmWordOptions"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Einstellungen Textverarbeitung MS-Word"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.XPFraA2.ResumeLayout(False)
        Me.XPFraA2.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        CType(Me.picVorlageInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XPFraA1.ResumeLayout(False)
        Me.XPFraA1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage3.ResumeLayout(False)
        Me.GroupBox9.ResumeLayout(False)
        Me.GroupBox9.PerformLayout()
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.grpPrintMenu.ResumeLayout(False)
        Me.grpPrintMenu.PerformLayout()
        Me.GroupBox12.ResumeLayout(False)
        Me.GroupBox12.PerformLayout()
        Me.GroupBox11.ResumeLayout(False)
        Me.GroupBox10.ResumeLayout(False)
        Me.GroupBox10.PerformLayout()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.TabPage5.ResumeLayout(False)
        Me.GroupBox14.ResumeLayout(False)
        Me.GroupBox14.PerformLayout()
        Me.GroupBox13.ResumeLayout(False)
        Me.GroupBox13.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        CType(Me.picInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XpPrintProcessor.ResumeLayout(False)
        Me.XpPrintProcessor.PerformLayout()
        Me.TabPage6.ResumeLayout(False)
        Me.GroupBox17.ResumeLayout(False)
        Me.GroupBox17.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox16.ResumeLayout(False)
        Me.GroupBox16.PerformLayout()
        Me.EPorto.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.TabPage7.ResumeLayout(False)
        Me.TabPage7.PerformLayout()
        Me.GrpPDFAusgabe.ResumeLayout(False)
        Me.GrpPDFAusgabe.PerformLayout()
        Me.GrpPrintProcessor.ResumeLayout(False)
        Me.GrpPrintProcessor.PerformLayout()
        Me.GrpBarcode.ResumeLayout(False)
        Me.GrpBarcode.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
