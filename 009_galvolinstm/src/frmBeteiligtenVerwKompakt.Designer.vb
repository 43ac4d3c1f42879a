<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBeteiligtenVerwKompakt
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBeteiligtenVerwKompakt))
        Me.lbHowToLabel = New System.Windows.Forms.Label()
        Me.pbGALVOLIN = New System.Windows.Forms.PictureBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lbState = New System.Windows.Forms.Label()
        Me.btnConvert = New System.Windows.Forms.Button()
        Me.lbAdv = New System.Windows.Forms.Label()
        Me.lbHowTo = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lbText = New System.Windows.Forms.Label()
        Me.lbAdvLabel = New System.Windows.Forms.Label()
        CType(Me.pbGALVOLIN, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lbHowToLabel
        '
        Me.lbHowToLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbHowToLabel.AutoSize = True
        Me.lbHowToLabel.BackColor = System.Drawing.Color.Transparent
        Me.lbHowToLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.lbHowToLabel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbHowToLabel.Location = New System.Drawing.Point(76, 227)
        Me.lbHowToLabel.Name = "lbHowToLabel"
        Me.lbHowToLabel.Size = New System.Drawing.Size(52, 15)
        Me.lbHowToLabel.TabIndex = 11
        Me.lbHowToLabel.Text = "Hinweis:"
        '
        'pbGALVOLIN
        '
        Me.pbGALVOLIN.Image = CType(resources.GetObject("pbGALVOLIN.Image"), System.Drawing.Image)
        Me.pbGALVOLIN.Location = New System.Drawing.Point(0, 0)
        Me.pbGALVOLIN.Name = "pbGALVOLIN"
        Me.pbGALVOLIN.Size = New System.Drawing.Size(594, 172)
        Me.pbGALVOLIN.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbGALVOLIN.TabIndex = 1
        Me.pbGALVOLIN.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.Control
        Me.Panel1.Controls.Add(Me.lbState)
        Me.Panel1.Controls.Add(Me.btnConvert)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 290)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(594, 48)
        Me.Panel1.TabIndex = 12
        '
        'lbState
        '
        Me.lbState.AutoSize = True
        Me.lbState.Location = New System.Drawing.Point(12, 18)
        Me.lbState.Name = "lbState"
        Me.lbState.Size = New System.Drawing.Size(10, 15)
        Me.lbState.TabIndex = 1
        Me.lbState.Text = " "
        '
        'btnConvert
        '
        Me.btnConvert.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnConvert.AutoSize = True
        Me.btnConvert.Location = New System.Drawing.Point(381, 11)
        Me.btnConvert.Name = "btnConvert"
        Me.btnConvert.Size = New System.Drawing.Size(201, 25)
        Me.btnConvert.TabIndex = 0
        Me.btnConvert.Text = "&Beteiligtenverwaltung aktualisieren"
        Me.btnConvert.UseVisualStyleBackColor = True
        '
        'lbAdv
        '
        Me.lbAdv.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbAdv.AutoSize = True
        Me.lbAdv.BackColor = System.Drawing.Color.Transparent
        Me.lbAdv.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lbAdv.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbAdv.ForeColor = System.Drawing.Color.Blue
        Me.lbAdv.Location = New System.Drawing.Point(132, 242)
        Me.lbAdv.Name = "lbAdv"
        Me.lbAdv.Size = New System.Drawing.Size(205, 15)
        Me.lbAdv.TabIndex = 16
        Me.lbAdv.Text = "Die Neue Beteiligtenverwaltung (Clip)"
        '
        'lbHowTo
        '
        Me.lbHowTo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbHowTo.AutoSize = True
        Me.lbHowTo.BackColor = System.Drawing.Color.Transparent
        Me.lbHowTo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lbHowTo.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbHowTo.ForeColor = System.Drawing.Color.Blue
        Me.lbHowTo.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lbHowTo.Location = New System.Drawing.Point(132, 227)
        Me.lbHowTo.Name = "lbHowTo"
        Me.lbHowTo.Size = New System.Drawing.Size(155, 15)
        Me.lbHowTo.TabIndex = 15
        Me.lbHowTo.Text = "Wie Sie aktualisieren... (PDF)"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(76, 175)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(506, 35)
        Me.Label1.TabIndex = 17
        Me.Label1.Text = "Um selvolio kompakt nutzen zu können, ist es erforderlich die Beteiligtenverwaltu" &
    "ng zu aktualisieren."
        '
        'lbText
        '
        Me.lbText.BackColor = System.Drawing.Color.Transparent
        Me.lbText.Cursor = System.Windows.Forms.Cursors.Default
        Me.lbText.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbText.Location = New System.Drawing.Point(76, 139)
        Me.lbText.Name = "lbText"
        Me.lbText.Size = New System.Drawing.Size(506, 33)
        Me.lbText.TabIndex = 20
        Me.lbText.Text = "Sie nutzen noch die Alte Beteiligtenverwaltung."
        '
        'lbAdvLabel
        '
        Me.lbAdvLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbAdvLabel.AutoSize = True
        Me.lbAdvLabel.BackColor = System.Drawing.Color.Transparent
        Me.lbAdvLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.lbAdvLabel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbAdvLabel.Location = New System.Drawing.Point(78, 242)
        Me.lbAdvLabel.Name = "lbAdvLabel"
        Me.lbAdvLabel.Size = New System.Drawing.Size(50, 15)
        Me.lbAdvLabel.TabIndex = 21
        Me.lbAdvLabel.Text = "Vorteile:"
        '
        'frmBeteiligtenVerwKompakt
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(594, 338)
        Me.Controls.Add(Me.lbAdvLabel)
        Me.Controls.Add(Me.lbText)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lbAdv)
        Me.Controls.Add(Me.lbHowTo)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.lbHowToLabel)
        Me.Controls.Add(Me.pbGALVOLIN)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBeteiligtenVerwKompakt"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Aktualisierung auf die Neue Beteiligtenverwaltung"
        CType(Me.pbGALVOLIN, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pbGALVOLIN As PictureBox
    Friend WithEvents lbHowToLabel As Label
    Friend WithEvents Panel1 As Panel
    Friend WithEvents btnConvert As Button
    Friend WithEvents lbAdv As Label
    Friend WithEvents lbHowTo As Label
    Friend WithEvents lbState As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents lbText As Label
    Friend WithEvents lbAdvLabel As Label
End Class
