Namespace notariat.ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNotUrkundeEntwurf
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmNotUrkundeEntwurf))
        Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss()
        Me.XpToolBar1 = New galvolin.ui.XPToolBar()
        Me.XpFrame1 = New galvolin.ui.XPFrame()
        Me.cboEntwürfe = New galvolin.ui.XPCombo()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblUrkundenNummer = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblAktenNummer = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.XpFrame1.SuspendLayout()
        Me.SuspendLayout()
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
        Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 107)
        Me.XpsAbschluss1.Name = "XpsAbschluss1"
        Me.XpsAbschluss1.Size = New System.Drawing.Size(441, 35)
        Me.XpsAbschluss1.TabIndex = 0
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
        Me.XpToolBar1.Size = New System.Drawing.Size(441, 26)
        Me.XpToolBar1.TabIndex = 1
        Me.XpToolBar1.Text = "XpToolBar1"
        '
        'XpFrame1
        '
        Me.XpFrame1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.XpFrame1.BackColor = System.Drawing.Color.FromArgb(CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer))
        Me.XpFrame1.Controls.Add(Me.cboEntwürfe)
        Me.XpFrame1.Controls.Add(Me.Label3)
        Me.XpFrame1.Controls.Add(Me.lblUrkundenNummer)
        Me.XpFrame1.Controls.Add(Me.Label2)
        Me.XpFrame1.Controls.Add(Me.lblAktenNummer)
        Me.XpFrame1.Controls.Add(Me.Label1)
        Me.XpFrame1.Location = New System.Drawing.Point(4, 31)
        Me.XpFrame1.Name = "XpFrame1"
        Me.XpFrame1.ShowCaption = False
        Me.XpFrame1.Size = New System.Drawing.Size(433, 71)
        Me.XpFrame1.Style = galvolin.ui.XPFameStyle.Transparent
        Me.XpFrame1.TabIndex = 2
        Me.XpFrame1.TabStop = False
        Me.XpFrame1.Text = "XpFrame1"
        '
        'cboEntwürfe
        '
        Me.cboEntwürfe.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboEntwürfe.BorderColor = System.Drawing.Color.DarkGray
        Me.cboEntwürfe.Location = New System.Drawing.Point(96, 38)
        Me.cboEntwürfe.Name = "cboEntwürfe"
        Me.cboEntwürfe.SelectedIndex = -1
        Me.cboEntwürfe.Size = New System.Drawing.Size(331, 22)
        Me.cboEntwürfe.TabIndex = 5
        Me.cboEntwürfe.Ziffernwahl = False
        Me.cboEntwürfe.ZInit = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 42)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(46, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Entwurf:"
        '
        'lblUrkundenNummer
        '
        Me.lblUrkundenNummer.AutoSize = True
        Me.lblUrkundenNummer.Location = New System.Drawing.Point(213, 16)
        Me.lblUrkundenNummer.Name = "lblUrkundenNummer"
        Me.lblUrkundenNummer.Size = New System.Drawing.Size(19, 13)
        Me.lblUrkundenNummer.TabIndex = 3
        Me.lblUrkundenNummer.Text = "<>"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(164, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(43, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "UR-Nr.:"
        '
        'lblAktenNummer
        '
        Me.lblAktenNummer.AutoSize = True
        Me.lblAktenNummer.Location = New System.Drawing.Point(93, 16)
        Me.lblAktenNummer.Name = "lblAktenNummer"
        Me.lblAktenNummer.Size = New System.Drawing.Size(19, 13)
        Me.lblAktenNummer.TabIndex = 1
        Me.lblAktenNummer.Text = "<>"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(75, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Aktennummer:"
        '
        'frmNotUrkundeEntwurf
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(441, 142)
        Me.Controls.Add(Me.XpFrame1)
        Me.Controls.Add(Me.XpToolBar1)
        Me.Controls.Add(Me.XpsAbschluss1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmNotUrkundeEntwurf"
        Me.Text = "Urkundenentwurf laden"
        Me.XpFrame1.ResumeLayout(False)
        Me.XpFrame1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
    Friend WithEvents XpToolBar1 As galvolin.ui.XPToolBar
    Friend WithEvents XpFrame1 As galvolin.ui.XPFrame
    Friend WithEvents cboEntwürfe As galvolin.ui.XPCombo
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblUrkundenNummer As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblAktenNummer As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
End Namespace
