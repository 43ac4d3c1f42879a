Imports galvolin.ui

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSyncAkten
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
        Me.XpToolBar1 = New galvolin.ui.XPToolBar()
        Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmbVonJahrgang = New galvolin.ui.XPComboSimple()
        Me.cmbBisJahrgang = New galvolin.ui.XPComboSimple()
        Me.chkMitAbgelegt = New galvolin.ui.XPCheckButton()
        Me.chkMitNotarakten = New galvolin.ui.XPCheckButton()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cmbReferate = New galvolin.ui.XPComfo()
        Me.cmbSB = New galvolin.ui.XPComfo()
        Me.cmdUebernahme = New galvolin.ui.XPButton()
        Me.cmdEntfernen = New galvolin.ui.XPButton()
        Me.cboAdressen = New galvolin.ui.XPComboSimple()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lblZielpfad = New System.Windows.Forms.Label()
        Me.XpButton1 = New galvolin.ui.XPButton()
        Me.lblJobnummer = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtName = New galvolin.ui.XPTextBox()
        Me.AdrNr = New galvolin.stm.ui.XPAdressNr()
        Me.SuspendLayout()
        '
        'XpToolBar1
        '
        Me.XpToolBar1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.XpToolBar1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.XpToolBar1.Location = New System.Drawing.Point(0, 0)
        Me.XpToolBar1.MinimumSize = New System.Drawing.Size(0, 26)
        Me.XpToolBar1.Name = "XpToolBar1"
        Me.XpToolBar1.Padding = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.XpToolBar1.Size = New System.Drawing.Size(400, 26)
        Me.XpToolBar1.TabIndex = 0
        Me.XpToolBar1.Text = "XpToolBar1"
        Me.XpToolBar1.Visible = False
        '
        'XpsAbschluss1
        '
        Me.XpsAbschluss1.CausesValidation = False
        Me.XpsAbschluss1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 359)
        Me.XpsAbschluss1.Name = "XpsAbschluss1"
        Me.XpsAbschluss1.ProgBarValuePostText = Nothing
        Me.XpsAbschluss1.ProgBarValuePreText = Nothing
        Me.XpsAbschluss1.Size = New System.Drawing.Size(400, 35)
        Me.XpsAbschluss1.TabIndex = 16
        Me.XpsAbschluss1.TabStop = False
        Me.XpsAbschluss1.Text = "XpsAbschluss1"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(41, 35)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(64, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Jobnummer:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(41, 119)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(75, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Jahrgang &von:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(41, 145)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(70, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Jahrgang &bis:"
        '
        'cmbVonJahrgang
        '
        Me.cmbVonJahrgang.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbVonJahrgang.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbVonJahrgang.FormattingEnabled = True
        Me.cmbVonJahrgang.Location = New System.Drawing.Point(176, 116)
        Me.cmbVonJahrgang.Name = "cmbVonJahrgang"
        Me.cmbVonJahrgang.Size = New System.Drawing.Size(107, 21)
        Me.cmbVonJahrgang.TabIndex = 3
        '
        'cmbBisJahrgang
        '
        Me.cmbBisJahrgang.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbBisJahrgang.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbBisJahrgang.FormattingEnabled = True
        Me.cmbBisJahrgang.Location = New System.Drawing.Point(176, 142)
        Me.cmbBisJahrgang.Name = "cmbBisJahrgang"
        Me.cmbBisJahrgang.Size = New System.Drawing.Size(107, 21)
        Me.cmbBisJahrgang.TabIndex = 5
        '
        'chkMitAbgelegt
        '
        Me.chkMitAbgelegt.AutoSize = True
        Me.chkMitAbgelegt.Location = New System.Drawing.Point(44, 182)
        Me.chkMitAbgelegt.Name = "chkMitAbgelegt"
        Me.chkMitAbgelegt.Size = New System.Drawing.Size(127, 17)
        Me.chkMitAbgelegt.TabIndex = 6
        Me.chkMitAbgelegt.Text = "Mit &abgelegten Akten"
        Me.chkMitAbgelegt.UseVisualStyleBackColor = True
        '
        'chkMitNotarakten
        '
        Me.chkMitNotarakten.AutoSize = True
        Me.chkMitNotarakten.Location = New System.Drawing.Point(44, 205)
        Me.chkMitNotarakten.Name = "chkMitNotarakten"
        Me.chkMitNotarakten.Size = New System.Drawing.Size(96, 17)
        Me.chkMitNotarakten.TabIndex = 7
        Me.chkMitNotarakten.Text = "Mit &Notarakten"
        Me.chkMitNotarakten.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(41, 233)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(108, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Akten&sachbearbeiter:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(41, 286)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(136, 13)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "&Mandanten-Adressnummer:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(41, 255)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(45, 13)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "&Referat:"
        '
        'cmbReferate
        '
        Me.cmbReferate.DropDownHeight = 0
        Me.cmbReferate.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbReferate.Location = New System.Drawing.Point(176, 253)
        Me.cmbReferate.Margin = New System.Windows.Forms.Padding(0)
        Me.cmbReferate.MultiSelect = True
        Me.cmbReferate.Name = "cmbReferate"
        Me.cmbReferate.Size = New System.Drawing.Size(187, 21)
        Me.cmbReferate.TabIndex = 11
        '
        'cmbSB
        '
        Me.cmbSB.DropDownHeight = 0
        Me.cmbSB.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbSB.Location = New System.Drawing.Point(176, 228)
        Me.cmbSB.Margin = New System.Windows.Forms.Padding(0)
        Me.cmbSB.MultiSelect = True
        Me.cmbSB.Name = "cmbSB"
        Me.cmbSB.Size = New System.Drawing.Size(187, 21)
        Me.cmbSB.TabIndex = 9
        '
        'cmdUebernahme
        '
        Me.cmdUebernahme.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.cmdUebernahme.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdUebernahme.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdUebernahme.Location = New System.Drawing.Point(287, 280)
        Me.cmdUebernahme.Name = "cmdUebernahme"
        Me.cmdUebernahme.Size = New System.Drawing.Size(76, 25)
        Me.cmdUebernahme.TabIndex = 14
        Me.cmdUebernahme.Text = "&Übernehmen"
        Me.cmdUebernahme.UseVisualStyleBackColor = True
        '
        'cmdEntfernen
        '
        Me.cmdEntfernen.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.cmdEntfernen.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEntfernen.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdEntfernen.Location = New System.Drawing.Point(287, 305)
        Me.cmdEntfernen.Name = "cmdEntfernen"
        Me.cmdEntfernen.Size = New System.Drawing.Size(76, 25)
        Me.cmdEntfernen.TabIndex = 22
        Me.cmdEntfernen.Text = "&Entfernen"
        Me.cmdEntfernen.UseVisualStyleBackColor = True
        Me.cmdEntfernen.Visible = False
        '
        'cboAdressen
        '
        Me.cboAdressen.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAdressen.FormattingEnabled = True
        Me.cboAdressen.Location = New System.Drawing.Point(176, 308)
        Me.cboAdressen.Name = "cboAdressen"
        Me.cboAdressen.Size = New System.Drawing.Size(107, 21)
        Me.cboAdressen.TabIndex = 21
        Me.cboAdressen.Visible = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(352, 145)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(48, 13)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "&Zielpfad:"
        Me.Label7.Visible = False
        '
        'lblZielpfad
        '
        Me.lblZielpfad.Location = New System.Drawing.Point(484, 145)
        Me.lblZielpfad.Name = "lblZielpfad"
        Me.lblZielpfad.Size = New System.Drawing.Size(151, 23)
        Me.lblZielpfad.TabIndex = 24
        Me.lblZielpfad.Visible = False
        '
        'XpButton1
        '
        Me.XpButton1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.XpButton1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.XpButton1.Location = New System.Drawing.Point(641, 143)
        Me.XpButton1.Name = "XpButton1"
        Me.XpButton1.Size = New System.Drawing.Size(38, 25)
        Me.XpButton1.StandardButtonType = galvolin.ui.XPButton.BtnStdType.Suchen
        Me.XpButton1.TabIndex = 1
        Me.XpButton1.Text = "..."
        Me.XpButton1.UseVisualStyleBackColor = True
        Me.XpButton1.Visible = False
        '
        'lblJobnummer
        '
        Me.lblJobnummer.AutoSize = True
        Me.lblJobnummer.Location = New System.Drawing.Point(170, 35)
        Me.lblJobnummer.Name = "lblJobnummer"
        Me.lblJobnummer.Size = New System.Drawing.Size(64, 13)
        Me.lblJobnummer.TabIndex = 26
        Me.lblJobnummer.Text = "Jobnummer:"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(41, 65)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(53, 13)
        Me.Label8.TabIndex = 0
        Me.Label8.Text = "Jobname:"
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(176, 63)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(187, 20)
        Me.txtName.TabIndex = 1
        Me.txtName.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'AdrNr
        '
        Me.AdrNr.AdressName = ""
        Me.AdrNr.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(208, Byte), Integer))
        Me.AdrNr.bAdresselesen = True
        Me.AdrNr.DatenpoolAdrSelectedMode = galvolin.stm.ui.XPAdressNr.DatenpoolAdrSelectedModeEnum.Default_Renamed
        Me.AdrNr.KeineAdressNummerZulaessig = False
        Me.AdrNr.Location = New System.Drawing.Point(176, 284)
        Me.AdrNr.Name = "AdrNr"
        Me.AdrNr.Size = New System.Drawing.Size(107, 20)
        Me.AdrNr.TabIndex = 13
        Me.AdrNr.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'frmSyncAkten
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(400, 394)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.lblJobnummer)
        Me.Controls.Add(Me.XpButton1)
        Me.Controls.Add(Me.lblZielpfad)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.cmdUebernahme)
        Me.Controls.Add(Me.cmdEntfernen)
        Me.Controls.Add(Me.cboAdressen)
        Me.Controls.Add(Me.cmbReferate)
        Me.Controls.Add(Me.cmbSB)
        Me.Controls.Add(Me.AdrNr)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.chkMitNotarakten)
        Me.Controls.Add(Me.chkMitAbgelegt)
        Me.Controls.Add(Me.cmbBisJahrgang)
        Me.Controls.Add(Me.cmbVonJahrgang)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.XpsAbschluss1)
        Me.Controls.Add(Me.XpToolBar1)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSyncAkten"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Eingabe Akten-Job"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents XpToolBar1 As XPToolBar
    Friend WithEvents XpsAbschluss1 As XPSAbschluss
    Friend WithEvents Label1 As Windows.Forms.Label
    Friend WithEvents Label2 As Windows.Forms.Label
    Friend WithEvents Label3 As Windows.Forms.Label
    Friend WithEvents cmbVonJahrgang As XPComboSimple
    Friend WithEvents cmbBisJahrgang As XPComboSimple
    Friend WithEvents chkMitAbgelegt As XPCheckButton
    Friend WithEvents chkMitNotarakten As XPCheckButton
    Friend WithEvents Label4 As Windows.Forms.Label
    Friend WithEvents Label5 As Windows.Forms.Label
    Friend WithEvents Label6 As Windows.Forms.Label
    Friend WithEvents AdrNr As stm.ui.XPAdressNr
    Friend WithEvents cmbReferate As XPComfo
    Friend WithEvents cmbSB As XPComfo
    Friend WithEvents cmdUebernahme As XPButton
    Friend WithEvents cmdEntfernen As XPButton
    Friend WithEvents cboAdressen As XPComboSimple
    Friend WithEvents Label7 As Windows.Forms.Label
    Friend WithEvents lblZielpfad As Windows.Forms.Label
    Friend WithEvents XpButton1 As XPButton
    Friend WithEvents lblJobnummer As Windows.Forms.Label
    Friend WithEvents Label8 As Windows.Forms.Label
    Friend WithEvents txtName As XPTextBox
End Class
