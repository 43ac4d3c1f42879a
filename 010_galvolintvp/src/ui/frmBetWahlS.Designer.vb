Namespace ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBetWahlS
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
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBetWahlS))
		Me.Label1 = New System.Windows.Forms.Label()
		Me.XpComfo1 = New galvolin.ui.XPComfo()
		Me.AktenBeteiligtenBaum1 = New galvolin.stm.ui.XPABTree()
		Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss()
		Me.XpToolBar1 = New galvolin.ui.XPToolBar()
		Me.ToolStripZusätzlicheAdresse = New System.Windows.Forms.ToolStripButton()
		Me.Label2 = New System.Windows.Forms.Label()
		Me.txtAdresse = New galvolin.ui.XPTextBox()
		Me.cbBriefkopfnummer = New System.Windows.Forms.ComboBox()
		Me.lblAktenkurzbez = New System.Windows.Forms.Label()
		Me.lblAdresse = New System.Windows.Forms.Label()
		Me.txtZusatzAdresse = New galvolin.stm.ui.XPAdressNr()
		Me.tmrBarcode = New System.Windows.Forms.Timer(Me.components)
		Me.tmrZusatzadresse = New System.Windows.Forms.Timer(Me.components)
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.chkAktenBezDrehen = New System.Windows.Forms.CheckBox()
		Me.tmrNoKeyEvent = New System.Windows.Forms.Timer(Me.components)
		Me.RaHelpProvider1 = New Selvolio.Central.Help.RAHelpProvider()
		Me.XpToolBar1.SuspendLayout
		Me.SuspendLayout
		'
		'Label1
		'
		Me.Label1.AutoSize = true
		Me.Label1.Location = New System.Drawing.Point(9, 40)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(143, 13)
		Me.Label1.TabIndex = 1
		Me.Label1.Text = "&Akten-, Adressnr. oder Name"
		'
		'XpComfo1
		'
		Me.XpComfo1.AfterEditFindOldEntryInColNr = 0
		Me.XpComfo1.DropDownWidth = 300
		Me.XpComfo1.FlatStyle = System.Windows.Forms.FlatStyle.Standard
		Me.XpComfo1.IntegralHeight = false
		Me.XpComfo1.Location = New System.Drawing.Point(186, 36)
		Me.XpComfo1.Margin = New System.Windows.Forms.Padding(0)
		Me.XpComfo1.Name = "XpComfo1"
		Me.XpComfo1.Size = New System.Drawing.Size(101, 21)
		Me.XpComfo1.TabIndex = 1
		Me.XpComfo1.Visible = false
		'
		'AktenBeteiligtenBaum1
		'
		Me.AktenBeteiligtenBaum1.AdressenAnzeigen = true
		Me.AktenBeteiligtenBaum1.AlleAusklappen = true
		Me.AktenBeteiligtenBaum1.AnsprechpartnerAnzeigen = true
		Me.AktenBeteiligtenBaum1.AutoCheckChilds = false
		Me.AktenBeteiligtenBaum1.AutoCheckParent = true
		Me.AktenBeteiligtenBaum1.BackColor = System.Drawing.SystemColors.Window
		Me.AktenBeteiligtenBaum1.HideSelection = false
		Me.AktenBeteiligtenBaum1.LeereBeteiligteAusblenden = true
		Me.AktenBeteiligtenBaum1.Location = New System.Drawing.Point(12, 84)
		Me.AktenBeteiligtenBaum1.Margin = New System.Windows.Forms.Padding(4)
		Me.AktenBeteiligtenBaum1.Multipleselection = true
		Me.AktenBeteiligtenBaum1.Name = "AktenBeteiligtenBaum1"
		Me.AktenBeteiligtenBaum1.Scrollable = true
		Me.AktenBeteiligtenBaum1.Size = New System.Drawing.Size(552, 205)
		Me.AktenBeteiligtenBaum1.TabIndex = 4
		Me.AktenBeteiligtenBaum1.VertreterAnsprechpartnerAnzeigen = false
		'
		'XpsAbschluss1
		'
		Me.XpsAbschluss1.BackColor = System.Drawing.Color.White
		Me.XpsAbschluss1.CausesValidation = false
		Me.XpsAbschluss1.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 369)
		Me.XpsAbschluss1.Name = "XpsAbschluss1"
		Me.XpsAbschluss1.Size = New System.Drawing.Size(576, 35)
		Me.XpsAbschluss1.StatusTextVisible = true
		Me.XpsAbschluss1.StatusVisible = true
		Me.XpsAbschluss1.TabIndex = 9
		Me.XpsAbschluss1.TabStop = false
		Me.XpsAbschluss1.Text = "XpsAbschluss1"
		'
		'XpToolBar1
		'
		Me.XpToolBar1.BackColor = System.Drawing.Color.White
		Me.XpToolBar1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
		Me.XpToolBar1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
		Me.XpToolBar1.ForeColor = System.Drawing.Color.Black
		Me.XpToolBar1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
		Me.XpToolBar1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripZusätzlicheAdresse})
		Me.XpToolBar1.Location = New System.Drawing.Point(0, 0)
		Me.XpToolBar1.MinimumSize = New System.Drawing.Size(0, 26)
		Me.XpToolBar1.Name = "XpToolBar1"
		Me.XpToolBar1.Padding = New System.Windows.Forms.Padding(2, 0, 2, 0)
		Me.XpToolBar1.Size = New System.Drawing.Size(576, 26)
		Me.XpToolBar1.TabIndex = 99
		Me.XpToolBar1.Text = "... &Zusätzliche Adresse"
		'
		'ToolStripZusätzlicheAdresse
		'
		Me.ToolStripZusätzlicheAdresse.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me.ToolStripZusätzlicheAdresse.Enabled = false
		Me.ToolStripZusätzlicheAdresse.Image = CType(resources.GetObject("ToolStripZusätzlicheAdresse.Image"),System.Drawing.Image)
		Me.ToolStripZusätzlicheAdresse.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.ToolStripZusätzlicheAdresse.Name = "ToolStripZusätzlicheAdresse"
		Me.ToolStripZusätzlicheAdresse.Size = New System.Drawing.Size(132, 23)
		Me.ToolStripZusätzlicheAdresse.Text = "... &Zusätzliche Adresse"
		'
		'Label2
		'
		Me.Label2.AutoSize = true
		Me.Label2.Location = New System.Drawing.Point(9, 337)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(52, 13)
		Me.Label2.TabIndex = 7
		Me.Label2.Text = "&Briefkopf:"
		'
		'txtAdresse
		'
		Me.txtAdresse.Location = New System.Drawing.Point(186, 36)
		Me.txtAdresse.MaxLength = 0
		Me.txtAdresse.Name = "txtAdresse"
		Me.txtAdresse.Size = New System.Drawing.Size(101, 20)
		Me.txtAdresse.TabIndex = 2
		Me.ToolTip1.SetToolTip(Me.txtAdresse, "Aktennummer, Adressnummer oder Name")
		'
		'cbBriefkopfnummer
		'
		Me.cbBriefkopfnummer.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
		Me.cbBriefkopfnummer.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
		Me.cbBriefkopfnummer.FormattingEnabled = true
		Me.cbBriefkopfnummer.Location = New System.Drawing.Point(93, 334)
		Me.cbBriefkopfnummer.Name = "cbBriefkopfnummer"
		Me.cbBriefkopfnummer.Size = New System.Drawing.Size(471, 21)
		Me.cbBriefkopfnummer.TabIndex = 8
		'
		'lblAktenkurzbez
		'
		Me.lblAktenkurzbez.Location = New System.Drawing.Point(293, 40)
		Me.lblAktenkurzbez.Name = "lblAktenkurzbez"
		Me.lblAktenkurzbez.Size = New System.Drawing.Size(271, 41)
		Me.lblAktenkurzbez.TabIndex = 50
		Me.lblAktenkurzbez.Text = "Label3"
		'
		'lblAdresse
		'
		Me.lblAdresse.AutoSize = true
		Me.lblAdresse.Location = New System.Drawing.Point(9, 308)
		Me.lblAdresse.Name = "lblAdresse"
		Me.lblAdresse.Size = New System.Drawing.Size(48, 13)
		Me.lblAdresse.TabIndex = 5
		Me.lblAdresse.Text = "A&dresse:"
		Me.lblAdresse.Visible = false
		'
		'txtZusatzAdresse
		'
		Me.txtZusatzAdresse.AdressName = ""
		Me.txtZusatzAdresse.BackColor = System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(208,Byte),Integer))
		Me.txtZusatzAdresse.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!)
		Me.txtZusatzAdresse.KeineAdressNummerZulaessig = false
		Me.txtZusatzAdresse.Location = New System.Drawing.Point(93, 306)
		Me.txtZusatzAdresse.Name = "txtZusatzAdresse"
		Me.txtZusatzAdresse.Size = New System.Drawing.Size(173, 19)
		Me.txtZusatzAdresse.TabIndex = 6
		'
		'tmrBarcode
		'
		Me.tmrBarcode.Interval = 300
		'
		'chkAktenBezDrehen
		'
		Me.chkAktenBezDrehen.AutoSize = true
		Me.chkAktenBezDrehen.Location = New System.Drawing.Point(12, 61)
		Me.chkAktenBezDrehen.Name = "chkAktenBezDrehen"
		Me.chkAktenBezDrehen.Size = New System.Drawing.Size(171, 17)
		Me.chkAktenBezDrehen.TabIndex = 3
		Me.chkAktenBezDrehen.Text = "Akten&kurzbezeichnung drehen"
		Me.ToolTip1.SetToolTip(Me.chkAktenBezDrehen, "Dreht die Aktenbezeichnung")
		Me.chkAktenBezDrehen.UseVisualStyleBackColor = true
		'
		'tmrNoKeyEvent
		'
		Me.tmrNoKeyEvent.Interval = 1000
		'
		'frmBetWahlS
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(96!, 96!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
		Me.ClientSize = New System.Drawing.Size(576, 404)
		Me.Controls.Add(Me.AktenBeteiligtenBaum1)
		Me.Controls.Add(Me.txtZusatzAdresse)
		Me.Controls.Add(Me.lblAdresse)
		Me.Controls.Add(Me.lblAktenkurzbez)
		Me.Controls.Add(Me.cbBriefkopfnummer)
		Me.Controls.Add(Me.txtAdresse)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.XpToolBar1)
		Me.Controls.Add(Me.XpsAbschluss1)
		Me.Controls.Add(Me.XpComfo1)
		Me.Controls.Add(Me.Label1)
		Me.Controls.Add(Me.chkAktenBezDrehen)
		Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
		Me.KeyPreview = true
		Me.MaximizeBox = false
		Me.MinimizeBox = false
		Me.Name = "frmBetWahlS"
		Me.Text = "Beteiligtenauswahl"
		Me.XpToolBar1.ResumeLayout(false)
		Me.XpToolBar1.PerformLayout
		Me.ResumeLayout(false)
		Me.PerformLayout

End Sub
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents XpComfo1 As galvolin.ui.XPComfo
	Friend WithEvents AktenBeteiligtenBaum1 As galvolin.stm.ui.XPABTree
    Friend WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
	Friend WithEvents XpToolBar1 As galvolin.ui.XPToolBar
	Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtAdresse As galvolin.ui.XPTextBox
	Friend WithEvents cbBriefkopfnummer As System.Windows.Forms.ComboBox
	Friend WithEvents lblAktenkurzbez As System.Windows.Forms.Label
	Friend WithEvents ToolStripZusätzlicheAdresse As System.Windows.Forms.ToolStripButton
	Friend WithEvents lblAdresse As System.Windows.Forms.Label
    Friend WithEvents txtZusatzAdresse As galvolin.stm.ui.XPAdressNr
	Friend WithEvents tmrBarcode As System.Windows.Forms.Timer
	Friend WithEvents tmrZusatzadresse As System.Windows.Forms.Timer
	Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
	Friend WithEvents chkAktenBezDrehen As System.Windows.Forms.CheckBox
	Friend WithEvents tmrNoKeyEvent As System.Windows.Forms.Timer
    Friend WithEvents RaHelpProvider1 As Selvolio.Central.Help.RAHelpProvider
End Class
End Namespace
