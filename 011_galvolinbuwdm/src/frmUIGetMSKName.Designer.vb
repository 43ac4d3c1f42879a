<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUIGetMSKName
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUIGetMSKName))
        Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss
        Me.XpToolBar1 = New galvolin.ui.XPToolBar
        Me.frName = New galvolin.ui.XPFrame
        Me.txtBeschreibung = New galvolin.ui.XPTextBox
        Me.lblPrompt1 = New System.Windows.Forms.Label
        Me.txtName = New galvolin.ui.XPTextBox
        Me.cmbReferate = New galvolin.ui.XPComfo
        Me.lblPrompt2 = New System.Windows.Forms.Label
        Me.lblPrompt0 = New System.Windows.Forms.Label
        Me.lblPoolbez = New System.Windows.Forms.Label
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider
        Me.frVarType = New galvolin.ui.XPFrame
        Me.frVarAdresse = New galvolin.ui.XPFrame
        Me.lblAdrDesc = New System.Windows.Forms.TextBox
        Me.cmbAdressVar = New galvolin.ui.XPComfo
        Me.optVarType7 = New galvolin.ui.XPRadioButton
        Me.optVarType1 = New galvolin.ui.XPRadioButton
        Me.optVarType6 = New galvolin.ui.XPRadioButton
        Me.optVarType0 = New galvolin.ui.XPRadioButton
        Me.optVarType5 = New galvolin.ui.XPRadioButton
        Me.optVarType2 = New galvolin.ui.XPRadioButton
        Me.optVarType4 = New galvolin.ui.XPRadioButton
        Me.optVarType3 = New galvolin.ui.XPRadioButton
        Me.frVarCheckbox = New galvolin.ui.XPFrame
        Me.optCheckbox1 = New galvolin.ui.XPRadioButton
        Me.optCheckbox0 = New galvolin.ui.XPRadioButton
        Me.frName.SuspendLayout()
        Me.frVarType.SuspendLayout()
        Me.frVarAdresse.SuspendLayout()
        Me.frVarCheckbox.SuspendLayout()
        Me.SuspendLayout()
        '
        'XpsAbschluss1
        '
        Me.XpsAbschluss1.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.XpsAbschluss1.CausesValidation = False
        Me.XpsAbschluss1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 164)
        Me.XpsAbschluss1.Name = "XpsAbschluss1"
        Me.XpsAbschluss1.ProgBarValuePostText = Nothing
        Me.XpsAbschluss1.ProgBarValuePreText = Nothing
        Me.XpsAbschluss1.Size = New System.Drawing.Size(508, 35)
        Me.XpsAbschluss1.TabIndex = 0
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
        Me.XpToolBar1.Size = New System.Drawing.Size(508, 26)
        Me.XpToolBar1.TabIndex = 1
        Me.XpToolBar1.Text = "XpToolBar1"
        '
        'frName
        '
        Me.frName.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.frName.Controls.Add(Me.txtBeschreibung)
        Me.frName.Controls.Add(Me.lblPrompt1)
        Me.frName.Controls.Add(Me.txtName)
        Me.frName.Controls.Add(Me.cmbReferate)
        Me.frName.Controls.Add(Me.lblPrompt2)
        Me.frName.Controls.Add(Me.lblPrompt0)
        Me.frName.Controls.Add(Me.lblPoolbez)
        Me.frName.Location = New System.Drawing.Point(4, 29)
        Me.frName.Name = "frName"
        Me.frName.Size = New System.Drawing.Size(496, 129)
        Me.frName.Style = galvolin.ui.XPFameStyle.Standard
        Me.frName.TabIndex = 2
        Me.frName.TabStop = False
        Me.frName.Text = "Maskenbezeichnung"
        '
        'txtBeschreibung
        '
        Me.txtBeschreibung.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtBeschreibung.Location = New System.Drawing.Point(11, 100)
        Me.txtBeschreibung.Name = "txtBeschreibung"
        Me.txtBeschreibung.Size = New System.Drawing.Size(469, 20)
        Me.txtBeschreibung.TabIndex = 4
        Me.txtBeschreibung.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'lblPrompt1
        '
        Me.lblPrompt1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblPrompt1.AutoSize = True
        Me.lblPrompt1.Location = New System.Drawing.Point(8, 80)
        Me.lblPrompt1.Name = "lblPrompt1"
        Me.lblPrompt1.Size = New System.Drawing.Size(112, 13)
        Me.lblPrompt1.TabIndex = 3
        Me.lblPrompt1.Text = "Maskenbeschreibung:"
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(11, 46)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(124, 20)
        Me.txtName.TabIndex = 2
        Me.txtName.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'cmbReferate
        '
        Me.cmbReferate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbReferate.Location = New System.Drawing.Point(254, 23)
        Me.cmbReferate.Name = "cmbReferate"
        Me.cmbReferate.SelectedIndex = -1
        Me.cmbReferate.Size = New System.Drawing.Size(226, 22)
        Me.cmbReferate.TabIndex = 1
        Me.cmbReferate.Ziffernwahl = False
        '
        'lblPrompt2
        '
        Me.lblPrompt2.AutoSize = True
        Me.lblPrompt2.Location = New System.Drawing.Point(8, 26)
        Me.lblPrompt2.Name = "lblPrompt2"
        Me.lblPrompt2.Size = New System.Drawing.Size(179, 13)
        Me.lblPrompt2.TabIndex = 0
        Me.lblPrompt2.Text = "Ordner folgendem &Referat zuweisen:"
        '
        'lblPrompt0
        '
        Me.lblPrompt0.AutoSize = True
        Me.lblPrompt0.Location = New System.Drawing.Point(8, 26)
        Me.lblPrompt0.Name = "lblPrompt0"
        Me.lblPrompt0.Size = New System.Drawing.Size(94, 13)
        Me.lblPrompt0.TabIndex = 5
        Me.lblPrompt0.Text = "&Maskenkurzname:"
        '
        'lblPoolbez
        '
        Me.lblPoolbez.AutoSize = True
        Me.lblPoolbez.Location = New System.Drawing.Point(193, 26)
        Me.lblPoolbez.Name = "lblPoolbez"
        Me.lblPoolbez.Size = New System.Drawing.Size(45, 13)
        Me.lblPoolbez.TabIndex = 6
        Me.lblPoolbez.Text = "Poolbez"
        '
        'frVarType
        '
        Me.frVarType.Controls.Add(Me.frVarAdresse)
        Me.frVarType.Controls.Add(Me.optVarType7)
        Me.frVarType.Controls.Add(Me.optVarType1)
        Me.frVarType.Controls.Add(Me.optVarType6)
        Me.frVarType.Controls.Add(Me.optVarType0)
        Me.frVarType.Controls.Add(Me.optVarType5)
        Me.frVarType.Controls.Add(Me.optVarType2)
        Me.frVarType.Controls.Add(Me.optVarType4)
        Me.frVarType.Controls.Add(Me.optVarType3)
        Me.frVarType.Enabled = False
        Me.frVarType.Location = New System.Drawing.Point(4, 191)
        Me.frVarType.Name = "frVarType"
        Me.frVarType.Size = New System.Drawing.Size(389, 206)
        Me.frVarType.Style = galvolin.ui.XPFameStyle.Standard
        Me.frVarType.TabIndex = 3
        Me.frVarType.TabStop = False
        Me.frVarType.Text = "Variablenart"
        Me.frVarType.Visible = False
        '
        'frVarAdresse
        '
        Me.frVarAdresse.Controls.Add(Me.lblAdrDesc)
        Me.frVarAdresse.Controls.Add(Me.cmbAdressVar)
        Me.frVarAdresse.Enabled = False
        Me.frVarAdresse.Location = New System.Drawing.Point(0, 19)
        Me.frVarAdresse.Name = "frVarAdresse"
        Me.frVarAdresse.Size = New System.Drawing.Size(389, 187)
        Me.frVarAdresse.Style = galvolin.ui.XPFameStyle.Standard
        Me.frVarAdresse.TabIndex = 8
        Me.frVarAdresse.TabStop = False
        Me.frVarAdresse.Text = "Adressfeld"
        Me.frVarAdresse.Visible = False
        '
        'lblAdrDesc
        '
        Me.lblAdrDesc.BackColor = System.Drawing.SystemColors.Control
        Me.lblAdrDesc.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblAdrDesc.Location = New System.Drawing.Point(10, 69)
        Me.lblAdrDesc.Multiline = True
        Me.lblAdrDesc.Name = "lblAdrDesc"
        Me.lblAdrDesc.Size = New System.Drawing.Size(363, 109)
        Me.lblAdrDesc.TabIndex = 1
        '
        'cmbAdressVar
        '
        Me.cmbAdressVar.Location = New System.Drawing.Point(11, 31)
        Me.cmbAdressVar.Name = "cmbAdressVar"
        Me.cmbAdressVar.SelectedIndex = -1
        Me.cmbAdressVar.Size = New System.Drawing.Size(362, 22)
        Me.cmbAdressVar.TabIndex = 0
        Me.cmbAdressVar.Ziffernwahl = False
        '
        'optVarType7
        '
        Me.optVarType7.AutoSize = True
        Me.optVarType7.Location = New System.Drawing.Point(10, 180)
        Me.optVarType7.Name = "optVarType7"
        Me.optVarType7.Size = New System.Drawing.Size(208, 17)
        Me.optVarType7.TabIndex = 7
        Me.optVarType7.TabStop = True
        Me.optVarType7.Text = "J&a / Nein Checkbox für Textbautsteine"
        Me.optVarType7.UseVisualStyleBackColor = True
        '
        'optVarType1
        '
        Me.optVarType1.AutoSize = True
        Me.optVarType1.Location = New System.Drawing.Point(10, 42)
        Me.optVarType1.Name = "optVarType1"
        Me.optVarType1.Size = New System.Drawing.Size(72, 17)
        Me.optVarType1.TabIndex = 1
        Me.optVarType1.TabStop = True
        Me.optVarType1.Text = "&Mehrzeilig"
        Me.optVarType1.UseVisualStyleBackColor = True
        '
        'optVarType6
        '
        Me.optVarType6.AutoSize = True
        Me.optVarType6.Location = New System.Drawing.Point(10, 157)
        Me.optVarType6.Name = "optVarType6"
        Me.optVarType6.Size = New System.Drawing.Size(56, 17)
        Me.optVarType6.TabIndex = 6
        Me.optVarType6.TabStop = True
        Me.optVarType6.Text = "&Betrag"
        Me.optVarType6.UseVisualStyleBackColor = True
        '
        'optVarType0
        '
        Me.optVarType0.AutoSize = True
        Me.optVarType0.Location = New System.Drawing.Point(10, 19)
        Me.optVarType0.Name = "optVarType0"
        Me.optVarType0.Size = New System.Drawing.Size(104, 17)
        Me.optVarType0.TabIndex = 0
        Me.optVarType0.TabStop = True
        Me.optVarType0.Text = "&Normal (einzeilig)"
        Me.optVarType0.UseVisualStyleBackColor = True
        '
        'optVarType5
        '
        Me.optVarType5.AutoSize = True
        Me.optVarType5.Location = New System.Drawing.Point(10, 134)
        Me.optVarType5.Name = "optVarType5"
        Me.optVarType5.Size = New System.Drawing.Size(131, 17)
        Me.optVarType5.TabIndex = 5
        Me.optVarType5.TabStop = True
        Me.optVarType5.Text = "&Datum (Jahr vierstellig)"
        Me.optVarType5.UseVisualStyleBackColor = True
        '
        'optVarType2
        '
        Me.optVarType2.AutoSize = True
        Me.optVarType2.Location = New System.Drawing.Point(10, 65)
        Me.optVarType2.Name = "optVarType2"
        Me.optVarType2.Size = New System.Drawing.Size(120, 17)
        Me.optVarType2.TabIndex = 2
        Me.optVarType2.TabStop = True
        Me.optVarType2.Text = "&Ja / Nein Checkbox"
        Me.optVarType2.UseVisualStyleBackColor = True
        '
        'optVarType4
        '
        Me.optVarType4.AutoSize = True
        Me.optVarType4.Location = New System.Drawing.Point(10, 111)
        Me.optVarType4.Name = "optVarType4"
        Me.optVarType4.Size = New System.Drawing.Size(135, 17)
        Me.optVarType4.TabIndex = 4
        Me.optVarType4.TabStop = True
        Me.optVarType4.Text = "&Datum (Jahr zweistellig)"
        Me.optVarType4.UseVisualStyleBackColor = True
        '
        'optVarType3
        '
        Me.optVarType3.AutoSize = True
        Me.optVarType3.Location = New System.Drawing.Point(10, 88)
        Me.optVarType3.Name = "optVarType3"
        Me.optVarType3.Size = New System.Drawing.Size(94, 17)
        Me.optVarType3.TabIndex = 3
        Me.optVarType3.TabStop = True
        Me.optVarType3.Text = "&Adressnummer"
        Me.optVarType3.UseVisualStyleBackColor = True
        '
        'frVarCheckbox
        '
        Me.frVarCheckbox.Controls.Add(Me.optCheckbox1)
        Me.frVarCheckbox.Controls.Add(Me.optCheckbox0)
        Me.frVarCheckbox.Enabled = False
        Me.frVarCheckbox.Location = New System.Drawing.Point(4, 176)
        Me.frVarCheckbox.Name = "frVarCheckbox"
        Me.frVarCheckbox.Size = New System.Drawing.Size(389, 120)
        Me.frVarCheckbox.Style = galvolin.ui.XPFameStyle.Standard
        Me.frVarCheckbox.TabIndex = 4
        Me.frVarCheckbox.TabStop = False
        Me.frVarCheckbox.Text = "Ja / Nein Checkbox"
        Me.frVarCheckbox.Visible = False
        '
        'optCheckbox1
        '
        Me.optCheckbox1.AutoSize = True
        Me.optCheckbox1.Location = New System.Drawing.Point(10, 71)
        Me.optCheckbox1.Name = "optCheckbox1"
        Me.optCheckbox1.Size = New System.Drawing.Size(189, 17)
        Me.optCheckbox1.TabIndex = 1
        Me.optCheckbox1.TabStop = True
        Me.optCheckbox1.Text = "&Nein (markiert, wenn Wert = NEIN)"
        Me.optCheckbox1.UseVisualStyleBackColor = True
        '
        'optCheckbox0
        '
        Me.optCheckbox0.AutoSize = True
        Me.optCheckbox0.Location = New System.Drawing.Point(10, 34)
        Me.optCheckbox0.Name = "optCheckbox0"
        Me.optCheckbox0.Size = New System.Drawing.Size(164, 17)
        Me.optCheckbox0.TabIndex = 0
        Me.optCheckbox0.TabStop = True
        Me.optCheckbox0.Text = "&Ja (markiert, wenn Wert = JA)"
        Me.optCheckbox0.UseVisualStyleBackColor = True
        '
        'frmUIGetMSKName
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(508, 199)
        Me.Controls.Add(Me.frName)
        Me.Controls.Add(Me.XpToolBar1)
        Me.Controls.Add(Me.XpsAbschluss1)
        Me.Controls.Add(Me.frVarType)
        Me.Controls.Add(Me.frVarCheckbox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmUIGetMSKName"
        Me.Text = "WDM-Textvariablen-Datenbank - Maskennamen bestimmen"
        Me.frName.ResumeLayout(False)
        Me.frName.PerformLayout()
        Me.frVarType.ResumeLayout(False)
        Me.frVarType.PerformLayout()
        Me.frVarAdresse.ResumeLayout(False)
        Me.frVarAdresse.PerformLayout()
        Me.frVarCheckbox.ResumeLayout(False)
        Me.frVarCheckbox.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
    Friend WithEvents XpToolBar1 As galvolin.ui.XPToolBar
    Friend WithEvents frName As galvolin.ui.XPFrame
    Friend WithEvents lblPrompt2 As System.Windows.Forms.Label
    Friend WithEvents lblPrompt1 As System.Windows.Forms.Label
    Friend WithEvents txtName As galvolin.ui.XPTextBox
    Friend WithEvents cmbReferate As galvolin.ui.XPComfo
    Friend WithEvents txtBeschreibung As galvolin.ui.XPTextBox
    Friend WithEvents lblPrompt0 As System.Windows.Forms.Label
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents lblPoolbez As System.Windows.Forms.Label
    Friend WithEvents frVarType As galvolin.ui.XPFrame
    Friend WithEvents optVarType0 As galvolin.ui.XPRadioButton
    Friend WithEvents optVarType7 As galvolin.ui.XPRadioButton
    Friend WithEvents optVarType6 As galvolin.ui.XPRadioButton
    Friend WithEvents optVarType5 As galvolin.ui.XPRadioButton
    Friend WithEvents optVarType4 As galvolin.ui.XPRadioButton
    Friend WithEvents optVarType3 As galvolin.ui.XPRadioButton
    Friend WithEvents optVarType2 As galvolin.ui.XPRadioButton
    Friend WithEvents optVarType1 As galvolin.ui.XPRadioButton
    Friend WithEvents frVarCheckbox As galvolin.ui.XPFrame
    Friend WithEvents optCheckbox1 As galvolin.ui.XPRadioButton
    Friend WithEvents optCheckbox0 As galvolin.ui.XPRadioButton
    Friend WithEvents frVarAdresse As galvolin.ui.XPFrame
    Friend WithEvents cmbAdressVar As galvolin.ui.XPComfo
    Friend WithEvents lblAdrDesc As System.Windows.Forms.TextBox
End Class
