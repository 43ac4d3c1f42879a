Namespace ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AbsenderEmpfaenger
    Inherits System.Windows.Forms.UserControl

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                m_clsBet = Nothing
                If foreColorBrush IsNot Nothing Then
                    foreColorBrush.Dispose()
                    foreColorBrush = Nothing
                End If
                If BackColorBrush IsNot Nothing Then
                    BackColorBrush.Dispose()
                    BackColorBrush = Nothing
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
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.cmbPfeile = New galvolin.ui.XPComboSimple()
        Me.cmbAdresse = New galvolin.ui.XPCombo()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 43.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.cmbPfeile, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cmbAdresse, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(296, 26)
        Me.TableLayoutPanel1.TabIndex = 4
        '
        'cmbPfeile
        '
        Me.cmbPfeile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbPfeile.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbPfeile.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPfeile.FormattingEnabled = True
        Me.cmbPfeile.ItemHeight = 16
        Me.cmbPfeile.Location = New System.Drawing.Point(255, 0)
        Me.cmbPfeile.Margin = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.cmbPfeile.MaxDropDownItems = 9
        Me.cmbPfeile.Name = "cmbPfeile"
        Me.cmbPfeile.Size = New System.Drawing.Size(41, 22)
        Me.cmbPfeile.TabIndex = 4
        '
        'cmbAdresse
        '
        Me.cmbAdresse.BackColor = System.Drawing.SystemColors.Control
        Me.cmbAdresse.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbAdresse.Location = New System.Drawing.Point(0, 0)
        Me.cmbAdresse.Margin = New System.Windows.Forms.Padding(0)
        Me.cmbAdresse.Name = "cmbAdresse"
        Me.cmbAdresse.SelectedIndex = -1
        Me.cmbAdresse.Size = New System.Drawing.Size(253, 22)
        Me.cmbAdresse.TabIndex = 1
        Me.cmbAdresse.Ziffernwahl = True
        Me.cmbAdresse.ZInit = True
        '
        'AbsenderEmpfaenger
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "AbsenderEmpfaenger"
        Me.Size = New System.Drawing.Size(296, 26)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmbPfeile As galvolin.ui.XPComboSimple
    Friend WithEvents cmbAdresse As galvolin.ui.XPCombo
End Class
End Namespace
