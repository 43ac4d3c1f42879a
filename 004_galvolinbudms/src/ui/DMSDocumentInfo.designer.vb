Namespace ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DMSDocumentInfo
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblDateiname = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblBemerkung = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lblAbsenerEmpfaenger = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lblRubrik = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lblSchlagwort = New System.Windows.Forms.Label()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.lblSB = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.lblDZ = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.lblDatum = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.imgSpeicherformat = New System.Windows.Forms.PictureBox()
        Me.imgVersandweg = New System.Windows.Forms.PictureBox()
        Me.imgInOut = New System.Windows.Forms.PictureBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TableLayoutPanel1.SuspendLayout
        Me.TableLayoutPanel2.SuspendLayout
        Me.Panel1.SuspendLayout
        CType(Me.imgSpeicherformat,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.imgVersandweg,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.imgInOut,System.ComponentModel.ISupportInitialize).BeginInit
        Me.SuspendLayout
        '
        'Label1
        '
        Me.Label1.AutoSize = true
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(106, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Eigenschaften"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.AutoScroll = true
        Me.TableLayoutPanel1.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 106!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 79.71887!))
        Me.TableLayoutPanel1.Controls.Add(Me.Label2, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label3, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.lblDateiname, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label4, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.lblBemerkung, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Label5, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.lblAbsenerEmpfaenger, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.Label6, 0, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.lblRubrik, 1, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.Label7, 0, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.lblSchlagwort, 1, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel2, 1, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.Label8, 0, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.lblDatum, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 0, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 8
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(369, 197)
        Me.TableLayoutPanel1.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = true
        Me.Label2.Location = New System.Drawing.Point(3, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(41, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Datum:"
        '
        'Label3
        '
        Me.Label3.AutoSize = true
        Me.Label3.Location = New System.Drawing.Point(3, 48)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(61, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Dateiname:"
        '
        'lblDateiname
        '
        Me.lblDateiname.AutoSize = true
        Me.lblDateiname.Location = New System.Drawing.Point(109, 48)
        Me.lblDateiname.Name = "lblDateiname"
        Me.lblDateiname.Size = New System.Drawing.Size(68, 13)
        Me.lblDateiname.TabIndex = 3
        Me.lblDateiname.Text = "lblDateiname"
        '
        'Label4
        '
        Me.Label4.AutoSize = true
        Me.Label4.Location = New System.Drawing.Point(3, 72)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(64, 13)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Bemerkung:"
        '
        'lblBemerkung
        '
        Me.lblBemerkung.AutoSize = true
        Me.lblBemerkung.Location = New System.Drawing.Point(109, 72)
        Me.lblBemerkung.Name = "lblBemerkung"
        Me.lblBemerkung.Size = New System.Drawing.Size(71, 13)
        Me.lblBemerkung.TabIndex = 5
        Me.lblBemerkung.Text = "lblBemerkung"
        '
        'Label5
        '
        Me.Label5.AutoSize = true
        Me.Label5.Location = New System.Drawing.Point(3, 96)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(87, 13)
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "Absender/Empf.:"
        '
        'lblAbsenerEmpfaenger
        '
        Me.lblAbsenerEmpfaenger.AutoSize = true
        Me.lblAbsenerEmpfaenger.Location = New System.Drawing.Point(109, 96)
        Me.lblAbsenerEmpfaenger.Name = "lblAbsenerEmpfaenger"
        Me.lblAbsenerEmpfaenger.Size = New System.Drawing.Size(113, 13)
        Me.lblAbsenerEmpfaenger.TabIndex = 7
        Me.lblAbsenerEmpfaenger.Text = "lblAbsenerEmpfaenger"
        '
        'Label6
        '
        Me.Label6.AutoSize = true
        Me.Label6.Location = New System.Drawing.Point(3, 120)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(41, 13)
        Me.Label6.TabIndex = 8
        Me.Label6.Text = "Rubrik:"
        '
        'lblRubrik
        '
        Me.lblRubrik.AutoSize = true
        Me.lblRubrik.Location = New System.Drawing.Point(109, 120)
        Me.lblRubrik.Name = "lblRubrik"
        Me.lblRubrik.Size = New System.Drawing.Size(48, 13)
        Me.lblRubrik.TabIndex = 9
        Me.lblRubrik.Text = "lblRubrik"
        '
        'Label7
        '
        Me.Label7.AutoSize = true
        Me.Label7.Location = New System.Drawing.Point(3, 144)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(63, 13)
        Me.Label7.TabIndex = 10
        Me.Label7.Text = "Schlagwort:"
        '
        'lblSchlagwort
        '
        Me.lblSchlagwort.AutoSize = true
        Me.lblSchlagwort.Location = New System.Drawing.Point(109, 144)
        Me.lblSchlagwort.Name = "lblSchlagwort"
        Me.lblSchlagwort.Size = New System.Drawing.Size(70, 13)
        Me.lblSchlagwort.TabIndex = 11
        Me.lblSchlagwort.Text = "lblSchlagwort"
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 3
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 81!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 83!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 257!))
        Me.TableLayoutPanel2.Controls.Add(Me.lblSB, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.Label9, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.lblDZ, 2, 0)
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(109, 171)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(257, 23)
        Me.TableLayoutPanel2.TabIndex = 12
        '
        'lblSB
        '
        Me.lblSB.AutoSize = true
        Me.lblSB.Location = New System.Drawing.Point(3, 0)
        Me.lblSB.Name = "lblSB"
        Me.lblSB.Size = New System.Drawing.Size(31, 13)
        Me.lblSB.TabIndex = 0
        Me.lblSB.Text = "lblSB"
        '
        'Label9
        '
        Me.Label9.AutoSize = true
        Me.Label9.Location = New System.Drawing.Point(84, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(75, 13)
        Me.Label9.TabIndex = 1
        Me.Label9.Text = "Diktatzeichen:"
        '
        'lblDZ
        '
        Me.lblDZ.AutoSize = true
        Me.lblDZ.Location = New System.Drawing.Point(167, 0)
        Me.lblDZ.Name = "lblDZ"
        Me.lblDZ.Size = New System.Drawing.Size(32, 13)
        Me.lblDZ.TabIndex = 2
        Me.lblDZ.Text = "lblDZ"
        '
        'Label8
        '
        Me.Label8.AutoSize = true
        Me.Label8.Location = New System.Drawing.Point(3, 168)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(82, 13)
        Me.Label8.TabIndex = 13
        Me.Label8.Text = "Sachbearbeiter:"
        '
        'lblDatum
        '
        Me.lblDatum.AutoSize = true
        Me.lblDatum.Location = New System.Drawing.Point(109, 24)
        Me.lblDatum.Name = "lblDatum"
        Me.lblDatum.Size = New System.Drawing.Size(48, 13)
        Me.lblDatum.TabIndex = 1
        Me.lblDatum.Text = "lblDatum"
        '
        'Panel1
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.Panel1, 2)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.imgSpeicherformat)
        Me.Panel1.Controls.Add(Me.imgVersandweg)
        Me.Panel1.Controls.Add(Me.imgInOut)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(3, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(363, 18)
        Me.Panel1.TabIndex = 14
        '
        'imgSpeicherformat
        '
        Me.imgSpeicherformat.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.imgSpeicherformat.BackColor = System.Drawing.Color.Transparent
        Me.imgSpeicherformat.Location = New System.Drawing.Point(342, 0)
        Me.imgSpeicherformat.Name = "imgSpeicherformat"
        Me.imgSpeicherformat.Size = New System.Drawing.Size(18, 18)
        Me.imgSpeicherformat.TabIndex = 0
        Me.imgSpeicherformat.TabStop = false
        '
        'imgVersandweg
        '
        Me.imgVersandweg.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.imgVersandweg.BackColor = System.Drawing.Color.Transparent
        Me.imgVersandweg.Location = New System.Drawing.Point(318, 0)
        Me.imgVersandweg.Name = "imgVersandweg"
        Me.imgVersandweg.Size = New System.Drawing.Size(18, 18)
        Me.imgVersandweg.TabIndex = 0
        Me.imgVersandweg.TabStop = false
        '
        'imgInOut
        '
        Me.imgInOut.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.imgInOut.BackColor = System.Drawing.Color.Transparent
        Me.imgInOut.Location = New System.Drawing.Point(276, 0)
        Me.imgInOut.Name = "imgInOut"
        Me.imgInOut.Size = New System.Drawing.Size(36, 18)
        Me.imgInOut.TabIndex = 0
        Me.imgInOut.TabStop = false
        '
        'DMSDocumentInfo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "DMSDocumentInfo"
        Me.Size = New System.Drawing.Size(370, 197)
        Me.TableLayoutPanel1.ResumeLayout(false)
        Me.TableLayoutPanel1.PerformLayout
        Me.TableLayoutPanel2.ResumeLayout(false)
        Me.TableLayoutPanel2.PerformLayout
        Me.Panel1.ResumeLayout(false)
        Me.Panel1.PerformLayout
        CType(Me.imgSpeicherformat,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.imgVersandweg,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.imgInOut,System.ComponentModel.ISupportInitialize).EndInit
        Me.ResumeLayout(false)

End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblDatum As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblDateiname As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblBemerkung As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblAbsenerEmpfaenger As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lblRubrik As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblSchlagwort As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblSB As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents lblDZ As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents imgInOut As Windows.Forms.PictureBox
    Friend WithEvents imgVersandweg As Windows.Forms.PictureBox
    Friend WithEvents imgSpeicherformat As Windows.Forms.PictureBox
    Friend WithEvents Panel1 As Windows.Forms.Panel
End Class
End Namespace
