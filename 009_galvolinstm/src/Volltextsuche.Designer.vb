<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Volltextsuche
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
        Me.fraSuche = New galvolin.ui.XPFrame
        Me.XpButton1 = New galvolin.ui.XPButton
        Me.XpFrame5 = New galvolin.ui.XPFrame
        Me.XpCheckButton6 = New galvolin.ui.XPCheckButton
        Me.XpFrame4 = New galvolin.ui.XPFrame
        Me.XpCheckButton7 = New galvolin.ui.XPCheckButton
        Me.XpTextBox5 = New galvolin.ui.XPTextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.XpTextBox4 = New galvolin.ui.XPTextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.XpCheckButton1 = New galvolin.ui.XPCheckButton
        Me.XpFrame3 = New galvolin.ui.XPFrame
        Me.XpCheckButton3 = New galvolin.ui.XPCheckButton
        Me.XpCheckButton2 = New galvolin.ui.XPCheckButton
        Me.XpFrame2 = New galvolin.ui.XPFrame
        Me.XpCheckButton5 = New galvolin.ui.XPCheckButton
        Me.XpCheckButton4 = New galvolin.ui.XPCheckButton
        Me.XpRadioButton2 = New galvolin.ui.XPRadioButton
        Me.XpRadioButton1 = New galvolin.ui.XPRadioButton
        Me.XpTextBox2 = New galvolin.ui.XPTextBox
        Me.XpTextBox1 = New galvolin.ui.XPTextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss
        Me.XpToolBar2 = New galvolin.ui.XPToolBar
        Me.XpFrame1 = New galvolin.ui.XPFrame
        Me.XpGrid1 = New galvolin.ui.XPGrid
        Me.AdressenTabBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.fraSuche.SuspendLayout()
        Me.XpFrame5.SuspendLayout()
        Me.XpFrame4.SuspendLayout()
        Me.XpFrame3.SuspendLayout()
        Me.XpFrame2.SuspendLayout()
        Me.XpFrame1.SuspendLayout()
        CType(Me.XpGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AdressenTabBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'fraSuche
        '
        Me.fraSuche.Controls.Add(Me.XpButton1)
        Me.fraSuche.Controls.Add(Me.XpFrame5)
        Me.fraSuche.Controls.Add(Me.XpFrame4)
        Me.fraSuche.Controls.Add(Me.XpFrame3)
        Me.fraSuche.Controls.Add(Me.XpFrame2)
        Me.fraSuche.Location = New System.Drawing.Point(7, 38)
        Me.fraSuche.Margin = New System.Windows.Forms.Padding(4)
        Me.fraSuche.Name = "fraSuche"
        Me.fraSuche.Padding = New System.Windows.Forms.Padding(4)
        Me.fraSuche.Size = New System.Drawing.Size(401, 650)
        Me.fraSuche.Style = galvolin.ui.XPFameStyle.XPFameSilverMedium
        Me.fraSuche.TabIndex = 0
        Me.fraSuche.TabStop = False
        Me.fraSuche.Text = "Suchbegriffe: beliebige Zeichenfolge"
        '
        'XpButton1
        '
        Me.XpButton1.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.XpButton1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.XpButton1.Location = New System.Drawing.Point(285, 504)
        Me.XpButton1.Margin = New System.Windows.Forms.Padding(4)
        Me.XpButton1.Name = "XpButton1"
        Me.XpButton1.Size = New System.Drawing.Size(109, 25)
        Me.XpButton1.StandardButtonType = galvolin.ui.XPButton.BtnStdType.Go
        Me.XpButton1.TabIndex = 19
        Me.XpButton1.Text = "&Start"
        Me.XpButton1.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.XpButton1.UseVisualStyleBackColor = True
        '
        'XpFrame5
        '
        Me.XpFrame5.Controls.Add(Me.XpCheckButton6)
        Me.XpFrame5.Location = New System.Drawing.Point(5, 450)
        Me.XpFrame5.Margin = New System.Windows.Forms.Padding(4)
        Me.XpFrame5.Name = "XpFrame5"
        Me.XpFrame5.Padding = New System.Windows.Forms.Padding(4)
        Me.XpFrame5.Size = New System.Drawing.Size(389, 48)
        Me.XpFrame5.Style = galvolin.ui.XPFameStyle.XPFameFlat
        Me.XpFrame5.TabIndex = 22
        Me.XpFrame5.TabStop = False
        '
        'XpCheckButton6
        '
        Me.XpCheckButton6.AutoSize = True
        Me.XpCheckButton6.Location = New System.Drawing.Point(19, 16)
        Me.XpCheckButton6.Margin = New System.Windows.Forms.Padding(4)
        Me.XpCheckButton6.Name = "XpCheckButton6"
        Me.XpCheckButton6.Size = New System.Drawing.Size(95, 17)
        Me.XpCheckButton6.TabIndex = 18
        Me.XpCheckButton6.Text = "Suche in D&MS"
        Me.XpCheckButton6.UseVisualStyleBackColor = True
        '
        'XpFrame4
        '
        Me.XpFrame4.Controls.Add(Me.XpCheckButton7)
        Me.XpFrame4.Controls.Add(Me.XpTextBox5)
        Me.XpFrame4.Controls.Add(Me.Label5)
        Me.XpFrame4.Controls.Add(Me.XpTextBox4)
        Me.XpFrame4.Controls.Add(Me.Label4)
        Me.XpFrame4.Controls.Add(Me.XpCheckButton1)
        Me.XpFrame4.Location = New System.Drawing.Point(5, 294)
        Me.XpFrame4.Margin = New System.Windows.Forms.Padding(4)
        Me.XpFrame4.Name = "XpFrame4"
        Me.XpFrame4.Padding = New System.Windows.Forms.Padding(4)
        Me.XpFrame4.Size = New System.Drawing.Size(389, 149)
        Me.XpFrame4.Style = galvolin.ui.XPFameStyle.XPFameFlat
        Me.XpFrame4.TabIndex = 21
        Me.XpFrame4.TabStop = False
        '
        'XpCheckButton7
        '
        Me.XpCheckButton7.AutoSize = True
        Me.XpCheckButton7.Location = New System.Drawing.Point(19, 112)
        Me.XpCheckButton7.Margin = New System.Windows.Forms.Padding(4)
        Me.XpCheckButton7.Name = "XpCheckButton7"
        Me.XpCheckButton7.Size = New System.Drawing.Size(127, 17)
        Me.XpCheckButton7.TabIndex = 17
        Me.XpCheckButton7.Text = "Mit a&bgelegten Akten"
        Me.XpCheckButton7.UseVisualStyleBackColor = True
        '
        'XpTextBox5
        '
        Me.XpTextBox5.BorderColor = System.Drawing.Color.DarkGray
        Me.XpTextBox5.Location = New System.Drawing.Point(128, 76)
        Me.XpTextBox5.Margin = New System.Windows.Forms.Padding(4)
        Me.XpTextBox5.MaxLength = 2
        Me.XpTextBox5.Name = "XpTextBox5"
        Me.XpTextBox5.Size = New System.Drawing.Size(28, 20)
        Me.XpTextBox5.TabIndex = 16
        Me.XpTextBox5.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(79, 80)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(26, 13)
        Me.Label5.TabIndex = 15
        Me.Label5.Text = " &bis:"
        '
        'XpTextBox4
        '
        Me.XpTextBox4.BorderColor = System.Drawing.Color.DarkGray
        Me.XpTextBox4.Location = New System.Drawing.Point(128, 38)
        Me.XpTextBox4.Margin = New System.Windows.Forms.Padding(4)
        Me.XpTextBox4.MaxLength = 2
        Me.XpTextBox4.Name = "XpTextBox4"
        Me.XpTextBox4.Size = New System.Drawing.Size(28, 20)
        Me.XpTextBox4.TabIndex = 14
        Me.XpTextBox4.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(17, 43)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(75, 13)
        Me.Label4.TabIndex = 13
        Me.Label4.Text = "Jahrgang &von:"
        '
        'XpCheckButton1
        '
        Me.XpCheckButton1.AutoSize = True
        Me.XpCheckButton1.Checked = True
        Me.XpCheckButton1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.XpCheckButton1.Location = New System.Drawing.Point(19, 12)
        Me.XpCheckButton1.Margin = New System.Windows.Forms.Padding(4)
        Me.XpCheckButton1.Name = "XpCheckButton1"
        Me.XpCheckButton1.Size = New System.Drawing.Size(99, 17)
        Me.XpCheckButton1.TabIndex = 12
        Me.XpCheckButton1.Text = "&Suche in Akten"
        Me.XpCheckButton1.UseVisualStyleBackColor = True
        '
        'XpFrame3
        '
        Me.XpFrame3.Controls.Add(Me.XpCheckButton3)
        Me.XpFrame3.Controls.Add(Me.XpCheckButton2)
        Me.XpFrame3.Location = New System.Drawing.Point(5, 213)
        Me.XpFrame3.Margin = New System.Windows.Forms.Padding(4)
        Me.XpFrame3.Name = "XpFrame3"
        Me.XpFrame3.Padding = New System.Windows.Forms.Padding(4)
        Me.XpFrame3.Size = New System.Drawing.Size(389, 74)
        Me.XpFrame3.Style = galvolin.ui.XPFameStyle.XPFameFlat
        Me.XpFrame3.TabIndex = 20
        Me.XpFrame3.TabStop = False
        '
        'XpCheckButton3
        '
        Me.XpCheckButton3.AutoSize = True
        Me.XpCheckButton3.Location = New System.Drawing.Point(19, 42)
        Me.XpCheckButton3.Margin = New System.Windows.Forms.Padding(4)
        Me.XpCheckButton3.Name = "XpCheckButton3"
        Me.XpCheckButton3.Size = New System.Drawing.Size(143, 17)
        Me.XpCheckButton3.TabIndex = 11
        Me.XpCheckButton3.Text = "Mit &Gerichtsorteadressen"
        Me.XpCheckButton3.UseVisualStyleBackColor = True
        '
        'XpCheckButton2
        '
        Me.XpCheckButton2.AutoSize = True
        Me.XpCheckButton2.Checked = True
        Me.XpCheckButton2.CheckState = System.Windows.Forms.CheckState.Checked
        Me.XpCheckButton2.Location = New System.Drawing.Point(19, 15)
        Me.XpCheckButton2.Margin = New System.Windows.Forms.Padding(4)
        Me.XpCheckButton2.Name = "XpCheckButton2"
        Me.XpCheckButton2.Size = New System.Drawing.Size(115, 17)
        Me.XpCheckButton2.TabIndex = 10
        Me.XpCheckButton2.Text = "Suche in &Adressen"
        Me.XpCheckButton2.UseVisualStyleBackColor = True
        '
        'XpFrame2
        '
        Me.XpFrame2.Controls.Add(Me.XpCheckButton5)
        Me.XpFrame2.Controls.Add(Me.XpCheckButton4)
        Me.XpFrame2.Controls.Add(Me.XpRadioButton2)
        Me.XpFrame2.Controls.Add(Me.XpRadioButton1)
        Me.XpFrame2.Controls.Add(Me.XpTextBox2)
        Me.XpFrame2.Controls.Add(Me.XpTextBox1)
        Me.XpFrame2.Controls.Add(Me.Label2)
        Me.XpFrame2.Controls.Add(Me.Label1)
        Me.XpFrame2.Location = New System.Drawing.Point(5, 5)
        Me.XpFrame2.Margin = New System.Windows.Forms.Padding(4)
        Me.XpFrame2.Name = "XpFrame2"
        Me.XpFrame2.Padding = New System.Windows.Forms.Padding(4)
        Me.XpFrame2.Size = New System.Drawing.Size(389, 200)
        Me.XpFrame2.Style = galvolin.ui.XPFameStyle.XPFameFlat
        Me.XpFrame2.TabIndex = 19
        Me.XpFrame2.TabStop = False
        '
        'XpCheckButton5
        '
        Me.XpCheckButton5.AutoSize = True
        Me.XpCheckButton5.Location = New System.Drawing.Point(19, 170)
        Me.XpCheckButton5.Margin = New System.Windows.Forms.Padding(4)
        Me.XpCheckButton5.Name = "XpCheckButton5"
        Me.XpCheckButton5.Size = New System.Drawing.Size(144, 17)
        Me.XpCheckButton5.TabIndex = 9
        Me.XpCheckButton5.Text = "&Nur ganzes Wort suchen"
        Me.XpCheckButton5.UseVisualStyleBackColor = True
        '
        'XpCheckButton4
        '
        Me.XpCheckButton4.AutoSize = True
        Me.XpCheckButton4.Location = New System.Drawing.Point(19, 142)
        Me.XpCheckButton4.Margin = New System.Windows.Forms.Padding(4)
        Me.XpCheckButton4.Name = "XpCheckButton4"
        Me.XpCheckButton4.Size = New System.Drawing.Size(180, 17)
        Me.XpCheckButton4.TabIndex = 8
        Me.XpCheckButton4.Text = "Groß-/&Kleinschreibung beachten"
        Me.XpCheckButton4.UseVisualStyleBackColor = True
        '
        'XpRadioButton2
        '
        Me.XpRadioButton2.AutoSize = True
        Me.XpRadioButton2.Location = New System.Drawing.Point(19, 110)
        Me.XpRadioButton2.Margin = New System.Windows.Forms.Padding(4)
        Me.XpRadioButton2.Name = "XpRadioButton2"
        Me.XpRadioButton2.Size = New System.Drawing.Size(178, 17)
        Me.XpRadioButton2.TabIndex = 7
        Me.XpRadioButton2.Text = "Suchbegriff 1 &oder Suchbegriff 2"
        Me.XpRadioButton2.UseVisualStyleBackColor = True
        '
        'XpRadioButton1
        '
        Me.XpRadioButton1.AutoSize = True
        Me.XpRadioButton1.Checked = True
        Me.XpRadioButton1.Location = New System.Drawing.Point(19, 85)
        Me.XpRadioButton1.Margin = New System.Windows.Forms.Padding(4)
        Me.XpRadioButton1.Name = "XpRadioButton1"
        Me.XpRadioButton1.Size = New System.Drawing.Size(175, 17)
        Me.XpRadioButton1.TabIndex = 6
        Me.XpRadioButton1.TabStop = True
        Me.XpRadioButton1.Text = "Suchbegriff 1 &und Suchbegriff 2"
        Me.XpRadioButton1.UseVisualStyleBackColor = True
        '
        'XpTextBox2
        '
        Me.XpTextBox2.BorderColor = System.Drawing.Color.DarkGray
        Me.XpTextBox2.Location = New System.Drawing.Point(127, 55)
        Me.XpTextBox2.Margin = New System.Windows.Forms.Padding(4)
        Me.XpTextBox2.Name = "XpTextBox2"
        Me.XpTextBox2.Size = New System.Drawing.Size(253, 20)
        Me.XpTextBox2.TabIndex = 3
        Me.XpTextBox2.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'XpTextBox1
        '
        Me.XpTextBox1.BorderColor = System.Drawing.Color.DarkGray
        Me.XpTextBox1.Location = New System.Drawing.Point(127, 22)
        Me.XpTextBox1.Margin = New System.Windows.Forms.Padding(4)
        Me.XpTextBox1.Name = "XpTextBox1"
        Me.XpTextBox1.Size = New System.Drawing.Size(253, 20)
        Me.XpTextBox1.TabIndex = 1
        Me.XpTextBox1.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(15, 58)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(73, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Suchbegriff &2:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(15, 25)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(73, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Suchbegriff &1:"
        '
        'XpsAbschluss1
        '
        Me.XpsAbschluss1.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.XpsAbschluss1.Button(galvolin.ui.XPSAbschluss.btnIds.btnAbbruch).Visible = True
        Me.XpsAbschluss1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 691)
        Me.XpsAbschluss1.Margin = New System.Windows.Forms.Padding(4)
        Me.XpsAbschluss1.Name = "XpsAbschluss1"
        Me.XpsAbschluss1.Padding = New System.Windows.Forms.Padding(4)
        Me.XpsAbschluss1.ProgBarValuePostText = Nothing
        Me.XpsAbschluss1.ProgBarValuePreText = Nothing
        Me.XpsAbschluss1.ShowCaption = False
        Me.XpsAbschluss1.Size = New System.Drawing.Size(994, 35)
        Me.XpsAbschluss1.TabIndex = 1
        Me.XpsAbschluss1.TabStop = False
        Me.XpsAbschluss1.Text = "XpsAbschluss1"
        '
        'XpToolBar2
        '
        Me.XpToolBar2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.XpToolBar2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.XpToolBar2.Location = New System.Drawing.Point(0, 0)
        Me.XpToolBar2.Margin = New System.Windows.Forms.Padding(4)
        Me.XpToolBar2.MinimumSize = New System.Drawing.Size(0, 26)
        Me.XpToolBar2.Name = "XpToolBar2"
        Me.XpToolBar2.Size = New System.Drawing.Size(994, 26)
        Me.XpToolBar2.TabIndex = 2
        Me.XpToolBar2.Text = "XpToolBar2"
        '
        'XpFrame1
        '
        Me.XpFrame1.BackColor = System.Drawing.SystemColors.Control
        Me.XpFrame1.Controls.Add(Me.XpGrid1)
        Me.XpFrame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.XpFrame1.Location = New System.Drawing.Point(411, 41)
        Me.XpFrame1.Margin = New System.Windows.Forms.Padding(4)
        Me.XpFrame1.Name = "XpFrame1"
        Me.XpFrame1.Padding = New System.Windows.Forms.Padding(4)
        Me.XpFrame1.Size = New System.Drawing.Size(1029, 643)
        Me.XpFrame1.TabIndex = 3
        Me.XpFrame1.TabStop = False
        '
        'XpGrid1
        '
        Me.XpGrid1.AllowUserToAddRows = False
        Me.XpGrid1.AllowUserToDeleteRows = False
        Me.XpGrid1.BackgroundColor = System.Drawing.Color.White
        Me.XpGrid1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.XpGrid1.DrawCellBorders = True
        Me.XpGrid1.DrawCellDividerH = True
        Me.XpGrid1.DrawCellDividerV = True
        Me.XpGrid1.FormatString = ""
        Me.XpGrid1.Location = New System.Drawing.Point(11, 23)
        Me.XpGrid1.Margin = New System.Windows.Forms.Padding(4)
        Me.XpGrid1.Name = "XpGrid1"
        Me.XpGrid1.PrintFitToPageWidth = True
        Me.XpGrid1.PrintShowPreview = False
        Me.XpGrid1.RowTemplate.Height = 24
        Me.XpGrid1.Size = New System.Drawing.Size(566, 605)
        Me.XpGrid1.TabIndex = 0
        Me.XpGrid1.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        Me.XpGrid1.Visible = False
        '
        'AdressenTabBindingSource
        '
        Me.AdressenTabBindingSource.DataMember = "AdressenTab"
        Me.AdressenTabBindingSource.DataSource = GetType(STMdataset)
        '
        'Volltextsuche
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(994, 726)
        Me.Controls.Add(Me.XpFrame1)
        Me.Controls.Add(Me.XpToolBar2)
        Me.Controls.Add(Me.XpsAbschluss1)
        Me.Controls.Add(Me.fraSuche)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.Name = "Volltextsuche"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Volltextsuche"
        Me.fraSuche.ResumeLayout(False)
        Me.XpFrame5.ResumeLayout(False)
        Me.XpFrame5.PerformLayout()
        Me.XpFrame4.ResumeLayout(False)
        Me.XpFrame4.PerformLayout()
        Me.XpFrame3.ResumeLayout(False)
        Me.XpFrame3.PerformLayout()
        Me.XpFrame2.ResumeLayout(False)
        Me.XpFrame2.PerformLayout()
        Me.XpFrame1.ResumeLayout(False)
        CType(Me.XpGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AdressenTabBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents fraSuche As galvolin.ui.XPFrame
    Friend WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
    Friend WithEvents XpToolBar2 As galvolin.ui.XPToolBar
    Friend WithEvents XpFrame1 As galvolin.ui.XPFrame
    Friend WithEvents XpGrid1 As galvolin.ui.XPGrid
    Friend WithEvents AdressenTabBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents XpFrame2 As galvolin.ui.XPFrame
    Friend WithEvents XpFrame4 As galvolin.ui.XPFrame
    Friend WithEvents XpCheckButton7 As galvolin.ui.XPCheckButton
    Friend WithEvents XpTextBox5 As galvolin.ui.XPTextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents XpTextBox4 As galvolin.ui.XPTextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents XpCheckButton1 As galvolin.ui.XPCheckButton
    Friend WithEvents XpFrame3 As galvolin.ui.XPFrame
    Friend WithEvents XpCheckButton3 As galvolin.ui.XPCheckButton
    Friend WithEvents XpCheckButton2 As galvolin.ui.XPCheckButton
    Friend WithEvents XpCheckButton5 As galvolin.ui.XPCheckButton
    Friend WithEvents XpCheckButton4 As galvolin.ui.XPCheckButton
    Friend WithEvents XpRadioButton2 As galvolin.ui.XPRadioButton
    Friend WithEvents XpRadioButton1 As galvolin.ui.XPRadioButton
    Friend WithEvents XpTextBox2 As galvolin.ui.XPTextBox
    Friend WithEvents XpTextBox1 As galvolin.ui.XPTextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents XpButton1 As galvolin.ui.XPButton
    Friend WithEvents XpFrame5 As galvolin.ui.XPFrame
    Friend WithEvents XpCheckButton6 As galvolin.ui.XPCheckButton
End Class
