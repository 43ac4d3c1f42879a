Imports Selvolio.Central.Documents.Channels
Imports SELVOLIO.Central.UI.EAFileBrowser
Imports SELVOLIO.Central.UI.EAFileBrowser.BusinessLogic

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDocumentsEx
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

    Public WithEvents XPToolBar1 As galvolin.ui.XPToolBar
    Public WithEvents XPSAbschluss1 As galvolin.ui.XPSAbschluss
    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.XPToolBar1 = New galvolin.ui.XPToolBar()
        Me.XPSAbschluss1 = New galvolin.ui.XPSAbschluss()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.RadioButtonZip = New System.Windows.Forms.RadioButton()
        Me.RadioButtonEGVP2 = New System.Windows.Forms.RadioButton()
        Me.RadioButtonEGVP = New System.Windows.Forms.RadioButton()
        Me.RadioButtonGBK = New System.Windows.Forms.RadioButton()
        Me.Egvp1 = New EGVP()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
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
        Me.XPToolBar1.Size = New System.Drawing.Size(773, 26)
        Me.XPToolBar1.TabIndex = 2
        '
        'XPSAbschluss1
        '
        Me.XPSAbschluss1.BackColor = System.Drawing.Color.White
        Me.XPSAbschluss1.CausesValidation = False
        Me.XPSAbschluss1.CheckBoxDruckenChecked = False
        Me.XPSAbschluss1.CheckBoxDruckenVisible = False
        Me.XPSAbschluss1.CheckBoxEAkteChecked = False
        Me.XPSAbschluss1.CheckBoxEAkteVisible = False
        Me.XPSAbschluss1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.XPSAbschluss1.Location = New System.Drawing.Point(0, 429)
        Me.XPSAbschluss1.Name = "XPSAbschluss1"
        Me.XPSAbschluss1.Size = New System.Drawing.Size(773, 35)
        Me.XPSAbschluss1.TabIndex = 1
        Me.XPSAbschluss1.TabStop = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.RadioButtonZip)
        Me.GroupBox1.Controls.Add(Me.RadioButtonEGVP2)
        Me.GroupBox1.Controls.Add(Me.RadioButtonEGVP)
        Me.GroupBox1.Controls.Add(Me.RadioButtonGBK)
        Me.GroupBox1.Location = New System.Drawing.Point(41, 364)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(611, 44)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Method"
        '
        'RadioButtonZip
        '
        Me.RadioButtonZip.AutoSize = True
        Me.RadioButtonZip.Location = New System.Drawing.Point(433, 19)
        Me.RadioButtonZip.Name = "RadioButtonZip"
        Me.RadioButtonZip.Size = New System.Drawing.Size(138, 17)
        Me.RadioButtonZip.TabIndex = 3
        Me.RadioButtonZip.TabStop = True
        Me.RadioButtonZip.Text = "EGVP Message Zipping"
        Me.RadioButtonZip.UseVisualStyleBackColor = True
        '
        'RadioButtonEGVP2
        '
        Me.RadioButtonEGVP2.AutoSize = True
        Me.RadioButtonEGVP2.Location = New System.Drawing.Point(219, 19)
        Me.RadioButtonEGVP2.Name = "RadioButtonEGVP2"
        Me.RadioButtonEGVP2.Size = New System.Drawing.Size(194, 17)
        Me.RadioButtonEGVP2.TabIndex = 2
        Me.RadioButtonEGVP2.TabStop = True
        Me.RadioButtonEGVP2.Text = "EGVP Message Save but Not Send"
        Me.RadioButtonEGVP2.UseVisualStyleBackColor = True
        '
        'RadioButtonEGVP
        '
        Me.RadioButtonEGVP.AutoSize = True
        Me.RadioButtonEGVP.Location = New System.Drawing.Point(109, 19)
        Me.RadioButtonEGVP.Name = "RadioButtonEGVP"
        Me.RadioButtonEGVP.Size = New System.Drawing.Size(96, 17)
        Me.RadioButtonEGVP.TabIndex = 1
        Me.RadioButtonEGVP.Text = "EGVP Sending"
        Me.RadioButtonEGVP.UseVisualStyleBackColor = True
        '
        'RadioButtonGBK
        '
        Me.RadioButtonGBK.AutoSize = True
        Me.RadioButtonGBK.Checked = True
        Me.RadioButtonGBK.Location = New System.Drawing.Point(10, 19)
        Me.RadioButtonGBK.Name = "RadioButtonGBK"
        Me.RadioButtonGBK.Size = New System.Drawing.Size(89, 17)
        Me.RadioButtonGBK.TabIndex = 0
        Me.RadioButtonGBK.TabStop = True
        Me.RadioButtonGBK.Text = "GBK Sending"
        Me.RadioButtonGBK.UseVisualStyleBackColor = True
        '
        'Egvp1
        '
        Me.Egvp1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Egvp1.BackColor = System.Drawing.Color.Transparent
        Me.Egvp1.CommandString = ""
        Me.Egvp1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Egvp1.FrameCaption = " "
        Me.Egvp1.FrameStyle = FrameStyleType.fsNone
        Me.Egvp1.GridColumns = GridColumnType.Datei Or GridColumnType.Bemerkung Or GridColumnType.Datum Or GridColumnType.Druck Or GridColumnType.Kopien
        Me.Egvp1.Location = New System.Drawing.Point(41, 69)
        Me.Egvp1.Margin = New System.Windows.Forms.Padding(0)
        Me.Egvp1.Name = "Egvp1"
        Me.Egvp1.ShowFrame = True
        Me.Egvp1.Size = New System.Drawing.Size(626, 272)
        Me.Egvp1.TabIndex = 0
        '
        'frmDocumentsEx
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(773, 464)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.XPToolBar1)
        Me.Controls.Add(Me.XPSAbschluss1)
        Me.Controls.Add(Me.Egvp1)
        Me.KeyPreview = True
        Me.Name = "frmDocumentsEx"
        Me.Text = "ERV-Versand"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Egvp1 As EGVP
    Friend WithEvents GroupBox1 As Windows.Forms.GroupBox
    Friend WithEvents RadioButtonEGVP As Windows.Forms.RadioButton
    Friend WithEvents RadioButtonGBK As Windows.Forms.RadioButton
    Friend WithEvents RadioButtonZip As Windows.Forms.RadioButton
    Friend WithEvents RadioButtonEGVP2 As Windows.Forms.RadioButton
End Class
