Namespace ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class KurzbriefNotiz
    Inherits System.Windows.Forms.UserControl

    'Das UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                If m_MyDataSource Then
                    m_DataSource.Dispose()
                End If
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
        Me.lblEmpfaenger = New System.Windows.Forms.Label()
        Me.cmbKB = New galvolin.ui.XPComfo()
        Me.lblNotiz = New System.Windows.Forms.Label()
        Me.Notiz = New galvolin.ui.XPTextBox()
        Me.lblGF = New System.Windows.Forms.Label()
        Me.cmbGF = New galvolin.ui.XPComfo()
        Me.lblKB = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnExpandEditor = New galvolin.ui.XPButton()
        Me.AbsenderEmpfaenger1 = New AbsenderEmpfaenger()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblEmpfaenger
        '
        Me.lblEmpfaenger.AutoSize = True
        Me.lblEmpfaenger.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblEmpfaenger.Location = New System.Drawing.Point(3, 0)
        Me.lblEmpfaenger.Name = "lblEmpfaenger"
        Me.lblEmpfaenger.Padding = New System.Windows.Forms.Padding(0, 8, 0, 0)
        Me.lblEmpfaenger.Size = New System.Drawing.Size(75, 40)
        Me.lblEmpfaenger.TabIndex = 0
        Me.lblEmpfaenger.Text = "Empfänger:"
        '
        'cmbKB
        '
        Me.cmbKB.AfterEditFindOldEntryInColNr = 0
        Me.cmbKB.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cmbKB.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.cmbKB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbKB.DropDownHeight = 0
        Me.cmbKB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbKB.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbKB.Location = New System.Drawing.Point(162, 43)
        Me.cmbKB.Margin = New System.Windows.Forms.Padding(0, 3, 0, 1)
        Me.cmbKB.Maske = galvolin.common.contracts.XPMasken.Kurzbrief
        Me.cmbKB.Name = "cmbKB"
        Me.cmbKB.Size = New System.Drawing.Size(625, 26)
        Me.cmbKB.TabIndex = 3
        Me.cmbKB.TabStopButton = False
        '
        'lblNotiz
        '
        Me.lblNotiz.AutoSize = True
        Me.lblNotiz.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblNotiz.Location = New System.Drawing.Point(0, 0)
        Me.lblNotiz.Name = "lblNotiz"
        Me.lblNotiz.Padding = New System.Windows.Forms.Padding(0, 8, 0, 0)
        Me.lblNotiz.Size = New System.Drawing.Size(42, 25)
        Me.lblNotiz.TabIndex = 4
        Me.lblNotiz.Text = "&Notiz:"
        '
        'Notiz
        '
        Me.Notiz.AcceptsReturn = True
        Me.Notiz.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.Notiz.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Notiz.Location = New System.Drawing.Point(163, 74)
        Me.Notiz.Margin = New System.Windows.Forms.Padding(1, 4, 0, 5)
        Me.Notiz.Multiline = True
        Me.Notiz.Name = "Notiz"
        Me.Notiz.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.Notiz.Size = New System.Drawing.Size(624, 739)
        Me.Notiz.TabIndex = 5
        Me.Notiz.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'lblGF
        '
        Me.lblGF.AutoSize = True
        Me.lblGF.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblGF.Location = New System.Drawing.Point(3, 818)
        Me.lblGF.Name = "lblGF"
        Me.lblGF.Padding = New System.Windows.Forms.Padding(0, 8, 0, 0)
        Me.lblGF.Size = New System.Drawing.Size(77, 27)
        Me.lblGF.TabIndex = 6
        Me.lblGF.Text = "&Grußformel:"
        '
        'cmbGF
        '
        Me.cmbGF.AfterEditFindOldEntryInColNr = 0
        Me.cmbGF.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cmbGF.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.cmbGF.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbGF.DropDownHeight = 0
        Me.cmbGF.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbGF.ErsterEintragLeer = True
        Me.cmbGF.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbGF.Location = New System.Drawing.Point(162, 818)
        Me.cmbGF.Margin = New System.Windows.Forms.Padding(0, 0, 0, 1)
        Me.cmbGF.Maske = galvolin.common.contracts.XPMasken.Grussformel
        Me.cmbGF.Name = "cmbGF"
        Me.cmbGF.Size = New System.Drawing.Size(625, 26)
        Me.cmbGF.TabIndex = 7
        Me.cmbGF.TabStopButton = False
        '
        'lblKB
        '
        Me.lblKB.AutoSize = True
        Me.lblKB.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblKB.Location = New System.Drawing.Point(3, 40)
        Me.lblKB.Name = "lblKB"
        Me.lblKB.Padding = New System.Windows.Forms.Padding(0, 8, 0, 0)
        Me.lblKB.Size = New System.Drawing.Size(86, 30)
        Me.lblKB.TabIndex = 2
        Me.lblKB.Text = "&Kurzbrief Nr.:"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 162.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.lblEmpfaenger, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cmbGF, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.lblGF, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Notiz, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.cmbKB, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.lblKB, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.AbsenderEmpfaenger1, 1, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 4
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(787, 845)
        Me.TableLayoutPanel1.TabIndex = 8
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.lblNotiz)
        Me.Panel1.Controls.Add(Me.btnExpandEditor)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(3, 74)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(156, 740)
        Me.Panel1.TabIndex = 9
        '
        'btnExpandEditor
        '
        Me.btnExpandEditor.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnExpandEditor.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.btnExpandEditor.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnExpandEditor.Location = New System.Drawing.Point(127, 0)
        Me.btnExpandEditor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnExpandEditor.Name = "btnExpandEditor"
        Me.btnExpandEditor.Size = New System.Drawing.Size(29, 25)
        Me.btnExpandEditor.TabIndex = 5
        Me.btnExpandEditor.Text = "..."
        Me.btnExpandEditor.UseVisualStyleBackColor = True
        '
        'AbsenderEmpfaenger1
        '
        Me.AbsenderEmpfaenger1.Akte = Nothing
        Me.AbsenderEmpfaenger1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.AbsenderEmpfaenger1.BackColor = System.Drawing.SystemColors.Control
        Me.AbsenderEmpfaenger1.DefaultEingangAusgangMode = AbsenderEmpfaenger.EingangAusgangKombiModi.Ausgang
        Me.AbsenderEmpfaenger1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AbsenderEmpfaenger1.EingangAusgangModi = AbsenderEmpfaenger.EingangAusgangKombiModi.Ausgang
        Me.AbsenderEmpfaenger1.ListIndex = -1
        Me.AbsenderEmpfaenger1.Location = New System.Drawing.Point(162, 3)
        Me.AbsenderEmpfaenger1.Margin = New System.Windows.Forms.Padding(0, 3, 0, 1)
        Me.AbsenderEmpfaenger1.MinimumSize = New System.Drawing.Size(0, 36)
        Me.AbsenderEmpfaenger1.Name = "AbsenderEmpfaenger1"
        Me.AbsenderEmpfaenger1.SelectedEmpfaengerArt = CType(-1, EmpfaengerArt)
        Me.AbsenderEmpfaenger1.Size = New System.Drawing.Size(625, 36)
        Me.AbsenderEmpfaenger1.Style = galvolin.ui.XPCombo.enumComboStyle.xpDropDownList
        Me.AbsenderEmpfaenger1.TabIndex = 1
        '
        'KurzbriefNotiz
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "KurzbriefNotiz"
        Me.Size = New System.Drawing.Size(787, 845)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblEmpfaenger As System.Windows.Forms.Label
    Friend WithEvents lblKB As System.Windows.Forms.Label
    Friend WithEvents cmbKB As galvolin.ui.XPComfo
    Friend WithEvents lblNotiz As System.Windows.Forms.Label
    Friend WithEvents lblGF As System.Windows.Forms.Label
    Friend WithEvents cmbGF As galvolin.ui.XPComfo
    Friend WithEvents AbsenderEmpfaenger1 As AbsenderEmpfaenger
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Notiz As galvolin.ui.XPTextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnExpandEditor As galvolin.ui.XPButton

End Class
End Namespace
