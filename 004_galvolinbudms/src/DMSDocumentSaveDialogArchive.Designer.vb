Partial Class DMSDocumentSaveDialogArchive
    Inherits galvolin.ui.XPForm

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim theWeg1 As galvolin.bu.dms.Data.CDKSWeg = New galvolin.bu.dms.Data.CDKSWeg()
        Dim TheDKSValueObject As galvolin.bu.dms.Data.CDKSVonAnValue = New galvolin.bu.dms.Data.CDKSVonAnValue()
        Dim TheKuerzel As galvolin.bu.dms.Data.CDKSKuerzel = New galvolin.bu.dms.Data.CDKSKuerzel()
        Dim TheRichtung As galvolin.bu.dms.Data.CDKSRichtung = New galvolin.bu.dms.Data.CDKSRichtung()
        Dim theWeg As galvolin.bu.dms.Data.CDKSWeg = New galvolin.bu.dms.Data.CDKSWeg()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DMSDocumentSaveDialogArchive))
        Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss()
        Me.FlowLayoutPanel3 = New System.Windows.Forms.FlowLayoutPanel()
        Me.chkDateiErsetzen = New galvolin.ui.XPCheckButton()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.panelDokStatus = New System.Windows.Forms.Panel()
        Me.cmbDokStatus = New galvolin.bu.dms.ui.DMSDocumentBearbeitungsstatus2()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblDKSVonAn = New System.Windows.Forms.Label()
        Me.fraSpeichern = New System.Windows.Forms.Panel()
        Me.pnlNotiz = New System.Windows.Forms.Panel()
        Me.KurzbriefNotiz1 = New galvolin.bu.dms.ui.KurzbriefNotiz()
        Me.pnlAttachments = New System.Windows.Forms.Panel()
        Me.lblBetreffEMail = New System.Windows.Forms.Label()
        Me.chkBetreffEmail = New galvolin.ui.XPCheckButton()
        Me.grdAttachments = New System.Windows.Forms.DataGridView()
        Me.clmSelected = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.clmBemerkung = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmEingangsstempel = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.lblEMailAnhang = New System.Windows.Forms.Label()
        Me.pnlEingangStempel = New System.Windows.Forms.TableLayoutPanel()
        Me.lblEingangsStempel = New System.Windows.Forms.Label()
        Me.chkEingangsStempel = New galvolin.ui.XPCheckButton()
        Me.lblEingDatum = New System.Windows.Forms.Label()
        Me.xpEingDatum = New galvolin.ui.XPDatum()
        Me.lblVorschauBtn = New System.Windows.Forms.Label()
        Me.lblFRWFStempel = New System.Windows.Forms.Label()
        Me.pnlFolders = New System.Windows.Forms.Panel()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.EaTreeCombo1 = New galvolin.bu.dms.ui.EATreeCombo()
        Me.pnlOCR = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmbScanSaveFormat = New galvolin.ui.XPComboSimple()
        Me.lblUnterordner = New System.Windows.Forms.Label()
        Me.pnlRubrik = New System.Windows.Forms.Panel()
        Me.CmbDKSWeg1 = New galvolin.bu.dms.ui.cmbDKSWeg()
        Me.lblDKSVersandWeg = New System.Windows.Forms.Label()
        Me.cmbRubrik = New galvolin.ui.XPComfo()
        Me.lblRubrik = New System.Windows.Forms.Label()
        Me.pnlSchlagwort = New System.Windows.Forms.Panel()
        Me.cmbSchlagwort = New galvolin.ui.XPComfo()
        Me.lblSchlagwort = New System.Windows.Forms.Label()
        Me.pnlAkte = New System.Windows.Forms.Panel()
        Me.CtrlDKSVonAn1 = New galvolin.bu.dms.ui.ctrlDKSVonAn()
        Me.AbsenderEmpfaenger1 = New galvolin.bu.dms.ui.AbsenderEmpfaengerV2()
        Me.FlowLayoutPanel4 = New System.Windows.Forms.FlowLayoutPanel()
        Me.lblAkte = New System.Windows.Forms.Label()
        Me.chkSaveEAkte = New galvolin.bu.dms.ui.GraphicalCheckbox()
        Me.DatumControl1 = New galvolin.ui.XPDatum()
        Me.cmbBemerkung = New galvolin.ui.XPComfo()
        Me.AktNummer = New galvolin.stm.ui.XPAktenNr()
        Me.lblDatum = New System.Windows.Forms.Label()
        Me.lblAbsenderEmpf = New System.Windows.Forms.Label()
        Me.lblBemerkung = New System.Windows.Forms.Label()
        Me.lblAktenKurzBez = New System.Windows.Forms.Label()
        Me.pnlUseMailSubject = New System.Windows.Forms.Panel()
        Me.chkUseEMailSubject = New galvolin.ui.XPCheckButton()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.fraPrintControls = New System.Windows.Forms.Panel()
        Me.flowPanelMail = New System.Windows.Forms.Panel()
        Me.chkEMailDelete = New galvolin.ui.XPCheckButton()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.chkPrintDocuments = New galvolin.ui.XPCheckButton()
        Me.chkPrintOptions = New galvolin.ui.XPCheckButton()
        Me.lblPostkorb = New System.Windows.Forms.Label()
        Me.pnlSofortNachricht = New System.Windows.Forms.Panel()
        Me.chkSofortnachricht = New galvolin.ui.XPCheckButton()
        Me.picSofortNachricht = New System.Windows.Forms.PictureBox()
        Me.chkWebAkte = New galvolin.ui.XPCheckButton()
        Me.fraSpeichernZusatz = New System.Windows.Forms.Panel()
        Me.pnlPostAndWebAkte = New System.Windows.Forms.FlowLayoutPanel()
        Me.pnlPostkorb = New System.Windows.Forms.Panel()
        Me.cmbBenutzer = New galvolin.bu.dms.ui.MultiSelectionControl()
        Me.pnlGoMandantApp = New System.Windows.Forms.TableLayoutPanel()
        Me.chkSendAnGoMandantApp = New galvolin.ui.XPCheckButton()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.pnlWebAkte = New System.Windows.Forms.TableLayoutPanel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.pnlEMandantenAkte = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlEMandantenAkteIN = New System.Windows.Forms.Panel()
        Me.chkEMandantenAkte = New galvolin.ui.XPCheckButton()
        Me.lblEMandantenAkte1 = New System.Windows.Forms.Label()
        Me.pnlRABox = New System.Windows.Forms.Panel()
        Me.flowpnlRABox = New System.Windows.Forms.TableLayoutPanel()
        Me.chkRABoxNachrichten = New galvolin.ui.XPCheckButton()
        Me.chkRABoxOthers = New galvolin.ui.XPCheckButton()
        Me.RABoxDestinations = New galvolin.bu.dms.ui.MultiSelectionControl()
        Me.chkSaveRABox = New galvolin.bu.dms.ui.GraphicalCheckbox()
        Me.frameRABox = New System.Windows.Forms.Panel()
        Me.tmrTipOfTheDay = New System.Windows.Forms.Timer(Me.components)
        Me.DataGridViewCheckBoxColumn1 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pnlTblVerfNotWV = New System.Windows.Forms.TableLayoutPanel()
        Me.lblAddVerfuegung = New System.Windows.Forms.Label()
        Me.lblAddNotiz = New System.Windows.Forms.Label()
        Me.lblCallWiedervorlage = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.XpsAbschluss1.SuspendLayout()
        Me.FlowLayoutPanel3.SuspendLayout()
        Me.panelDokStatus.SuspendLayout()
        Me.fraSpeichern.SuspendLayout()
        Me.pnlNotiz.SuspendLayout()
        Me.pnlAttachments.SuspendLayout()
        CType(Me.grdAttachments, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlEingangStempel.SuspendLayout()
        Me.pnlFolders.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.pnlOCR.SuspendLayout()
        Me.pnlRubrik.SuspendLayout()
        Me.pnlSchlagwort.SuspendLayout()
        Me.pnlAkte.SuspendLayout()
        Me.FlowLayoutPanel4.SuspendLayout()
        Me.pnlUseMailSubject.SuspendLayout()
        Me.fraPrintControls.SuspendLayout()
        Me.flowPanelMail.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.pnlSofortNachricht.SuspendLayout()
        CType(Me.picSofortNachricht, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraSpeichernZusatz.SuspendLayout()
        Me.pnlPostAndWebAkte.SuspendLayout()
        Me.pnlPostkorb.SuspendLayout()
        Me.pnlGoMandantApp.SuspendLayout()
        Me.pnlWebAkte.SuspendLayout()
        Me.pnlEMandantenAkte.SuspendLayout()
        Me.pnlEMandantenAkteIN.SuspendLayout()
        Me.pnlRABox.SuspendLayout()
        Me.flowpnlRABox.SuspendLayout()
        Me.frameRABox.SuspendLayout()
        Me.pnlTblVerfNotWV.SuspendLayout()
        Me.SuspendLayout()
        '
        'XpsAbschluss1
        '
        Me.XpsAbschluss1.BackColor = System.Drawing.Color.White
        Me.XpsAbschluss1.ButtonOKEnabled = False
        Me.XpsAbschluss1.CausesValidation = False
        Me.XpsAbschluss1.Controls.Add(Me.FlowLayoutPanel3)
        Me.XpsAbschluss1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.XpsAbschluss1.Location = New System.Drawing.Point(1, 917)
        Me.XpsAbschluss1.Name = "XpsAbschluss1"
        Me.XpsAbschluss1.Size = New System.Drawing.Size(925, 35)
        Me.XpsAbschluss1.TabIndex = 6
        Me.XpsAbschluss1.TabStop = False
        Me.XpsAbschluss1.Text = "XpsAbschluss1"
        '
        'FlowLayoutPanel3
        '
        Me.FlowLayoutPanel3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FlowLayoutPanel3.Controls.Add(Me.chkDateiErsetzen)
        Me.FlowLayoutPanel3.Controls.Add(Me.lblInfo)
        Me.FlowLayoutPanel3.Location = New System.Drawing.Point(3, 2)
        Me.FlowLayoutPanel3.Name = "FlowLayoutPanel3"
        Me.FlowLayoutPanel3.Size = New System.Drawing.Size(281, 34)
        Me.FlowLayoutPanel3.TabIndex = 75
        Me.FlowLayoutPanel3.WrapContents = False
        '
        'chkDateiErsetzen
        '
        Me.chkDateiErsetzen.AutoSize = True
        Me.chkDateiErsetzen.BoxTextSpacing = 3
        Me.chkDateiErsetzen.Checked = True
        Me.chkDateiErsetzen.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDateiErsetzen.Enabled = False
        Me.chkDateiErsetzen.Location = New System.Drawing.Point(8, 7)
        Me.chkDateiErsetzen.Margin = New System.Windows.Forms.Padding(8, 7, 3, 3)
        Me.chkDateiErsetzen.Name = "chkDateiErsetzen"
        Me.chkDateiErsetzen.Size = New System.Drawing.Size(243, 23)
        Me.chkDateiErsetzen.TabIndex = 0
        Me.chkDateiErsetzen.Text = "vorhandene Datei &überschreiben?"
        Me.chkDateiErsetzen.UseVisualStyleBackColor = True
        Me.chkDateiErsetzen.Visible = False
        '
        'lblInfo
        '
        Me.lblInfo.AutoSize = True
        Me.lblInfo.ForeColor = System.Drawing.Color.Red
        Me.lblInfo.Location = New System.Drawing.Point(257, 7)
        Me.lblInfo.Margin = New System.Windows.Forms.Padding(3, 7, 3, 3)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(46, 17)
        Me.lblInfo.TabIndex = 1
        Me.lblInfo.Text = "Label1"
        Me.lblInfo.Visible = False
        '
        'panelDokStatus
        '
        Me.panelDokStatus.AutoSize = True
        Me.panelDokStatus.Controls.Add(Me.cmbDokStatus)
        Me.panelDokStatus.Controls.Add(Me.Label1)
        Me.panelDokStatus.Dock = System.Windows.Forms.DockStyle.Top
        Me.panelDokStatus.Location = New System.Drawing.Point(3, 593)
        Me.panelDokStatus.Margin = New System.Windows.Forms.Padding(0)
        Me.panelDokStatus.Name = "panelDokStatus"
        Me.panelDokStatus.Size = New System.Drawing.Size(919, 30)
        Me.panelDokStatus.TabIndex = 7
        '
        'cmbDokStatus
        '
        Me.cmbDokStatus.DokumentBearbeitungStatus = TDMSBearbeitungStatus.Unbekannt
        Me.cmbDokStatus.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbDokStatus.ItemHeight = 20
        Me.cmbDokStatus.Location = New System.Drawing.Point(275, 3)
        Me.cmbDokStatus.Margin = New System.Windows.Forms.Padding(0)
        Me.cmbDokStatus.Name = "cmbDokStatus"
        Me.cmbDokStatus.Size = New System.Drawing.Size(332, 27)
        Me.cmbDokStatus.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(4, 8)
        Me.Label1.Margin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(123, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Dokumenten Status:"
        '
        'lblDKSVonAn
        '
        Me.lblDKSVonAn.AutoSize = True
        Me.lblDKSVonAn.Location = New System.Drawing.Point(4, 35)
        Me.lblDKSVonAn.Name = "lblDKSVonAn"
        Me.lblDKSVonAn.Size = New System.Drawing.Size(154, 17)
        Me.lblDKSVonAn.TabIndex = 7
        Me.lblDKSVonAn.Text = "Dokumentenkennzeichen:"
        '
        'fraSpeichern
        '
        Me.fraSpeichern.AutoSize = True
        Me.fraSpeichern.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.fraSpeichern.Controls.Add(Me.panelDokStatus)
        Me.fraSpeichern.Controls.Add(Me.pnlNotiz)
        Me.fraSpeichern.Controls.Add(Me.pnlAttachments)
        Me.fraSpeichern.Controls.Add(Me.pnlEingangStempel)
        Me.fraSpeichern.Controls.Add(Me.pnlFolders)
        Me.fraSpeichern.Controls.Add(Me.pnlRubrik)
        Me.fraSpeichern.Controls.Add(Me.pnlSchlagwort)
        Me.fraSpeichern.Controls.Add(Me.pnlAkte)
        Me.fraSpeichern.Dock = System.Windows.Forms.DockStyle.Top
        Me.fraSpeichern.Location = New System.Drawing.Point(1, 31)
        Me.fraSpeichern.Margin = New System.Windows.Forms.Padding(0, 0, 0, 2)
        Me.fraSpeichern.Name = "fraSpeichern"
        Me.fraSpeichern.Padding = New System.Windows.Forms.Padding(3, 6, 3, 0)
        Me.fraSpeichern.Size = New System.Drawing.Size(925, 623)
        Me.fraSpeichern.TabIndex = 0
        '
        'pnlNotiz
        '
        Me.pnlNotiz.BackColor = System.Drawing.Color.Transparent
        Me.pnlNotiz.Controls.Add(Me.KurzbriefNotiz1)
        Me.pnlNotiz.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlNotiz.Location = New System.Drawing.Point(3, 420)
        Me.pnlNotiz.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlNotiz.Name = "pnlNotiz"
        Me.pnlNotiz.Size = New System.Drawing.Size(919, 173)
        Me.pnlNotiz.TabIndex = 6
        '
        'KurzbriefNotiz1
        '
        Me.KurzbriefNotiz1.Akte = ""
        Me.KurzbriefNotiz1.AutoSize = True
        Me.KurzbriefNotiz1.BackColor = System.Drawing.Color.Transparent
        Me.KurzbriefNotiz1.EditLeftPos = 273
        Me.KurzbriefNotiz1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.KurzbriefNotiz1.Location = New System.Drawing.Point(2, 0)
        Me.KurzbriefNotiz1.Margin = New System.Windows.Forms.Padding(0)
        Me.KurzbriefNotiz1.Name = "KurzbriefNotiz1"
        Me.KurzbriefNotiz1.Size = New System.Drawing.Size(906, 172)
        Me.KurzbriefNotiz1.TabIndex = 0
        '
        'pnlAttachments
        '
        Me.pnlAttachments.AutoSize = True
        Me.pnlAttachments.Controls.Add(Me.lblBetreffEMail)
        Me.pnlAttachments.Controls.Add(Me.chkBetreffEmail)
        Me.pnlAttachments.Controls.Add(Me.grdAttachments)
        Me.pnlAttachments.Controls.Add(Me.lblEMailAnhang)
        Me.pnlAttachments.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlAttachments.Location = New System.Drawing.Point(3, 282)
        Me.pnlAttachments.Margin = New System.Windows.Forms.Padding(1)
        Me.pnlAttachments.Name = "pnlAttachments"
        Me.pnlAttachments.Padding = New System.Windows.Forms.Padding(0, 3, 0, 1)
        Me.pnlAttachments.Size = New System.Drawing.Size(919, 138)
        Me.pnlAttachments.TabIndex = 5
        '
        'lblBetreffEMail
        '
        Me.lblBetreffEMail.AutoSize = True
        Me.lblBetreffEMail.Location = New System.Drawing.Point(4, 118)
        Me.lblBetreffEMail.Name = "lblBetreffEMail"
        Me.lblBetreffEMail.Size = New System.Drawing.Size(90, 17)
        Me.lblBetreffEMail.TabIndex = 2
        Me.lblBetreffEMail.Text = "Betreff &E-Mail:"
        '
        'chkBetreffEmail
        '
        Me.chkBetreffEmail.BoxTextSpacing = 3
        Me.chkBetreffEmail.Location = New System.Drawing.Point(275, 118)
        Me.chkBetreffEmail.Name = "chkBetreffEmail"
        Me.chkBetreffEmail.Size = New System.Drawing.Size(17, 16)
        Me.chkBetreffEmail.TabIndex = 3
        Me.chkBetreffEmail.UseVisualStyleBackColor = True
        '
        'grdAttachments
        '
        Me.grdAttachments.AllowUserToAddRows = False
        Me.grdAttachments.AllowUserToDeleteRows = False
        Me.grdAttachments.AllowUserToResizeColumns = False
        Me.grdAttachments.AllowUserToResizeRows = False
        Me.grdAttachments.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.grdAttachments.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.grdAttachments.BackgroundColor = System.Drawing.Color.White
        Me.grdAttachments.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.grdAttachments.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.grdAttachments.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdAttachments.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.grdAttachments.ColumnHeadersHeight = 26
        Me.grdAttachments.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.grdAttachments.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.clmSelected, Me.clmBemerkung, Me.clmEingangsstempel})
        Me.grdAttachments.Cursor = System.Windows.Forms.Cursors.Default
        Me.grdAttachments.Location = New System.Drawing.Point(275, 6)
        Me.grdAttachments.Margin = New System.Windows.Forms.Padding(2, 2, 0, 2)
        Me.grdAttachments.MultiSelect = False
        Me.grdAttachments.Name = "grdAttachments"
        Me.grdAttachments.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        Me.grdAttachments.RowHeadersVisible = False
        Me.grdAttachments.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.grdAttachments.RowTemplate.Height = 20
        Me.grdAttachments.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.grdAttachments.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdAttachments.Size = New System.Drawing.Size(620, 106)
        Me.grdAttachments.StandardTab = True
        Me.grdAttachments.TabIndex = 1
        '
        'clmSelected
        '
        Me.clmSelected.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.clmSelected.FillWeight = 10.15228!
        Me.clmSelected.HeaderText = "Auswahl"
        Me.clmSelected.MinimumWidth = 10
        Me.clmSelected.Name = "clmSelected"
        Me.clmSelected.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.clmSelected.Width = 61
        '
        'clmBemerkung
        '
        Me.clmBemerkung.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.clmBemerkung.FillWeight = 189.8477!
        Me.clmBemerkung.HeaderText = "Bemerkung"
        Me.clmBemerkung.Name = "clmBemerkung"
        Me.clmBemerkung.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.clmBemerkung.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'clmEingangsstempel
        '
        Me.clmEingangsstempel.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.clmEingangsstempel.HeaderText = "Eingangsstempel"
        Me.clmEingangsstempel.Name = "clmEingangsstempel"
        Me.clmEingangsstempel.Width = 113
        '
        'lblEMailAnhang
        '
        Me.lblEMailAnhang.AutoSize = True
        Me.lblEMailAnhang.Location = New System.Drawing.Point(4, 9)
        Me.lblEMailAnhang.Name = "lblEMailAnhang"
        Me.lblEMailAnhang.Size = New System.Drawing.Size(108, 17)
        Me.lblEMailAnhang.TabIndex = 0
        Me.lblEMailAnhang.Text = "E-Mail/ Anh&änge:"
        '
        'pnlEingangStempel
        '
        Me.pnlEingangStempel.ColumnCount = 7
        Me.pnlEingangStempel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 273.0!))
        Me.pnlEingangStempel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.pnlEingangStempel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.pnlEingangStempel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 105.0!))
        Me.pnlEingangStempel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.pnlEingangStempel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 180.0!))
        Me.pnlEingangStempel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 175.0!))
        Me.pnlEingangStempel.Controls.Add(Me.lblEingangsStempel, 0, 0)
        Me.pnlEingangStempel.Controls.Add(Me.chkEingangsStempel, 1, 0)
        Me.pnlEingangStempel.Controls.Add(Me.lblEingDatum, 2, 0)
        Me.pnlEingangStempel.Controls.Add(Me.xpEingDatum, 3, 0)
        Me.pnlEingangStempel.Controls.Add(Me.lblVorschauBtn, 6, 0)
        Me.pnlEingangStempel.Controls.Add(Me.lblFRWFStempel, 5, 0)
        Me.pnlEingangStempel.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlEingangStempel.Location = New System.Drawing.Point(3, 246)
        Me.pnlEingangStempel.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlEingangStempel.Name = "pnlEingangStempel"
        Me.pnlEingangStempel.Padding = New System.Windows.Forms.Padding(0, 4, 0, 4)
        Me.pnlEingangStempel.RowCount = 1
        Me.pnlEingangStempel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
        Me.pnlEingangStempel.Size = New System.Drawing.Size(919, 36)
        Me.pnlEingangStempel.TabIndex = 4
        '
        'lblEingangsStempel
        '
        Me.lblEingangsStempel.AutoSize = True
        Me.lblEingangsStempel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblEingangsStempel.Location = New System.Drawing.Point(3, 4)
        Me.lblEingangsStempel.Name = "lblEingangsStempel"
        Me.lblEingangsStempel.Size = New System.Drawing.Size(267, 28)
        Me.lblEingangsStempel.TabIndex = 0
        Me.lblEingangsStempel.Text = "Eingangsstempel:"
        Me.lblEingangsStempel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkEingangsStempel
        '
        Me.chkEingangsStempel.AutoSize = True
        Me.chkEingangsStempel.BoxTextSpacing = 3
        Me.chkEingangsStempel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkEingangsStempel.Location = New System.Drawing.Point(275, 4)
        Me.chkEingangsStempel.Margin = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.chkEingangsStempel.Name = "chkEingangsStempel"
        Me.chkEingangsStempel.Size = New System.Drawing.Size(148, 28)
        Me.chkEingangsStempel.TabIndex = 1
        Me.chkEingangsStempel.Text = "       Eingangsdatum:"
        Me.chkEingangsStempel.UseVisualStyleBackColor = True
        '
        'lblEingDatum
        '
        Me.lblEingDatum.AutoSize = True
        Me.lblEingDatum.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblEingDatum.Location = New System.Drawing.Point(426, 4)
        Me.lblEingDatum.Margin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.lblEingDatum.Name = "lblEingDatum"
        Me.lblEingDatum.Size = New System.Drawing.Size(7, 28)
        Me.lblEingDatum.TabIndex = 2
        Me.lblEingDatum.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'xpEingDatum
        '
        Me.xpEingDatum.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.xpEingDatum.Dock = System.Windows.Forms.DockStyle.Fill
        Me.xpEingDatum.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.xpEingDatum.Location = New System.Drawing.Point(436, 5)
        Me.xpEingDatum.Margin = New System.Windows.Forms.Padding(3, 1, 0, 0)
        Me.xpEingDatum.MinDate = New Date(1950, 1, 1, 0, 0, 0, 0)
        Me.xpEingDatum.Name = "xpEingDatum"
        Me.xpEingDatum.Size = New System.Drawing.Size(102, 25)
        Me.xpEingDatum.TabIndex = 3
        '
        'lblVorschauBtn
        '
        Me.lblVorschauBtn.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblVorschauBtn.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblVorschauBtn.Dock = System.Windows.Forms.DockStyle.Right
        Me.lblVorschauBtn.Location = New System.Drawing.Point(790, 4)
        Me.lblVorschauBtn.Margin = New System.Windows.Forms.Padding(3, 0, 29, 0)
        Me.lblVorschauBtn.Name = "lblVorschauBtn"
        Me.lblVorschauBtn.Size = New System.Drawing.Size(100, 28)
        Me.lblVorschauBtn.TabIndex = 4
        Me.lblVorschauBtn.Text = "Vorschau"
        Me.lblVorschauBtn.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblFRWFStempel
        '
        Me.lblFRWFStempel.AutoSize = True
        Me.lblFRWFStempel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblFRWFStempel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblFRWFStempel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblFRWFStempel.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFRWFStempel.Location = New System.Drawing.Point(567, 4)
        Me.lblFRWFStempel.Name = "lblFRWFStempel"
        Me.lblFRWFStempel.Size = New System.Drawing.Size(174, 28)
        Me.lblFRWFStempel.TabIndex = 5
        Me.lblFRWFStempel.Text = "Fristen/Wiedervorlagen"
        Me.lblFRWFStempel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlFolders
        '
        Me.pnlFolders.AutoSize = True
        Me.pnlFolders.Controls.Add(Me.FlowLayoutPanel1)
        Me.pnlFolders.Controls.Add(Me.lblUnterordner)
        Me.pnlFolders.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlFolders.Location = New System.Drawing.Point(3, 217)
        Me.pnlFolders.Margin = New System.Windows.Forms.Padding(1)
        Me.pnlFolders.Name = "pnlFolders"
        Me.pnlFolders.Padding = New System.Windows.Forms.Padding(0, 1, 0, 0)
        Me.pnlFolders.Size = New System.Drawing.Size(919, 29)
        Me.pnlFolders.TabIndex = 3
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FlowLayoutPanel1.Controls.Add(Me.EaTreeCombo1)
        Me.FlowLayoutPanel1.Controls.Add(Me.pnlOCR)
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(275, 1)
        Me.FlowLayoutPanel1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 2)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(637, 26)
        Me.FlowLayoutPanel1.TabIndex = 1
        '
        'EaTreeCombo1
        '
        Me.EaTreeCombo1.Akte = ""
        Me.EaTreeCombo1.BackColor = System.Drawing.Color.White
        Me.EaTreeCombo1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EaTreeCombo1.ItemHeight = 20
        Me.EaTreeCombo1.Location = New System.Drawing.Point(0, 0)
        Me.EaTreeCombo1.Margin = New System.Windows.Forms.Padding(0)
        Me.EaTreeCombo1.MinimumSize = New System.Drawing.Size(60, 21)
        Me.EaTreeCombo1.Name = "EaTreeCombo1"
        Me.EaTreeCombo1.SelectedID = ""
        Me.EaTreeCombo1.Size = New System.Drawing.Size(309, 26)
        Me.EaTreeCombo1.TabIndex = 0
        '
        'pnlOCR
        '
        Me.pnlOCR.Controls.Add(Me.Label2)
        Me.pnlOCR.Controls.Add(Me.cmbScanSaveFormat)
        Me.pnlOCR.Location = New System.Drawing.Point(309, 0)
        Me.pnlOCR.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlOCR.Name = "pnlOCR"
        Me.pnlOCR.Size = New System.Drawing.Size(315, 26)
        Me.pnlOCR.TabIndex = 1
        Me.pnlOCR.Visible = False
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(93, 3)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 17)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Speicherformat:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbScanSaveFormat
        '
        Me.cmbScanSaveFormat.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbScanSaveFormat.BackColor = System.Drawing.Color.White
        Me.cmbScanSaveFormat.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.cmbScanSaveFormat.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbScanSaveFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbScanSaveFormat.FormattingEnabled = True
        Me.cmbScanSaveFormat.Location = New System.Drawing.Point(210, 0)
        Me.cmbScanSaveFormat.Margin = New System.Windows.Forms.Padding(0)
        Me.cmbScanSaveFormat.Name = "cmbScanSaveFormat"
        Me.cmbScanSaveFormat.Size = New System.Drawing.Size(100, 26)
        Me.cmbScanSaveFormat.TabIndex = 1
        Me.cmbScanSaveFormat.Visible = False
        '
        'lblUnterordner
        '
        Me.lblUnterordner.AutoSize = True
        Me.lblUnterordner.Location = New System.Drawing.Point(4, 5)
        Me.lblUnterordner.Name = "lblUnterordner"
        Me.lblUnterordner.Size = New System.Drawing.Size(83, 17)
        Me.lblUnterordner.TabIndex = 0
        Me.lblUnterordner.Text = "&Unterordner:"
        '
        'pnlRubrik
        '
        Me.pnlRubrik.AutoSize = True
        Me.pnlRubrik.Controls.Add(Me.CmbDKSWeg1)
        Me.pnlRubrik.Controls.Add(Me.lblDKSVersandWeg)
        Me.pnlRubrik.Controls.Add(Me.cmbRubrik)
        Me.pnlRubrik.Controls.Add(Me.lblRubrik)
        Me.pnlRubrik.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlRubrik.Location = New System.Drawing.Point(3, 152)
        Me.pnlRubrik.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlRubrik.Name = "pnlRubrik"
        Me.pnlRubrik.Padding = New System.Windows.Forms.Padding(0, 2, 0, 1)
        Me.pnlRubrik.Size = New System.Drawing.Size(919, 65)
        Me.pnlRubrik.TabIndex = 2
        '
        'CmbDKSWeg1
        '
        Me.CmbDKSWeg1.BackColor = System.Drawing.Color.Transparent
        Me.CmbDKSWeg1.Location = New System.Drawing.Point(275, 35)
        Me.CmbDKSWeg1.Name = "CmbDKSWeg1"
        Me.CmbDKSWeg1.Size = New System.Drawing.Size(309, 26)
        Me.CmbDKSWeg1.TabIndex = 3
        theWeg1.TheDisplayBackColor = System.Drawing.Color.White
        theWeg1.TheDisplayForeColor = System.Drawing.Color.Black
        theWeg1.TheValue = TEnumDKSWeg.Keine
        Me.CmbDKSWeg1.TheDKSValueObject = theWeg1
        Me.CmbDKSWeg1.TheDKSWeg = TEnumDKSWeg.Keine
        Me.CmbDKSWeg1.TheDKSWegAsString = "#"
        '
        'lblDKSVersandWeg
        '
        Me.lblDKSVersandWeg.AutoSize = True
        Me.lblDKSVersandWeg.Location = New System.Drawing.Point(3, 41)
        Me.lblDKSVersandWeg.Name = "lblDKSVersandWeg"
        Me.lblDKSVersandWeg.Size = New System.Drawing.Size(82, 17)
        Me.lblDKSVersandWeg.TabIndex = 2
        Me.lblDKSVersandWeg.Text = "Versandweg:"
        '
        'cmbRubrik
        '
        Me.cmbRubrik.AfterEditFindOldEntryInColNr = 0
        Me.cmbRubrik.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbRubrik.BackColor = System.Drawing.Color.White
        Me.cmbRubrik.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.cmbRubrik.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRubrik.DropDownWidth = 300
        Me.cmbRubrik.ErsterEintragLeer = True
        Me.cmbRubrik.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbRubrik.IntegralHeight = False
        Me.cmbRubrik.Location = New System.Drawing.Point(275, 4)
        Me.cmbRubrik.Margin = New System.Windows.Forms.Padding(0)
        Me.cmbRubrik.Maske = Global.galvolin.common.contracts.XPMasken.Dokument_Rubrik
        Me.cmbRubrik.Name = "cmbRubrik"
        Me.cmbRubrik.Size = New System.Drawing.Size(637, 26)
        Me.cmbRubrik.TabIndex = 1
        Me.cmbRubrik.TabStopButton = False
        '
        'lblRubrik
        '
        Me.lblRubrik.AutoSize = True
        Me.lblRubrik.Location = New System.Drawing.Point(4, 9)
        Me.lblRubrik.Name = "lblRubrik"
        Me.lblRubrik.Size = New System.Drawing.Size(48, 17)
        Me.lblRubrik.TabIndex = 0
        Me.lblRubrik.Text = "&Rubrik:"
        '
        'pnlSchlagwort
        '
        Me.pnlSchlagwort.AutoSize = True
        Me.pnlSchlagwort.Controls.Add(Me.cmbSchlagwort)
        Me.pnlSchlagwort.Controls.Add(Me.lblSchlagwort)
        Me.pnlSchlagwort.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlSchlagwort.Location = New System.Drawing.Point(3, 123)
        Me.pnlSchlagwort.Margin = New System.Windows.Forms.Padding(1)
        Me.pnlSchlagwort.Name = "pnlSchlagwort"
        Me.pnlSchlagwort.Padding = New System.Windows.Forms.Padding(0, 1, 0, 0)
        Me.pnlSchlagwort.Size = New System.Drawing.Size(919, 29)
        Me.pnlSchlagwort.TabIndex = 1
        '
        'cmbSchlagwort
        '
        Me.cmbSchlagwort.AfterEditFindOldEntryInColNr = 0
        Me.cmbSchlagwort.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbSchlagwort.BackColor = System.Drawing.Color.White
        Me.cmbSchlagwort.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.cmbSchlagwort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSchlagwort.DropDownWidth = 300
        Me.cmbSchlagwort.ErsterEintragLeer = True
        Me.cmbSchlagwort.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbSchlagwort.IntegralHeight = False
        Me.cmbSchlagwort.Location = New System.Drawing.Point(275, 3)
        Me.cmbSchlagwort.Margin = New System.Windows.Forms.Padding(0)
        Me.cmbSchlagwort.Maske = Global.galvolin.common.contracts.XPMasken.Schlagwort
        Me.cmbSchlagwort.Name = "cmbSchlagwort"
        Me.cmbSchlagwort.Size = New System.Drawing.Size(637, 26)
        Me.cmbSchlagwort.TabIndex = 1
        Me.cmbSchlagwort.TabStopButton = False
        '
        'lblSchlagwort
        '
        Me.lblSchlagwort.AutoSize = True
        Me.lblSchlagwort.Location = New System.Drawing.Point(4, 8)
        Me.lblSchlagwort.Name = "lblSchlagwort"
        Me.lblSchlagwort.Size = New System.Drawing.Size(75, 17)
        Me.lblSchlagwort.TabIndex = 0
        Me.lblSchlagwort.Text = "Schla&gwort:"
        '
        'pnlAkte
        '
        Me.pnlAkte.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnlAkte.BackColor = System.Drawing.Color.Transparent
        Me.pnlAkte.Controls.Add(Me.CtrlDKSVonAn1)
        Me.pnlAkte.Controls.Add(Me.lblDKSVonAn)
        Me.pnlAkte.Controls.Add(Me.FlowLayoutPanel4)
        Me.pnlAkte.Controls.Add(Me.AbsenderEmpfaenger1)
        Me.pnlAkte.Controls.Add(Me.DatumControl1)
        Me.pnlAkte.Controls.Add(Me.cmbBemerkung)
        Me.pnlAkte.Controls.Add(Me.AktNummer)
        Me.pnlAkte.Controls.Add(Me.lblDatum)
        Me.pnlAkte.Controls.Add(Me.lblAbsenderEmpf)
        Me.pnlAkte.Controls.Add(Me.lblBemerkung)
        Me.pnlAkte.Controls.Add(Me.lblAktenKurzBez)
        Me.pnlAkte.Controls.Add(Me.pnlUseMailSubject)
        Me.pnlAkte.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlAkte.Location = New System.Drawing.Point(3, 6)
        Me.pnlAkte.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlAkte.Name = "pnlAkte"
        Me.pnlAkte.Size = New System.Drawing.Size(919, 117)
        Me.pnlAkte.TabIndex = 0
        '
        'CtrlDKSVonAn1
        '
        Me.CtrlDKSVonAn1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CtrlDKSVonAn1.BackColor = System.Drawing.Color.Transparent
        Me.CtrlDKSVonAn1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.CtrlDKSVonAn1.DKSDirectionLock = False
        Me.CtrlDKSVonAn1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CtrlDKSVonAn1.ItemHeight = 20
        Me.CtrlDKSVonAn1.Location = New System.Drawing.Point(275, 30)
        Me.CtrlDKSVonAn1.Margin = New System.Windows.Forms.Padding(0)
        Me.CtrlDKSVonAn1.Name = "CtrlDKSVonAn1"
        Me.CtrlDKSVonAn1.NOWegSupport = True
        Me.CtrlDKSVonAn1.Size = New System.Drawing.Size(637, 26)
        Me.CtrlDKSVonAn1.TabIndex = 8
        Me.CtrlDKSVonAn1.TheAbsenderEmpfaenger = Nothing
        Me.CtrlDKSVonAn1.TheAbsenderEmpfaengerV2 = Me.AbsenderEmpfaenger1
        Me.CtrlDKSVonAn1.TheDKSKeyEx = "#;$;@"
        TheDKSValueObject.TheDisplayBackColor = System.Drawing.Color.White
        TheDKSValueObject.TheDisplayForeColor = System.Drawing.Color.Black
        TheKuerzel.TheDisplayBackColor = System.Drawing.Color.White
        TheKuerzel.TheDisplayForeColor = System.Drawing.Color.Black
        TheKuerzel.TheValue = ""
        TheDKSValueObject.TheKuerzel = TheKuerzel
        TheRichtung.TheDisplayBackColor = System.Drawing.Color.White
        TheRichtung.TheDisplayForeColor = System.Drawing.Color.Black
        TheRichtung.TheValue = EingangAusgangModi.NichtInitialisiert
        TheDKSValueObject.TheRichtung = TheRichtung
        TheDKSValueObject.TheValue = "#;$;@"
        theWeg.TheDisplayBackColor = System.Drawing.Color.White
        theWeg.TheDisplayForeColor = System.Drawing.Color.Black
        theWeg.TheValue = TEnumDKSWeg.Keine
        TheDKSValueObject.TheWeg = theWeg
        Me.CtrlDKSVonAn1.TheDKSValueObject = TheDKSValueObject
        '
        'AbsenderEmpfaenger1
        '
        Me.AbsenderEmpfaenger1.Akte = Nothing
        Me.AbsenderEmpfaenger1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AbsenderEmpfaenger1.BackColor = System.Drawing.Color.White
        Me.AbsenderEmpfaenger1.DefaultEingangAusgangMode = galvolin.bu.dms.ui.AbsenderEmpfaenger.EingangAusgangKombiModi.Ausgang
        Me.AbsenderEmpfaenger1.DefaultEmpfaengerArt = CType(-1, EmpfaengerArt)
        Me.AbsenderEmpfaenger1.DoNotCallDoEvents = False
        Me.AbsenderEmpfaenger1.EingangAusgangModi = CType(((galvolin.bu.dms.ui.AbsenderEmpfaenger.EingangAusgangKombiModi.Eingang Or galvolin.bu.dms.ui.AbsenderEmpfaenger.EingangAusgangKombiModi.Ausgang) _
            Or galvolin.bu.dms.ui.AbsenderEmpfaenger.EingangAusgangKombiModi.Keine), galvolin.bu.dms.ui.AbsenderEmpfaenger.EingangAusgangKombiModi)
        Me.AbsenderEmpfaenger1.ItemHeight = 20
        Me.AbsenderEmpfaenger1.ListIndex = -1
        Me.AbsenderEmpfaenger1.Location = New System.Drawing.Point(275, 60)
        Me.AbsenderEmpfaenger1.Margin = New System.Windows.Forms.Padding(4)
        Me.AbsenderEmpfaenger1.Name = "AbsenderEmpfaenger1"
        Me.AbsenderEmpfaenger1.NODKSSupport = True
        Me.AbsenderEmpfaenger1.SelectedEmpfaengerArt = CType(-1, EmpfaengerArt)
        Me.AbsenderEmpfaenger1.Size = New System.Drawing.Size(614, 26)
        Me.AbsenderEmpfaenger1.Style = galvolin.ui.XPCombo.enumComboStyle.cmbStyleCombo
        Me.AbsenderEmpfaenger1.TabIndex = 10
        Me.AbsenderEmpfaenger1.TheDKSKeyEx = "#;$;@"
        '
        'FlowLayoutPanel4
        '
        Me.FlowLayoutPanel4.AutoSize = True
        Me.FlowLayoutPanel4.Controls.Add(Me.lblAkte)
        Me.FlowLayoutPanel4.Controls.Add(Me.chkSaveEAkte)
        Me.FlowLayoutPanel4.Location = New System.Drawing.Point(0, 0)
        Me.FlowLayoutPanel4.Margin = New System.Windows.Forms.Padding(0)
        Me.FlowLayoutPanel4.Name = "FlowLayoutPanel4"
        Me.FlowLayoutPanel4.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.FlowLayoutPanel4.Size = New System.Drawing.Size(140, 26)
        Me.FlowLayoutPanel4.TabIndex = 13
        '
        'lblAkte
        '
        Me.lblAkte.AutoSize = True
        Me.lblAkte.Location = New System.Drawing.Point(4, 3)
        Me.lblAkte.Margin = New System.Windows.Forms.Padding(4, 0, 3, 0)
        Me.lblAkte.Name = "lblAkte"
        Me.lblAkte.Size = New System.Drawing.Size(36, 17)
        Me.lblAkte.TabIndex = 0
        Me.lblAkte.Text = "&Akte:"
        '
        'chkSaveEAkte
        '
        Me.chkSaveEAkte.AutoSize = True
        Me.chkSaveEAkte.BoxTextSpacing = 3
        Me.chkSaveEAkte.Checked = True
        Me.chkSaveEAkte.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSaveEAkte.FlatAppearance.BorderSize = 0
        Me.chkSaveEAkte.FlatAppearance.CheckedBackColor = System.Drawing.Color.Transparent
        Me.chkSaveEAkte.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Transparent
        Me.chkSaveEAkte.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.chkSaveEAkte.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.chkSaveEAkte.ImageKey = "EON"
        Me.chkSaveEAkte.Location = New System.Drawing.Point(49, 3)
        Me.chkSaveEAkte.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.chkSaveEAkte.Name = "chkSaveEAkte"
        Me.chkSaveEAkte.Size = New System.Drawing.Size(87, 23)
        Me.chkSaveEAkte.TabIndex = 1
        Me.chkSaveEAkte.Text = "E-&Akte:"
        Me.chkSaveEAkte.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.chkSaveEAkte.UseVisualStyleBackColor = True
        Me.chkSaveEAkte.Visible = False
        '
        'DatumControl1
        '
        Me.DatumControl1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DatumControl1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.DatumControl1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DatumControl1.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DatumControl1.Location = New System.Drawing.Point(789, 1)
        Me.DatumControl1.MinDate = New Date(1950, 1, 1, 0, 0, 0, 0)
        Me.DatumControl1.Name = "DatumControl1"
        Me.DatumControl1.Size = New System.Drawing.Size(100, 25)
        Me.DatumControl1.TabIndex = 5
        Me.DatumControl1.Value = New Date(2009, 12, 2, 0, 0, 0, 0)
        '
        'cmbBemerkung
        '
        Me.cmbBemerkung.AfterEditFindOldEntryInColNr = 0
        Me.cmbBemerkung.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbBemerkung.BackColor = System.Drawing.Color.White
        Me.cmbBemerkung.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.cmbBemerkung.DropDownWidth = 300
        Me.cmbBemerkung.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbBemerkung.IntegralHeight = False
        Me.cmbBemerkung.Location = New System.Drawing.Point(275, 90)
        Me.cmbBemerkung.Margin = New System.Windows.Forms.Padding(0)
        Me.cmbBemerkung.Maske = Global.galvolin.common.contracts.XPMasken.Rueckspracheart
        Me.cmbBemerkung.Name = "cmbBemerkung"
        Me.cmbBemerkung.Size = New System.Drawing.Size(637, 26)
        Me.cmbBemerkung.TabIndex = 12
        Me.cmbBemerkung.TabStopButton = False
        '
        'AktNummer
        '
        Me.AktNummer.AbgelegtZulaessig = True
        Me.AktNummer.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.AktNummer.LabelWidth = 100
        Me.AktNummer.Location = New System.Drawing.Point(275, 0)
        Me.AktNummer.MinimumSize = New System.Drawing.Size(81, 20)
        Me.AktNummer.Name = "AktNummer"
        Me.AktNummer.Padding = New System.Windows.Forms.Padding(0, 0, 2, 0)
        Me.AktNummer.Size = New System.Drawing.Size(145, 26)
        Me.AktNummer.TabIndex = 2
        '
        'lblDatum
        '
        Me.lblDatum.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDatum.AutoSize = True
        Me.lblDatum.Location = New System.Drawing.Point(736, 5)
        Me.lblDatum.Name = "lblDatum"
        Me.lblDatum.Size = New System.Drawing.Size(49, 17)
        Me.lblDatum.TabIndex = 4
        Me.lblDatum.Text = "D&atum:"
        '
        'lblAbsenderEmpf
        '
        Me.lblAbsenderEmpf.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lblAbsenderEmpf.AutoSize = True
        Me.lblAbsenderEmpf.Location = New System.Drawing.Point(4, 65)
        Me.lblAbsenderEmpf.Name = "lblAbsenderEmpf"
        Me.lblAbsenderEmpf.Size = New System.Drawing.Size(67, 17)
        Me.lblAbsenderEmpf.TabIndex = 9
        Me.lblAbsenderEmpf.Text = "Abs&ender:"
        '
        'lblBemerkung
        '
        Me.lblBemerkung.AutoSize = True
        Me.lblBemerkung.Location = New System.Drawing.Point(4, 95)
        Me.lblBemerkung.Name = "lblBemerkung"
        Me.lblBemerkung.Size = New System.Drawing.Size(49, 17)
        Me.lblBemerkung.TabIndex = 13
        Me.lblBemerkung.Text = "Be&treff:"
        '
        'lblAktenKurzBez
        '
        Me.lblAktenKurzBez.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAktenKurzBez.AutoEllipsis = True
        Me.lblAktenKurzBez.BackColor = System.Drawing.Color.Transparent
        Me.lblAktenKurzBez.Location = New System.Drawing.Point(420, 0)
        Me.lblAktenKurzBez.Name = "lblAktenKurzBez"
        Me.lblAktenKurzBez.Size = New System.Drawing.Size(309, 26)
        Me.lblAktenKurzBez.TabIndex = 3
        Me.lblAktenKurzBez.Text = "1234567890 1234567890 1234567890 12345678901234567890"
        Me.lblAktenKurzBez.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlUseMailSubject
        '
        Me.pnlUseMailSubject.Controls.Add(Me.chkUseEMailSubject)
        Me.pnlUseMailSubject.Location = New System.Drawing.Point(3, 88)
        Me.pnlUseMailSubject.Name = "pnlUseMailSubject"
        Me.pnlUseMailSubject.Size = New System.Drawing.Size(268, 30)
        Me.pnlUseMailSubject.TabIndex = 13
        Me.pnlUseMailSubject.Visible = False
        '
        'chkUseEMailSubject
        '
        Me.chkUseEMailSubject.AutoSize = True
        Me.chkUseEMailSubject.BoxTextSpacing = 3
        Me.chkUseEMailSubject.Location = New System.Drawing.Point(3, 4)
        Me.chkUseEMailSubject.Name = "chkUseEMailSubject"
        Me.chkUseEMailSubject.Size = New System.Drawing.Size(223, 23)
        Me.chkUseEMailSubject.TabIndex = 11
        Me.chkUseEMailSubject.Text = "Bemerkung aus E-Mail-Betreff:"
        Me.chkUseEMailSubject.UseVisualStyleBackColor = True
        '
        'fraPrintControls
        '
        Me.fraPrintControls.AutoSize = True
        Me.fraPrintControls.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.fraPrintControls.Controls.Add(Me.flowPanelMail)
        Me.fraPrintControls.Dock = System.Windows.Forms.DockStyle.Top
        Me.fraPrintControls.Location = New System.Drawing.Point(1, 819)
        Me.fraPrintControls.Margin = New System.Windows.Forms.Padding(0, 3, 0, 3)
        Me.fraPrintControls.Name = "fraPrintControls"
        Me.fraPrintControls.Padding = New System.Windows.Forms.Padding(3, 0, 3, 8)
        Me.fraPrintControls.Size = New System.Drawing.Size(925, 37)
        Me.fraPrintControls.TabIndex = 4
        Me.fraPrintControls.Text = "{0}"
        '
        'flowPanelMail
        '
        Me.flowPanelMail.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.flowPanelMail.Controls.Add(Me.chkEMailDelete)
        Me.flowPanelMail.Controls.Add(Me.Panel2)
        Me.flowPanelMail.Dock = System.Windows.Forms.DockStyle.Top
        Me.flowPanelMail.Location = New System.Drawing.Point(3, 0)
        Me.flowPanelMail.Margin = New System.Windows.Forms.Padding(2, 2, 2, 0)
        Me.flowPanelMail.Name = "flowPanelMail"
        Me.flowPanelMail.Size = New System.Drawing.Size(919, 29)
        Me.flowPanelMail.TabIndex = 0
        '
        'chkEMailDelete
        '
        Me.chkEMailDelete.AutoSize = True
        Me.chkEMailDelete.BoxTextSpacing = 3
        Me.chkEMailDelete.Enabled = False
        Me.chkEMailDelete.Location = New System.Drawing.Point(6, 0)
        Me.chkEMailDelete.Margin = New System.Windows.Forms.Padding(6, 0, 0, 6)
        Me.chkEMailDelete.Name = "chkEMailDelete"
        Me.chkEMailDelete.Size = New System.Drawing.Size(206, 23)
        Me.chkEMailDelete.TabIndex = 0
        Me.chkEMailDelete.Text = "E-Mail aus Outlook l&öschen"
        Me.chkEMailDelete.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.AutoSize = True
        Me.Panel2.Controls.Add(Me.chkPrintDocuments)
        Me.Panel2.Controls.Add(Me.chkPrintOptions)
        Me.Panel2.Location = New System.Drawing.Point(212, 0)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(447, 23)
        Me.Panel2.TabIndex = 0
        '
        'chkPrintDocuments
        '
        Me.chkPrintDocuments.AutoSize = True
        Me.chkPrintDocuments.BoxTextSpacing = 3
        Me.chkPrintDocuments.Location = New System.Drawing.Point(63, 0)
        Me.chkPrintDocuments.Margin = New System.Windows.Forms.Padding(0)
        Me.chkPrintDocuments.Name = "chkPrintDocuments"
        Me.chkPrintDocuments.Size = New System.Drawing.Size(112, 23)
        Me.chkPrintDocuments.TabIndex = 0
        Me.chkPrintDocuments.Text = "{0} drucken"
        Me.chkPrintDocuments.UseVisualStyleBackColor = True
        '
        'chkPrintOptions
        '
        Me.chkPrintOptions.AutoSize = True
        Me.chkPrintOptions.BoxTextSpacing = 3
        Me.chkPrintOptions.Location = New System.Drawing.Point(269, 0)
        Me.chkPrintOptions.Margin = New System.Windows.Forms.Padding(0)
        Me.chkPrintOptions.Name = "chkPrintOptions"
        Me.chkPrintOptions.Size = New System.Drawing.Size(178, 23)
        Me.chkPrintOptions.TabIndex = 1
        Me.chkPrintOptions.Text = "mit &Druckeinstellungen"
        Me.chkPrintOptions.UseVisualStyleBackColor = True
        '
        'lblPostkorb
        '
        Me.lblPostkorb.AutoSize = True
        Me.lblPostkorb.BackColor = System.Drawing.Color.Transparent
        Me.lblPostkorb.Location = New System.Drawing.Point(3, 6)
        Me.lblPostkorb.Margin = New System.Windows.Forms.Padding(7, 0, 0, 0)
        Me.lblPostkorb.Name = "lblPostkorb"
        Me.lblPostkorb.Size = New System.Drawing.Size(128, 17)
        Me.lblPostkorb.TabIndex = 0
        Me.lblPostkorb.Text = "Senden an Postkorb:"
        Me.lblPostkorb.Visible = False
        '
        'pnlSofortNachricht
        '
        Me.pnlSofortNachricht.AutoSize = True
        Me.pnlSofortNachricht.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnlSofortNachricht.BackColor = System.Drawing.Color.White
        Me.pnlSofortNachricht.Controls.Add(Me.chkSofortnachricht)
        Me.pnlSofortNachricht.Controls.Add(Me.picSofortNachricht)
        Me.pnlSofortNachricht.Location = New System.Drawing.Point(653, 1)
        Me.pnlSofortNachricht.Margin = New System.Windows.Forms.Padding(20, 3, 0, 3)
        Me.pnlSofortNachricht.Name = "pnlSofortNachricht"
        Me.pnlSofortNachricht.Padding = New System.Windows.Forms.Padding(4, 0, 0, 0)
        Me.pnlSofortNachricht.Size = New System.Drawing.Size(258, 24)
        Me.pnlSofortNachricht.TabIndex = 2
        Me.pnlSofortNachricht.Visible = False
        '
        'chkSofortnachricht
        '
        Me.chkSofortnachricht.AutoSize = True
        Me.chkSofortnachricht.BackColor = System.Drawing.Color.White
        Me.chkSofortnachricht.BoxTextSpacing = 3
        Me.chkSofortnachricht.Enabled = False
        Me.chkSofortnachricht.Location = New System.Drawing.Point(47, 1)
        Me.chkSofortnachricht.Margin = New System.Windows.Forms.Padding(0)
        Me.chkSofortnachricht.Name = "chkSofortnachricht"
        Me.chkSofortnachricht.Size = New System.Drawing.Size(211, 23)
        Me.chkSofortnachricht.TabIndex = 0
        Me.chkSofortnachricht.Text = "als S&ofortnachricht anzeigen"
        Me.chkSofortnachricht.UseVisualStyleBackColor = False
        '
        'picSofortNachricht
        '
        Me.picSofortNachricht.BackColor = System.Drawing.Color.White
        Me.picSofortNachricht.Location = New System.Drawing.Point(24, 5)
        Me.picSofortNachricht.Margin = New System.Windows.Forms.Padding(4, 3, 0, 0)
        Me.picSofortNachricht.Name = "picSofortNachricht"
        Me.picSofortNachricht.Size = New System.Drawing.Size(16, 16)
        Me.picSofortNachricht.TabIndex = 29
        Me.picSofortNachricht.TabStop = False
        '
        'chkWebAkte
        '
        Me.chkWebAkte.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkWebAkte.Dock = System.Windows.Forms.DockStyle.Left
        Me.chkWebAkte.Location = New System.Drawing.Point(273, 0)
        Me.chkWebAkte.Margin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.chkWebAkte.Name = "chkWebAkte"
        Me.chkWebAkte.Size = New System.Drawing.Size(16, 28)
        Me.chkWebAkte.TabIndex = 1
        Me.chkWebAkte.Text = "   "
        Me.chkWebAkte.UseVisualStyleBackColor = True
        '
        'fraSpeichernZusatz
        '
        Me.fraSpeichernZusatz.AutoSize = True
        Me.fraSpeichernZusatz.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.fraSpeichernZusatz.BackColor = System.Drawing.Color.Transparent
        Me.fraSpeichernZusatz.Controls.Add(Me.pnlPostAndWebAkte)
        Me.fraSpeichernZusatz.Dock = System.Windows.Forms.DockStyle.Top
        Me.fraSpeichernZusatz.Location = New System.Drawing.Point(1, 654)
        Me.fraSpeichernZusatz.Margin = New System.Windows.Forms.Padding(0)
        Me.fraSpeichernZusatz.Name = "fraSpeichernZusatz"
        Me.fraSpeichernZusatz.Size = New System.Drawing.Size(925, 63)
        Me.fraSpeichernZusatz.TabIndex = 1
        '
        'pnlPostAndWebAkte
        '
        Me.pnlPostAndWebAkte.AutoSize = True
        Me.pnlPostAndWebAkte.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnlPostAndWebAkte.Controls.Add(Me.pnlPostkorb)
        Me.pnlPostAndWebAkte.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlPostAndWebAkte.Location = New System.Drawing.Point(0, 0)
        Me.pnlPostAndWebAkte.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlPostAndWebAkte.Name = "pnlPostAndWebAkte"
        Me.pnlPostAndWebAkte.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.pnlPostAndWebAkte.Size = New System.Drawing.Size(925, 63)
        Me.pnlPostAndWebAkte.TabIndex = 0
        '
        'pnlPostkorb
        '
        Me.pnlPostkorb.AutoSize = True
        Me.pnlPostkorb.Controls.Add(Me.lblPostkorb)
        Me.pnlPostkorb.Controls.Add(Me.cmbBenutzer)
        Me.pnlPostkorb.Controls.Add(Me.pnlSofortNachricht)
        Me.pnlPostkorb.Controls.Add(Me.pnlGoMandantApp)
        Me.pnlPostkorb.Controls.Add(Me.pnlWebAkte)
        Me.pnlPostkorb.Location = New System.Drawing.Point(3, 3)
        Me.pnlPostkorb.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.pnlPostkorb.Name = "pnlPostkorb"
        Me.pnlPostkorb.Size = New System.Drawing.Size(914, 57)
        Me.pnlPostkorb.TabIndex = 0
        '
        'cmbBenutzer
        '
        Me.cmbBenutzer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbBenutzer.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cmbBenutzer.DropDownHeight = 106
        Me.cmbBenutzer.ErsterEintragLeer = False
        Me.cmbBenutzer.Location = New System.Drawing.Point(275, 1)
        Me.cmbBenutzer.Margin = New System.Windows.Forms.Padding(12, 0, 3, 3)
        Me.cmbBenutzer.MaximumItemCountToChangeToCombo = 0
        Me.cmbBenutzer.MinimumSize = New System.Drawing.Size(0, 21)
        Me.cmbBenutzer.MultiSelect = False
        Me.cmbBenutzer.Name = "cmbBenutzer"
        Me.cmbBenutzer.SelectedIndex = -1
        Me.cmbBenutzer.SelectedItem = Nothing
        Me.cmbBenutzer.ShowBoth = True
        Me.cmbBenutzer.Size = New System.Drawing.Size(309, 26)
        Me.cmbBenutzer.TabIndex = 1
        Me.cmbBenutzer.Ziffernwahl = False
        '
        'pnlGoMandantApp
        '
        Me.pnlGoMandantApp.AutoSize = True
        Me.pnlGoMandantApp.ColumnCount = 2
        Me.pnlGoMandantApp.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.12346!))
        Me.pnlGoMandantApp.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 49.87654!))
        Me.pnlGoMandantApp.Controls.Add(Me.chkSendAnGoMandantApp, 1, 0)
        Me.pnlGoMandantApp.Controls.Add(Me.Label4, 0, 0)
        Me.pnlGoMandantApp.Location = New System.Drawing.Point(492, 29)
        Me.pnlGoMandantApp.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.pnlGoMandantApp.Name = "pnlGoMandantApp"
        Me.pnlGoMandantApp.RowCount = 1
        Me.pnlGoMandantApp.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.pnlGoMandantApp.Size = New System.Drawing.Size(405, 28)
        Me.pnlGoMandantApp.TabIndex = 4
        '
        'chkSendAnGoMandantApp
        '
        Me.chkSendAnGoMandantApp.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkSendAnGoMandantApp.Dock = System.Windows.Forms.DockStyle.Left
        Me.chkSendAnGoMandantApp.Location = New System.Drawing.Point(209, 0)
        Me.chkSendAnGoMandantApp.Margin = New System.Windows.Forms.Padding(6, 0, 0, 0)
        Me.chkSendAnGoMandantApp.Name = "chkSendAnGoMandantApp"
        Me.chkSendAnGoMandantApp.Size = New System.Drawing.Size(16, 28)
        Me.chkSendAnGoMandantApp.TabIndex = 1
        Me.chkSendAnGoMandantApp.Text = "   "
        Me.chkSendAnGoMandantApp.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label4.Location = New System.Drawing.Point(16, 0)
        Me.Label4.Margin = New System.Windows.Forms.Padding(16, 0, 0, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(187, 28)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Senden an Go Mandant App:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlWebAkte
        '
        Me.pnlWebAkte.AutoSize = True
        Me.pnlWebAkte.ColumnCount = 2
        Me.pnlWebAkte.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 270.0!))
        Me.pnlWebAkte.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.pnlWebAkte.Controls.Add(Me.chkWebAkte, 1, 0)
        Me.pnlWebAkte.Controls.Add(Me.Label3, 0, 0)
        Me.pnlWebAkte.Location = New System.Drawing.Point(2, 29)
        Me.pnlWebAkte.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlWebAkte.Name = "pnlWebAkte"
        Me.pnlWebAkte.RowCount = 1
        Me.pnlWebAkte.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.pnlWebAkte.Size = New System.Drawing.Size(408, 28)
        Me.pnlWebAkte.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label3.Location = New System.Drawing.Point(2, 0)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(268, 28)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Senden an &WebAkte:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlEMandantenAkte
        '
        Me.pnlEMandantenAkte.ColumnCount = 1
        Me.pnlEMandantenAkte.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.pnlEMandantenAkte.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.pnlEMandantenAkte.Controls.Add(Me.pnlEMandantenAkteIN, 0, 0)
        Me.pnlEMandantenAkte.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlEMandantenAkte.Location = New System.Drawing.Point(1, 717)
        Me.pnlEMandantenAkte.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlEMandantenAkte.Name = "pnlEMandantenAkte"
        Me.pnlEMandantenAkte.Padding = New System.Windows.Forms.Padding(0, 0, 0, 10)
        Me.pnlEMandantenAkte.RowCount = 1
        Me.pnlEMandantenAkte.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.pnlEMandantenAkte.Size = New System.Drawing.Size(925, 39)
        Me.pnlEMandantenAkte.TabIndex = 2
        '
        'pnlEMandantenAkteIN
        '
        Me.pnlEMandantenAkteIN.Controls.Add(Me.chkEMandantenAkte)
        Me.pnlEMandantenAkteIN.Controls.Add(Me.lblEMandantenAkte1)
        Me.pnlEMandantenAkteIN.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlEMandantenAkteIN.Location = New System.Drawing.Point(0, 0)
        Me.pnlEMandantenAkteIN.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlEMandantenAkteIN.Name = "pnlEMandantenAkteIN"
        Me.pnlEMandantenAkteIN.Size = New System.Drawing.Size(925, 29)
        Me.pnlEMandantenAkteIN.TabIndex = 0
        '
        'chkEMandantenAkte
        '
        Me.chkEMandantenAkte.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkEMandantenAkte.Location = New System.Drawing.Point(278, 0)
        Me.chkEMandantenAkte.Margin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.chkEMandantenAkte.Name = "chkEMandantenAkte"
        Me.chkEMandantenAkte.Size = New System.Drawing.Size(16, 28)
        Me.chkEMandantenAkte.TabIndex = 1
        Me.chkEMandantenAkte.Text = "   "
        Me.chkEMandantenAkte.UseVisualStyleBackColor = True
        '
        'lblEMandantenAkte1
        '
        Me.lblEMandantenAkte1.AutoSize = True
        Me.lblEMandantenAkte1.Location = New System.Drawing.Point(6, 4)
        Me.lblEMandantenAkte1.Margin = New System.Windows.Forms.Padding(0)
        Me.lblEMandantenAkte1.Name = "lblEMandantenAkte1"
        Me.lblEMandantenAkte1.Size = New System.Drawing.Size(258, 17)
        Me.lblEMandantenAkte1.TabIndex = 0
        Me.lblEMandantenAkte1.Text = "Senden an Online Mandantenkonto (OMK):"
        '
        'pnlRABox
        '
        Me.pnlRABox.AutoSize = True
        Me.pnlRABox.BackColor = System.Drawing.Color.Transparent
        Me.pnlRABox.Controls.Add(Me.flowpnlRABox)
        Me.pnlRABox.Controls.Add(Me.chkSaveRABox)
        Me.pnlRABox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRABox.Location = New System.Drawing.Point(3, 0)
        Me.pnlRABox.Margin = New System.Windows.Forms.Padding(0, 0, 0, 6)
        Me.pnlRABox.MinimumSize = New System.Drawing.Size(613, 0)
        Me.pnlRABox.Name = "pnlRABox"
        Me.pnlRABox.Size = New System.Drawing.Size(919, 57)
        Me.pnlRABox.TabIndex = 1
        '
        'flowpnlRABox
        '
        Me.flowpnlRABox.ColumnCount = 2
        Me.flowpnlRABox.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.flowpnlRABox.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 199.0!))
        Me.flowpnlRABox.Controls.Add(Me.chkRABoxNachrichten, 1, 1)
        Me.flowpnlRABox.Controls.Add(Me.chkRABoxOthers, 1, 0)
        Me.flowpnlRABox.Controls.Add(Me.RABoxDestinations, 0, 0)
        Me.flowpnlRABox.Location = New System.Drawing.Point(275, 3)
        Me.flowpnlRABox.Margin = New System.Windows.Forms.Padding(0)
        Me.flowpnlRABox.Name = "flowpnlRABox"
        Me.flowpnlRABox.RowCount = 2
        Me.flowpnlRABox.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.flowpnlRABox.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.flowpnlRABox.Size = New System.Drawing.Size(622, 54)
        Me.flowpnlRABox.TabIndex = 0
        '
        'chkRABoxNachrichten
        '
        Me.chkRABoxNachrichten.AutoSize = True
        Me.chkRABoxNachrichten.BoxTextSpacing = 3
        Me.chkRABoxNachrichten.Location = New System.Drawing.Point(426, 32)
        Me.chkRABoxNachrichten.Name = "chkRABoxNachrichten"
        Me.chkRABoxNachrichten.Size = New System.Drawing.Size(162, 23)
        Me.chkRABoxNachrichten.TabIndex = 1
        Me.chkRABoxNachrichten.Text = "Ordner Nachrichten"
        Me.chkRABoxNachrichten.UseVisualStyleBackColor = True
        '
        'chkRABoxOthers
        '
        Me.chkRABoxOthers.AutoSize = True
        Me.chkRABoxOthers.BoxTextSpacing = 3
        Me.chkRABoxOthers.Checked = True
        Me.chkRABoxOthers.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkRABoxOthers.Location = New System.Drawing.Point(426, 3)
        Me.chkRABoxOthers.Name = "chkRABoxOthers"
        Me.chkRABoxOthers.Size = New System.Drawing.Size(108, 23)
        Me.chkRABoxOthers.TabIndex = 0
        Me.chkRABoxOthers.Text = "Ordner {0}"
        Me.chkRABoxOthers.UseVisualStyleBackColor = True
        '
        'RABoxDestinations
        '
        Me.RABoxDestinations.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RABoxDestinations.BackColor = System.Drawing.Color.Transparent
        Me.RABoxDestinations.DropDownHeight = 106
        Me.RABoxDestinations.ErsterEintragLeer = False
        Me.RABoxDestinations.Location = New System.Drawing.Point(0, 0)
        Me.RABoxDestinations.Margin = New System.Windows.Forms.Padding(0, 0, 40, 0)
        Me.RABoxDestinations.MultiSelect = True
        Me.RABoxDestinations.Name = "RABoxDestinations"
        Me.flowpnlRABox.SetRowSpan(Me.RABoxDestinations, 2)
        Me.RABoxDestinations.SelectedIndex = -1
        Me.RABoxDestinations.SelectedItem = Nothing
        Me.RABoxDestinations.Size = New System.Drawing.Size(383, 20)
        Me.RABoxDestinations.TabIndex = 0
        Me.RABoxDestinations.Ziffernwahl = True
        '
        'chkSaveRABox
        '
        Me.chkSaveRABox.AutoSize = True
        Me.chkSaveRABox.BoxTextSpacing = 3
        Me.chkSaveRABox.Checked = True
        Me.chkSaveRABox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSaveRABox.FlatAppearance.BorderSize = 0
        Me.chkSaveRABox.FlatAppearance.CheckedBackColor = System.Drawing.SystemColors.Control
        Me.chkSaveRABox.FlatAppearance.MouseDownBackColor = System.Drawing.SystemColors.Control
        Me.chkSaveRABox.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.Control
        Me.chkSaveRABox.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.chkSaveRABox.ImageKey = "EON"
        Me.chkSaveRABox.Location = New System.Drawing.Point(7, 6)
        Me.chkSaveRABox.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.chkSaveRABox.Name = "chkSaveRABox"
        Me.chkSaveRABox.Size = New System.Drawing.Size(157, 23)
        Me.chkSaveRABox.TabIndex = 0
        Me.chkSaveRABox.Text = "Senden an RA-&Box:"
        Me.chkSaveRABox.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.chkSaveRABox.UseVisualStyleBackColor = True
        '
        'frameRABox
        '
        Me.frameRABox.AutoSize = True
        Me.frameRABox.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.frameRABox.Controls.Add(Me.pnlRABox)
        Me.frameRABox.Dock = System.Windows.Forms.DockStyle.Top
        Me.frameRABox.Location = New System.Drawing.Point(1, 756)
        Me.frameRABox.Name = "frameRABox"
        Me.frameRABox.Padding = New System.Windows.Forms.Padding(3, 0, 3, 6)
        Me.frameRABox.Size = New System.Drawing.Size(925, 63)
        Me.frameRABox.TabIndex = 3
        Me.frameRABox.Text = "XpFrame1"
        Me.frameRABox.Visible = False
        '
        'tmrTipOfTheDay
        '
        Me.tmrTipOfTheDay.Interval = 500
        '
        'DataGridViewCheckBoxColumn1
        '
        Me.DataGridViewCheckBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCellsExceptHeader
        Me.DataGridViewCheckBoxColumn1.FillWeight = 15.22843!
        Me.DataGridViewCheckBoxColumn1.HeaderText = "Auswahl"
        Me.DataGridViewCheckBoxColumn1.MinimumWidth = 15
        Me.DataGridViewCheckBoxColumn1.Name = "DataGridViewCheckBoxColumn1"
        Me.DataGridViewCheckBoxColumn1.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewCheckBoxColumn1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn1.FillWeight = 184.7716!
        Me.DataGridViewTextBoxColumn1.HeaderText = "Bemerkung"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        Me.DataGridViewTextBoxColumn1.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'pnlTblVerfNotWV
        '
        Me.pnlTblVerfNotWV.AutoSize = True
        Me.pnlTblVerfNotWV.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        Me.pnlTblVerfNotWV.ColumnCount = 3
        Me.pnlTblVerfNotWV.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33111!))
        Me.pnlTblVerfNotWV.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33445!))
        Me.pnlTblVerfNotWV.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33444!))
        Me.pnlTblVerfNotWV.Controls.Add(Me.lblAddVerfuegung, 0, 0)
        Me.pnlTblVerfNotWV.Controls.Add(Me.lblAddNotiz, 1, 0)
        Me.pnlTblVerfNotWV.Controls.Add(Me.lblCallWiedervorlage, 2, 0)
        Me.pnlTblVerfNotWV.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTblVerfNotWV.Location = New System.Drawing.Point(1, 856)
        Me.pnlTblVerfNotWV.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlTblVerfNotWV.Name = "pnlTblVerfNotWV"
        Me.pnlTblVerfNotWV.Padding = New System.Windows.Forms.Padding(7)
        Me.pnlTblVerfNotWV.RowCount = 1
        Me.pnlTblVerfNotWV.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 64.0!))
        Me.pnlTblVerfNotWV.Size = New System.Drawing.Size(925, 80)
        Me.pnlTblVerfNotWV.TabIndex = 5
        '
        'lblAddVerfuegung
        '
        Me.lblAddVerfuegung.AutoSize = True
        Me.lblAddVerfuegung.BackColor = System.Drawing.Color.White
        Me.lblAddVerfuegung.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblAddVerfuegung.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblAddVerfuegung.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAddVerfuegung.Image = My.Resources.Resources.Verfuegung_16x161
        Me.lblAddVerfuegung.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblAddVerfuegung.Location = New System.Drawing.Point(8, 8)
        Me.lblAddVerfuegung.Margin = New System.Windows.Forms.Padding(0)
        Me.lblAddVerfuegung.MaximumSize = New System.Drawing.Size(0, 35)
        Me.lblAddVerfuegung.Name = "lblAddVerfuegung"
        Me.lblAddVerfuegung.Padding = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.lblAddVerfuegung.Size = New System.Drawing.Size(302, 35)
        Me.lblAddVerfuegung.TabIndex = 0
        Me.lblAddVerfuegung.Text = C_VERF_CAPTION
        Me.lblAddVerfuegung.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblAddNotiz
        '
        Me.lblAddNotiz.AutoSize = True
        Me.lblAddNotiz.BackColor = System.Drawing.Color.White
        Me.lblAddNotiz.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblAddNotiz.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblAddNotiz.Image = My.Resources.Resources.Notiz_16x161
        Me.lblAddNotiz.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblAddNotiz.Location = New System.Drawing.Point(311, 8)
        Me.lblAddNotiz.Margin = New System.Windows.Forms.Padding(0)
        Me.lblAddNotiz.MaximumSize = New System.Drawing.Size(0, 35)
        Me.lblAddNotiz.Name = "lblAddNotiz"
        Me.lblAddNotiz.Padding = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.lblAddNotiz.Size = New System.Drawing.Size(302, 35)
        Me.lblAddNotiz.TabIndex = 1
        Me.lblAddNotiz.Text = C_NOTIZ_CAPTION
        Me.lblAddNotiz.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCallWiedervorlage
        '
        Me.lblCallWiedervorlage.AutoSize = True
        Me.lblCallWiedervorlage.BackColor = System.Drawing.Color.White
        Me.lblCallWiedervorlage.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblCallWiedervorlage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblCallWiedervorlage.Image = My.Resources.Resources.Wiedervorlage_16x161
        Me.lblCallWiedervorlage.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblCallWiedervorlage.Location = New System.Drawing.Point(614, 8)
        Me.lblCallWiedervorlage.Margin = New System.Windows.Forms.Padding(0)
        Me.lblCallWiedervorlage.MaximumSize = New System.Drawing.Size(0, 35)
        Me.lblCallWiedervorlage.Name = "lblCallWiedervorlage"
        Me.lblCallWiedervorlage.Padding = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.lblCallWiedervorlage.Size = New System.Drawing.Size(303, 35)
        Me.lblCallWiedervorlage.TabIndex = 2
        Me.lblCallWiedervorlage.Text = "Wiedervorlage"
        Me.lblCallWiedervorlage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'DMSDocumentSaveDialogArchive
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(927, 953)
        Me.Controls.Add(Me.pnlTblVerfNotWV)
        Me.Controls.Add(Me.fraPrintControls)
        Me.Controls.Add(Me.frameRABox)
        Me.Controls.Add(Me.pnlEMandantenAkte)
        Me.Controls.Add(Me.fraSpeichernZusatz)
        Me.Controls.Add(Me.fraSpeichern)
        Me.Controls.Add(Me.XpsAbschluss1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.InfodeskButton = True
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(933, 39)
        Me.Name = "DMSDocumentSaveDialogArchive"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Archivieren in E-Akte"
        Me.XpsAbschluss1.ResumeLayout(False)
        Me.XpsAbschluss1.PerformLayout()
        Me.FlowLayoutPanel3.ResumeLayout(False)
        Me.FlowLayoutPanel3.PerformLayout()
        Me.panelDokStatus.ResumeLayout(False)
        Me.panelDokStatus.PerformLayout()
        Me.fraSpeichern.ResumeLayout(False)
        Me.fraSpeichern.PerformLayout()
        Me.pnlNotiz.ResumeLayout(False)
        Me.pnlNotiz.PerformLayout()
        Me.pnlAttachments.ResumeLayout(False)
        Me.pnlAttachments.PerformLayout()
        CType(Me.grdAttachments, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlEingangStempel.ResumeLayout(False)
        Me.pnlEingangStempel.PerformLayout()
        Me.pnlFolders.ResumeLayout(False)
        Me.pnlFolders.PerformLayout()
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.pnlOCR.ResumeLayout(False)
        Me.pnlOCR.PerformLayout()
        Me.pnlRubrik.ResumeLayout(False)
        Me.pnlRubrik.PerformLayout()
        Me.pnlSchlagwort.ResumeLayout(False)
        Me.pnlSchlagwort.PerformLayout()
        Me.pnlAkte.ResumeLayout(False)
        Me.pnlAkte.PerformLayout()
        Me.FlowLayoutPanel4.ResumeLayout(False)
        Me.FlowLayoutPanel4.PerformLayout()
        Me.pnlUseMailSubject.ResumeLayout(False)
        Me.pnlUseMailSubject.PerformLayout()
        Me.fraPrintControls.ResumeLayout(False)
        Me.flowPanelMail.ResumeLayout(False)
        Me.flowPanelMail.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.pnlSofortNachricht.ResumeLayout(False)
        Me.pnlSofortNachricht.PerformLayout()
        CType(Me.picSofortNachricht, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraSpeichernZusatz.ResumeLayout(False)
        Me.fraSpeichernZusatz.PerformLayout()
        Me.pnlPostAndWebAkte.ResumeLayout(False)
        Me.pnlPostAndWebAkte.PerformLayout()
        Me.pnlPostkorb.ResumeLayout(False)
        Me.pnlPostkorb.PerformLayout()
        Me.pnlGoMandantApp.ResumeLayout(False)
        Me.pnlGoMandantApp.PerformLayout()
        Me.pnlWebAkte.ResumeLayout(False)
        Me.pnlWebAkte.PerformLayout()
        Me.pnlEMandantenAkte.ResumeLayout(False)
        Me.pnlEMandantenAkteIN.ResumeLayout(False)
        Me.pnlEMandantenAkteIN.PerformLayout()
        Me.pnlRABox.ResumeLayout(False)
        Me.pnlRABox.PerformLayout()
        Me.flowpnlRABox.ResumeLayout(False)
        Me.flowpnlRABox.PerformLayout()
        Me.frameRABox.ResumeLayout(False)
        Me.frameRABox.PerformLayout()
        Me.pnlTblVerfNotWV.ResumeLayout(False)
        Me.pnlTblVerfNotWV.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
