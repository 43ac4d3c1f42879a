Namespace ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctrlDKSVonAn
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides Dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container()
        Dim CDKSWeg1 As galvolin.bu.dms.Data.CDKSWeg = New galvolin.bu.dms.Data.CDKSWeg()
        Dim CDKSRichtung1 As galvolin.bu.dms.Data.CDKSRichtung = New galvolin.bu.dms.Data.CDKSRichtung()
        Me.cmbDKSVonAn = New galvolin.ui.XPComfo()
        Me.tmrDropDown = New System.Windows.Forms.Timer(Me.components)
        Me.CtrlDKSWegTGL1 = New ctrlDKSWegTGL()
        Me.CtrlDKSDirectionTGL1 = New ctrlDKSDirectionTGL()
        Me.SuspendLayout()
        '
        'cmbDKSVonAn
        '
        Me.cmbDKSVonAn.AfterEditFindOldEntryInColNr = 0
        Me.cmbDKSVonAn.BackColor = System.Drawing.Color.White
        Me.cmbDKSVonAn.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.cmbDKSVonAn.DropDownHeight = 0
        Me.cmbDKSVonAn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDKSVonAn.FilterType = galvolin.ui.ComfoBoxFilterType.Ecke_unten_Rechts
        Me.cmbDKSVonAn.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbDKSVonAn.Location = New System.Drawing.Point(144, 0)
        Me.cmbDKSVonAn.Margin = New System.Windows.Forms.Padding(0)
        Me.cmbDKSVonAn.Name = "cmbDKSVonAn"
        Me.cmbDKSVonAn.Size = New System.Drawing.Size(297, 21)
        Me.cmbDKSVonAn.TabIndex = 2
        Me.cmbDKSVonAn.TabStopButton = False
        '
        'tmrDropDown
        '
        Me.tmrDropDown.Interval = 10
        '
        'CtrlDKSWegTGL1
        '
        Me.CtrlDKSWegTGL1.AutoSendTabKey = True
        Me.CtrlDKSWegTGL1.BackColor = System.Drawing.Color.White
        Me.CtrlDKSWegTGL1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CtrlDKSWegTGL1.Location = New System.Drawing.Point(0, 0)
        Me.CtrlDKSWegTGL1.LockUserInput = False
        Me.CtrlDKSWegTGL1.Margin = New System.Windows.Forms.Padding(0)
        Me.CtrlDKSWegTGL1.Name = "CtrlDKSWegTGL1"
        Me.CtrlDKSWegTGL1.Size = New System.Drawing.Size(42, 21)
        Me.CtrlDKSWegTGL1.TabIndex = 0
        Me.CtrlDKSWegTGL1.TheBorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        CDKSWeg1.TheDisplayBackColor = System.Drawing.Color.White
        CDKSWeg1.TheDisplayForeColor = System.Drawing.Color.Black
        CDKSWeg1.TheValue = TEnumDKSWeg.Keine
        Me.CtrlDKSWegTGL1.TheDKSValueObject = CDKSWeg1
        Me.CtrlDKSWegTGL1.TheDKSWeg = TEnumDKSWeg.Keine
        Me.CtrlDKSWegTGL1.TheDKSWegAsString = "#"
        '
        'CtrlDKSDirectionTGL1
        '
        Me.CtrlDKSDirectionTGL1.AutoSendTabKey = True
        Me.CtrlDKSDirectionTGL1.BackColor = System.Drawing.Color.White
        Me.CtrlDKSDirectionTGL1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CtrlDKSDirectionTGL1.Location = New System.Drawing.Point(63, 0)
        Me.CtrlDKSDirectionTGL1.LockUserInput = False
        Me.CtrlDKSDirectionTGL1.Margin = New System.Windows.Forms.Padding(0)
        Me.CtrlDKSDirectionTGL1.Name = "CtrlDKSDirectionTGL1"
        Me.CtrlDKSDirectionTGL1.Size = New System.Drawing.Size(42, 21)
        Me.CtrlDKSDirectionTGL1.TabIndex = 1
        Me.CtrlDKSDirectionTGL1.TheBorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.CtrlDKSDirectionTGL1.TheDKSDirection = "$"
        Me.CtrlDKSDirectionTGL1.TheDKSRichtung = EingangAusgangModi.NichtBestimmt
        CDKSRichtung1.TheDisplayBackColor = System.Drawing.Color.White
        CDKSRichtung1.TheDisplayForeColor = System.Drawing.Color.Black
        CDKSRichtung1.TheValue = EingangAusgangModi.NichtBestimmt
        Me.CtrlDKSDirectionTGL1.TheDKSValueObject = CDKSRichtung1
        '
        'ctrlDKSVonAn
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.[Dpi]
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.CtrlDKSWegTGL1)
        Me.Controls.Add(Me.CtrlDKSDirectionTGL1)
        Me.Controls.Add(Me.cmbDKSVonAn)
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "ctrlDKSVonAn"
        Me.Size = New System.Drawing.Size(849, 150)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmbDKSVonAn As galvolin.ui.XPComfo
    Friend WithEvents CtrlDKSDirectionTGL1 As ctrlDKSDirectionTGL
    Friend WithEvents CtrlDKSWegTGL1 As ctrlDKSWegTGL
    Friend WithEvents tmrDropDown As System.Windows.Forms.Timer

End Class
End Namespace
