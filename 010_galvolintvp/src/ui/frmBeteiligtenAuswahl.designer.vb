Namespace ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBeteiligtenAuswahl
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBeteiligtenAuswahl))
        Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss()
        Me.XpToolBar1 = New galvolin.ui.XPToolBar()
        Me.XpFrame1 = New galvolin.ui.XPFrame()
        Me.lblWahl = New System.Windows.Forms.Label()
        Me.XpFrame2 = New galvolin.ui.XPFrame()
        Me.aBetBaum1 = New galvolin.stm.ui.XPABTree()
        Me.RaHelpProvider1 = New Selvolio.Central.Help.RAHelpProvider()
        Me.XpFrame1.SuspendLayout()
        Me.XpFrame2.SuspendLayout()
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
        Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 231)
        Me.XpsAbschluss1.Name = "XpsAbschluss1"
        Me.XpsAbschluss1.Size = New System.Drawing.Size(336, 35)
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
        Me.XpToolBar1.Size = New System.Drawing.Size(336, 26)
        Me.XpToolBar1.TabIndex = 1
        Me.XpToolBar1.Text = "XpToolBar1"
        '
        'XpFrame1
        '
        Me.XpFrame1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XpFrame1.Controls.Add(Me.lblWahl)
        Me.XpFrame1.Location = New System.Drawing.Point(0, 32)
        Me.XpFrame1.Name = "XpFrame1"
        Me.XpFrame1.ShowCaption = False
        Me.XpFrame1.Size = New System.Drawing.Size(336, 34)
        Me.XpFrame1.Style = galvolin.ui.XPFameStyle.Abgerundet
        Me.XpFrame1.TabIndex = 2
        Me.XpFrame1.TabStop = False
        Me.XpFrame1.Text = "XpFrame1"
        '
        'lblWahl
        '
        Me.lblWahl.AutoSize = True
        Me.lblWahl.Location = New System.Drawing.Point(7, 11)
        Me.lblWahl.Name = "lblWahl"
        Me.lblWahl.Size = New System.Drawing.Size(32, 13)
        Me.lblWahl.TabIndex = 0
        Me.lblWahl.Text = "Akte:"
        '
        'XpFrame2
        '
        Me.XpFrame2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XpFrame2.Controls.Add(Me.aBetBaum1)
        Me.XpFrame2.Location = New System.Drawing.Point(0, 72)
        Me.XpFrame2.Name = "XpFrame2"
        Me.XpFrame2.ShowCaption = False
        Me.XpFrame2.Size = New System.Drawing.Size(336, 153)
        Me.XpFrame2.Style = galvolin.ui.XPFameStyle.Abgerundet
        Me.XpFrame2.TabIndex = 3
        Me.XpFrame2.TabStop = False
        Me.XpFrame2.Text = "XpFrame2"
        '
        'aBetBaum1
        '
        Me.aBetBaum1.AdressenAnzeigen = True
        Me.aBetBaum1.AlleAusklappen = False
        Me.aBetBaum1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.aBetBaum1.AnsprechpartnerAnzeigen = True
        Me.aBetBaum1.AutoCheckChilds = False
        Me.aBetBaum1.AutoCheckParent = True
        Me.aBetBaum1.BackColor = System.Drawing.SystemColors.Window
        Me.aBetBaum1.HideSelection = False
        Me.aBetBaum1.LeereBeteiligteAusblenden = False
        Me.aBetBaum1.Location = New System.Drawing.Point(7, 11)
        Me.aBetBaum1.Margin = New System.Windows.Forms.Padding(4)
        Me.aBetBaum1.Multipleselection = False
        Me.aBetBaum1.Name = "aBetBaum1"
        Me.aBetBaum1.Scrollable = True
        Me.aBetBaum1.Size = New System.Drawing.Size(323, 136)
        Me.aBetBaum1.TabIndex = 0
        Me.aBetBaum1.VertreterAnsprechpartnerAnzeigen = False
        '
        'frmBeteiligtenAuswahl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(336, 266)
        Me.Controls.Add(Me.XpFrame2)
        Me.Controls.Add(Me.XpFrame1)
        Me.Controls.Add(Me.XpToolBar1)
        Me.Controls.Add(Me.XpsAbschluss1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBeteiligtenAuswahl"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Beteiligtenauswahl"
        Me.XpFrame1.ResumeLayout(False)
        Me.XpFrame1.PerformLayout()
        Me.XpFrame2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
    Friend WithEvents XpToolBar1 As galvolin.ui.XPToolBar
    Friend WithEvents XpFrame1 As galvolin.ui.XPFrame
    Friend WithEvents lblWahl As System.Windows.Forms.Label
    Friend WithEvents XpFrame2 As galvolin.ui.XPFrame
    Friend WithEvents aBetBaum1 As galvolin.stm.ui.XPABTree
    Friend WithEvents RaHelpProvider1 As Selvolio.Central.Help.RAHelpProvider
End Class
End Namespace
