Namespace View
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPrintSetup
    Inherits galvolin.ui.XPForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPrintSetup))
        Dim XpFrame2 As galvolin.ui.XPFrame
        Dim lblDrucker As System.Windows.Forms.Label
        Dim lblSchacht As System.Windows.Forms.Label
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.cmbPrinter = New galvolin.ui.RAPrinterCombo()
        Me.cmbTray = New galvolin.ui.XPComfo()
        Me.fraAnlagen = New galvolin.ui.XPFrame()
        Me.chkPrintAttachments = New galvolin.ui.XPCheckButton()
        Me.XpToolBar1 = New galvolin.ui.XPToolBar()
        Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss()
        XpFrame2 = New galvolin.ui.XPFrame()
        lblDrucker = New System.Windows.Forms.Label()
        lblSchacht = New System.Windows.Forms.Label()
        XpFrame2.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.fraAnlagen.SuspendLayout()
        Me.SuspendLayout()
        '
        'XpFrame2
        '
        XpFrame2.AutoSize = True
        XpFrame2.Controls.Add(Me.TableLayoutPanel1)
        XpFrame2.Dock = System.Windows.Forms.DockStyle.Top
        XpFrame2.Location = New System.Drawing.Point(1, 31)
        XpFrame2.Margin = New System.Windows.Forms.Padding(2)
        XpFrame2.Name = "XpFrame1"
        XpFrame2.Padding = New System.Windows.Forms.Padding(3, 7, 3, 7)
        XpFrame2.Size = New System.Drawing.Size(352, 74)
        XpFrame2.Style = Global.galvolin.ui.XPFameStyle.XpFrame
        XpFrame2.TabIndex = 2
        XpFrame2.TabStop = False
        XpFrame2.Text = "Drucker"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.cmbPrinter, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(lblDrucker, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(lblSchacht, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.cmbTray, 1, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 20)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(2)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(346, 47)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'cmbPrinter
        '
        Me.cmbPrinter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbPrinter.FormattingEnabled = True
        Me.cmbPrinter.Location = New System.Drawing.Point(56, 2)
        Me.cmbPrinter.Margin = New System.Windows.Forms.Padding(2)
        Me.cmbPrinter.Name = "cmbPrinter"
        Me.cmbPrinter.RAPrinter = Nothing
        Me.cmbPrinter.Size = New System.Drawing.Size(288, 21)
        Me.cmbPrinter.TabIndex = 1
        '
        'lblDrucker
        '
        lblDrucker.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        lblDrucker.AutoSize = True
        lblDrucker.Location = New System.Drawing.Point(2, 0)
        lblDrucker.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        lblDrucker.Name = "Label1"
        lblDrucker.Size = New System.Drawing.Size(48, 23)
        lblDrucker.TabIndex = 0
        lblDrucker.Text = "&Drucker:"
        lblDrucker.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSchacht
        '
        lblSchacht.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        lblSchacht.AutoSize = True
        lblSchacht.Location = New System.Drawing.Point(2, 23)
        lblSchacht.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        lblSchacht.Name = "Label2"
        lblSchacht.Size = New System.Drawing.Size(50, 24)
        lblSchacht.TabIndex = 2
        lblSchacht.Text = "&Schacht:"
        lblSchacht.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbTray
        '
        Me.cmbTray.AfterEditFindOldEntryInColNr = 0
        Me.cmbTray.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbTray.DropDownWidth = 300
        Me.cmbTray.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbTray.IntegralHeight = False
        Me.cmbTray.Location = New System.Drawing.Point(56, 25)
        Me.cmbTray.Margin = New System.Windows.Forms.Padding(2)
        Me.cmbTray.Name = "cmbTray"
        Me.cmbTray.Size = New System.Drawing.Size(288, 21)
        Me.cmbTray.TabIndex = 3
        '
        'fraAnlagen
        '
        Me.fraAnlagen.AutoSize = True
        Me.fraAnlagen.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.fraAnlagen.Controls.Add(Me.chkPrintAttachments)
        Me.fraAnlagen.Dock = System.Windows.Forms.DockStyle.Top
        Me.fraAnlagen.Location = New System.Drawing.Point(1, 105)
        Me.fraAnlagen.Margin = New System.Windows.Forms.Padding(2)
        Me.fraAnlagen.Name = "fraAnlagen"
        Me.fraAnlagen.Padding = New System.Windows.Forms.Padding(3, 7, 3, 6)
        Me.fraAnlagen.Size = New System.Drawing.Size(352, 61)
        Me.fraAnlagen.Style = Global.galvolin.ui.XPFameStyle.XpFrame
        Me.fraAnlagen.TabIndex = 3
        Me.fraAnlagen.TabStop = False
        Me.fraAnlagen.Text = "Anlagen"
        '
        'chkPrintAttachments
        '
        Me.chkPrintAttachments.AutoSize = True
        Me.chkPrintAttachments.BoxTextSpacing = 3
        Me.chkPrintAttachments.Location = New System.Drawing.Point(11, 21)
        Me.chkPrintAttachments.Margin = New System.Windows.Forms.Padding(2)
        Me.chkPrintAttachments.Name = "chkPrintAttachments"
        Me.chkPrintAttachments.Size = New System.Drawing.Size(127, 19)
        Me.chkPrintAttachments.TabIndex = 0
        Me.chkPrintAttachments.Text = "&Anlagen drucken"
        Me.chkPrintAttachments.UseVisualStyleBackColor = True
        '
        'XpToolBar1
        '
        Me.XpToolBar1.BackColor = System.Drawing.Color.White
        Me.XpToolBar1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.XpToolBar1.ForeColor = System.Drawing.Color.Black
        Me.XpToolBar1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.XpToolBar1.Location = New System.Drawing.Point(0, 31)
        Me.XpToolBar1.MinimumSize = New System.Drawing.Size(0, 26)
        Me.XpToolBar1.Name = "XpToolBar1"
        Me.XpToolBar1.Padding = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.XpToolBar1.Size = New System.Drawing.Size(354, 26)
        Me.XpToolBar1.TabIndex = 0
        Me.XpToolBar1.Text = "XpToolBar1"
        Me.XpToolBar1.Visible = False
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
        Me.XpsAbschluss1.Location = New System.Drawing.Point(1, 166)
        Me.XpsAbschluss1.Name = "XpsAbschluss1"
        Me.XpsAbschluss1.Size = New System.Drawing.Size(352, 35)
        Me.XpsAbschluss1.TabIndex = 1
        Me.XpsAbschluss1.TabStop = False
        Me.XpsAbschluss1.Text = "XpsAbschluss1"
        '
        'frmPrintSetup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ClientSize = New System.Drawing.Size(354, 202)
        Me.Controls.Add(Me.fraAnlagen)
        Me.Controls.Add(XpFrame2)
        Me.Controls.Add(Me.XpsAbschluss1)
        Me.Controls.Add(Me.XpToolBar1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(354, 39)
        Me.Name = "frmPrintSetup"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Drucken"
        XpFrame2.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.fraAnlagen.ResumeLayout(False)
        Me.fraAnlagen.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents XpToolBar1 As galvolin.ui.XPToolBar
    Friend WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmbPrinter As galvolin.ui.RAPrinterCombo
    Friend WithEvents cmbTray As galvolin.ui.XPComfo
    Friend WithEvents chkPrintAttachments As galvolin.ui.XPCheckButton
    Friend WithEvents fraAnlagen As galvolin.ui.XPFrame
End Class
End Namespace
