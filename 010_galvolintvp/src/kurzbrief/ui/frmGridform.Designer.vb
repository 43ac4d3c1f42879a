Namespace kurzbrief.ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGridform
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmGridform))
    Me.Label1 = New System.Windows.Forms.Label()
    Me.list1 = New galvolin.ui.XPGrid()
    Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
    Me.Column7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
    Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
    Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
    Me.Column4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
    Me.Column5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
    CType(Me.list1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'Label1
    '
    Me.Label1.AutoSize = True
    Me.Label1.Location = New System.Drawing.Point(12, 9)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(465, 13)
    Me.Label1.TabIndex = 0
    Me.Label1.Text = "Auswahl bestätigen <ENTER> / Abbruch <ESC> o. <F4> / <F2> Anzeige Aktenlangbezeic" & _
    "hnung"
    '
    'list1
    '
    Me.list1.AllowUserToAddRows = False
    Me.list1.AllowUserToDeleteRows = False
    Me.list1.AllowUserToOrderColumns = True
    Me.list1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.list1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
    Me.list1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column7, Me.Column2, Me.Column3, Me.Column4, Me.Column5})
    Me.list1.DrawCellBorders = True
    Me.list1.DrawCellDividerH = True
    Me.list1.DrawCellDividerV = True
    Me.list1.FooterFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
    Me.list1.FormatString = ""
    Me.list1.Location = New System.Drawing.Point(12, 25)
    Me.list1.Name = "list1"
    Me.list1.PrintFitToPageWidth = True
    Me.list1.PrintIgnoreStyles = False
    Me.list1.PrintShowPreview = False
    Me.list1.RTFNoColor = False
    Me.list1.RtfWidth = 0
    Me.list1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
    Me.list1.Size = New System.Drawing.Size(465, 121)
    Me.list1.TabIndex = 1
    Me.list1.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
    '
    'Column1
    '
    Me.Column1.HeaderText = "Kurzbezeichnung"
    Me.Column1.Name = "Column1"
    '
    'Column7
    '
    Me.Column7.HeaderText = "Aktennr."
    Me.Column7.Name = "Column7"
    Me.Column7.Visible = False
    '
    'Column2
    '
    Me.Column2.HeaderText = "SB"
    Me.Column2.Name = "Column2"
    '
    'Column3
    '
    Me.Column3.HeaderText = "Ref."
    Me.Column3.Name = "Column3"
    '
    'Column4
    '
    Me.Column4.HeaderText = "Kz"
    Me.Column4.Name = "Column4"
    '
    'Column5
    '
    Me.Column5.HeaderText = ""
    Me.Column5.Name = "Column5"
    Me.Column5.Visible = False
    '
    'frmGridform
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
    Me.ClientSize = New System.Drawing.Size(489, 158)
    Me.Controls.Add(Me.list1)
    Me.Controls.Add(Me.Label1)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.Name = "frmGridform"
    CType(Me.list1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents list1 As galvolin.ui.XPGrid
  Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
  Friend WithEvents Column7 As System.Windows.Forms.DataGridViewTextBoxColumn
  Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
  Friend WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
  Friend WithEvents Column4 As System.Windows.Forms.DataGridViewTextBoxColumn
  Friend WithEvents Column5 As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
End Namespace
