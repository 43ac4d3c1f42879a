<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmDruckerliste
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
        Me.btnRefreshPrinter = New galvolin.ui.XPButton()
        Me.btnRemovePrinter = New galvolin.ui.XPButton()
        Me.listPrinters = New System.Windows.Forms.ListBox()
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
        Me.XpsAbschluss1.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 412)
        Me.XpsAbschluss1.Name = "XpsAbschluss1"
        Me.XpsAbschluss1.Size = New System.Drawing.Size(584, 35)
        Me.XpsAbschluss1.TabIndex = 1
        Me.XpsAbschluss1.TabStop = False
        Me.XpsAbschluss1.Text = "XpsAbschluss1"
        '
        'btnRefreshPrinter
        '
        Me.btnRefreshPrinter.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btnRefreshPrinter.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btnRefreshPrinter.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRefreshPrinter.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRefreshPrinter.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnRefreshPrinter.Location = New System.Drawing.Point(432, 8)
        Me.btnRefreshPrinter.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnRefreshPrinter.Name = "btnRefreshPrinter"
        Me.btnRefreshPrinter.Size = New System.Drawing.Size(142, 25)
        Me.btnRefreshPrinter.TabIndex = 33
        Me.btnRefreshPrinter.Text = "Drucker &aktualisieren"
        Me.btnRefreshPrinter.UseVisualStyleBackColor = True
        '
        'btnRemovePrinter
        '
        Me.btnRemovePrinter.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btnRemovePrinter.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btnRemovePrinter.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRemovePrinter.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRemovePrinter.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnRemovePrinter.Location = New System.Drawing.Point(432, 44)
        Me.btnRemovePrinter.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnRemovePrinter.Name = "btnRemovePrinter"
        Me.btnRemovePrinter.Size = New System.Drawing.Size(142, 25)
        Me.btnRemovePrinter.TabIndex = 34
        Me.btnRemovePrinter.Text = "Drucker &entfernen"
        Me.btnRemovePrinter.UseVisualStyleBackColor = True
        '
        'listPrinters
        '
        Me.listPrinters.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.listPrinters.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.listPrinters.FormattingEnabled = True
        Me.listPrinters.ItemHeight = 17
        Me.listPrinters.Location = New System.Drawing.Point(12, 8)
        Me.listPrinters.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.listPrinters.Name = "listPrinters"
        Me.listPrinters.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.listPrinters.Size = New System.Drawing.Size(410, 395)
        Me.listPrinters.TabIndex = 35
        '
        'frmDruckerliste
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(584, 447)
        Me.Controls.Add(Me.listPrinters)
        Me.Controls.Add(Me.btnRemovePrinter)
        Me.Controls.Add(Me.btnRefreshPrinter)
        Me.Controls.Add(Me.XpsAbschluss1)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDruckerliste"
        Me.Text = "Druckerliste"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
    Public WithEvents btnRefreshPrinter As galvolin.ui.XPButton
    Public WithEvents btnRemovePrinter As galvolin.ui.XPButton
    Friend WithEvents listPrinters As System.Windows.Forms.ListBox

End Class
