<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEAkte
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents RAGridII1 As galvolin.ui.XPGrid
    Public WithEvents XPSAbschluss1 As galvolin.ui.XPSAbschluss
  Public WithEvents XPToolBar1 As galvolin.ui.XPToolBar
  Public WithEvents AktennrControl1 As galvolin.stm.ui.XPAktenNr
  Public WithEvents lblKurzbez As System.Windows.Forms.Label
  Public WithEvents Label2 As System.Windows.Forms.Label
  'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
  'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
  'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
  <System.Diagnostics.DebuggerStepThrough()>
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
    Me.RAGridII1 = New galvolin.ui.XPGrid()
    Me.XPSAbschluss1 = New galvolin.ui.XPSAbschluss()
    Me.chkPDF = New galvolin.ui.XPCheckButton()
    Me.XPToolBar1 = New galvolin.ui.XPToolBar()
    Me.AktennrControl1 = New galvolin.stm.ui.XPAktenNr()
    Me.lblKurzbez = New System.Windows.Forms.Label()
    Me.Label2 = New System.Windows.Forms.Label()
    Me.RaHelpProvider1 = New Selvolio.Central.Help.RAHelpProvider()
    CType(Me.RAGridII1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.XPSAbschluss1.SuspendLayout()
    Me.SuspendLayout()
    '
    'RAGridII1
    '
    Me.RAGridII1.AllowUserToAddRows = False
    Me.RAGridII1.AllowUserToDeleteRows = False
    Me.RAGridII1.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
    Me.RAGridII1.BackgroundColor = System.Drawing.Color.White
    Me.RAGridII1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.RAGridII1.Cursor = System.Windows.Forms.Cursors.Default
    Me.RAGridII1.DrawCellBorders = True
    Me.RAGridII1.DrawCellDividerH = True
    Me.RAGridII1.DrawCellDividerV = True
    Me.RAGridII1.FooterFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
    Me.RAGridII1.FormatString = ""
    Me.RAGridII1.GridColor = System.Drawing.Color.FromArgb(CType(CType(73, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(73, Byte), Integer))
    Me.RAGridII1.Location = New System.Drawing.Point(3, 66)
    Me.RAGridII1.Name = "RAGridII1"
    Me.RAGridII1.PrintFitToPageWidth = True
    Me.RAGridII1.PrintIgnoreStyles = False
    Me.RAGridII1.PrintShowPreview = False
    Me.RAGridII1.ReadOnly = True
    Me.RAGridII1.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.RAGridII1.RowTemplate.Height = 24
    Me.RAGridII1.RTFNoColor = False
    Me.RAGridII1.RtfWidth = 0
    Me.RAGridII1.Size = New System.Drawing.Size(755, 319)
    Me.RAGridII1.TabIndex = 3
    Me.RAGridII1.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
    '
    'XPSAbschluss1
    '
    Me.XPSAbschluss1.BackColor = System.Drawing.Color.White
    Me.XPSAbschluss1.CausesValidation = False
    Me.XPSAbschluss1.CheckBoxDruckenChecked = False
    Me.XPSAbschluss1.CheckBoxDruckenVisible = False
    Me.XPSAbschluss1.CheckBoxEAkteChecked = False
    Me.XPSAbschluss1.CheckBoxEAkteVisible = False
    Me.XPSAbschluss1.Controls.Add(Me.chkPDF)
    Me.XPSAbschluss1.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.XPSAbschluss1.Location = New System.Drawing.Point(0, 386)
    Me.XPSAbschluss1.Name = "XPSAbschluss1"
    Me.XPSAbschluss1.Size = New System.Drawing.Size(761, 35)
    Me.XPSAbschluss1.TabIndex = 4
    Me.XPSAbschluss1.TabStop = False
    '
    'chkPDF
    '
    Me.chkPDF.AutoSize = True
    Me.chkPDF.BoxTextSpacing = 3
    Me.chkPDF.Location = New System.Drawing.Point(6, 10)
    Me.chkPDF.Name = "chkPDF"
    Me.chkPDF.Size = New System.Drawing.Size(261, 19)
    Me.chkPDF.TabIndex = 4
    Me.chkPDF.Text = "Ausgewählte Dateien im Format &PDF anfügen"
    Me.chkPDF.UseVisualStyleBackColor = True
    Me.chkPDF.Visible = False
    '
    'XPToolBar1
    '
    Me.XPToolBar1.BackColor = System.Drawing.Color.White
    Me.XPToolBar1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
    Me.XPToolBar1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
    Me.XPToolBar1.ForeColor = System.Drawing.Color.Black
    Me.XPToolBar1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
    Me.XPToolBar1.Location = New System.Drawing.Point(0, 0)
    Me.XPToolBar1.MinimumSize = New System.Drawing.Size(0, 26)
    Me.XPToolBar1.Name = "XPToolBar1"
    Me.XPToolBar1.Padding = New System.Windows.Forms.Padding(2, 0, 2, 0)
    Me.XPToolBar1.Size = New System.Drawing.Size(761, 26)
    Me.XPToolBar1.TabIndex = 5
    '
    'AktennrControl1
    '
    Me.AktennrControl1.AbgelegtZulaessig = True
    Me.AktennrControl1.AktenNrVorschlag = CType(0, galvolin.stm.ui.AktenNrVorschlagEnum)
    Me.AktennrControl1.LabelWidth = 100
    Me.AktennrControl1.lLeseart = CType(127, galvolin.stm.clsAktenroutinen.raEnumlleseart)
    Me.AktennrControl1.Location = New System.Drawing.Point(49, 33)
    Me.AktennrControl1.MinimumSize = New System.Drawing.Size(81, 20)
    Me.AktennrControl1.Name = "AktennrControl1"
    Me.AktennrControl1.Padding = New System.Windows.Forms.Padding(0, 0, 2, 0)
    Me.AktennrControl1.Size = New System.Drawing.Size(119, 21)
    Me.AktennrControl1.TabIndex = 1
    '
    'lblKurzbez
    '
    Me.lblKurzbez.AutoSize = True
    Me.lblKurzbez.BackColor = System.Drawing.Color.Transparent
    Me.lblKurzbez.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblKurzbez.ForeColor = System.Drawing.SystemColors.ControlText
    Me.lblKurzbez.Location = New System.Drawing.Point(174, 38)
    Me.lblKurzbez.Name = "lblKurzbez"
    Me.lblKurzbez.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lblKurzbez.Size = New System.Drawing.Size(0, 13)
    Me.lblKurzbez.TabIndex = 2
    Me.lblKurzbez.UseMnemonic = False
    '
    'Label2
    '
    Me.Label2.AutoSize = True
    Me.Label2.BackColor = System.Drawing.Color.Transparent
    Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
    Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
    Me.Label2.Location = New System.Drawing.Point(6, 38)
    Me.Label2.Name = "Label2"
    Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.Label2.Size = New System.Drawing.Size(32, 13)
    Me.Label2.TabIndex = 0
    Me.Label2.Text = "&Akte:"
    '
    'frmEAkte
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
    Me.BackColor = System.Drawing.Color.White
    Me.ClientSize = New System.Drawing.Size(761, 421)
    Me.Controls.Add(Me.RAGridII1)
    Me.Controls.Add(Me.XPSAbschluss1)
    Me.Controls.Add(Me.XPToolBar1)
    Me.Controls.Add(Me.AktennrControl1)
    Me.Controls.Add(Me.lblKurzbez)
    Me.Controls.Add(Me.Label2)
    Me.Cursor = System.Windows.Forms.Cursors.Default
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.KeyPreview = True
    Me.Location = New System.Drawing.Point(201, 354)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "frmEAkte"
    Me.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
    Me.Text = "E-Akte"
    CType(Me.RAGridII1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.XPSAbschluss1.ResumeLayout(False)
    Me.XPSAbschluss1.PerformLayout()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents chkPDF As galvolin.ui.XPCheckButton
  Friend WithEvents RaHelpProvider1 As Selvolio.Central.Help.RAHelpProvider
End Class
