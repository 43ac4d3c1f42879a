Namespace Textbausteine.ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTextbausteine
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTextbausteine))
        Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss()
        Me.XpToolBar1 = New galvolin.ui.XPToolBar()
        Me.XpFrame1 = New galvolin.ui.XPFrame()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.XpTBSListe0 = New System.Windows.Forms.ListBox()
        Me.RaHelpProvider1 = New Selvolio.Central.Help.RAHelpProvider()
        Me.XpFrame1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.SuspendLayout()
        '
        'XpsAbschluss1
        '
        Me.XpsAbschluss1.BackColor = System.Drawing.Color.White
        Me.XpsAbschluss1.ButtonCancelVisible = False
        Me.XpsAbschluss1.CausesValidation = False
        Me.XpsAbschluss1.CheckBoxDruckenChecked = False
        Me.XpsAbschluss1.CheckBoxDruckenVisible = False
        Me.XpsAbschluss1.CheckBoxEAkteChecked = False
        Me.XpsAbschluss1.CheckBoxEAkteVisible = False
        Me.XpsAbschluss1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 251)
        Me.XpsAbschluss1.Name = "XpsAbschluss1"
        Me.XpsAbschluss1.Size = New System.Drawing.Size(385, 35)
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
        Me.XpToolBar1.Size = New System.Drawing.Size(385, 26)
        Me.XpToolBar1.TabIndex = 1
        Me.XpToolBar1.Text = "XpToolBar1"
        '
        'XpFrame1
        '
        Me.XpFrame1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XpFrame1.BackColor = System.Drawing.Color.FromArgb(CType(CType(180, Byte), Integer), CType(CType(183, Byte), Integer), CType(CType(202, Byte), Integer))
        Me.XpFrame1.Controls.Add(Me.TabControl1)
        Me.XpFrame1.Location = New System.Drawing.Point(0, 25)
        Me.XpFrame1.Name = "XpFrame1"
        Me.XpFrame1.Size = New System.Drawing.Size(385, 226)
        Me.XpFrame1.Style = galvolin.ui.XPFameStyle.Abgerundet
        Me.XpFrame1.TabIndex = 2
        Me.XpFrame1.TabStop = False
        Me.XpFrame1.Text = "XpFrame1"
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Location = New System.Drawing.Point(0, 11)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(385, 206)
        Me.TabControl1.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.XpTBSListe0)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(377, 180)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'XpTBSListe0
        '
        Me.XpTBSListe0.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XpTBSListe0.FormattingEnabled = True
        Me.XpTBSListe0.HorizontalScrollbar = True
        Me.XpTBSListe0.Location = New System.Drawing.Point(2, 3)
        Me.XpTBSListe0.Name = "XpTBSListe0"
        Me.XpTBSListe0.Size = New System.Drawing.Size(373, 160)
        Me.XpTBSListe0.TabIndex = 0
        '
        'frmTextbausteine
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(385, 286)
        Me.Controls.Add(Me.XpFrame1)
        Me.Controls.Add(Me.XpToolBar1)
        Me.Controls.Add(Me.XpsAbschluss1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTextbausteine"
        Me.Text = "Textbausteine einfügen"
        Me.XpFrame1.ResumeLayout(false)
        Me.TabControl1.ResumeLayout(false)
        Me.TabPage1.ResumeLayout(false)
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
    Friend WithEvents XpToolBar1 As galvolin.ui.XPToolBar
    Friend WithEvents XpFrame1 As galvolin.ui.XPFrame
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents XpTBSListe0 As System.Windows.Forms.ListBox
    Friend WithEvents RaHelpProvider1 As Selvolio.Central.Help.RAHelpProvider

End Class
End Namespace
