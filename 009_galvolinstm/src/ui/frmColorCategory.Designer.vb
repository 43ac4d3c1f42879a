Namespace ui

Partial Friend Class frmColorCategory
    Inherits Form

    Private picKatList As List(Of AktennotizBildchen)
    Private picKategorie As AktennotizBildchen
    Private lblStandard As System.Windows.Forms.Label
    Private MouseOverHighlight As System.Windows.Forms.Label
    Private SelectedColorHighlight As System.Windows.Forms.Label

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmColorCategory))
        Me.lblStandard = New System.Windows.Forms.Label
        Me.MouseOverHighlight = New System.Windows.Forms.Label
        Me.SelectedColorHighlight = New System.Windows.Forms.Label
        Me.StartPosition = FormStartPosition.CenterScreen

        Me.picKatList = New List(Of AktennotizBildchen)

        For iLoop As Integer = 0 To 12
            Me.picKategorie = New AktennotizBildchen()

            Me.picKategorie.Size = New System.Drawing.Size(16, 16)
            Me.picKategorie.TabIndex = iLoop

            AddHandler Me.picKategorie.MouseLeave, AddressOf Me.picKategorie_MouseLeave
            AddHandler Me.picKategorie.Click, AddressOf Me.picKategorie_Click
            AddHandler Me.picKategorie.MouseHover, AddressOf Me.picKategorie_MouseHover
            AddHandler Me.picKategorie.MouseEnter, AddressOf Me.picKategorie_MouseHover

            Me.picKatList.Add(Me.picKategorie)
        Next

        Me.SuspendLayout()
        '
        'lblStandard
        '
        Me.lblStandard.AutoSize = True
        Me.lblStandard.BackColor = System.Drawing.Color.Transparent
        Me.lblStandard.Location = New System.Drawing.Point(26, 7)
        Me.lblStandard.Name = "lblStandard"
        Me.lblStandard.Size = New System.Drawing.Size(74, 13)
        Me.lblStandard.TabIndex = 13
        Me.lblStandard.Text = "Standardfarbe"
        Me.lblStandard.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'MouseOverHighlight
        '
        Me.MouseOverHighlight.BackColor = System.Drawing.Color.FromArgb(CType(CType(221, Byte), Integer), CType(CType(121, Byte), Integer), CType(CType(11, Byte), Integer))
        Me.MouseOverHighlight.Location = New System.Drawing.Point(1, 29)
        Me.MouseOverHighlight.Name = "MouseOverHighlight"
        Me.MouseOverHighlight.Size = New System.Drawing.Size(22, 22)
        Me.MouseOverHighlight.TabIndex = 14
        Me.MouseOverHighlight.Visible = False
        '
        'SelectedColorHighlight
        '
        Me.SelectedColorHighlight.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.SelectedColorHighlight.Cursor = System.Windows.Forms.Cursors.Default
        Me.SelectedColorHighlight.Location = New System.Drawing.Point(1, 4)
        Me.SelectedColorHighlight.Name = "SelectedColorHighlight"
        Me.SelectedColorHighlight.Size = New System.Drawing.Size(22, 22)
        Me.SelectedColorHighlight.TabIndex = 15
        Me.SelectedColorHighlight.Visible = False
        '
        'ColorizePicCollection
        '
        Me.picKatList.Capacity = 13

        Me.picKatList(12).BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(156, Byte), Integer))
        Me.picKatList(12).Location = New System.Drawing.Point(4, 7)
        Me.picKatList(11).BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.picKatList(11).Location = New System.Drawing.Point(76, 76)
        Me.picKatList(10).BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.picKatList(10).Location = New System.Drawing.Point(52, 76)
        Me.picKatList(9).BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.picKatList(9).Location = New System.Drawing.Point(28, 76)
        Me.picKatList(8).BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.picKatList(8).Location = New System.Drawing.Point(4, 76)
        Me.picKatList(7).BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.picKatList(7).Location = New System.Drawing.Point(76, 54)
        Me.picKatList(6).BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.picKatList(6).Location = New System.Drawing.Point(52, 54)
        Me.picKatList(5).BackColor = System.Drawing.Color.Cyan
        Me.picKatList(5).Location = New System.Drawing.Point(28, 54)
        Me.picKatList(4).BackColor = System.Drawing.Color.Blue
        Me.picKatList(4).Location = New System.Drawing.Point(4, 54)
        Me.picKatList(3).BackColor = System.Drawing.Color.LimeGreen
        Me.picKatList(3).Location = New System.Drawing.Point(76, 32)
        Me.picKatList(2).BackColor = Contracts.DefaultBackcolor
        Me.picKatList(2).Location = New System.Drawing.Point(52, 32)
        Me.picKatList(1).BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.picKatList(1).Location = New System.Drawing.Point(28, 32)
        Me.picKatList(0).BackColor = System.Drawing.Color.Red
        Me.picKatList(0).Location = New System.Drawing.Point(4, 32)
        '
        'frmColorCategory
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(97, 97)

        ' Add Controls to the Dialog
        For iLoop As Integer = 0 To 12
            Me.Controls.Add(Me.picKatList(iLoop))
        Next

        Me.Controls.Add(Me.lblStandard)
        Me.Controls.Add(Me.MouseOverHighlight)
        Me.Controls.Add(Me.SelectedColorHighlight)

        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Location = New System.Drawing.Point(3, 21)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmColorCategory"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Farb-Kategorie"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class

End Namespace
