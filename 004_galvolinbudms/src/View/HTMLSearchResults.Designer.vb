Namespace View
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HTMLSearchResults
    Inherits galvolin.ui.XPForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
                If Not _Trace Is Nothing Then
                    _Trace.Dispose()
                    _Trace = Nothing
                End If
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(HTMLSearchResults))
        Me.XpToolBar = New galvolin.ui.XPToolBar()
        Me.btnShowFulltextConvProtocol = New galvolin.ui.XPToolBarButton()
        Me.SplitContainer = New System.Windows.Forms.SplitContainer()
        Me.DmsSearchControl = New galvolin.bu.dms.ui.DMSSearchControl()
        Me.HtmlDocumentList = New galvolin.bu.dms.ui.HTMLDocumentList()
        Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblVTReindexProgress = New System.Windows.Forms.Label()
        Me.HelpProvider1 = New Selvolio.Central.Help.RAHelpProvider()
        Me.XpToolBar.SuspendLayout()
        CType(Me.SplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer.Panel1.SuspendLayout()
        Me.SplitContainer.Panel2.SuspendLayout()
        Me.SplitContainer.SuspendLayout()
        Me.XpsAbschluss1.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'XpToolBar
        '
        Me.XpToolBar.BackColor = System.Drawing.Color.White
        Me.XpToolBar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.XpToolBar.ForeColor = System.Drawing.Color.Black
        Me.XpToolBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.XpToolBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnShowFulltextConvProtocol})
        Me.XpToolBar.Location = New System.Drawing.Point(1, 31)
        Me.XpToolBar.MinimumSize = New System.Drawing.Size(0, 26)
        Me.XpToolBar.MitHilfeInfo = False
        Me.XpToolBar.Name = "XpToolBar"
        Me.XpToolBar.Padding = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.XpToolBar.Size = New System.Drawing.Size(1110, 26)
        Me.XpToolBar.TabIndex = 3
        '
        'btnShowFulltextConvProtocol
        '
        Me.btnShowFulltextConvProtocol.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnShowFulltextConvProtocol.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnShowFulltextConvProtocol.Image = CType(resources.GetObject("btnShowFulltextConvProtocol.Image"), System.Drawing.Image)
        Me.btnShowFulltextConvProtocol.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnShowFulltextConvProtocol.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnShowFulltextConvProtocol.Name = "btnShowFulltextConvProtocol"
        Me.btnShowFulltextConvProtocol.Padding = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.btnShowFulltextConvProtocol.Size = New System.Drawing.Size(139, 23)
        Me.btnShowFulltextConvProtocol.Text = "Indizierungsprotokoll"
        '
        'SplitContainer
        '
        Me.SplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer.Location = New System.Drawing.Point(1, 57)
        Me.SplitContainer.Name = "SplitContainer"
        Me.SplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer.Panel1
        '
        Me.SplitContainer.Panel1.Controls.Add(Me.DmsSearchControl)
        '
        'SplitContainer.Panel2
        '
        Me.SplitContainer.Panel2.Controls.Add(Me.HtmlDocumentList)
        Me.SplitContainer.Panel2.Controls.Add(Me.XpsAbschluss1)
        Me.SplitContainer.Size = New System.Drawing.Size(1110, 535)
        Me.SplitContainer.SplitterDistance = 291
        Me.SplitContainer.SplitterWidth = 6
        Me.SplitContainer.TabIndex = 2
        '
        'DmsSearchControl
        '
        Me.DmsSearchControl.Aktennummer = Nothing
        Me.DmsSearchControl.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.DmsSearchControl.BackColor = System.Drawing.SystemColors.Control
        Me.DmsSearchControl.Benutzer = Nothing
        Me.DmsSearchControl.Cursor = System.Windows.Forms.Cursors.Default
        Me.DmsSearchControl.Dock = System.Windows.Forms.DockStyle.Top
        Me.DmsSearchControl.EnablePanel01Tooltip = False
        Me.DmsSearchControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.DmsSearchControl.InfoPanel01Tooltip = ""
        Me.DmsSearchControl.InfoPanel01Visible = False
        Me.DmsSearchControl.InfoText1 = "lblInfo1"
        Me.DmsSearchControl.InfoText2 = "lblInfo2"
        Me.DmsSearchControl.InputViewDMSDocumentList = Nothing
        Me.DmsSearchControl.Location = New System.Drawing.Point(0, 0)
        Me.DmsSearchControl.Margin = New System.Windows.Forms.Padding(4)
        Me.DmsSearchControl.MinimumSize = New System.Drawing.Size(550, 0)
        Me.DmsSearchControl.Name = "DmsSearchControl"
        Me.DmsSearchControl.ProgrammMode = Global.galvolin.bu.dms.EnumProgrammMode.EAkte
        Me.HelpProvider1.SetShowHelp(Me.DmsSearchControl, True)
        Me.DmsSearchControl.ShowStartButton = True
        Me.DmsSearchControl.Size = New System.Drawing.Size(1110, 210)
        Me.DmsSearchControl.TabIndex = 0
        '
        'HtmlDocumentList
        '
        Me.HtmlDocumentList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HtmlDocumentList.DocumentsSearchOptions = Nothing
        Me.HtmlDocumentList.Location = New System.Drawing.Point(0, 0)
        Me.HtmlDocumentList.Margin = New System.Windows.Forms.Padding(4)
        Me.HtmlDocumentList.Name = "HtmlDocumentList"
        Me.HtmlDocumentList.Size = New System.Drawing.Size(1110, 203)
        Me.HtmlDocumentList.TabIndex = 6
        Me.HtmlDocumentList.ViewDMSDocumentList = Nothing
        '
        'XpsAbschluss1
        '
        Me.XpsAbschluss1.BackColor = System.Drawing.Color.White
        Me.XpsAbschluss1.ButtonCancelVisible = False
        Me.XpsAbschluss1.ButtonOKVisible = False
        Me.XpsAbschluss1.CausesValidation = False
        Me.XpsAbschluss1.Controls.Add(Me.FlowLayoutPanel1)
        Me.XpsAbschluss1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 203)
        Me.XpsAbschluss1.Name = "XpsAbschluss1"
        Me.XpsAbschluss1.Size = New System.Drawing.Size(1110, 35)
        Me.XpsAbschluss1.StatusTextVisible = True
        Me.XpsAbschluss1.StatusVisible = True
        Me.XpsAbschluss1.TabIndex = 5
        Me.XpsAbschluss1.TabStop = False
        Me.XpsAbschluss1.Text = "XpsAbschluss1"
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Controls.Add(Me.Label1)
        Me.FlowLayoutPanel1.Controls.Add(Me.Label2)
        Me.FlowLayoutPanel1.Controls.Add(Me.lblVTReindexProgress)
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(6, 5)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(748, 27)
        Me.FlowLayoutPanel1.TabIndex = 58
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(46, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Label1"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(55, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(46, 17)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Label2"
        '
        'lblVTReindexProgress
        '
        Me.lblVTReindexProgress.AutoSize = True
        Me.lblVTReindexProgress.ForeColor = System.Drawing.Color.Blue
        Me.lblVTReindexProgress.Location = New System.Drawing.Point(107, 0)
        Me.lblVTReindexProgress.Name = "lblVTReindexProgress"
        Me.lblVTReindexProgress.Size = New System.Drawing.Size(135, 17)
        Me.lblVTReindexProgress.TabIndex = 2
        Me.lblVTReindexProgress.Text = "lblVTReindexProgress"
        '
        'HTMLSearchResults
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(1112, 593)
        Me.Controls.Add(Me.SplitContainer)
        Me.Controls.Add(Me.XpToolBar)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.KeyPreview = True
        Me.Name = "HTMLSearchResults"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = " DMS Volltextsuche"
        Me.XpToolBar.ResumeLayout(False)
        Me.XpToolBar.PerformLayout()
        Me.SplitContainer.Panel1.ResumeLayout(False)
        Me.SplitContainer.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer.ResumeLayout(False)
        Me.XpsAbschluss1.ResumeLayout(False)
        Me.XpsAbschluss1.PerformLayout()
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.FlowLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents XpToolBar As galvolin.ui.XPToolBar
    Friend WithEvents SplitContainer As Windows.Forms.SplitContainer
    Friend WithEvents DmsSearchControl As galvolin.bu.dms.ui.DMSSearchControl
    Friend WithEvents HtmlDocumentList As galvolin.bu.dms.ui.HTMLDocumentList
    Friend WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
    Friend WithEvents FlowLayoutPanel1 As Windows.Forms.FlowLayoutPanel
    Friend WithEvents Label1 As Windows.Forms.Label
    Friend WithEvents Label2 As Windows.Forms.Label
    Friend WithEvents HelpProvider1 As Selvolio.Central.Help.RAHelpProvider
    Friend WithEvents btnShowFulltextConvProtocol As galvolin.ui.XPToolBarButton
    Friend WithEvents lblVTReindexProgress As Windows.Forms.Label
End Class
End Namespace
