Option Explicit On
Option Strict On

Namespace ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class ctrlDKSBeteiligter
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    m_clsBet = Nothing
                    If Not foreColorBrush Is Nothing Then
                        foreColorBrush.Dispose()
                        foreColorBrush = Nothing
                    End If
                    If Not BackColorBrush Is Nothing Then
                        BackColorBrush.Dispose()
                        BackColorBrush = Nothing
                    End If
                    components.Dispose()

                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmbPfeile As galvolin.ui.XPComboSimple
    Friend WithEvents cmbAdresseV2 As galvolin.ui.XPComfo
    Friend WithEvents CtrlDKSVonAn1 As ctrlDKSVonAn

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim CDKSVonAnValue1 As galvolin.bu.dms.Data.CDKSVonAnValue = New galvolin.bu.dms.Data.CDKSVonAnValue()
        Dim CDKSKuerzel1 As galvolin.bu.dms.Data.CDKSKuerzel = New galvolin.bu.dms.Data.CDKSKuerzel()
        Dim CDKSRichtung1 As galvolin.bu.dms.Data.CDKSRichtung = New galvolin.bu.dms.Data.CDKSRichtung()
        Dim CDKSWeg1 As galvolin.bu.dms.Data.CDKSWeg = New galvolin.bu.dms.Data.CDKSWeg()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.cmbPfeile = New galvolin.ui.XPComboSimple()
        Me.cmbAdresseV2 = New galvolin.ui.XPComfo()
        Me.CtrlDKSVonAn1 = New galvolin.bu.dms.ui.ctrlDKSVonAn()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 125.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 41.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.cmbPfeile, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cmbAdresseV2, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.CtrlDKSVonAn1, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(355, 21)
        Me.TableLayoutPanel1.TabIndex = 4
        '
        'cmbPfeile
        '
        Me.cmbPfeile.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.cmbPfeile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbPfeile.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbPfeile.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPfeile.FormattingEnabled = True
        Me.cmbPfeile.Location = New System.Drawing.Point(314, 0)
        Me.cmbPfeile.Margin = New System.Windows.Forms.Padding(0)
        Me.cmbPfeile.MaxDropDownItems = 9
        Me.cmbPfeile.Name = "cmbPfeile"
        Me.cmbPfeile.Size = New System.Drawing.Size(41, 21)
        Me.cmbPfeile.TabIndex = 2
        '
        'cmbAdresseV2
        '
        Me.cmbAdresseV2.AfterEditFindOldEntryInColNr = 0
        Me.cmbAdresseV2.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.cmbAdresseV2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbAdresseV2.DropDownHeight = 0
        Me.cmbAdresseV2.DropDownWidth = 300
        Me.cmbAdresseV2.FilterType = galvolin.ui.ComfoBoxFilterType.KeinFilterDropdown
        Me.cmbAdresseV2.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbAdresseV2.Location = New System.Drawing.Point(125, 0)
        Me.cmbAdresseV2.Margin = New System.Windows.Forms.Padding(0)
        Me.cmbAdresseV2.MaxDropDownItems = 9
        Me.cmbAdresseV2.Name = "cmbAdresseV2"
        Me.cmbAdresseV2.NichtAutomatischSelektieren = True
        Me.cmbAdresseV2.Size = New System.Drawing.Size(189, 21)
        Me.cmbAdresseV2.TabIndex = 1
        '
        'CtrlDKSVonAn1
        '
        Me.CtrlDKSVonAn1.BackColor = System.Drawing.Color.White
        Me.CtrlDKSVonAn1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.CtrlDKSVonAn1.DKSDirectionLock = False
        Me.CtrlDKSVonAn1.Dock = System.Windows.Forms.DockStyle.Top
        Me.CtrlDKSVonAn1.Location = New System.Drawing.Point(0, 0)
        Me.CtrlDKSVonAn1.Margin = New System.Windows.Forms.Padding(0)
        Me.CtrlDKSVonAn1.Name = "CtrlDKSVonAn1"
        Me.CtrlDKSVonAn1.NOWegSupport = True
        Me.CtrlDKSVonAn1.Size = New System.Drawing.Size(125, 21)
        Me.CtrlDKSVonAn1.TabIndex = 0
        Me.CtrlDKSVonAn1.TheAbsenderEmpfaenger = Nothing
        Me.CtrlDKSVonAn1.TheAbsenderEmpfaengerV2 = Nothing
        Me.CtrlDKSVonAn1.TheDKSKeyEx = "#;$;@"
        CDKSVonAnValue1.TheDisplayBackColor = System.Drawing.Color.White
        CDKSVonAnValue1.TheDisplayForeColor = System.Drawing.Color.Black
        CDKSKuerzel1.TheDisplayBackColor = System.Drawing.Color.White
        CDKSKuerzel1.TheDisplayForeColor = System.Drawing.Color.Black
        CDKSKuerzel1.TheValue = ""
        CDKSVonAnValue1.TheKuerzel = CDKSKuerzel1
        CDKSRichtung1.TheDisplayBackColor = System.Drawing.Color.White
        CDKSRichtung1.TheDisplayForeColor = System.Drawing.Color.Black
        CDKSRichtung1.TheValue = galvolin.bu.dms.EingangAusgangModi.Beide
        CDKSVonAnValue1.TheRichtung = CDKSRichtung1
        CDKSVonAnValue1.TheValue = "#;$;@"
        CDKSWeg1.TheDisplayBackColor = System.Drawing.Color.White
        CDKSWeg1.TheDisplayForeColor = System.Drawing.Color.Black
        CDKSWeg1.TheValue = galvolin.bu.dms.TEnumDKSWeg.Keine
        CDKSVonAnValue1.TheWeg = CDKSWeg1
        Me.CtrlDKSVonAn1.TheDKSValueObject = CDKSVonAnValue1
        '
        'ctrlDKSBeteiligter
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "ctrlDKSBeteiligter"
        Me.Size = New System.Drawing.Size(355, 21)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
