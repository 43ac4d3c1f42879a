Partial Class frmEVersand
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
        Dim DataGridViewCellStyle47 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle48 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEVersand))
        Dim DataGridViewCellStyle49 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle50 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.GridAdressen = New System.Windows.Forms.DataGridView()
        Me.Auswahl = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Versandweg = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Sort = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.AktenNummer = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Adresse = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.VorNachName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Zuname = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Vorname = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Bemerkung = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DOC_AS = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.ANSCHREIBEN = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.AP = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Strasse = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Postleitzahl = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Ort = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Telefax = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.EMail = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.txtAdresseAkte = New galvolin.ui.XPTextBox()
        Me.chkAP1 = New System.Windows.Forms.CheckBox()
        Me.chkAP0 = New System.Windows.Forms.CheckBox()
        Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss()
        Me.XpToolBar1 = New galvolin.ui.XPToolBar()
        Me.lblAn = New System.Windows.Forms.Label()
        Me.txtNachricht = New galvolin.ui.XPTextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lstAttachments = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.btnDelAttachment = New galvolin.ui.XPButton()
        Me.btnAddAttachment = New galvolin.ui.XPButton()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewComboBoxColumn1 = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.DataGridViewTextBoxColumn9 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn10 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn11 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn12 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn13 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn14 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cboGrussformel = New galvolin.ui.XPComfo()
        Me.cboTextbaustein = New galvolin.ui.XPComfo()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtBetreff1 = New galvolin.ui.XPTextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        CType(Me.GridAdressen, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GridAdressen
        '
        Me.GridAdressen.AllowUserToAddRows = False
        Me.GridAdressen.AllowUserToDeleteRows = False
        Me.GridAdressen.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridAdressen.BackgroundColor = System.Drawing.Color.White
        Me.GridAdressen.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.GridAdressen.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Auswahl, Me.Versandweg, Me.Sort, Me.AktenNummer, Me.Adresse, Me.VorNachName, Me.Zuname, Me.Vorname, Me.Bemerkung, Me.DOC_AS, Me.ANSCHREIBEN, Me.AP, Me.Strasse, Me.Postleitzahl, Me.Ort, Me.Telefax, Me.EMail})
        Me.GridAdressen.Location = New System.Drawing.Point(12, 84)
        Me.GridAdressen.MultiSelect = False
        Me.GridAdressen.Name = "GridAdressen"
        Me.GridAdressen.RowTemplate.Height = 24
        Me.GridAdressen.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.GridAdressen.Size = New System.Drawing.Size(871, 150)
        Me.GridAdressen.TabIndex = 13
        '
        'Auswahl
        '
        Me.Auswahl.HeaderText = "Auswahl"
        Me.Auswahl.Name = "Auswahl"
        Me.Auswahl.Width = 53
        '
        'Versandweg
        '
        Me.Versandweg.HeaderText = "Versandweg"
        Me.Versandweg.Name = "Versandweg"
        Me.Versandweg.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        '
        'Sort
        '
        Me.Sort.HeaderText = "Sort"
        Me.Sort.Name = "Sort"
        Me.Sort.ReadOnly = True
        Me.Sort.Visible = False
        Me.Sort.Width = 51
        '
        'AktenNummer
        '
        DataGridViewCellStyle47.BackColor = System.Drawing.SystemColors.Control
        Me.AktenNummer.DefaultCellStyle = DataGridViewCellStyle47
        Me.AktenNummer.HeaderText = "Aktennummer"
        Me.AktenNummer.Name = "AktenNummer"
        Me.AktenNummer.ReadOnly = True
        Me.AktenNummer.Visible = False
        '
        'Adresse
        '
        DataGridViewCellStyle48.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle48.BackColor = System.Drawing.SystemColors.Control
        Me.Adresse.DefaultCellStyle = DataGridViewCellStyle48
        Me.Adresse.HeaderText = "Adresse"
        Me.Adresse.Name = "Adresse"
        Me.Adresse.ReadOnly = True
        Me.Adresse.Visible = False
        Me.Adresse.Width = 60
        '
        'VorNachName
        '
        Me.VorNachName.HeaderText = "Name"
        Me.VorNachName.Name = "VorNachName"
        Me.VorNachName.ReadOnly = True
        Me.VorNachName.Width = 60
        '
        'Zuname
        '
        Me.Zuname.HeaderText = "Name"
        Me.Zuname.Name = "Zuname"
        Me.Zuname.Visible = False
        Me.Zuname.Width = 60
        '
        'Vorname
        '
        Me.Vorname.HeaderText = "Vorname"
        Me.Vorname.Name = "Vorname"
        Me.Vorname.Visible = False
        Me.Vorname.Width = 74
        '
        'Bemerkung
        '
        Me.Bemerkung.HeaderText = "Ansprechpartner"
        Me.Bemerkung.Name = "Bemerkung"
        Me.Bemerkung.ReadOnly = True
        Me.Bemerkung.Width = 110
        '
        'DOC_AS
        '
        Me.DOC_AS.HeaderText = "Dokument als"
        Me.DOC_AS.Items.AddRange(New Object() {"Text", "HTML", "Anlage (RTF)", "Anlage (DOC)", "Anlage (DOCX)", "Anlage (PDF)"})
        Me.DOC_AS.Name = "DOC_AS"
        '
        'ANSCHREIBEN
        '
        Me.ANSCHREIBEN.HeaderText = "Anschreiben"
        Me.ANSCHREIBEN.Name = "ANSCHREIBEN"
        '
        'AP
        '
        Me.AP.HeaderText = "AP"
        Me.AP.Name = "AP"
        Me.AP.ReadOnly = True
        Me.AP.Visible = False
        Me.AP.Width = 46
        '
        'Strasse
        '
        Me.Strasse.FillWeight = 150.0!
        Me.Strasse.HeaderText = "Straße"
        Me.Strasse.Name = "Strasse"
        Me.Strasse.ReadOnly = True
        Me.Strasse.Visible = False
        '
        'Postleitzahl
        '
        Me.Postleitzahl.HeaderText = "Postleitzahl"
        Me.Postleitzahl.Name = "Postleitzahl"
        Me.Postleitzahl.ReadOnly = True
        Me.Postleitzahl.Visible = False
        Me.Postleitzahl.Width = 85
        '
        'Ort
        '
        Me.Ort.HeaderText = "Ort"
        Me.Ort.Name = "Ort"
        Me.Ort.ReadOnly = True
        Me.Ort.Visible = False
        Me.Ort.Width = 46
        '
        'Telefax
        '
        Me.Telefax.HeaderText = "Telefax"
        Me.Telefax.Name = "Telefax"
        Me.Telefax.ReadOnly = True
        Me.Telefax.Visible = False
        Me.Telefax.Width = 67
        '
        'EMail
        '
        Me.EMail.HeaderText = "E-Mail"
        Me.EMail.Name = "EMail"
        Me.EMail.ReadOnly = True
        Me.EMail.Visible = False
        Me.EMail.Width = 61
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar1.Location = New System.Drawing.Point(474, 41)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(124, 15)
        Me.ProgressBar1.TabIndex = 18
        Me.ProgressBar1.Visible = False
        '
        'txtAdresseAkte
        '
        Me.txtAdresseAkte.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.txtAdresseAkte.Location = New System.Drawing.Point(96, 36)
        Me.txtAdresseAkte.Name = "txtAdresseAkte"
        Me.txtAdresseAkte.Size = New System.Drawing.Size(123, 20)
        Me.txtAdresseAkte.TabIndex = 19
        Me.txtAdresseAkte.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'chkAP1
        '
        Me.chkAP1.AutoSize = True
        Me.chkAP1.Checked = True
        Me.chkAP1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAP1.Location = New System.Drawing.Point(616, 62)
        Me.chkAP1.Name = "chkAP1"
        Me.chkAP1.Size = New System.Drawing.Size(189, 17)
        Me.chkAP1.TabIndex = 21
        Me.chkAP1.Text = "Schreiben an alle Ansprechpartner"
        Me.chkAP1.UseVisualStyleBackColor = True
        Me.chkAP1.Visible = False
        '
        'chkAP0
        '
        Me.chkAP0.AutoSize = True
        Me.chkAP0.Location = New System.Drawing.Point(616, 39)
        Me.chkAP0.Name = "chkAP0"
        Me.chkAP0.Size = New System.Drawing.Size(203, 17)
        Me.chkAP0.TabIndex = 20
        Me.chkAP0.Text = "Schreiben an den 1. Ansprechpartner"
        Me.chkAP0.UseVisualStyleBackColor = True
        Me.chkAP0.Visible = False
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
        Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 591)
        Me.XpsAbschluss1.Name = "XpsAbschluss1"
        Me.XpsAbschluss1.Size = New System.Drawing.Size(886, 35)
        Me.XpsAbschluss1.TabIndex = 22
        Me.XpsAbschluss1.TabStop = False
        Me.XpsAbschluss1.Text = "XpsAbschluss1"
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
        Me.XpToolBar1.Size = New System.Drawing.Size(886, 26)
        Me.XpToolBar1.TabIndex = 23
        Me.XpToolBar1.Text = "XpToolBar1"
        '
        'lblAn
        '
        Me.lblAn.Location = New System.Drawing.Point(9, 36)
        Me.lblAn.Name = "lblAn"
        Me.lblAn.Size = New System.Drawing.Size(81, 17)
        Me.lblAn.TabIndex = 25
        Me.lblAn.Text = "Aktennummer"
        Me.lblAn.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtNachricht
        '
        Me.txtNachricht.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNachricht.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.txtNachricht.Location = New System.Drawing.Point(12, 334)
        Me.txtNachricht.Multiline = True
        Me.txtNachricht.Name = "txtNachricht"
        Me.txtNachricht.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtNachricht.Size = New System.Drawing.Size(871, 109)
        Me.txtNachricht.TabIndex = 26
        Me.txtNachricht.Text = resources.GetString("txtNachricht.Text")
        Me.txtNachricht.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(9, 314)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(130, 17)
        Me.Label1.TabIndex = 27
        Me.Label1.Text = "Anschreiben"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(9, 446)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(81, 17)
        Me.Label2.TabIndex = 28
        Me.Label2.Text = "Anlagen"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lstAttachments
        '
        Me.lstAttachments.AllowDrop = True
        Me.lstAttachments.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstAttachments.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstAttachments.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.lstAttachments.FullRowSelect = True
        Me.lstAttachments.HideSelection = False
        Me.lstAttachments.Location = New System.Drawing.Point(12, 466)
        Me.lstAttachments.MultiSelect = False
        Me.lstAttachments.Name = "lstAttachments"
        Me.lstAttachments.Size = New System.Drawing.Size(840, 120)
        Me.lstAttachments.TabIndex = 29
        Me.lstAttachments.UseCompatibleStateImageBehavior = False
        Me.lstAttachments.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Datei"
        Me.ColumnHeader1.Width = 408
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Größe"
        Me.ColumnHeader2.Width = 100
        '
        'btnDelAttachment
        '
        Me.btnDelAttachment.Enabled = False
        Me.btnDelAttachment.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btnDelAttachment.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.btnDelAttachment.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnDelAttachment.Location = New System.Drawing.Point(858, 497)
        Me.btnDelAttachment.Name = "btnDelAttachment"
        Me.btnDelAttachment.Size = New System.Drawing.Size(25, 25)
        Me.btnDelAttachment.StandardButtonMitText = False
        Me.btnDelAttachment.StandardButtonType = galvolin.ui.XPButton.BtnStdType.Loeschen
        Me.btnDelAttachment.TabIndex = 31
        Me.btnDelAttachment.TabStop = False
        Me.btnDelAttachment.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnDelAttachment.UseVisualStyleBackColor = True
        '
        'btnAddAttachment
        '
        Me.btnAddAttachment.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btnAddAttachment.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.btnAddAttachment.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnAddAttachment.Location = New System.Drawing.Point(858, 466)
        Me.btnAddAttachment.Name = "btnAddAttachment"
        Me.btnAddAttachment.Size = New System.Drawing.Size(25, 25)
        Me.btnAddAttachment.StandardButtonMitText = False
        Me.btnAddAttachment.StandardButtonType = galvolin.ui.XPButton.BtnStdType.Neu
        Me.btnAddAttachment.TabIndex = 30
        Me.btnAddAttachment.TabStop = False
        Me.btnAddAttachment.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAddAttachment.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(9, 64)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(81, 17)
        Me.Label3.TabIndex = 32
        Me.Label3.Text = "Empfänger"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.HeaderText = "Versandweg"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.HeaderText = "Sort"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        Me.DataGridViewTextBoxColumn2.Visible = False
        Me.DataGridViewTextBoxColumn2.Width = 51
        '
        'DataGridViewTextBoxColumn3
        '
        DataGridViewCellStyle49.BackColor = System.Drawing.SystemColors.Control
        Me.DataGridViewTextBoxColumn3.DefaultCellStyle = DataGridViewCellStyle49
        Me.DataGridViewTextBoxColumn3.HeaderText = "Aktennummer"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.ReadOnly = True
        Me.DataGridViewTextBoxColumn3.Visible = False
        '
        'DataGridViewTextBoxColumn4
        '
        DataGridViewCellStyle50.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle50.BackColor = System.Drawing.SystemColors.Control
        Me.DataGridViewTextBoxColumn4.DefaultCellStyle = DataGridViewCellStyle50
        Me.DataGridViewTextBoxColumn4.HeaderText = "Adresse"
        Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        Me.DataGridViewTextBoxColumn4.ReadOnly = True
        Me.DataGridViewTextBoxColumn4.Visible = False
        Me.DataGridViewTextBoxColumn4.Width = 60
        '
        'DataGridViewTextBoxColumn5
        '
        Me.DataGridViewTextBoxColumn5.HeaderText = "Name"
        Me.DataGridViewTextBoxColumn5.Name = "DataGridViewTextBoxColumn5"
        Me.DataGridViewTextBoxColumn5.ReadOnly = True
        Me.DataGridViewTextBoxColumn5.Visible = False
        Me.DataGridViewTextBoxColumn5.Width = 60
        '
        'DataGridViewTextBoxColumn6
        '
        Me.DataGridViewTextBoxColumn6.HeaderText = "Name"
        Me.DataGridViewTextBoxColumn6.Name = "DataGridViewTextBoxColumn6"
        Me.DataGridViewTextBoxColumn6.Visible = False
        Me.DataGridViewTextBoxColumn6.Width = 60
        '
        'DataGridViewTextBoxColumn7
        '
        Me.DataGridViewTextBoxColumn7.HeaderText = "Vorname"
        Me.DataGridViewTextBoxColumn7.Name = "DataGridViewTextBoxColumn7"
        Me.DataGridViewTextBoxColumn7.Visible = False
        Me.DataGridViewTextBoxColumn7.Width = 74
        '
        'DataGridViewTextBoxColumn8
        '
        Me.DataGridViewTextBoxColumn8.HeaderText = "Ansprechpartner"
        Me.DataGridViewTextBoxColumn8.Name = "DataGridViewTextBoxColumn8"
        Me.DataGridViewTextBoxColumn8.ReadOnly = True
        Me.DataGridViewTextBoxColumn8.Width = 110
        '
        'DataGridViewComboBoxColumn1
        '
        Me.DataGridViewComboBoxColumn1.HeaderText = "Dokument als"
        Me.DataGridViewComboBoxColumn1.Items.AddRange(New Object() {"Text", "HTML", "Anlage (RTF)", "Anlage (DOC)", "Anlage (DOCX)", "Anlage (PDF)"})
        Me.DataGridViewComboBoxColumn1.Name = "DataGridViewComboBoxColumn1"
        '
        'DataGridViewTextBoxColumn9
        '
        Me.DataGridViewTextBoxColumn9.HeaderText = "AP"
        Me.DataGridViewTextBoxColumn9.Name = "DataGridViewTextBoxColumn9"
        Me.DataGridViewTextBoxColumn9.ReadOnly = True
        Me.DataGridViewTextBoxColumn9.Visible = False
        Me.DataGridViewTextBoxColumn9.Width = 46
        '
        'DataGridViewTextBoxColumn10
        '
        Me.DataGridViewTextBoxColumn10.FillWeight = 150.0!
        Me.DataGridViewTextBoxColumn10.HeaderText = "Straße"
        Me.DataGridViewTextBoxColumn10.Name = "DataGridViewTextBoxColumn10"
        Me.DataGridViewTextBoxColumn10.ReadOnly = True
        Me.DataGridViewTextBoxColumn10.Visible = False
        '
        'DataGridViewTextBoxColumn11
        '
        Me.DataGridViewTextBoxColumn11.HeaderText = "Postleitzahl"
        Me.DataGridViewTextBoxColumn11.Name = "DataGridViewTextBoxColumn11"
        Me.DataGridViewTextBoxColumn11.ReadOnly = True
        Me.DataGridViewTextBoxColumn11.Visible = False
        Me.DataGridViewTextBoxColumn11.Width = 85
        '
        'DataGridViewTextBoxColumn12
        '
        Me.DataGridViewTextBoxColumn12.HeaderText = "Ort"
        Me.DataGridViewTextBoxColumn12.Name = "DataGridViewTextBoxColumn12"
        Me.DataGridViewTextBoxColumn12.ReadOnly = True
        Me.DataGridViewTextBoxColumn12.Visible = False
        Me.DataGridViewTextBoxColumn12.Width = 46
        '
        'DataGridViewTextBoxColumn13
        '
        Me.DataGridViewTextBoxColumn13.HeaderText = "Telefax"
        Me.DataGridViewTextBoxColumn13.Name = "DataGridViewTextBoxColumn13"
        Me.DataGridViewTextBoxColumn13.ReadOnly = True
        Me.DataGridViewTextBoxColumn13.Visible = False
        Me.DataGridViewTextBoxColumn13.Width = 67
        '
        'DataGridViewTextBoxColumn14
        '
        Me.DataGridViewTextBoxColumn14.HeaderText = "E-Mail"
        Me.DataGridViewTextBoxColumn14.Name = "DataGridViewTextBoxColumn14"
        Me.DataGridViewTextBoxColumn14.ReadOnly = True
        Me.DataGridViewTextBoxColumn14.Visible = False
        Me.DataGridViewTextBoxColumn14.Width = 61
        '
        'cboGrussformel
        '
        Me.cboGrussformel.AfterEditFindOldEntryInColNr = CType(0, Short)
        Me.cboGrussformel.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.cboGrussformel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboGrussformel.DropDownWidth = 300
        Me.cboGrussformel.ErsterEintragLeer = True
        Me.cboGrussformel.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cboGrussformel.IntegralHeight = False
        Me.cboGrussformel.Location = New System.Drawing.Point(96, 293)
        Me.cboGrussformel.Margin = New System.Windows.Forms.Padding(0)
        Me.cboGrussformel.Maske = galvolin.common.contracts.XPMasken.ohne
        Me.cboGrussformel.Name = "cboGrussformel"
        Me.cboGrussformel.Size = New System.Drawing.Size(787, 21)
        Me.cboGrussformel.TabIndex = 35
        Me.cboGrussformel.TabStopButton = False
        Me.cboGrussformel.Ziffernwahl = True
        '
        'cboTextbaustein
        '
        Me.cboTextbaustein.AfterEditFindOldEntryInColNr = CType(0, Short)
        Me.cboTextbaustein.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.cboTextbaustein.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTextbaustein.DropDownWidth = 300
        Me.cboTextbaustein.ErsterEintragLeer = True
        Me.cboTextbaustein.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cboTextbaustein.IntegralHeight = False
        Me.cboTextbaustein.Location = New System.Drawing.Point(96, 266)
        Me.cboTextbaustein.Margin = New System.Windows.Forms.Padding(0)
        Me.cboTextbaustein.Maske = galvolin.common.contracts.XPMasken.VarEnzyklo
        Me.cboTextbaustein.Name = "cboTextbaustein"
        Me.cboTextbaustein.Size = New System.Drawing.Size(787, 21)
        Me.cboTextbaustein.TabIndex = 33
        Me.cboTextbaustein.Ziffernwahl = True
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(9, 271)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(84, 15)
        Me.Label4.TabIndex = 36
        Me.Label4.Text = "Textbaustein"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtBetreff1
        '
        Me.txtBetreff1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.txtBetreff1.Location = New System.Drawing.Point(96, 240)
        Me.txtBetreff1.Name = "txtBetreff1"
        Me.txtBetreff1.Size = New System.Drawing.Size(787, 20)
        Me.txtBetreff1.TabIndex = 37
        Me.txtBetreff1.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(9, 293)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(81, 15)
        Me.Label5.TabIndex = 38
        Me.Label5.Text = "Grußformel"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(9, 245)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(84, 17)
        Me.Label6.TabIndex = 39
        Me.Label6.Text = "Betreff"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmEVersand
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(886, 626)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtBetreff1)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.cboGrussformel)
        Me.Controls.Add(Me.cboTextbaustein)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.btnDelAttachment)
        Me.Controls.Add(Me.btnAddAttachment)
        Me.Controls.Add(Me.lstAttachments)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtNachricht)
        Me.Controls.Add(Me.lblAn)
        Me.Controls.Add(Me.XpToolBar1)
        Me.Controls.Add(Me.XpsAbschluss1)
        Me.Controls.Add(Me.chkAP1)
        Me.Controls.Add(Me.chkAP0)
        Me.Controls.Add(Me.txtAdresseAkte)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.GridAdressen)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "frmEVersand"
        Me.Text = "E-Versand"
        CType(Me.GridAdressen, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GridAdressen As System.Windows.Forms.DataGridView
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents txtAdresseAkte As galvolin.ui.XPTextBox
    Friend WithEvents chkAP1 As System.Windows.Forms.CheckBox
    Friend WithEvents chkAP0 As System.Windows.Forms.CheckBox
    Public WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
    Public WithEvents XpToolBar1 As galvolin.ui.XPToolBar
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn7 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn8 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn9 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn10 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn11 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn12 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn13 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn14 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents lblAn As System.Windows.Forms.Label
    Friend WithEvents txtNachricht As galvolin.ui.XPTextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lstAttachments As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnDelAttachment As galvolin.ui.XPButton
    Friend WithEvents btnAddAttachment As galvolin.ui.XPButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Auswahl As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents Versandweg As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Sort As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents AktenNummer As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Adresse As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents VorNachName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Zuname As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Vorname As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Bemerkung As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DOC_AS As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents ANSCHREIBEN As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents AP As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Strasse As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Postleitzahl As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Ort As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Telefax As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents EMail As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewComboBoxColumn1 As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents cboGrussformel As galvolin.ui.XPComfo
    Friend WithEvents cboTextbaustein As galvolin.ui.XPComfo
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtBetreff1 As galvolin.ui.XPTextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
End Class
