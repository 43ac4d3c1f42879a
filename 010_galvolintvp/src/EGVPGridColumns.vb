''' <summary>
''' Columns of the document grid of EGVP and EGVP3. The cell names are the ones the controls read
''' (Name, Datum, Drucken, Kopien, Sig.).
''' </summary>
Public Class DateiColumn
    Inherits DataGridViewColumn
    Public Sub New()
        ' The cell template is DateiCell, so each cell of this column edits through
        ' TextBoxWithButtonControl. The column Name "Name" is the key the controls use to find it.
        MyBase.New(New DateiCell())
        Me.HeaderText = "Datei"
        Me.Name = "Name"
        Me.SortMode = DataGridViewColumnSortMode.NotSortable
        Me.Width = 200
    End Sub
End Class

''' <summary>
''' File name cell, edited in a TextBoxWithButtonControl whose "..." button opens the file menu.
''' </summary>
Public Class DateiCell
    Inherits DataGridViewTextBoxCell
    ''' <summary>
    ''' The grid creates or reuses an editing control of this type whenever a file cell enters edit
    ''' mode.
    ''' </summary>
    Public Overrides ReadOnly Property EditType As Type
        Get
            Return GetType(TextBoxWithButtonControl)
        End Get
    End Property
End Class

Public Class DokumentenArtColumn
    Inherits DataGridViewTextBoxColumn
    Public Sub New()
        Me.HeaderText = "Dokumentenart"
        Me.Name = "DokumentenArt"
        Me.SortMode = DataGridViewColumnSortMode.NotSortable
    End Sub
End Class

''' <summary>
''' Date column; EGVP's SortCompare sorts it by date value.
''' </summary>
Public Class DatumColumn
    Inherits DataGridViewTextBoxColumn
    Public Sub New()
        Me.HeaderText = "Datum"
        Me.Name = "Datum"
        ' "d" shows the cell value as a short date in the current culture, without the time.
        Me.DefaultCellStyle.Format = "d"
        ' With Programmatic mode, a header click does not sort this column by itself; the sort has
        ' to be started in code.
        Me.SortMode = DataGridViewColumnSortMode.Programmatic
        Me.Width = 80
    End Sub
End Class

''' <summary>
''' Print choice ("" or "Drucken"); the controls fill each cell's DataSource when it is entered.
''' </summary>
Public Class DruckColumn
    Inherits DataGridViewComboBoxColumn
    Public Sub New()
        ' This column's cells are created from DruckCell. Its Items stay empty, so the choices
        ' come only from each cell's DataSource.
        Me.CellTemplate = New DruckCell()
        Me.HeaderText = "Drucken"
        Me.Name = "Drucken"
        Me.SortMode = DataGridViewColumnSortMode.NotSortable
        Me.Width = 80
    End Sub
End Class

Public Class DruckCell
    Inherits DataGridViewComboBoxCell
End Class

Public Class StatusColumn
    Inherits DataGridViewTextBoxColumn
    Public Sub New()
        Me.HeaderText = "Status"
        Me.Name = "Status"
        ' Status cells cannot be edited by the user, only set in code.
        Me.ReadOnly = True
        Me.SortMode = DataGridViewColumnSortMode.NotSortable
    End Sub
End Class

''' <summary>
''' Number of copies; the controls check on CellValidating that it is a number.
''' </summary>
Public Class KopieColumn
    Inherits DataGridViewTextBoxColumn
    Public Sub New()
        Me.HeaderText = "Kopien"
        Me.Name = "Kopien"
        Me.SortMode = DataGridViewColumnSortMode.NotSortable
        Me.Width = 50
    End Sub
End Class

