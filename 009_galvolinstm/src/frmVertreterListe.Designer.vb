<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmVertreterListe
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
        Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss()
        Me.lstVertreter = New galvolin.ui.XPListBox()
        Me.lstMehrfachAuswahl = New galvolin.ui.XPListBox()
        Me.XpToolBar1 = New galvolin.ui.XPToolBar()
        Me.SuspendLayout()
        '
        'XpsAbschluss1
        '
        Me.XpsAbschluss1.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.XpsAbschluss1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 224)
        Me.XpsAbschluss1.Name = "XpsAbschluss1"
        Me.XpsAbschluss1.ProgBarValuePostText = Nothing
        Me.XpsAbschluss1.ProgBarValuePreText = Nothing
        Me.XpsAbschluss1.ShowCaption = False
        Me.XpsAbschluss1.Size = New System.Drawing.Size(477, 35)
        Me.XpsAbschluss1.TabIndex = 1
        Me.XpsAbschluss1.TabStop = False
        Me.XpsAbschluss1.Text = "XpsAbschluss1"
        '
        'lstVertreter
        '
        Me.lstVertreter.FormattingEnabled = True
        Me.lstVertreter.Location = New System.Drawing.Point(0, 26)
        Me.lstVertreter.Name = "lstVertreter"
        Me.lstVertreter.Size = New System.Drawing.Size(476, 199)
        Me.lstVertreter.TabIndex = 2
        '
        'lstMehrfachAuswahl
        '
        Me.lstMehrfachAuswahl.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lstMehrfachAuswahl.FormattingEnabled = True
        Me.lstMehrfachAuswahl.Location = New System.Drawing.Point(0, 225)
        Me.lstMehrfachAuswahl.Name = "lstMehrfachAuswahl"
        Me.lstMehrfachAuswahl.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstMehrfachAuswahl.Size = New System.Drawing.Size(479, 0)
        Me.lstMehrfachAuswahl.TabIndex = 3
        '
        'XpToolBar1
        '
        Me.XpToolBar1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.XpToolBar1.Dock = System.Windows.Forms.DockStyle.Top
        Me.XpToolBar1.Location = New System.Drawing.Point(0, 0)
        Me.XpToolBar1.Name = "XpToolBar1"
        Me.XpToolBar1.Size = New System.Drawing.Size(477, 26)
        Me.XpToolBar1.TabIndex = 4
        Me.XpToolBar1.Text = "XpToolBar1"
        '
        'frmVertreterListe
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(477, 259)
        Me.Controls.Add(Me.XpToolBar1)
        Me.Controls.Add(Me.lstMehrfachAuswahl)
        Me.Controls.Add(Me.lstVertreter)
        Me.Controls.Add(Me.XpsAbschluss1)
        Me.KeyPreview = True
        Me.Name = "frmVertreterListe"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Vertreterliste"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
    Friend WithEvents lstVertreter As galvolin.ui.XPListBox
    Friend WithEvents lstMehrfachAuswahl As galvolin.ui.XPListBox
    Friend WithEvents XpToolBar1 As galvolin.ui.XPToolBar
End Class
