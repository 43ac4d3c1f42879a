<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ELOSaveDialog
    Inherits galvolin.ui.XPForm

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
        Me.XpToolBar1 = New galvolin.ui.XPToolBar()
        Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss()
        Me.XpFrame1 = New galvolin.ui.XPFrame()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Datum1 = New galvolin.ui.XPDatum()
        Me.XPTextBox1 = New galvolin.ui.XPTextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.XpFrame2 = New galvolin.ui.XPFrame()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.XPTextBox9 = New galvolin.ui.XPTextBox()
        Me.XPTextBox8 = New galvolin.ui.XPTextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.XPTextBox6 = New galvolin.ui.XPTextBox()
        Me.XPTextBox5 = New galvolin.ui.XPTextBox()
        Me.XPTextBox4 = New galvolin.ui.XPTextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.AktNr = New galvolin.stm.ui.XPAktenNr()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.XPTextBox2 = New galvolin.ui.XPTextBox()
        Me.lblAktenkurz = New System.Windows.Forms.Label()
        Me.XPTextBox3 = New galvolin.ui.XPTextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.RA_Aktenkennzeichen1 = New galvolin.ui.XPComfo()
        Me.betragGegenstandswert = New galvolin.ui.XPBetrag()
        Me.AktenbeteiligteNeu = New galvolin.stm.ui.XPABTree()
        Me.XpFrame3 = New galvolin.ui.XPFrame()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtAbsEmpf = New galvolin.ui.XPTextBox()
        Me.cmbBemerkung = New galvolin.ui.XPComfo()
        Me.lblBemerkung = New System.Windows.Forms.Label()
        Me.lblSchlagwort = New System.Windows.Forms.Label()
        Me.cmbSchlagwort = New galvolin.ui.XPComfo()
        Me.lblRubrik = New System.Windows.Forms.Label()
        Me.cmbRubrik = New galvolin.ui.XPComfo()
        Me.txtDiktat = New galvolin.ui.XPTextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.txtDatei = New galvolin.ui.XPTextBox()
        Me.cmdSuche = New galvolin.ui.XPButton()
        Me.frameWebAkte = New galvolin.ui.XPFrame()
        Me.chkWebAkte = New galvolin.ui.XPCheckButton()
        Me.Dateiauswahl = New System.Windows.Forms.OpenFileDialog()
        Me.XpFrame1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.XpFrame2.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.XpFrame3.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.frameWebAkte.SuspendLayout()
        Me.SuspendLayout()
        '
        'XpToolBar1
        '
        Me.XpToolBar1.BackColor = System.Drawing.Color.White
        Me.XpToolBar1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.XpToolBar1.ForeColor = System.Drawing.Color.Black
        Me.XpToolBar1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.XpToolBar1.Location = New System.Drawing.Point(0, 31)
        Me.XpToolBar1.MinimumSize = New System.Drawing.Size(0, 26)
        Me.XpToolBar1.Name = "XpToolBar1"
        Me.XpToolBar1.Padding = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.XpToolBar1.Size = New System.Drawing.Size(728, 26)
        Me.XpToolBar1.TabIndex = 0
        Me.XpToolBar1.Text = "XpToolBar1"
        Me.XpToolBar1.Visible = False
        '
        'XpsAbschluss1
        '
        Me.XpsAbschluss1.BackColor = System.Drawing.Color.White
        Me.XpsAbschluss1.CausesValidation = False
        Me.XpsAbschluss1.CheckBoxDruckenChecked = False
        Me.XpsAbschluss1.CheckBoxDruckenVisible = False
        Me.XpsAbschluss1.CheckBoxEAkteChecked = False
        Me.XpsAbschluss1.CheckBoxEAkteVisible = False
        Me.XpsAbschluss1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 562)
        Me.XpsAbschluss1.Name = "XpsAbschluss1"
        Me.XpsAbschluss1.Size = New System.Drawing.Size(728, 35)
        Me.XpsAbschluss1.TabIndex = 1
        Me.XpsAbschluss1.TabStop = False
        Me.XpsAbschluss1.Text = "XpsAbschluss1"
        '
        'XpFrame1
        '
        Me.XpFrame1.AutoSize = True
        Me.XpFrame1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.XpFrame1.Controls.Add(Me.TableLayoutPanel2)
        Me.XpFrame1.Dock = System.Windows.Forms.DockStyle.Top
        Me.XpFrame1.Location = New System.Drawing.Point(0, 31)
        Me.XpFrame1.Margin = New System.Windows.Forms.Padding(2)
        Me.XpFrame1.Name = "XpFrame1"
        Me.XpFrame1.Padding = New System.Windows.Forms.Padding(6, 0, 6, 10)
        Me.XpFrame1.ShowCaption = False
        Me.XpFrame1.Size = New System.Drawing.Size(728, 47)
        Me.XpFrame1.Style = galvolin.ui.XPFameStyle.Standard
        Me.XpFrame1.TabIndex = 75
        Me.XpFrame1.TabStop = False
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.AutoSize = True
        Me.TableLayoutPanel2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel2.ColumnCount = 4
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 129.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 67.66467!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 254.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 77.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.Label1, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.Datum1, 3, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.XPTextBox1, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.Label2, 2, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(6, 13)
        Me.TableLayoutPanel2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 2)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(716, 24)
        Me.TableLayoutPanel2.TabIndex = 10
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(2, 0)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(59, 24)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Datenpool:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Datum1
        '
        Me.Datum1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Datum1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Datum1.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.Datum1.Location = New System.Drawing.Point(639, 2)
        Me.Datum1.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.Datum1.MinDate = New Date(1950, 1, 1, 0, 0, 0, 0)
        Me.Datum1.Name = "Datum1"
        Me.Datum1.Size = New System.Drawing.Size(77, 20)
        Me.Datum1.TabIndex = 9
        Me.Datum1.Value = New Date(2009, 12, 2, 0, 0, 0, 0)
        '
        'XPTextBox1
        '
        Me.XPTextBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XPTextBox1.BackColor = System.Drawing.SystemColors.Control
        Me.XPTextBox1.Enabled = False
        Me.XPTextBox1.Location = New System.Drawing.Point(129, 2)
        Me.XPTextBox1.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.XPTextBox1.Name = "XPTextBox1"
        Me.XPTextBox1.Size = New System.Drawing.Size(256, 20)
        Me.XPTextBox1.TabIndex = 1
        Me.XPTextBox1.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'Label2
        '
        Me.Label2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(596, 0)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(41, 24)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "&Datum:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'XpFrame2
        '
        Me.XpFrame2.AutoSize = True
        Me.XpFrame2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.XpFrame2.Controls.Add(Me.TableLayoutPanel1)
        Me.XpFrame2.Dock = System.Windows.Forms.DockStyle.Top
        Me.XpFrame2.Location = New System.Drawing.Point(0, 78)
        Me.XpFrame2.Margin = New System.Windows.Forms.Padding(2)
        Me.XpFrame2.Name = "XpFrame2"
        Me.XpFrame2.Padding = New System.Windows.Forms.Padding(6)
        Me.XpFrame2.Size = New System.Drawing.Size(728, 257)
        Me.XpFrame2.Style = galvolin.ui.XPFameStyle.Standard
        Me.XpFrame2.TabIndex = 0
        Me.XpFrame2.TabStop = False
        Me.XpFrame2.Text = "Aktendaten"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.ColumnCount = 5
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 129.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 31.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 38.15621!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 109.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 38.92446!))
        Me.TableLayoutPanel1.Controls.Add(Me.Label11, 0, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.Label10, 3, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.XPTextBox9, 2, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.XPTextBox8, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.Label9, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.Label8, 3, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.XPTextBox6, 2, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.XPTextBox5, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.XPTextBox4, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label3, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.AktNr, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label4, 3, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.XPTextBox2, 4, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblAktenkurz, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.XPTextBox3, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label6, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label7, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.RA_Aktenkennzeichen1, 4, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.betragGegenstandswert, 4, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.AktenbeteiligteNeu, 1, 5)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(6, 19)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(2)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 6
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 16.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(716, 232)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'Label11
        '
        Me.Label11.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(2, 127)
        Me.Label11.Margin = New System.Windows.Forms.Padding(2, 5, 2, 7)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(80, 98)
        Me.Label11.TabIndex = 18
        Me.Label11.Text = "Aktenbeteiligte:"
        '
        'Label10
        '
        Me.Label10.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(383, 98)
        Me.Label10.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(93, 24)
        Me.Label10.TabIndex = 16
        Me.Label10.Text = "Gegenstandswert:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'XPTextBox9
        '
        Me.XPTextBox9.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XPTextBox9.BackColor = System.Drawing.SystemColors.Control
        Me.XPTextBox9.Enabled = False
        Me.XPTextBox9.Location = New System.Drawing.Point(162, 100)
        Me.XPTextBox9.Margin = New System.Windows.Forms.Padding(2, 2, 0, 2)
        Me.XPTextBox9.Name = "XPTextBox9"
        Me.XPTextBox9.Size = New System.Drawing.Size(219, 20)
        Me.XPTextBox9.TabIndex = 15
        Me.XPTextBox9.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'XPTextBox8
        '
        Me.XPTextBox8.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XPTextBox8.BackColor = System.Drawing.SystemColors.Control
        Me.XPTextBox8.Enabled = False
        Me.XPTextBox8.Location = New System.Drawing.Point(129, 100)
        Me.XPTextBox8.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.XPTextBox8.Name = "XPTextBox8"
        Me.XPTextBox8.Size = New System.Drawing.Size(31, 20)
        Me.XPTextBox8.TabIndex = 14
        Me.XPTextBox8.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.XPTextBox8.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'Label9
        '
        Me.Label9.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(2, 98)
        Me.Label9.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(45, 24)
        Me.Label9.TabIndex = 13
        Me.Label9.Text = "Referat:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label8
        '
        Me.Label8.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(383, 74)
        Me.Label8.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(99, 24)
        Me.Label8.TabIndex = 11
        Me.Label8.Text = "Aktenkennzeichen:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'XPTextBox6
        '
        Me.XPTextBox6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XPTextBox6.BackColor = System.Drawing.SystemColors.Control
        Me.XPTextBox6.Enabled = False
        Me.XPTextBox6.Location = New System.Drawing.Point(162, 76)
        Me.XPTextBox6.Margin = New System.Windows.Forms.Padding(2, 2, 0, 2)
        Me.XPTextBox6.Name = "XPTextBox6"
        Me.XPTextBox6.Size = New System.Drawing.Size(219, 20)
        Me.XPTextBox6.TabIndex = 10
        Me.XPTextBox6.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'XPTextBox5
        '
        Me.XPTextBox5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XPTextBox5.BackColor = System.Drawing.SystemColors.Control
        Me.XPTextBox5.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.XPTextBox5.Enabled = False
        Me.XPTextBox5.Location = New System.Drawing.Point(129, 76)
        Me.XPTextBox5.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.XPTextBox5.Name = "XPTextBox5"
        Me.XPTextBox5.Size = New System.Drawing.Size(31, 20)
        Me.XPTextBox5.TabIndex = 9
        Me.XPTextBox5.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.XPTextBox5.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'XPTextBox4
        '
        Me.XPTextBox4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XPTextBox4.BackColor = System.Drawing.SystemColors.Control
        Me.TableLayoutPanel1.SetColumnSpan(Me.XPTextBox4, 4)
        Me.XPTextBox4.Enabled = False
        Me.XPTextBox4.Location = New System.Drawing.Point(129, 52)
        Me.XPTextBox4.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.XPTextBox4.Name = "XPTextBox4"
        Me.XPTextBox4.Size = New System.Drawing.Size(587, 20)
        Me.XPTextBox4.TabIndex = 7
        Me.XPTextBox4.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'Label3
        '
        Me.Label3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(2, 0)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(32, 26)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "&Akte:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'AktNr
        '
        Me.AktNr.AbgelegtZulaessig = True
        Me.AktNr.AktenNrPflicht = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.AktNr, 2)
        Me.AktNr.Location = New System.Drawing.Point(129, 2)
        Me.AktNr.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.AktNr.MinimumSize = New System.Drawing.Size(87, 20)
        Me.AktNr.Name = "AktNr"
        Me.AktNr.Size = New System.Drawing.Size(119, 22)
        Me.AktNr.TabIndex = 1
        '
        'Label4
        '
        Me.Label4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(383, 0)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(50, 26)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Aktenart:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'XPTextBox2
        '
        Me.XPTextBox2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XPTextBox2.BackColor = System.Drawing.SystemColors.Control
        Me.XPTextBox2.Enabled = False
        Me.XPTextBox2.Location = New System.Drawing.Point(490, 2)
        Me.XPTextBox2.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.XPTextBox2.Name = "XPTextBox2"
        Me.XPTextBox2.Size = New System.Drawing.Size(226, 20)
        Me.XPTextBox2.TabIndex = 3
        Me.XPTextBox2.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'lblAktenkurz
        '
        Me.lblAktenkurz.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblAktenkurz.AutoSize = True
        Me.lblAktenkurz.Location = New System.Drawing.Point(2, 26)
        Me.lblAktenkurz.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblAktenkurz.Name = "lblAktenkurz"
        Me.lblAktenkurz.Size = New System.Drawing.Size(119, 24)
        Me.lblAktenkurz.TabIndex = 4
        Me.lblAktenkurz.Text = "Aktenkurzbezeichnung:"
        Me.lblAktenkurz.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'XPTextBox3
        '
        Me.XPTextBox3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XPTextBox3.BackColor = System.Drawing.SystemColors.Control
        Me.TableLayoutPanel1.SetColumnSpan(Me.XPTextBox3, 4)
        Me.XPTextBox3.Enabled = False
        Me.XPTextBox3.Location = New System.Drawing.Point(129, 28)
        Me.XPTextBox3.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.XPTextBox3.Name = "XPTextBox3"
        Me.XPTextBox3.Size = New System.Drawing.Size(587, 20)
        Me.XPTextBox3.TabIndex = 5
        Me.XPTextBox3.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'Label6
        '
        Me.Label6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(2, 50)
        Me.Label6.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(99, 24)
        Me.Label6.TabIndex = 6
        Me.Label6.Text = "Aktenbezeichnung:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label7
        '
        Me.Label7.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(2, 74)
        Me.Label7.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(24, 24)
        Me.Label7.TabIndex = 8
        Me.Label7.Text = "SB:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'RA_Aktenkennzeichen1
        '
        Me.RA_Aktenkennzeichen1.AfterEditFindOldEntryInColNr = 0
        Me.RA_Aktenkennzeichen1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RA_Aktenkennzeichen1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.RA_Aktenkennzeichen1.DropDownWidth = 300
        Me.RA_Aktenkennzeichen1.Enabled = False
        Me.RA_Aktenkennzeichen1.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.RA_Aktenkennzeichen1.IntegralHeight = False
        Me.RA_Aktenkennzeichen1.Location = New System.Drawing.Point(490, 74)
        Me.RA_Aktenkennzeichen1.Margin = New System.Windows.Forms.Padding(0)
        Me.RA_Aktenkennzeichen1.Maske = galvolin.common.contracts.XPMasken.maddy
        Me.RA_Aktenkennzeichen1.Name = "RA_Aktenkennzeichen1"
        Me.RA_Aktenkennzeichen1.Size = New System.Drawing.Size(226, 21)
        Me.RA_Aktenkennzeichen1.TabIndex = 12
        Me.RA_Aktenkennzeichen1.UseOnlyFirstCol = True
        '
        'betragGegenstandswert
        '
        Me.betragGegenstandswert.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.betragGegenstandswert.BackColor = System.Drawing.SystemColors.Control
        Me.betragGegenstandswert.Enabled = False
        Me.betragGegenstandswert.Location = New System.Drawing.Point(490, 100)
        Me.betragGegenstandswert.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.betragGegenstandswert.MaxValue = 0.0R
        Me.betragGegenstandswert.MinValue = 0.0R
        Me.betragGegenstandswert.Name = "betragGegenstandswert"
        Me.betragGegenstandswert.Size = New System.Drawing.Size(226, 20)
        Me.betragGegenstandswert.TabIndex = 17
        Me.betragGegenstandswert.Text = "0,00 €"
        Me.betragGegenstandswert.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.betragGegenstandswert.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        Me.betragGegenstandswert.Value = 0.0R
        '
        'AktenbeteiligteNeu
        '
        Me.AktenbeteiligteNeu.AdressenAnzeigen = True
        Me.AktenbeteiligteNeu.AlleAusklappen = True
        Me.AktenbeteiligteNeu.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AktenbeteiligteNeu.AnsprechpartnerAnzeigen = True
        Me.AktenbeteiligteNeu.AutoCheckChilds = False
        Me.AktenbeteiligteNeu.AutoCheckParent = True
        Me.AktenbeteiligteNeu.BackColor = System.Drawing.SystemColors.Window
        Me.TableLayoutPanel1.SetColumnSpan(Me.AktenbeteiligteNeu, 4)
        Me.AktenbeteiligteNeu.HideSelection = False
        Me.AktenbeteiligteNeu.LeereBeteiligteAusblenden = False
        Me.AktenbeteiligteNeu.Location = New System.Drawing.Point(129, 124)
        Me.AktenbeteiligteNeu.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.AktenbeteiligteNeu.Multipleselection = False
        Me.AktenbeteiligteNeu.Name = "AktenbeteiligteNeu"
        Me.AktenbeteiligteNeu.Scrollable = True
        Me.AktenbeteiligteNeu.Size = New System.Drawing.Size(587, 106)
        Me.AktenbeteiligteNeu.TabIndex = 19
        Me.AktenbeteiligteNeu.VertreterAnsprechpartnerAnzeigen = True
        '
        'XpFrame3
        '
        Me.XpFrame3.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.XpFrame3.Controls.Add(Me.TableLayoutPanel3)
        Me.XpFrame3.Dock = System.Windows.Forms.DockStyle.Top
        Me.XpFrame3.Location = New System.Drawing.Point(0, 335)
        Me.XpFrame3.Margin = New System.Windows.Forms.Padding(2)
        Me.XpFrame3.Name = "XpFrame3"
        Me.XpFrame3.Padding = New System.Windows.Forms.Padding(6)
        Me.XpFrame3.Size = New System.Drawing.Size(728, 166)
        Me.XpFrame3.Style = galvolin.ui.XPFameStyle.Standard
        Me.XpFrame3.TabIndex = 76
        Me.XpFrame3.TabStop = False
        Me.XpFrame3.Text = "Dokumentdaten"
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.AutoSize = True
        Me.TableLayoutPanel3.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel3.ColumnCount = 3
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 129.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 92.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.Label12, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.txtAbsEmpf, 1, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.cmbBemerkung, 1, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.lblBemerkung, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.lblSchlagwort, 0, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.cmbSchlagwort, 1, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.lblRubrik, 0, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.cmbRubrik, 1, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.txtDiktat, 1, 4)
        Me.TableLayoutPanel3.Controls.Add(Me.Label16, 0, 4)
        Me.TableLayoutPanel3.Controls.Add(Me.Label17, 0, 5)
        Me.TableLayoutPanel3.Controls.Add(Me.txtDatei, 1, 5)
        Me.TableLayoutPanel3.Controls.Add(Me.cmdSuche, 2, 5)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(6, 19)
        Me.TableLayoutPanel3.Margin = New System.Windows.Forms.Padding(2)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 6
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(716, 152)
        Me.TableLayoutPanel3.TabIndex = 0
        '
        'Label12
        '
        Me.Label12.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(2, 0)
        Me.Label12.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(111, 24)
        Me.Label12.TabIndex = 1
        Me.Label12.Text = "Absender/&Empfänger:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtAbsEmpf
        '
        Me.txtAbsEmpf.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel3.SetColumnSpan(Me.txtAbsEmpf, 2)
        Me.txtAbsEmpf.Location = New System.Drawing.Point(129, 2)
        Me.txtAbsEmpf.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.txtAbsEmpf.Name = "txtAbsEmpf"
        Me.txtAbsEmpf.Size = New System.Drawing.Size(587, 20)
        Me.txtAbsEmpf.TabIndex = 6
        Me.txtAbsEmpf.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'cmbBemerkung
        '
        Me.cmbBemerkung.AfterEditFindOldEntryInColNr = 0
        Me.cmbBemerkung.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel3.SetColumnSpan(Me.cmbBemerkung, 2)
        Me.cmbBemerkung.DropDownWidth = 300
        Me.cmbBemerkung.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbBemerkung.IntegralHeight = False
        Me.cmbBemerkung.Location = New System.Drawing.Point(129, 26)
        Me.cmbBemerkung.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.cmbBemerkung.Maske = galvolin.common.contracts.XPMasken.maddy2
        Me.cmbBemerkung.Name = "cmbBemerkung"
        Me.cmbBemerkung.Size = New System.Drawing.Size(587, 21)
        Me.cmbBemerkung.TabIndex = 8
        Me.cmbBemerkung.TabStopButton = False
        '
        'lblBemerkung
        '
        Me.lblBemerkung.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblBemerkung.AutoSize = True
        Me.lblBemerkung.Location = New System.Drawing.Point(2, 24)
        Me.lblBemerkung.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblBemerkung.Name = "lblBemerkung"
        Me.lblBemerkung.Size = New System.Drawing.Size(64, 25)
        Me.lblBemerkung.TabIndex = 7
        Me.lblBemerkung.Text = "&Bemerkung:"
        Me.lblBemerkung.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSchlagwort
        '
        Me.lblSchlagwort.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblSchlagwort.AutoSize = True
        Me.lblSchlagwort.Location = New System.Drawing.Point(2, 49)
        Me.lblSchlagwort.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblSchlagwort.Name = "lblSchlagwort"
        Me.lblSchlagwort.Size = New System.Drawing.Size(63, 25)
        Me.lblSchlagwort.TabIndex = 9
        Me.lblSchlagwort.Text = "&Schlagwort:"
        Me.lblSchlagwort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbSchlagwort
        '
        Me.cmbSchlagwort.AfterEditFindOldEntryInColNr = 0
        Me.cmbSchlagwort.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel3.SetColumnSpan(Me.cmbSchlagwort, 2)
        Me.cmbSchlagwort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSchlagwort.DropDownWidth = 300
        Me.cmbSchlagwort.ErsterEintragLeer = True
        Me.cmbSchlagwort.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbSchlagwort.IntegralHeight = False
        Me.cmbSchlagwort.Location = New System.Drawing.Point(129, 51)
        Me.cmbSchlagwort.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.cmbSchlagwort.Maske = galvolin.common.contracts.XPMasken.maddyStgKy
        Me.cmbSchlagwort.Name = "cmbSchlagwort"
        Me.cmbSchlagwort.Size = New System.Drawing.Size(587, 21)
        Me.cmbSchlagwort.TabIndex = 10
        Me.cmbSchlagwort.TabStopButton = False
        '
        'lblRubrik
        '
        Me.lblRubrik.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblRubrik.AutoSize = True
        Me.lblRubrik.Location = New System.Drawing.Point(2, 74)
        Me.lblRubrik.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblRubrik.Name = "lblRubrik"
        Me.lblRubrik.Size = New System.Drawing.Size(41, 25)
        Me.lblRubrik.TabIndex = 11
        Me.lblRubrik.Text = "&Rubrik:"
        Me.lblRubrik.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbRubrik
        '
        Me.cmbRubrik.AfterEditFindOldEntryInColNr = 0
        Me.cmbRubrik.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel3.SetColumnSpan(Me.cmbRubrik, 2)
        Me.cmbRubrik.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRubrik.DropDownWidth = 300
        Me.cmbRubrik.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbRubrik.IntegralHeight = False
        Me.cmbRubrik.Location = New System.Drawing.Point(129, 76)
        Me.cmbRubrik.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.cmbRubrik.Maske = galvolin.common.contracts.XPMasken.maddyStePoS
        Me.cmbRubrik.Name = "cmbRubrik"
        Me.cmbRubrik.Size = New System.Drawing.Size(587, 21)
        Me.cmbRubrik.TabIndex = 12
        Me.cmbRubrik.TabStopButton = False
        '
        'txtDiktat
        '
        Me.txtDiktat.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtDiktat.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtDiktat.Location = New System.Drawing.Point(129, 101)
        Me.txtDiktat.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.txtDiktat.Name = "txtDiktat"
        Me.txtDiktat.Size = New System.Drawing.Size(31, 20)
        Me.txtDiktat.TabIndex = 14
        Me.txtDiktat.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'Label16
        '
        Me.Label16.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(2, 99)
        Me.Label16.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(75, 24)
        Me.Label16.TabIndex = 13
        Me.Label16.Text = "Diktat&zeichen:"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label17
        '
        Me.Label17.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(2, 123)
        Me.Label17.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(61, 29)
        Me.Label17.TabIndex = 15
        Me.Label17.Text = "Dateiname:"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDatei
        '
        Me.txtDatei.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDatei.BackColor = System.Drawing.SystemColors.Control
        Me.txtDatei.Enabled = False
        Me.txtDatei.Location = New System.Drawing.Point(129, 126)
        Me.txtDatei.Margin = New System.Windows.Forms.Padding(0, 3, 0, 2)
        Me.txtDatei.Name = "txtDatei"
        Me.txtDatei.Size = New System.Drawing.Size(495, 20)
        Me.txtDatei.TabIndex = 16
        Me.txtDatei.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'cmdSuche
        '
        Me.cmdSuche.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSuche.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.cmdSuche.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdSuche.Location = New System.Drawing.Point(628, 125)
        Me.cmdSuche.Margin = New System.Windows.Forms.Padding(4, 2, 0, 2)
        Me.cmdSuche.Name = "cmdSuche"
        Me.cmdSuche.Size = New System.Drawing.Size(88, 25)
        Me.cmdSuche.StandardButtonType = galvolin.ui.XPButton.BtnStdType.STM_SEARCH
        Me.cmdSuche.TabIndex = 17
        Me.cmdSuche.Text = "S&uchen"
        Me.cmdSuche.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdSuche.UseVisualStyleBackColor = True
        '
        'frameWebAkte
        '
        Me.frameWebAkte.AutoSize = True
        Me.frameWebAkte.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.frameWebAkte.Controls.Add(Me.chkWebAkte)
        Me.frameWebAkte.Dock = System.Windows.Forms.DockStyle.Top
        Me.frameWebAkte.Location = New System.Drawing.Point(0, 501)
        Me.frameWebAkte.Margin = New System.Windows.Forms.Padding(2)
        Me.frameWebAkte.Name = "frameWebAkte"
        Me.frameWebAkte.Padding = New System.Windows.Forms.Padding(9, 0, 6, 10)
        Me.frameWebAkte.ShowCaption = False
        Me.frameWebAkte.Size = New System.Drawing.Size(728, 42)
        Me.frameWebAkte.Style = galvolin.ui.XPFameStyle.Standard
        Me.frameWebAkte.TabIndex = 77
        Me.frameWebAkte.TabStop = False
        '
        'chkWebAkte
        '
        Me.chkWebAkte.AutoSize = True
        Me.chkWebAkte.BoxTextSpacing = 3
        Me.chkWebAkte.Dock = System.Windows.Forms.DockStyle.Top
        Me.chkWebAkte.Location = New System.Drawing.Point(9, 13)
        Me.chkWebAkte.Margin = New System.Windows.Forms.Padding(2)
        Me.chkWebAkte.Name = "chkWebAkte"
        Me.chkWebAkte.Size = New System.Drawing.Size(713, 19)
        Me.chkWebAkte.TabIndex = 0
        Me.chkWebAkte.Text = "in WebAkte speichern"
        Me.chkWebAkte.UseVisualStyleBackColor = True
        '
        'Dateiauswahl
        '
        Me.Dateiauswahl.FileName = "OpenFileDialog1"
        '
        'ELOSaveDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ClientSize = New System.Drawing.Size(728, 597)
        Me.Controls.Add(Me.XpsAbschluss1)
        Me.Controls.Add(Me.frameWebAkte)
        Me.Controls.Add(Me.XpFrame3)
        Me.Controls.Add(Me.XpFrame2)
        Me.Controls.Add(Me.XpFrame1)
        Me.Controls.Add(Me.XpToolBar1)
        Me.InfodeskButton = True
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(737, 41)
        Me.Name = "ELOSaveDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ELOSaveDialog"
        Me.XpFrame1.ResumeLayout(False)
        Me.XpFrame1.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.XpFrame2.ResumeLayout(False)
        Me.XpFrame2.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.XpFrame3.ResumeLayout(False)
        Me.XpFrame3.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        Me.frameWebAkte.ResumeLayout(False)
        Me.frameWebAkte.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents XpToolBar1 As galvolin.ui.XPToolBar
    Friend WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
    Friend WithEvents XpFrame1 As galvolin.ui.XPFrame
    Friend WithEvents XpFrame2 As galvolin.ui.XPFrame
    Friend WithEvents XpFrame3 As galvolin.ui.XPFrame
    Friend WithEvents frameWebAkte As galvolin.ui.XPFrame
    Friend WithEvents Label2 As Label
    Friend WithEvents XPTextBox1 As galvolin.ui.XPTextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Datum1 As galvolin.ui.XPDatum
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents Label3 As Label
    Friend WithEvents AktNr As galvolin.stm.ui.XPAktenNr
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
    Friend WithEvents Label11 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents XPTextBox9 As galvolin.ui.XPTextBox
    Friend WithEvents XPTextBox8 As galvolin.ui.XPTextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents XPTextBox6 As galvolin.ui.XPTextBox
    Friend WithEvents XPTextBox5 As galvolin.ui.XPTextBox
    Friend WithEvents XPTextBox4 As galvolin.ui.XPTextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents XPTextBox2 As galvolin.ui.XPTextBox
    Friend WithEvents lblAktenkurz As Label
    Friend WithEvents XPTextBox3 As galvolin.ui.XPTextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents RA_Aktenkennzeichen1 As galvolin.ui.XPComfo
    Friend WithEvents betragGegenstandswert As galvolin.ui.XPBetrag
    Friend WithEvents AktenbeteiligteNeu As galvolin.stm.ui.XPABTree
    Friend WithEvents TableLayoutPanel3 As TableLayoutPanel
    Friend WithEvents Label12 As Label
    Friend WithEvents txtAbsEmpf As galvolin.ui.XPTextBox
    Friend WithEvents cmbBemerkung As galvolin.ui.XPComfo
    Friend WithEvents lblBemerkung As Label
    Friend WithEvents lblSchlagwort As Label
    Friend WithEvents cmbSchlagwort As galvolin.ui.XPComfo
    Friend WithEvents lblRubrik As Label
    Friend WithEvents cmbRubrik As galvolin.ui.XPComfo
    Friend WithEvents txtDiktat As galvolin.ui.XPTextBox
    Friend WithEvents Label16 As Label
    Friend WithEvents Label17 As Label
    Friend WithEvents txtDatei As galvolin.ui.XPTextBox
    Friend WithEvents cmdSuche As galvolin.ui.XPButton
    Friend WithEvents chkWebAkte As galvolin.ui.XPCheckButton
    Friend WithEvents Dateiauswahl As OpenFileDialog
End Class