''' <summary>
''' Whether the document is signed (read as Boolean).
''' </summary>
Public Class SignaturColumn
    Inherits DataGridViewCheckBoxColumn
    Public Sub New()
        Me.HeaderText = "Sig."
        Me.Name = "Sig."
        Me.SortMode = DataGridViewColumnSortMode.NotSortable
        Me.Width = 35
    End Sub
End Class

''' <summary>
''' Editing control of the file cell: a text box and a "..." button.
''' </summary>
Public Class TextBoxWithButtonControl
    Inherits UserControl
    Implements IDataGridViewEditingControl

    ''' <summary>
    ''' The text box fills whatever space the docked button leaves.
    ''' </summary>
    Public ReadOnly Textbox As New TextBox With {.Dock = DockStyle.Fill, .BorderStyle = BorderStyle.None}
    Public ReadOnly Button As New Button With {.Dock = DockStyle.Right, .Text = "...", .Width = 20}
    Private _grid As DataGridView
    Private _row As Integer
    Private _changed As Boolean

    Public Sub New()
        ' The text box is added first, which gives it the lower child index. Docking lays out the
        ' button on the right first, and the Fill box then takes the rest.
        Me.Controls.Add(Me.Textbox)
        Me.Controls.Add(Me.Button)
        ' Each text change marks the value as changed and tells the grid the cell is dirty, so the
        ' grid commits it. The check skips this while no grid is attached.
        AddHandler Me.Textbox.TextChanged, Sub()
                                               _changed = True
                                               If _grid IsNot Nothing Then _grid.NotifyCurrentCellDirty(True)
                                           End Sub
    End Sub

    Public Property EditingControlDataGridView As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
        Get
            Return _grid
        End Get
        Set(value As DataGridView)
            _grid = value
        End Set
    End Property

    Public Property EditingControlFormattedValue As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            Return Me.Textbox.Text
        End Get
        Set(value As Object)
            ' Nothing becomes an empty text.
            Me.Textbox.Text = If(value Is Nothing, "", value.ToString())
        End Set
    End Property

    Public Property EditingControlRowIndex As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
        Get
            Return _row
        End Get
        Set(value As Integer)
            _row = value
        End Set
    End Property

    ''' <summary>
    ''' The grid reads this flag to decide whether to commit, and it clears the flag through the
    ''' setter.
    ''' </summary>
    Public Property EditingControlValueChanged As Boolean Implements IDataGridViewEditingControl.EditingControlValueChanged
        Get
            Return _changed
        End Get
        Set(value As Boolean)
            _changed = value
        End Set
    End Property

    Public ReadOnly Property EditingPanelCursor As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
        Get
            Return Cursors.IBeam
        End Get
    End Property

    ''' <summary>
    ''' False keeps the control where it is when the value changes.
    ''' </summary>
    Public ReadOnly Property RepositionEditingControlOnValueChange As Boolean Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
        Get
            Return False
        End Get
    End Property

    Public Sub ApplyCellStyleToEditingControl(dataGridViewCellStyle As DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
        ' The font is set on the user control, so the text box and the button take it from their
        ' parent. The colors are set on the text box only.
        Me.Font = dataGridViewCellStyle.Font
        Me.Textbox.BackColor = dataGridViewCellStyle.BackColor
        Me.Textbox.ForeColor = dataGridViewCellStyle.ForeColor
    End Sub

    Public Function EditingControlWantsInputKey(keyData As Keys, dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey
        ' Masking with KeyCode drops the modifiers, so Shift+Left is kept as well. Cursor and
        ' delete keys always stay in the text box. Other keys go to the grid when it wants them:
        ' Up, with dataGridViewWantsInputKey True, returns False and the grid moves the row.
        Select Case keyData And Keys.KeyCode
            Case Keys.Left, Keys.Right, Keys.Home, Keys.End, Keys.Delete, Keys.Back
                Return True
        End Select
        Return Not dataGridViewWantsInputKey
    End Function

    Public Function GetEditingControlFormattedValue(context As DataGridViewDataErrorContexts) As Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
        ' The context is ignored, and the text is returned unparsed.
        Return Me.Textbox.Text
    End Function

    Public Sub PrepareEditingControlForEdit(selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit
        ' With selectAll False, the existing selection and caret are left as they are.
        If selectAll Then Me.Textbox.SelectAll()
    End Sub
End Class
