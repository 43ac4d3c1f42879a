Namespace ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RAPreviewNavigationBar
    Inherits System.Windows.Forms.UserControl

    'RAPreviewNavigationBar overrides dispose to clean up the component list.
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
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.txtPageOfPages = New galvolin.ui.XPTextBox()
        Me.btnLastPage = New System.Windows.Forms.Button()
        Me.btnNextPage = New System.Windows.Forms.Button()
        Me.btnPrevPage = New System.Windows.Forms.Button()
        Me.btnFirstPage = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.XpTrackBar1 = New galvolin.bu.dms.ui.XPTrackBar()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.txtPageOfPages)
        Me.Panel1.Controls.Add(Me.btnLastPage)
        Me.Panel1.Controls.Add(Me.btnNextPage)
        Me.Panel1.Controls.Add(Me.btnPrevPage)
        Me.Panel1.Controls.Add(Me.btnFirstPage)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.MinimumSize = New System.Drawing.Size(0, 27)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(242, 27)
        Me.Panel1.TabIndex = 2
        '
        'txtPageOfPages
        '
        Me.txtPageOfPages.BorderColor = System.Drawing.Color.DarkGray
        Me.txtPageOfPages.Location = New System.Drawing.Point(107, 4)
        Me.txtPageOfPages.Name = "txtPageOfPages"
        Me.txtPageOfPages.Size = New System.Drawing.Size(67, 20)
        Me.txtPageOfPages.TabIndex = 3
        Me.txtPageOfPages.TabStop = False
        Me.txtPageOfPages.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtPageOfPages.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'btnLastPage
        '
        Me.btnLastPage.Image = Global.galvolin.bu.dms.My.Resources.Resources.Seite_Letzte
        Me.btnLastPage.Location = New System.Drawing.Point(208, 0)
        Me.btnLastPage.Name = "btnLastPage"
        Me.btnLastPage.Size = New System.Drawing.Size(31, 27)
        Me.btnLastPage.TabIndex = 5
        Me.btnLastPage.UseVisualStyleBackColor = True
        '
        'btnNextPage
        '
        Me.btnNextPage.Image = Global.galvolin.bu.dms.My.Resources.Resources.Seite_Naechste
        Me.btnNextPage.Location = New System.Drawing.Point(178, 0)
        Me.btnNextPage.Name = "btnNextPage"
        Me.btnNextPage.Size = New System.Drawing.Size(31, 27)
        Me.btnNextPage.TabIndex = 4
        Me.btnNextPage.UseVisualStyleBackColor = True
        '
        'btnPrevPage
        '
        Me.btnPrevPage.Image = Global.galvolin.bu.dms.My.Resources.Resources.Seite_Vor
        Me.btnPrevPage.Location = New System.Drawing.Point(70, 0)
        Me.btnPrevPage.Name = "btnPrevPage"
        Me.btnPrevPage.Size = New System.Drawing.Size(31, 27)
        Me.btnPrevPage.TabIndex = 2
        Me.btnPrevPage.UseVisualStyleBackColor = True
        '
        'btnFirstPage
        '
        Me.btnFirstPage.Image = Global.galvolin.bu.dms.My.Resources.Resources.Seite_Erste1
        Me.btnFirstPage.Location = New System.Drawing.Point(40, 0)
        Me.btnFirstPage.Name = "btnFirstPage"
        Me.btnFirstPage.Size = New System.Drawing.Size(31, 27)
        Me.btnFirstPage.TabIndex = 1
        Me.btnFirstPage.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 7)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(34, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Seite:"
        '
        'XpTrackBar1
        '
        Me.XpTrackBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XpTrackBar1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.XpTrackBar1.ButtonsVisible = True
        Me.XpTrackBar1.LargeChange = 5
        Me.XpTrackBar1.Location = New System.Drawing.Point(251, 0)
        Me.XpTrackBar1.Max = 200
        Me.XpTrackBar1.Min = 10
        Me.XpTrackBar1.MinimumSize = New System.Drawing.Size(86, 27)
        Me.XpTrackBar1.Name = "XpTrackBar1"
        Me.XpTrackBar1.Size = New System.Drawing.Size(162, 27)
        Me.XpTrackBar1.SmallChange = 10
        Me.XpTrackBar1.TabIndex = 6
        Me.XpTrackBar1.TextPosition = galvolin.bu.dms.ui.XPTrackBar.EnumTextPosition.etp_AboveLeft
        Me.XpTrackBar1.TickFrequency = 50
        Me.XpTrackBar1.TickStyle = galvolin.bu.dms.ui.XPTrackBar.EnumTickStyle.ets_Both
        Me.XpTrackBar1.Value = 10
        '
        'RAPreviewNavigationBar
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.XpTrackBar1)
        Me.MinimumSize = New System.Drawing.Size(0, 27)
        Me.Name = "RAPreviewNavigationBar"
        Me.Size = New System.Drawing.Size(413, 27)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents txtPageOfPages As galvolin.ui.XPTextBox
    Friend WithEvents btnLastPage As System.Windows.Forms.Button
    Friend WithEvents btnNextPage As System.Windows.Forms.Button
    Friend WithEvents btnPrevPage As System.Windows.Forms.Button
    Friend WithEvents btnFirstPage As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents XpTrackBar1 As galvolin.bu.dms.ui.XPTrackBar

End Class
End Namespace
