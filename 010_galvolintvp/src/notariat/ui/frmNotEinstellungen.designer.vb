Namespace notariat.ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNotEinstellungen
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmNotEinstellungen))
        Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss()
        Me.XpToolBar1 = New galvolin.ui.XPToolBar()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.XpFrame5 = New galvolin.ui.XPFrame()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.XpFrame4 = New galvolin.ui.XPFrame()
        Me.chkExtPDFControl = New galvolin.ui.XPCheckButton()
        Me.chkSinglePrint = New galvolin.ui.XPCheckButton()
        Me.XpFrame3 = New galvolin.ui.XPFrame()
        Me.cbTrayFAnschreiben = New galvolin.ui.XPComfo()
        Me.cbTray1Anschreiben = New galvolin.ui.XPComfo()
        Me.cbPrnAnschreiben = New galvolin.ui.XPComfo()
        Me.chkFADuplex = New System.Windows.Forms.CheckBox()
        Me.chk1ADuplex = New System.Windows.Forms.CheckBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.XpFrame2 = New galvolin.ui.XPFrame()
        Me.cbTrayFUrkunde = New galvolin.ui.XPComfo()
        Me.cbTray1Urkunde = New galvolin.ui.XPComfo()
        Me.cbPrnUrkunde = New galvolin.ui.XPComfo()
        Me.chkFUDuplex = New System.Windows.Forms.CheckBox()
        Me.chk1UDuplex = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.XpFrame1 = New galvolin.ui.XPFrame()
        Me.cbTrayFEUrkunde = New galvolin.ui.XPComfo()
        Me.cbTray1EUrkunde = New galvolin.ui.XPComfo()
        Me.cbPrnEUrkunde = New galvolin.ui.XPComfo()
        Me.chkEUFDuplex = New System.Windows.Forms.CheckBox()
        Me.chkEU1Duplex = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.XpFrame5.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XpFrame4.SuspendLayout()
        Me.XpFrame3.SuspendLayout()
        Me.XpFrame2.SuspendLayout()
        Me.XpFrame1.SuspendLayout()
        Me.SuspendLayout()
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
        Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 385)
        Me.XpsAbschluss1.Name = "XpsAbschluss1"
        Me.XpsAbschluss1.Size = New System.Drawing.Size(614, 35)
        Me.XpsAbschluss1.TabIndex = 0
        Me.XpsAbschluss1.TabStop = False
        Me.XpsAbschluss1.Text = "XpsAbschluss1"
        '
        'XpToolBar1
        '
        Me.XpToolBar1.BackColor = System.Drawing.Color.White
        Me.XpToolBar1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.XpToolBar1.ForeColor = System.Drawing.Color.Black
        Me.XpToolBar1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.XpToolBar1.Location = New System.Drawing.Point(0, 0)
        Me.XpToolBar1.MinimumSize = New System.Drawing.Size(0, 26)
        Me.XpToolBar1.Name = "XpToolBar1"
        Me.XpToolBar1.Padding = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.XpToolBar1.Size = New System.Drawing.Size(614, 26)
        Me.XpToolBar1.TabIndex = 1
        Me.XpToolBar1.Text = "XpToolBar1"
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Location = New System.Drawing.Point(0, 32)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(614, 350)
        Me.TabControl1.TabIndex = 2
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.XpFrame5)
        Me.TabPage1.Controls.Add(Me.XpFrame4)
        Me.TabPage1.Controls.Add(Me.XpFrame3)
        Me.TabPage1.Controls.Add(Me.XpFrame2)
        Me.TabPage1.Controls.Add(Me.XpFrame1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(606, 324)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Drucken"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'XpFrame5
        '
        Me.XpFrame5.BackColor = System.Drawing.Color.FromArgb(CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer))
        Me.XpFrame5.Controls.Add(Me.PictureBox1)
        Me.XpFrame5.Location = New System.Drawing.Point(385, 112)
        Me.XpFrame5.Name = "XpFrame5"
        Me.XpFrame5.ShowCaption = False
        Me.XpFrame5.Size = New System.Drawing.Size(215, 206)
        Me.XpFrame5.Style = galvolin.ui.XPFameStyle.Abgerundet
        Me.XpFrame5.TabIndex = 4
        Me.XpFrame5.TabStop = False
        Me.XpFrame5.Text = "XpFrame5"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.AutomatischerVollzug
        Me.PictureBox1.Location = New System.Drawing.Point(49, 49)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(123, 109)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'XpFrame4
        '
        Me.XpFrame4.BackColor = System.Drawing.Color.FromArgb(CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer))
        Me.XpFrame4.Controls.Add(Me.chkExtPDFControl)
        Me.XpFrame4.Controls.Add(Me.chkSinglePrint)
        Me.XpFrame4.Location = New System.Drawing.Point(385, 6)
        Me.XpFrame4.Name = "XpFrame4"
        Me.XpFrame4.Size = New System.Drawing.Size(215, 100)
        Me.XpFrame4.Style = galvolin.ui.XPFameStyle.Abgerundet
        Me.XpFrame4.TabIndex = 3
        Me.XpFrame4.TabStop = False
        Me.XpFrame4.Text = "Druckersteuerung:"
        '
        'chkExtPDFControl
        '
        Me.chkExtPDFControl.AutoSize = True
        Me.chkExtPDFControl.BoxTextSpacing = 3
        Me.chkExtPDFControl.ForeColor = System.Drawing.Color.Blue
        Me.chkExtPDFControl.Location = New System.Drawing.Point(6, 64)
        Me.chkExtPDFControl.Name = "chkExtPDFControl"
        Me.chkExtPDFControl.Size = New System.Drawing.Size(180, 19)
        Me.chkExtPDFControl.TabIndex = 1
        Me.chkExtPDFControl.Text = "erweiterte Druckersteuerung"
        Me.chkExtPDFControl.UseVisualStyleBackColor = True
        '
        'chkSinglePrint
        '
        Me.chkSinglePrint.AutoSize = True
        Me.chkSinglePrint.BoxTextSpacing = 3
        Me.chkSinglePrint.ForeColor = System.Drawing.Color.Blue
        Me.chkSinglePrint.Location = New System.Drawing.Point(6, 39)
        Me.chkSinglePrint.Name = "chkSinglePrint"
        Me.chkSinglePrint.Size = New System.Drawing.Size(157, 19)
        Me.chkSinglePrint.TabIndex = 0
        Me.chkSinglePrint.Text = "Kopien einzeln drucken"
        Me.chkSinglePrint.UseVisualStyleBackColor = True
        '
        'XpFrame3
        '
        Me.XpFrame3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XpFrame3.BackColor = System.Drawing.Color.FromArgb(CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer))
        Me.XpFrame3.Controls.Add(Me.cbTrayFAnschreiben)
        Me.XpFrame3.Controls.Add(Me.cbTray1Anschreiben)
        Me.XpFrame3.Controls.Add(Me.cbPrnAnschreiben)
        Me.XpFrame3.Controls.Add(Me.chkFADuplex)
        Me.XpFrame3.Controls.Add(Me.chk1ADuplex)
        Me.XpFrame3.Controls.Add(Me.Label7)
        Me.XpFrame3.Controls.Add(Me.Label8)
        Me.XpFrame3.Controls.Add(Me.Label9)
        Me.XpFrame3.Location = New System.Drawing.Point(11, 218)
        Me.XpFrame3.Name = "XpFrame3"
        Me.XpFrame3.Size = New System.Drawing.Size(368, 100)
        Me.XpFrame3.Style = galvolin.ui.XPFameStyle.Abgerundet
        Me.XpFrame3.TabIndex = 2
        Me.XpFrame3.TabStop = False
        Me.XpFrame3.Text = "Anschreiben:"
        '
        'cbTrayFAnschreiben
        '
        Me.cbTrayFAnschreiben.AfterEditFindOldEntryInColNr = 0
        Me.cbTrayFAnschreiben.BorderColor = System.Drawing.Color.DarkGray
        Me.cbTrayFAnschreiben.DropDownWidth = 300
        Me.cbTrayFAnschreiben.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cbTrayFAnschreiben.IntegralHeight = False
        Me.cbTrayFAnschreiben.Location = New System.Drawing.Point(93, 73)
        Me.cbTrayFAnschreiben.Name = "cbTrayFAnschreiben"
        Me.cbTrayFAnschreiben.Size = New System.Drawing.Size(202, 21)
        Me.cbTrayFAnschreiben.TabIndex = 10
        '
        'cbTray1Anschreiben
        '
        Me.cbTray1Anschreiben.AfterEditFindOldEntryInColNr = 0
        Me.cbTray1Anschreiben.BorderColor = System.Drawing.Color.DarkGray
        Me.cbTray1Anschreiben.DropDownWidth = 300
        Me.cbTray1Anschreiben.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cbTray1Anschreiben.IntegralHeight = False
        Me.cbTray1Anschreiben.Location = New System.Drawing.Point(93, 49)
        Me.cbTray1Anschreiben.Name = "cbTray1Anschreiben"
        Me.cbTray1Anschreiben.Size = New System.Drawing.Size(202, 21)
        Me.cbTray1Anschreiben.TabIndex = 9
        '
        'cbPrnAnschreiben
        '
        Me.cbPrnAnschreiben.AfterEditFindOldEntryInColNr = 0
        Me.cbPrnAnschreiben.BorderColor = System.Drawing.Color.DarkGray
        Me.cbPrnAnschreiben.DropDownWidth = 300
        Me.cbPrnAnschreiben.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cbPrnAnschreiben.IntegralHeight = False
        Me.cbPrnAnschreiben.Location = New System.Drawing.Point(93, 25)
        Me.cbPrnAnschreiben.Name = "cbPrnAnschreiben"
        Me.cbPrnAnschreiben.Size = New System.Drawing.Size(202, 21)
        Me.cbPrnAnschreiben.TabIndex = 3
        '
        'chkFADuplex
        '
        Me.chkFADuplex.AutoSize = True
        Me.chkFADuplex.Location = New System.Drawing.Point(301, 77)
        Me.chkFADuplex.Name = "chkFADuplex"
        Me.chkFADuplex.Size = New System.Drawing.Size(59, 17)
        Me.chkFADuplex.TabIndex = 7
        Me.chkFADuplex.Text = "Duplex"
        Me.chkFADuplex.UseVisualStyleBackColor = True
        '
        'chk1ADuplex
        '
        Me.chk1ADuplex.AutoSize = True
        Me.chk1ADuplex.Location = New System.Drawing.Point(301, 55)
        Me.chk1ADuplex.Name = "chk1ADuplex"
        Me.chk1ADuplex.Size = New System.Drawing.Size(59, 17)
        Me.chk1ADuplex.TabIndex = 6
        Me.chk1ADuplex.Text = "Duplex"
        Me.chk1ADuplex.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(6, 78)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(64, 13)
        Me.Label7.TabIndex = 2
        Me.Label7.Text = "Folgeseiten:"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(6, 54)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(46, 13)
        Me.Label8.TabIndex = 1
        Me.Label8.Text = "1. Seite:"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(6, 29)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(48, 13)
        Me.Label9.TabIndex = 0
        Me.Label9.Text = "Drucker:"
        '
        'XpFrame2
        '
        Me.XpFrame2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XpFrame2.BackColor = System.Drawing.Color.FromArgb(CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer))
        Me.XpFrame2.Controls.Add(Me.cbTrayFUrkunde)
        Me.XpFrame2.Controls.Add(Me.cbTray1Urkunde)
        Me.XpFrame2.Controls.Add(Me.cbPrnUrkunde)
        Me.XpFrame2.Controls.Add(Me.chkFUDuplex)
        Me.XpFrame2.Controls.Add(Me.chk1UDuplex)
        Me.XpFrame2.Controls.Add(Me.Label4)
        Me.XpFrame2.Controls.Add(Me.Label5)
        Me.XpFrame2.Controls.Add(Me.Label6)
        Me.XpFrame2.Location = New System.Drawing.Point(8, 112)
        Me.XpFrame2.Name = "XpFrame2"
        Me.XpFrame2.Size = New System.Drawing.Size(371, 100)
        Me.XpFrame2.Style = galvolin.ui.XPFameStyle.Abgerundet
        Me.XpFrame2.TabIndex = 1
        Me.XpFrame2.TabStop = False
        Me.XpFrame2.Text = "Urkunden"
        '
        'cbTrayFUrkunde
        '
        Me.cbTrayFUrkunde.AfterEditFindOldEntryInColNr = 0
        Me.cbTrayFUrkunde.BorderColor = System.Drawing.Color.DarkGray
        Me.cbTrayFUrkunde.DropDownWidth = 300
        Me.cbTrayFUrkunde.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cbTrayFUrkunde.IntegralHeight = False
        Me.cbTrayFUrkunde.Location = New System.Drawing.Point(93, 74)
        Me.cbTrayFUrkunde.Name = "cbTrayFUrkunde"
        Me.cbTrayFUrkunde.Size = New System.Drawing.Size(202, 21)
        Me.cbTrayFUrkunde.TabIndex = 5
        '
        'cbTray1Urkunde
        '
        Me.cbTray1Urkunde.AfterEditFindOldEntryInColNr = 0
        Me.cbTray1Urkunde.BorderColor = System.Drawing.Color.DarkGray
        Me.cbTray1Urkunde.DropDownWidth = 300
        Me.cbTray1Urkunde.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cbTray1Urkunde.IntegralHeight = False
        Me.cbTray1Urkunde.Location = New System.Drawing.Point(93, 49)
        Me.cbTray1Urkunde.Name = "cbTray1Urkunde"
        Me.cbTray1Urkunde.Size = New System.Drawing.Size(202, 21)
        Me.cbTray1Urkunde.TabIndex = 4
        '
        'cbPrnUrkunde
        '
        Me.cbPrnUrkunde.AfterEditFindOldEntryInColNr = 0
        Me.cbPrnUrkunde.BorderColor = System.Drawing.Color.DarkGray
        Me.cbPrnUrkunde.DropDownWidth = 300
        Me.cbPrnUrkunde.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cbPrnUrkunde.IntegralHeight = False
        Me.cbPrnUrkunde.Location = New System.Drawing.Point(93, 24)
        Me.cbPrnUrkunde.Name = "cbPrnUrkunde"
        Me.cbPrnUrkunde.Size = New System.Drawing.Size(202, 21)
        Me.cbPrnUrkunde.TabIndex = 3
        '
        'chkFUDuplex
        '
        Me.chkFUDuplex.AutoSize = True
        Me.chkFUDuplex.Location = New System.Drawing.Point(301, 77)
        Me.chkFUDuplex.Name = "chkFUDuplex"
        Me.chkFUDuplex.Size = New System.Drawing.Size(59, 17)
        Me.chkFUDuplex.TabIndex = 7
        Me.chkFUDuplex.Text = "Duplex"
        Me.chkFUDuplex.UseVisualStyleBackColor = True
        '
        'chk1UDuplex
        '
        Me.chk1UDuplex.AutoSize = True
        Me.chk1UDuplex.Location = New System.Drawing.Point(301, 55)
        Me.chk1UDuplex.Name = "chk1UDuplex"
        Me.chk1UDuplex.Size = New System.Drawing.Size(59, 17)
        Me.chk1UDuplex.TabIndex = 6
        Me.chk1UDuplex.Text = "Duplex"
        Me.chk1UDuplex.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 78)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(64, 13)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Folgeseiten:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 54)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(46, 13)
        Me.Label5.TabIndex = 1
        Me.Label5.Text = "1. Seite:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 29)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(48, 13)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "Drucker:"
        '
        'XpFrame1
        '
        Me.XpFrame1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XpFrame1.BackColor = System.Drawing.Color.FromArgb(CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer))
        Me.XpFrame1.Controls.Add(Me.cbTrayFEUrkunde)
        Me.XpFrame1.Controls.Add(Me.cbTray1EUrkunde)
        Me.XpFrame1.Controls.Add(Me.cbPrnEUrkunde)
        Me.XpFrame1.Controls.Add(Me.chkEUFDuplex)
        Me.XpFrame1.Controls.Add(Me.chkEU1Duplex)
        Me.XpFrame1.Controls.Add(Me.Label3)
        Me.XpFrame1.Controls.Add(Me.Label2)
        Me.XpFrame1.Controls.Add(Me.Label1)
        Me.XpFrame1.Location = New System.Drawing.Point(8, 6)
        Me.XpFrame1.Name = "XpFrame1"
        Me.XpFrame1.Size = New System.Drawing.Size(371, 100)
        Me.XpFrame1.Style = galvolin.ui.XPFameStyle.Abgerundet
        Me.XpFrame1.TabIndex = 0
        Me.XpFrame1.TabStop = False
        Me.XpFrame1.Text = "Urkundenentwürfe"
        '
        'cbTrayFEUrkunde
        '
        Me.cbTrayFEUrkunde.AfterEditFindOldEntryInColNr = 0
        Me.cbTrayFEUrkunde.BorderColor = System.Drawing.Color.DarkGray
        Me.cbTrayFEUrkunde.DropDownWidth = 300
        Me.cbTrayFEUrkunde.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cbTrayFEUrkunde.IntegralHeight = False
        Me.cbTrayFEUrkunde.Location = New System.Drawing.Point(93, 74)
        Me.cbTrayFEUrkunde.Name = "cbTrayFEUrkunde"
        Me.cbTrayFEUrkunde.Size = New System.Drawing.Size(202, 21)
        Me.cbTrayFEUrkunde.TabIndex = 8
        '
        'cbTray1EUrkunde
        '
        Me.cbTray1EUrkunde.AfterEditFindOldEntryInColNr = 0
        Me.cbTray1EUrkunde.BorderColor = System.Drawing.Color.DarkGray
        Me.cbTray1EUrkunde.DropDownWidth = 300
        Me.cbTray1EUrkunde.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cbTray1EUrkunde.IntegralHeight = False
        Me.cbTray1EUrkunde.Location = New System.Drawing.Point(93, 50)
        Me.cbTray1EUrkunde.Name = "cbTray1EUrkunde"
        Me.cbTray1EUrkunde.Size = New System.Drawing.Size(202, 21)
        Me.cbTray1EUrkunde.TabIndex = 5
        '
        'cbPrnEUrkunde
        '
        Me.cbPrnEUrkunde.AfterEditFindOldEntryInColNr = 0
        Me.cbPrnEUrkunde.BorderColor = System.Drawing.Color.DarkGray
        Me.cbPrnEUrkunde.DropDownWidth = 300
        Me.cbPrnEUrkunde.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cbPrnEUrkunde.IntegralHeight = False
        Me.cbPrnEUrkunde.Location = New System.Drawing.Point(93, 26)
        Me.cbPrnEUrkunde.Name = "cbPrnEUrkunde"
        Me.cbPrnEUrkunde.Size = New System.Drawing.Size(202, 21)
        Me.cbPrnEUrkunde.TabIndex = 3
        '
        'chkEUFDuplex
        '
        Me.chkEUFDuplex.AutoSize = True
        Me.chkEUFDuplex.Location = New System.Drawing.Point(301, 77)
        Me.chkEUFDuplex.Name = "chkEUFDuplex"
        Me.chkEUFDuplex.Size = New System.Drawing.Size(59, 17)
        Me.chkEUFDuplex.TabIndex = 7
        Me.chkEUFDuplex.Text = "Duplex"
        Me.chkEUFDuplex.UseVisualStyleBackColor = True
        '
        'chkEU1Duplex
        '
        Me.chkEU1Duplex.AutoSize = True
        Me.chkEU1Duplex.Location = New System.Drawing.Point(301, 55)
        Me.chkEU1Duplex.Name = "chkEU1Duplex"
        Me.chkEU1Duplex.Size = New System.Drawing.Size(59, 17)
        Me.chkEU1Duplex.TabIndex = 6
        Me.chkEU1Duplex.Text = "Duplex"
        Me.chkEU1Duplex.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 78)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(64, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Folgeseiten:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 54)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(46, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "1. Seite:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 29)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(48, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Drucker:"
        '
        'frmNotEinstellungen
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(614, 420)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.XpToolBar1)
        Me.Controls.Add(Me.XpsAbschluss1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmNotEinstellungen"
        Me.Text = "Einstellungen Notariat"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.XpFrame5.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XpFrame4.ResumeLayout(False)
        Me.XpFrame4.PerformLayout()
        Me.XpFrame3.ResumeLayout(False)
        Me.XpFrame3.PerformLayout()
        Me.XpFrame2.ResumeLayout(False)
        Me.XpFrame2.PerformLayout()
        Me.XpFrame1.ResumeLayout(False)
        Me.XpFrame1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
    Friend WithEvents XpToolBar1 As galvolin.ui.XPToolBar
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents XpFrame1 As galvolin.ui.XPFrame
    Friend WithEvents chkEUFDuplex As System.Windows.Forms.CheckBox
    Friend WithEvents chkEU1Duplex As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents XpFrame3 As galvolin.ui.XPFrame
    Friend WithEvents chkFADuplex As System.Windows.Forms.CheckBox
    Friend WithEvents chk1ADuplex As System.Windows.Forms.CheckBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents XpFrame2 As galvolin.ui.XPFrame
    Friend WithEvents chkFUDuplex As System.Windows.Forms.CheckBox
    Friend WithEvents chk1UDuplex As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents XpFrame4 As galvolin.ui.XPFrame
    Friend WithEvents XpFrame5 As galvolin.ui.XPFrame
    Friend WithEvents chkExtPDFControl As galvolin.ui.XPCheckButton
    Friend WithEvents chkSinglePrint As galvolin.ui.XPCheckButton
    Friend WithEvents cbPrnEUrkunde As galvolin.ui.XPComfo
    Friend WithEvents cbTrayFEUrkunde As galvolin.ui.XPComfo
    Friend WithEvents cbTray1EUrkunde As galvolin.ui.XPComfo
    Friend WithEvents cbPrnAnschreiben As galvolin.ui.XPComfo
    Friend WithEvents cbPrnUrkunde As galvolin.ui.XPComfo
    Friend WithEvents cbTrayFUrkunde As galvolin.ui.XPComfo
    Friend WithEvents cbTray1Urkunde As galvolin.ui.XPComfo
    Friend WithEvents cbTrayFAnschreiben As galvolin.ui.XPComfo
    Friend WithEvents cbTray1Anschreiben As galvolin.ui.XPComfo
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
End Class
End Namespace
