<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAttachments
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
        Me.components = New System.ComponentModel.Container
        Me.panLine = New System.Windows.Forms.Panel
        Me.panTitle = New System.Windows.Forms.Panel
        Me.picCancel = New System.Windows.Forms.PictureBox
        Me.lblTitle = New System.Windows.Forms.Label
        Me.picTitle = New System.Windows.Forms.PictureBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolTip2 = New System.Windows.Forms.ToolTip(Me.components)
        Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss
        Me.chkAnlagestempelBemerkung = New galvolin.ui.XPCheckButton
        Me.chkAnlageGesammelt = New galvolin.ui.XPCheckButton
        Me.radAnlageAbschrift = New galvolin.ui.XPRadioButton
        Me.radAnlageOriginal = New galvolin.ui.XPRadioButton
        Me.chkOnePDF = New galvolin.ui.XPCheckButton
        Me.lblAnlagendruck = New System.Windows.Forms.Label
        Me.EgvP31 = New galvolin.tvp.EGVP3
        Me.panTitle.SuspendLayout()
        CType(Me.picCancel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picTitle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'panLine
        '
        Me.panLine.BackColor = System.Drawing.Color.DimGray
        Me.panLine.Location = New System.Drawing.Point(1, 2)
        Me.panLine.Name = "panLine"
        Me.panLine.Size = New System.Drawing.Size(649, 30)
        Me.panLine.TabIndex = 20
        '
        'panTitle
        '
        Me.panTitle.BackColor = System.Drawing.Color.White
        Me.panTitle.Controls.Add(Me.picCancel)
        Me.panTitle.Controls.Add(Me.lblTitle)
        Me.panTitle.Controls.Add(Me.picTitle)
        Me.panTitle.Location = New System.Drawing.Point(1, 1)
        Me.panTitle.Name = "panTitle"
        Me.panTitle.Size = New System.Drawing.Size(492, 32)
        Me.panTitle.TabIndex = 1
        '
        'picCancel
        '
        Me.picCancel.Image = My.Resources.Resources.Abbruch_2_32x32
        Me.picCancel.Location = New System.Drawing.Point(434, 0)
        Me.picCancel.Name = "picCancel"
        Me.picCancel.Size = New System.Drawing.Size(40, 32)
        Me.picCancel.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picCancel.TabIndex = 2
        Me.picCancel.TabStop = False
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(52, 7)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(55, 20)
        Me.lblTitle.TabIndex = 1
        Me.lblTitle.Text = "Label1"
        '
        'picTitle
        '
        Me.picTitle.BackColor = System.Drawing.Color.White
        Me.picTitle.Image = My.Resources.Resources.Druck_32x32
        Me.picTitle.Location = New System.Drawing.Point(5, 1)
        Me.picTitle.Name = "picTitle"
        Me.picTitle.Size = New System.Drawing.Size(28, 28)
        Me.picTitle.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picTitle.TabIndex = 0
        Me.picTitle.TabStop = False
        '
        'XpsAbschluss1
        '
        Me.XpsAbschluss1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.XpsAbschluss1.BackColor = System.Drawing.Color.White
        Me.XpsAbschluss1.CausesValidation = False
        Me.XpsAbschluss1.CheckBoxDruckenChecked = False
        Me.XpsAbschluss1.CheckBoxDruckenVisible = False
        Me.XpsAbschluss1.CheckBoxEAkteChecked = False
        Me.XpsAbschluss1.CheckBoxEAkteVisible = False
        Me.XpsAbschluss1.Location = New System.Drawing.Point(31, 490)
        Me.XpsAbschluss1.Name = "XpsAbschluss1"
        Me.XpsAbschluss1.Size = New System.Drawing.Size(653, 35)
        Me.XpsAbschluss1.TabIndex = 21
        Me.XpsAbschluss1.TabStop = False
        Me.XpsAbschluss1.Text = "XpsAbschluss1"
        '
        'chkAnlagestempelBemerkung
        '
        Me.chkAnlagestempelBemerkung.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkAnlagestempelBemerkung.BackColor = System.Drawing.Color.Transparent
        Me.chkAnlagestempelBemerkung.Checked = True
        Me.chkAnlagestempelBemerkung.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAnlagestempelBemerkung.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAnlagestempelBemerkung.Location = New System.Drawing.Point(15, 408)
        Me.chkAnlagestempelBemerkung.Name = "chkAnlagestempelBemerkung"
        Me.chkAnlagestempelBemerkung.Size = New System.Drawing.Size(210, 25)
        Me.chkAnlagestempelBemerkung.TabIndex = 25
        Me.chkAnlagestempelBemerkung.Text = " &Bemerkung als Anlagestempel"
        Me.chkAnlagestempelBemerkung.UseVisualStyleBackColor = False
        '
        'chkAnlageGesammelt
        '
        Me.chkAnlageGesammelt.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkAnlageGesammelt.BackColor = System.Drawing.Color.Transparent
        Me.chkAnlageGesammelt.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAnlageGesammelt.Location = New System.Drawing.Point(15, 435)
        Me.chkAnlageGesammelt.Name = "chkAnlageGesammelt"
        Me.chkAnlageGesammelt.Size = New System.Drawing.Size(262, 25)
        Me.chkAnlageGesammelt.TabIndex = 24
        Me.chkAnlageGesammelt.Text = " Anlagen in &PDF Format wandeln"
        Me.chkAnlageGesammelt.UseVisualStyleBackColor = False
        '
        'radAnlageAbschrift
        '
        Me.radAnlageAbschrift.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.radAnlageAbschrift.BackColor = System.Drawing.Color.Transparent
        Me.radAnlageAbschrift.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radAnlageAbschrift.Location = New System.Drawing.Point(572, 461)
        Me.radAnlageAbschrift.Name = "radAnlageAbschrift"
        Me.radAnlageAbschrift.Size = New System.Drawing.Size(109, 25)
        Me.radAnlageAbschrift.TabIndex = 23
        Me.radAnlageAbschrift.Text = " wie &Abschrift"
        Me.radAnlageAbschrift.UseVisualStyleBackColor = False
        '
        'radAnlageOriginal
        '
        Me.radAnlageOriginal.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.radAnlageOriginal.BackColor = System.Drawing.Color.Transparent
        Me.radAnlageOriginal.Checked = True
        Me.radAnlageOriginal.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radAnlageOriginal.Location = New System.Drawing.Point(572, 435)
        Me.radAnlageOriginal.Name = "radAnlageOriginal"
        Me.radAnlageOriginal.Size = New System.Drawing.Size(109, 25)
        Me.radAnlageOriginal.TabIndex = 22
        Me.radAnlageOriginal.TabStop = True
        Me.radAnlageOriginal.Text = " wie &Original"
        Me.radAnlageOriginal.UseVisualStyleBackColor = False
        '
        'chkOnePDF
        '
        Me.chkOnePDF.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkOnePDF.BackColor = System.Drawing.Color.Transparent
        Me.chkOnePDF.Enabled = False
        Me.chkOnePDF.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkOnePDF.Location = New System.Drawing.Point(50, 462)
        Me.chkOnePDF.Name = "chkOnePDF"
        Me.chkOnePDF.Size = New System.Drawing.Size(288, 25)
        Me.chkOnePDF.TabIndex = 26
        Me.chkOnePDF.Text = " zu einer PDF-Datei &zusammenfassen"
        Me.chkOnePDF.UseVisualStyleBackColor = False
        '
        'lblAnlagendruck
        '
        Me.lblAnlagendruck.AutoSize = True
        Me.lblAnlagendruck.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAnlagendruck.Location = New System.Drawing.Point(569, 412)
        Me.lblAnlagendruck.Name = "lblAnlagendruck"
        Me.lblAnlagendruck.Size = New System.Drawing.Size(93, 17)
        Me.lblAnlagendruck.TabIndex = 27
        Me.lblAnlagendruck.Text = "Anlagendruck"
        '
        'EgvP31
        '
        Me.EgvP31.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EgvP31.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.EgvP31.BackColor = System.Drawing.Color.Transparent
        Me.EgvP31.CommandString = ""
        Me.EgvP31.DocumentRows = 13
        Me.EgvP31.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EgvP31.FrameCaption = " "
        Me.EgvP31.FrameStyle = 0
        Me.EgvP31.GridColumns = CType(((((galvolin.tvp.GridColumnType.Datei Or galvolin.tvp.GridColumnType.Bemerkung) _
                    Or galvolin.tvp.GridColumnType.Datum) _
                    Or galvolin.tvp.GridColumnType.Druck) _
                    Or galvolin.tvp.GridColumnType.Kopien), galvolin.tvp.GridColumnType)
        Me.EgvP31.Location = New System.Drawing.Point(3, 51)
        Me.EgvP31.Margin = New System.Windows.Forms.Padding(0)
        Me.EgvP31.Name = "EgvP31"
        Me.EgvP31.ShowFrame = True
        Me.EgvP31.Size = New System.Drawing.Size(710, 351)
        Me.EgvP31.TabIndex = 0
        '
        'frmAttachments
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(716, 528)
        Me.Controls.Add(Me.lblAnlagendruck)
        Me.Controls.Add(Me.chkOnePDF)
        Me.Controls.Add(Me.chkAnlagestempelBemerkung)
        Me.Controls.Add(Me.chkAnlageGesammelt)
        Me.Controls.Add(Me.radAnlageAbschrift)
        Me.Controls.Add(Me.radAnlageOriginal)
        Me.Controls.Add(Me.XpsAbschluss1)
        Me.Controls.Add(Me.panTitle)
        Me.Controls.Add(Me.panLine)
        Me.Controls.Add(Me.EgvP31)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAttachments"
        Me.ShowInTaskbar = False
        Me.Text = "Anlagen"
        Me.panTitle.ResumeLayout(False)
        Me.panTitle.PerformLayout()
        CType(Me.picCancel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picTitle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents EgvP31 As galvolin.tvp.EGVP3
    Friend WithEvents panLine As System.Windows.Forms.Panel
    Friend WithEvents panTitle As System.Windows.Forms.Panel
    Friend WithEvents picCancel As System.Windows.Forms.PictureBox
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents picTitle As System.Windows.Forms.PictureBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ToolTip2 As System.Windows.Forms.ToolTip
    Public WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
    Public WithEvents chkAnlagestempelBemerkung As galvolin.ui.XPCheckButton
    Public WithEvents chkAnlageGesammelt As galvolin.ui.XPCheckButton
    Public WithEvents radAnlageAbschrift As galvolin.ui.XPRadioButton
    Public WithEvents radAnlageOriginal As galvolin.ui.XPRadioButton
    Public WithEvents chkOnePDF As galvolin.ui.XPCheckButton
    Friend WithEvents lblAnlagendruck As System.Windows.Forms.Label
End Class
