Namespace ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmVarSearch
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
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

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmVarSearch))
		Me.frBegriff = New galvolin.ui.XPFrame()
		Me.txtSearch = New galvolin.ui.XPTextBox()
		Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss()
		Me.XpToolBar1 = New galvolin.ui.XPToolBar()
		Me.frSucheIn = New galvolin.ui.XPFrame()
		Me.optWo2 = New galvolin.ui.XPRadioButton()
		Me.optWo1 = New galvolin.ui.XPRadioButton()
		Me.optWo0 = New galvolin.ui.XPRadioButton()
		Me.frArt = New galvolin.ui.XPFrame()
		Me.optArt1 = New galvolin.ui.XPRadioButton()
		Me.optArt0 = New galvolin.ui.XPRadioButton()
		Me.XpFrame1 = New galvolin.ui.XPFrame()
		Me.lvwFound = New System.Windows.Forms.ListView()
		Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
		Me.frBegriff.SuspendLayout()
		Me.frSucheIn.SuspendLayout()
		Me.frArt.SuspendLayout()
		Me.XpFrame1.SuspendLayout()
		Me.SuspendLayout()
		'
		'frBegriff
		'
		Me.frBegriff.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.frBegriff.Controls.Add(Me.txtSearch)
		Me.frBegriff.Location = New System.Drawing.Point(4, 29)
		Me.frBegriff.Name = "frBegriff"
		Me.frBegriff.Size = New System.Drawing.Size(380, 64)
		Me.frBegriff.Style = galvolin.ui.XPFameStyle.Flat
		Me.frBegriff.TabIndex = 0
		Me.frBegriff.TabStop = False
		Me.frBegriff.Text = "Suchbegriff"
		'
		'txtSearch
		'
		Me.txtSearch.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.txtSearch.Location = New System.Drawing.Point(8, 29)
		Me.txtSearch.Name = "txtSearch"
		Me.txtSearch.Size = New System.Drawing.Size(363, 20)
		Me.txtSearch.TabIndex = 0
		Me.txtSearch.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
		'
		'XpsAbschluss1
		'
		Me.XpsAbschluss1.BackColor = System.Drawing.SystemColors.ButtonFace
		Me.XpsAbschluss1.ButtonDruckerEnabled = False
		Me.XpsAbschluss1.ButtonDruckerVisible = True
		Me.XpsAbschluss1.ButtonOKVisible = False
		Me.XpsAbschluss1.CausesValidation = False
		Me.XpsAbschluss1.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 373)
		Me.XpsAbschluss1.Name = "XpsAbschluss1"
		Me.XpsAbschluss1.ProgBarValuePostText = Nothing
		Me.XpsAbschluss1.ProgBarValuePreText = Nothing
		Me.XpsAbschluss1.Size = New System.Drawing.Size(388, 35)
		Me.XpsAbschluss1.TabIndex = 1
		Me.XpsAbschluss1.TabStop = False
		Me.XpsAbschluss1.Text = "XpsAbschluss1"
		'
		'XpToolBar1
		'
		Me.XpToolBar1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
		Me.XpToolBar1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
		Me.XpToolBar1.Location = New System.Drawing.Point(0, 0)
		Me.XpToolBar1.MinimumSize = New System.Drawing.Size(0, 26)
		Me.XpToolBar1.Name = "XpToolBar1"
		Me.XpToolBar1.Padding = New System.Windows.Forms.Padding(2, 0, 2, 0)
		Me.XpToolBar1.Size = New System.Drawing.Size(388, 26)
		Me.XpToolBar1.TabIndex = 2
		Me.XpToolBar1.Text = "XpToolBar1"
		'
		'frSucheIn
		'
		Me.frSucheIn.Controls.Add(Me.optWo2)
		Me.frSucheIn.Controls.Add(Me.optWo1)
		Me.frSucheIn.Controls.Add(Me.optWo0)
		Me.frSucheIn.Location = New System.Drawing.Point(4, 99)
		Me.frSucheIn.Name = "frSucheIn"
		Me.frSucheIn.Size = New System.Drawing.Size(192, 94)
		Me.frSucheIn.Style = galvolin.ui.XPFameStyle.Flat
		Me.frSucheIn.TabIndex = 3
		Me.frSucheIn.TabStop = False
		Me.frSucheIn.Text = "Suche in"
		'
		'optWo2
		'
		Me.optWo2.AutoSize = True
		Me.optWo2.Location = New System.Drawing.Point(8, 65)
		Me.optWo2.Name = "optWo2"
		Me.optWo2.Size = New System.Drawing.Size(133, 17)
		Me.optWo2.TabIndex = 2
		Me.optWo2.TabStop = True
		Me.optWo2.Text = "Variablen&beschreibung"
		Me.optWo2.UseVisualStyleBackColor = True
		'
		'optWo1
		'
		Me.optWo1.AutoSize = True
		Me.optWo1.Location = New System.Drawing.Point(8, 42)
		Me.optWo1.Name = "optWo1"
		Me.optWo1.Size = New System.Drawing.Size(121, 17)
		Me.optWo1.TabIndex = 1
		Me.optWo1.TabStop = True
		Me.optWo1.Text = "&Variablenkurznamen"
		Me.optWo1.UseVisualStyleBackColor = True
		'
		'optWo0
		'
		Me.optWo0.AutoSize = True
		Me.optWo0.Location = New System.Drawing.Point(8, 19)
		Me.optWo0.Name = "optWo0"
		Me.optWo0.Size = New System.Drawing.Size(123, 17)
		Me.optWo0.TabIndex = 0
		Me.optWo0.TabStop = True
		Me.optWo0.Text = "&ohne Einschränkung"
		Me.optWo0.UseVisualStyleBackColor = True
		'
		'frArt
		'
		Me.frArt.Controls.Add(Me.optArt1)
		Me.frArt.Controls.Add(Me.optArt0)
		Me.frArt.Location = New System.Drawing.Point(202, 99)
		Me.frArt.Name = "frArt"
		Me.frArt.Size = New System.Drawing.Size(182, 94)
		Me.frArt.Style = galvolin.ui.XPFameStyle.Flat
		Me.frArt.TabIndex = 4
		Me.frArt.TabStop = False
		Me.frArt.Text = "Suchart"
		'
		'optArt1
		'
		Me.optArt1.AutoSize = True
		Me.optArt1.Location = New System.Drawing.Point(6, 42)
		Me.optArt1.Name = "optArt1"
		Me.optArt1.Size = New System.Drawing.Size(104, 17)
		Me.optArt1.TabIndex = 1
		Me.optArt1.TabStop = True
		Me.optArt1.Text = "&Exakter Wortlaut"
		Me.optArt1.UseVisualStyleBackColor = True
		'
		'optArt0
		'
		Me.optArt0.AutoSize = True
		Me.optArt0.Location = New System.Drawing.Point(6, 19)
		Me.optArt0.Name = "optArt0"
		Me.optArt0.Size = New System.Drawing.Size(62, 17)
		Me.optArt0.TabIndex = 0
		Me.optArt0.TabStop = True
		Me.optArt0.Text = "B&eliebig"
		Me.optArt0.UseVisualStyleBackColor = True
		'
		'XpFrame1
		'
		Me.XpFrame1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.XpFrame1.Controls.Add(Me.lvwFound)
		Me.XpFrame1.Location = New System.Drawing.Point(4, 199)
		Me.XpFrame1.Name = "XpFrame1"
		Me.XpFrame1.Size = New System.Drawing.Size(380, 168)
		Me.XpFrame1.Style = galvolin.ui.XPFameStyle.Flat
		Me.XpFrame1.TabIndex = 5
		Me.XpFrame1.TabStop = False
		'
		'lvwFound
		'
		Me.lvwFound.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lvwFound.FullRowSelect = True
		Me.lvwFound.Location = New System.Drawing.Point(8, 9)
		Me.lvwFound.Name = "lvwFound"
		Me.lvwFound.Size = New System.Drawing.Size(364, 153)
		Me.lvwFound.TabIndex = 0
		Me.lvwFound.UseCompatibleStateImageBehavior = False
		Me.lvwFound.View = System.Windows.Forms.View.Details
		'
		'frmVarSearch
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
		Me.ClientSize = New System.Drawing.Size(388, 408)
		Me.Controls.Add(Me.XpFrame1)
		Me.Controls.Add(Me.frArt)
		Me.Controls.Add(Me.frSucheIn)
		Me.Controls.Add(Me.XpToolBar1)
		Me.Controls.Add(Me.XpsAbschluss1)
		Me.Controls.Add(Me.frBegriff)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.KeyPreview = True
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmVarSearch"
		Me.Text = "SELVOLIO WDM - Variablensuche"
		Me.frBegriff.ResumeLayout(False)
		Me.frBegriff.PerformLayout()
		Me.frSucheIn.ResumeLayout(False)
		Me.frSucheIn.PerformLayout()
		Me.frArt.ResumeLayout(False)
		Me.frArt.PerformLayout()
		Me.XpFrame1.ResumeLayout(False)
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents frBegriff As galvolin.ui.XPFrame
	Friend WithEvents txtSearch As galvolin.ui.XPTextBox
	Friend WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
	Friend WithEvents XpToolBar1 As galvolin.ui.XPToolBar
	Friend WithEvents frSucheIn As galvolin.ui.XPFrame
	Friend WithEvents optWo2 As galvolin.ui.XPRadioButton
	Friend WithEvents optWo1 As galvolin.ui.XPRadioButton
	Friend WithEvents optWo0 As galvolin.ui.XPRadioButton
	Friend WithEvents frArt As galvolin.ui.XPFrame
	Friend WithEvents optArt1 As galvolin.ui.XPRadioButton
	Friend WithEvents optArt0 As galvolin.ui.XPRadioButton
	Friend WithEvents XpFrame1 As galvolin.ui.XPFrame
	Friend WithEvents lvwFound As System.Windows.Forms.ListView
	Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
End Class
End Namespace
