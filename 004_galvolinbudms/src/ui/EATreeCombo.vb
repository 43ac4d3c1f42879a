' Wraps a combo box whose drop-down shows an EATree tree view instead of a plain list. The nested
' MyTreeCombo intercepts the native drop-down request, shows a ToolStripDropDown hosting the tree,
' and sizes it to the node count and content width. Choosing a node with the mouse, Tab or Enter
' copies the node's path into the combo text, closes the drop-down and raises ItemSelected, which
' the outer control re-raises with itself as sender. Akte, SelectedID, PoolPath, Datenpool and
' DMSDataSource pass through to the tree, and changing the data scope clears the path items and
' text. The outer control keeps its own height locked to the inner combo.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports System.IO
Imports galvolin.common.ramain
Imports galvolin.bu.dms.Data.DataSources

Namespace ui
Partial Public Class EATreeCombo
     ''' <summary>
     ''' Created in New before InitializeComponent, so the forwarding properties below already have
     ''' a combo to talk to when designer code sets them.
     ''' </summary>
     Private WithEvents m_Combo As MyTreeCombo

    ''' <summary>
    ''' Attached with AddHandler in New; it re-raises so that subscribers get the public EATreeCombo
    ''' as sender rather than the private inner combo.
    ''' </summary>
    Private Sub EATreeItemSeleted(ByVal sender As Object)
        RaiseEvent ItemSelected(Me)
    End Sub
    Public Event ItemSelected(ByVal sender As Object)

    Public Event CountChanged As EventHandler

    ''' <summary>
    ''' After construction this is 60 pixels wide by the inner combo's captured height, and
    ''' OnSizeChanged reapplies it on every size change.
    ''' </summary>
    Dim _theMinSize As Size

#Region "Klasse MyTreeCombo, leitet von XPComboSimple ab"
    Private Class MyTreeCombo
        Inherits galvolin.ui.XPComboSimple

        ''' <summary>
        ''' WM_COMMAND plus WM_REFLECT is the command notification that the parent reflects back to
        ''' the combo; the notification code (CBN_DROPDOWN, CBN_CLOSEUP) sits in the high word of
        ''' wParam.
        ''' </summary>
        Private Const WM_USER As Integer = &H400
        Private Const WM_REFLECT As Integer = &H2000
        Private Const WM_COMMAND As Integer = &H111
        Private Const CBN_DROPDOWN As Integer = 7
        Private Const CBN_CLOSEUP As Integer = 8

        Private EATreeHost As Windows.Forms.ToolStripControlHost
        Private WithEvents dropDown As System.Windows.Forms.ToolStripDropDown
        Private WithEvents m_EATree As EATree

        ''' <summary>
        ''' Set once in the constructor, after CreateControl, from the base height, and returned by
        ''' the Height property below.
        ''' </summary>
        Private m_Height As Integer?

        Public Event ItemSelected(ByVal sender As Object)
        Public Event CountChanged As EventHandler

        ''' <summary>
        ''' Defaults only; the constructor replaces the two instance fields with values from the
        ''' "E-Akte" section of global.ini, using these when no entry exists.
        ''' </summary>
        Const C_MAX_DROPDOWN_WIDTH As Integer = 1000
        Const C_MAX_DROPITEM_COUNT As Integer = 20


        Dim MAX_DROPDOWN_WIDTH As Integer = C_MAX_DROPDOWN_WIDTH
        Dim MAX_DROPITEM_COUNT As Integer = C_MAX_DROPITEM_COUNT

        ''' <summary>
        ''' GetWindowLong reads the tree's window style; a set WS_HSCROLL bit means the tree shows a
        ''' horizontal scrollbar, i.e. its content is wider than the tree.
        ''' </summary>
        Private Declare Auto Function GetWindowLong Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal nIndex As Integer) As Integer
        Private Const GWL_STYLE As Integer = -16
        Private Const WS_VSCROLL As Integer = 2097152 'Vertikale Bildlaufleiste
        Private Const WS_HSCROLL As Integer = 1048576 'Horizontale Bildlaufleiste
        ''' <summary>
        ''' aufgrund des View- und Drop-Down-Modes stimmt die Breite des Treeviews nicht mit
        ''' der im Combo-Kopf angezeigten Breite überein. Man sieht also, wenn der Modus auf "View" steht
        ''' nur die Treeansicht in einer besonders schmalen Ausgabe.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub autoAdjustDropDown()
            ' Runs only while the drop-down is open, because the scrollbar style is only
            ' meaningful for the shown tree. The tree grows in 20-pixel steps
            ' (C_MAX_DROPITEM_COUNT, not the ini value) until the scrollbar disappears, the width
            ' stops changing or it reaches MAX_DROPDOWN_WIDTH. Example: a tree starting at 200
            ' with content needing about 265 grows 200, 220, 240, 260, 280, and at 280 the
            ' scrollbar is gone, so the host becomes 280 wide.
            If dropDown.Visible Then
                Dim maxLen As Integer
                'Die Ausgabe soll zuerst mal so breit sein, wie der Kopf
                DropDownWidth = Me.Width
                maxLen = DropDownWidth
                Dim tmp As Integer = 0
                Dim WindowStyle As Integer = GetWindowLong(m_EATree.Handle, GWL_STYLE)
                'count width of item
                Do While m_EATree.Width <> tmp AndAlso (WindowStyle And WS_HSCROLL) = WS_HSCROLL
                    If m_EATree.Width >= MAX_DROPDOWN_WIDTH Then Exit Do
                    tmp = m_EATree.Width
                    m_EATree.Width += C_MAX_DROPITEM_COUNT
                    WindowStyle = GetWindowLong(m_EATree.Handle, GWL_STYLE)
                Loop
                If maxLen < m_EATree.Width Then maxLen = m_EATree.Width
                If maxLen > MAX_DROPDOWN_WIDTH Then maxLen = MAX_DROPDOWN_WIDTH
                m_EATree.Width = maxLen
                EATreeHost.Size = New Size(maxLen, DropDownHeight)
            End If
        End Sub
        ''' <summary>
        ''' Sets the host to the combo's width without probing for a horizontal scrollbar.
        ''' </summary>
        Private Sub autoAdjustDropDownXX()
            Dim maxLen As Integer
            'Die Ausgabe soll zuerst mal so breit sein, wie der Kopf
            DropDownWidth = Me.Width
            maxLen = DropDownWidth
            EATreeHost.Size = New Size(maxLen, DropDownHeight)
        End Sub
        ''' <summary>
        ''' Expanding or collapsing changes which labels are visible and so the width they need, so
        ''' the drop-down is refitted.
        ''' </summary>
        Private Sub m_EATree_AfterCollapse(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles m_EATree.AfterCollapse
            autoAdjustDropDown()
        End Sub
        Private Sub m_EATree_AfterExpand(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles m_EATree.AfterExpand
            autoAdjustDropDown()
        End Sub
        ''' <summary>
        ''' Nothing to show when construction failed before the drop-down was created.
        ''' </summary>
        Private Sub ShowDropDown()
            If dropDown Is Nothing Then Return
            'Bei einem Pool "Datenmanagement" oder "Umweltakte" ist die Combobox zu klein, um die vielen Einträge anzuzeigen!
            'Daher den Combokopf auf die anzuzeigende Anzahl an Einträgen vergrößern. 
            'Höchstens allerdings 20 Zeilen, damit das Dropdown nicht zu hoch wird.
            '2023/02/08  Der Wert ist ein Problem, wenn in Akte gearbeitet wird
            'daher Änderung des Wertes über Defaultwert in globla.ini in adminprogram
            Dim NodeCount As Integer = m_EATree.GetNodeCount(True)

            ' Height is item height times the node count capped at MAX_DROPITEM_COUNT, never below
            ' 1. Example: ItemHeight 16 with 50 nodes and the default cap 20 gives 320; an empty
            ' tree gives 1.
            DropDownHeight = Math.Max(1, m_EATree.ItemHeight * Math.Min(MAX_DROPITEM_COUNT, NodeCount))
            m_EATree.Font = Font
            m_EATree.Update()
            m_EATree.ExpandAll()
            ' Shown directly under the combo's head; the width is adjusted only afterwards because
            ' autoAdjustDropDown does nothing while the drop-down is hidden.
            dropDown.Show(CType(Me, Control), 0, MyBase.Height)
            autoAdjustDropDown()
            dropDown.AutoClose = True
            ' Focus is moved to the tree after 100 ms rather than immediately, once the drop-down
            ' is on screen.
            Dim waitTime As New Timer With {
                .Interval = 100
            }
            AddHandler waitTime.Tick, AddressOf SetFocusCallBack
            waitTime.Enabled = True
        End Sub

        Private Sub SetFocusCallBack(ByVal sender As Object, ByVal e As EventArgs)
            'In dieser Routine kann das Steuerelement mit Focus.setfocus versehen und 
            'bearbeitet werden. 
            Dim t As Timer = CType(sender, Timer)
            ' The handler removes itself, so the tree gets focus only once per opening even if the
            ' timer ticks again.
            RemoveHandler t.Tick, AddressOf SetFocusCallBack
            m_EATree.Focus()
        End Sub
        Private Sub EATreeAfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles m_EATree.AfterSelect
            ' Events reports which node is selected as well as how it supposed to be processed
            Select Case e.Action
                Case TreeViewAction.ByMouse
                    ItemIsSelected()
                Case Else
                    Return
            End Select
        End Sub

        Private Sub ItemIsSelected()
            ' Reading sGetSelectedPath also adds the path to Items when it is missing, so the text
            ' always matches an entry.
            Text = sGetSelectedPath
            dropDown.Close()
            RaiseEvent ItemSelected(Me)
        End Sub
        Protected Overrides Sub WndProc(ByRef m As Message)
            If Not DesignMode Then
                Select Case m.Msg
                    ' Returning without calling MyBase.WndProc keeps the base class from handling
                    ' the drop-down request itself; the tree drop-down appears instead. In design
                    ' mode every message goes to the base class.
                    Case WM_COMMAND + WM_REFLECT
                        Dim whichEvent As Integer = RARuntime.Instance.RAHighWord(CInt(m.WParam))
                        Select Case whichEvent
                            Case CBN_DROPDOWN
                                ShowDropDown()
                                Return
                        End Select
                End Select
            End If
            MyBase.WndProc(m)
        End Sub

        ''' <summary>
        ''' The drop-down and the tree are created and owned here, so both are disposed and cleared
        ''' before the base class cleans up.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Try
                If disposing Then
                    If dropDown IsNot Nothing Then
                        dropDown.Dispose()
                        dropDown = Nothing
                    End If
                    If m_EATree IsNot Nothing Then
                        m_EATree.Dispose()
                        m_EATree = Nothing
                    End If
                End If
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub

        Public Sub New()
            MyBase.New()
            ' Forces the handle to exist so that MyBase.Height is the real single-line height when
            ' it is captured.
            Me.CreateControl()
            If Not m_Height.HasValue Then
                m_Height = MyBase.Height
            End If
            ' Any exception here only shows its message, and the steps after the failing one are
            ' left undone.
            Try
                MAX_DROPDOWN_WIDTH = RARuntime.Instance.RAGetProfileInteger("E-Akte", "UOMaxDropdownWidth", C_MAX_DROPDOWN_WIDTH, "global.ini")
                MAX_DROPITEM_COUNT = RARuntime.Instance.RAGetProfileInteger("E-Akte", "UOMaxDropdownItems", C_MAX_DROPITEM_COUNT, "global.ini")

                Me.FlatStyle = Windows.Forms.FlatStyle.System
                DropDownStyle = Windows.Forms.ComboBoxStyle.DropDown
                m_EATree = New EATree()
                m_EATree.BorderStyle = System.Windows.Forms.BorderStyle.None
                m_EATree.HideSelection = False

                EATreeHost = New Windows.Forms.ToolStripControlHost(m_EATree)
                dropDown = New Windows.Forms.ToolStripDropDown
                dropDown.Items.Add(EATreeHost)
                ' Placeholder; ShowDropDown recomputes DropDownHeight for the tree each time it
                ' opens.
                DropDownHeight = 1
                m_EATree.HotTracking = True
                MyBase.DrawMode = DrawMode.OwnerDrawFixed
                FormattingEnabled = True
                BorderColor = Color.FromArgb(142, 150, 153)
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Marking the key as handled stops typing from changing the text. Every key except Enter
        ''' (vbCr and Chr(13) are the same character) opens the drop-down instead.
        ''' </summary>
        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            ' Don't allow to change combobox text by typing in it
            e.Handled = True
            MyBase.OnKeyPress(e)
            ' Open Drop-down with any key except Enter
            If e.KeyChar <> vbCr AndAlso e.KeyChar <> Chr(13) Then
                ShowDropDown()
            End If


        End Sub
        ''' <summary>
        ''' Hides Control.Height and returns the height captured in the constructor; the outer
        ''' control reads m_Combo.Height through this property when it sets its minimum size and
        ''' initial height.
        ''' </summary>
        Public ReadOnly Property Height As Integer
            Get
                Return m_Height
            End Get
        End Property

        ' Returns fill path from root node down to the selected item
        Public ReadOnly Property sGetSelectedPath() As String
            Get
                ' Returns empty when there is no tree. Otherwise it returns the tree's path for
                ' the selected node and, as a side effect, adds that path to Items if no exact
                ' match is there yet.
                Dim selectedPath As String = String.Empty
                If m_EATree Is Nothing Then
                    selectedPath = String.Empty
                Else
                    selectedPath = m_EATree.sGetSelectedPath()
                    ' Also add it into dropdown
                    If Me.FindStringExact(selectedPath) < 0 Then
                        Me.Items.Add(selectedPath)
                    End If
                End If
                Return selectedPath
            End Get
        End Property

        Public Property Akte() As String
            Get
                If m_EATree IsNot Nothing Then
                    Return m_EATree.Akte.RANoNothing
                End If
                Return String.Empty
            End Get
            Set(ByVal value As String)
                ' A new Akte makes the old path entries meaningless, so the items and the text are
                ' cleared along with the change.
                If m_EATree IsNot Nothing Then
                    m_EATree.Akte = value
                    Items.Clear()
                    Text = String.Empty
                End If
            End Set
        End Property

        Public Property SelectedID() As String
            Get
                If m_EATree IsNot Nothing Then
                    Return m_EATree.SelectedID.RANoNothing
                End If
                Return String.Empty
            End Get
            Set(ByVal value As String)
                ' After changing the selection in the tree, the text is refreshed from the new
                ' path. That also adds the path to Items.
                If m_EATree IsNot Nothing Then
                    m_EATree.SelectedID = value
                    Text = sGetSelectedPath()
                End If
            End Set
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                ' Counts every node in the tree, including nested children.
                Return m_EATree.GetNodeCount(True)
            End Get
        End Property

        <System.Obsolete("Stattdessen PoolPath verwenden")>
        <Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)>
        Public Property Datenpool() As String
            Get
                If m_EATree IsNot Nothing Then
                    ' Converts the tree's full pool path into its short form through GetShortPool
                    ' against the data source's DatPath; the setter does the reverse.
                    Return GetShortPool(m_EATree.DMSDataSource.DatPath, m_EATree.PoolPath.RANoNothing())
                End If
                Return String.Empty
            End Get
            Set(ByVal value As String)
                If m_EATree IsNot Nothing Then
                    m_EATree.PoolPath = GetPoolPathFromShort(value)
                    Items.Clear()
                    Text = String.Empty
                End If
            End Set
        End Property

        <Global.System.ComponentModel.Browsable(False)>
        <Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)>
        <Global.System.ComponentModel.DefaultValue("")>
        Public Property PoolPath() As String
            Get
                If m_EATree IsNot Nothing Then
                    Return m_EATree.PoolPath.RANoNothing()
                End If
                Return String.Empty
            End Get
            Set(ByVal value As String)
                If m_EATree IsNot Nothing Then
                    ' The pool path is normalised before it is stored: a trailing separator is
                    ' removed and the text is lowercased. Example: "C:\Pool\" becomes "c:\pool".
                    If Not String.IsNullOrEmpty(value) AndAlso _
                       value.EndsWith(Path.DirectorySeparatorChar) Then
                        value = value.Substring(0, value.Length - 1)
                    End If
                    m_EATree.PoolPath = value.ToLower
                    Items.Clear()
                    Text = String.Empty
                End If
            End Set
        End Property

        Public Property DMSDataSource() As DMSDocumentDataSourceBase
            Get
                Return m_EATree.DMSDataSource
            End Get
            Set(ByVal value As DMSDocumentDataSourceBase)
                ' Same clearing rule as Akte and PoolPath: a new data source discards the shown
                ' path and its items.
                m_EATree.DMSDataSource = value
                Items.Clear()
                Text = String.Empty
            End Set
        End Property

        Private Sub m_EATree_CountChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_EATree.CountChanged
            RaiseEvent CountChanged(Me, e)
        End Sub

        Private Sub m_EATree_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles m_EATree.PreviewKeyDown
            Select Case e.KeyCode
                ' Tab and Enter commit the current node the same way a mouse click does.
                Case Keys.Tab, Keys.Enter
                    ItemIsSelected()

            End Select
        End Sub
        
        ' Hide ItemHeight property that equals to 13 no matter what
        Friend Shadows Property ItemHeight() As Integer
            Get
                Return MyBase.ItemHeight
            End Get
            Set(value As Integer)
                ' Values set from InitializeComponent are ignored, so only explicit changes reach
                ' the base combo and the tree; both get the same value so rows line up.
                If value <> ItemHeight Then
                    ' Update this flag only if user changed it manually
                    If Tools.shortCallerName = "InitializeComponent" Then Return
                    MyBase.ItemHeight = value
                    m_EATree.ItemHeight = value
                End If
            End Set
        End Property


        Private Sub MyTreeCombo_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.FontChanged
            ' Keeps the tree's font in step with the combo, as does the Font setter below;
            ' ShowDropDown copies it once more before showing.
            Update()
            m_EATree.Font = Me.Font
            m_EATree.Update()
        End Sub

        Public Overrides Property Font() As System.Drawing.Font
            Get
                Return MyBase.Font
            End Get
            Set(ByVal value As System.Drawing.Font)
                MyBase.Font = value
                MyBase.Update()
                ' Pending messages are processed after the base font change and before the tree
                ' gets the font.
                Application.DoEvents()
                m_EATree.Font = Me.Font
                m_EATree.Update()
            End Set
        End Property

    End Class

#End Region

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        ' The inner combo always fills the outer control's width.
        m_Combo.Width = Me.Width
    End Sub

    Public Sub New()
        m_Combo = New MyTreeCombo()
        ' Set before InitializeComponent so a minimum size exists while designer code runs; it is
        ' replaced below once the combo's height is known.
        _theMinSize = New Drawing.Size(Me.MinimumSize.Width, 16)

        InitializeComponent()
        ' m_Combo.Height is the height captured in MyTreeCombo's constructor, so the outer control
        ' starts exactly one combo high.
        _theMinSize = New Drawing.Size(60, m_Combo.Height)
        Me.MinimumSize = _theMinSize
        Me.Controls.Add(m_Combo)
        Me.Height = m_Combo.Height
        AddHandler m_Combo.ItemSelected, AddressOf EATreeItemSeleted
    End Sub
      
    Public ReadOnly Property sGetSelectedPath() As String
        Get
            Return m_Combo.sGetSelectedPath()
        End Get
    End Property

    Public Property Akte() As String
        Get
            Return m_Combo.Akte()
        End Get
        Set(ByVal value As String)
            ' Only a different value is passed on, because the inner setter also clears the items
            ' and text.
            If m_Combo.Akte() <> value Then
                m_Combo.Akte = value
            End If
        End Set
    End Property

    Public Property SelectedID() As String
        Get
            Return m_Combo.SelectedID()
        End Get
        Set(ByVal value As String)
            ' Always forwarded, even for an unchanged ID, so the text is refreshed from the tree
            ' each time.
            m_Combo.SelectedID() = value
        End Set
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return m_Combo.Count()
        End Get
    End Property

    <System.Obsolete("Stattdessen PoolPath verwenden")>
    <Global.System.ComponentModel.Browsable(False)>
    <Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    <Global.System.ComponentModel.DefaultValue("")>
    Public Property Datenpool() As String
        Get
            Return m_Combo.Datenpool
        End Get
        Set(ByVal value As String)
            m_Combo.Datenpool = value
        End Set
    End Property

    <Global.System.ComponentModel.Browsable(False)>
    <Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    <Global.System.ComponentModel.DefaultValue("")>
    Public Property PoolPath() As String
        Get
            Return m_Combo.PoolPath
        End Get
        Set(ByVal value As String)
            m_Combo.PoolPath = value
        End Set
    End Property

    ''' <summary>
    ''' Same InitializeComponent rule as the inner ItemHeight; after a real change the outer height
    ''' is resynced to the combo's actual height.
    ''' </summary>
    <Global.System.ComponentModel.DefaultValue(15)>
    Public Shadows Property ItemHeight As Integer
        Get
            Return m_Combo.ItemHeight
        End Get
        Set(value As Integer)
            If value <> ItemHeight Then
                ' Update this flag only if user changed it manually
                If Tools.shortCallerName = "InitializeComponent" Then Return
                m_Combo.ItemHeight = value
                Me.Height = m_Combo.Size.Height
            End If
        End Set
    End Property

    Private Sub EATreeCombo_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.FontChanged
        m_Combo.Font = Me.Font
    End Sub

    ''' <summary>
    ''' Any height change is undone by forcing the height back to the combo's height, so the control
    ''' can only be resized in width; the minimum size is reapplied as well.
    ''' </summary>
    Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
        MyBase.OnSizeChanged(e)
        Me.Height = m_Combo.Size.Height
        Me.MinimumSize = _theMinSize
    End Sub

    ''' <summary>
    ''' Re-raised with the outer control as sender, the same pattern as ItemSelected.
    ''' </summary>
    Private Sub m_Combo_CountChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Combo.CountChanged
        RaiseEvent CountChanged(Me, e)
    End Sub
End Class
End Namespace
