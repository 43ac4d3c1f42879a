' Shows one set of items either as an XPComfo drop-down or as a vertical list of GraphicalCheckbox
' controls in FlowLayoutPanel1, and keeps the two views in step. Add wraps each value in a
' MultiSelectionControlComboItem that is stored in the combo and bound two-way to its own
' checkbox. ChangeControlsVisibility picks the visible view from ShowBoth and the item count, and
' resizes the control. Check changes go in both directions: checkbox to item through
' CheckedChanged, and combo to checkbox through Combo_ItemCheckedChanged. A guard flag stops the
' second path from echoing back through the first. In single-select mode,
' Combo_SelectedIndexChanged and validateComboInput block disabled items and report them through
' TriedToSelectDisabledItem.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Linq
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports galvolin.ui

Namespace ui
''' <summary>
''' Dieses User-Control zeigt seine Items abhängig von deren Anzahl als <see cref="XPComfo"/> oder als Liste mit einzelnen Checkboxes untereinander an.
''' Optional kann bei der Designerzeit (oder zur Laufzeit) ShowBoth auf true gesetzt werden, dann wird die Combo unabhängig von der Anzahl der Items angezeigt und gleichzeitig
''' die Liste.
''' Standardmäßig (MultiSelect = True) lassen sich mehrere Elemente auswählen.
''' Ist <see cref="XPComfo.MultiSelect"/> auf false gestellt, kann in der Checkbox-Liste nur ein Item gewählt werden.
''' </summary>
Partial Public Class MultiSelectionControl
    Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem Aufruf von InitializeComponent() hinzu.
        Me.FlowLayoutPanel1.AutoSize = True
        ' Runs after InitializeComponent, because Combo must already exist before its binding and
        ' style can be set.
        initControl()
    End Sub
    ''' <summary>
    ''' Einstellungen der beiden Controls
    ''' </summary>
    Protected Sub initControl()
        With Me.Combo
            ' Two-way binding between the combo text and this control's Text, so text typed into
            ' the combo appears in the control's Text.
            .DataBindings.Add(New Binding("Text", Me, "Text"))
            .DropDownStyle = ComboBoxStyle.DropDown
        End With
    End Sub

    Event ItemCheckedChanged As EventHandler(Of XPComfo.ItemChangedEventArgs)
    Event SelectedIndexChanged(sender As Object, e As System.EventArgs)

    ''' <summary>
    ''' Wird ausgelöst, wenn die Eigenschaft SelectedIndex mit dem Index eines disabled Items gesetzt wird
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e">SelectIndexEventArgs</param>
    ''' <remarks></remarks>
    Event TriedToSelectDisabledItem As EventHandler(Of SelectedIndexEventArgs)

    ''' <summary>
    ''' With the default of 2, one or two items show as checkboxes and a third item switches the
    ''' view to the combo.
    ''' </summary>
    Private _MaximumItemCountToChangeToCombo As Integer = 2
    ''' <summary>
    ''' Maximale Zahl von Eintraegen, bevor von Liste zu Combo gewechselt wird. 
    ''' </summary>
    ''' <remarks></remarks>
    <DefaultValue(2)>
    Public Property MaximumItemCountToChangeToCombo() As Integer
        Get
            Return _MaximumItemCountToChangeToCombo
        End Get
        Set(ByVal value As Integer)
            _MaximumItemCountToChangeToCombo = value
            ' Re-evaluated at once, so changing the threshold at runtime switches the view without
            ' adding an item.
            ChangeControlsVisibility()
        End Set
    End Property

    Private _ShowBoth As Boolean = False
    ''' <summary>
    ''' Wenn False, wird je nach Anzahl der Items die XpCombo (Item-Anzah > <see cref="MaximumItemCountToChangeToCombo"/> 
    ''' oder Liste
    ''' anzeigt.
    ''' Bei True wird beides angezeigt
    ''' </summary>
    ''' <remarks></remarks>
    <DefaultValue(False)>
    Public Property ShowBoth() As Boolean
        Get
            Return _ShowBoth
        End Get
        Set(ByVal value As Boolean)
            _ShowBoth = value
            ChangeControlsVisibility()
        End Set
    End Property

    '''<exclude/>
    Public Function Add(value As Object) As Integer
        ' Only the ToString text of the value is stored, not the value itself. The combo therefore
        ' always holds MultiSelectionControlComboItem instances, which the cast-based handlers
        ' below rely on.
        Dim newitem As New MultiSelectionControlComboItem(value.ToString)
        Dim iAdd As Integer = Me.Combo.Add(newitem)
        Dim newCheck As New GraphicalCheckbox
        newCheck.Text = newitem.Text
        newCheck.Checked = newitem.Checked
        ' The name is built after the item has been added to the combo, so the first checkbox is
        ' called checkItem1.
        newCheck.Name = String.Format("checkItem{0}", Me.Combo.Items.Count)
        newCheck.Margin = New Padding(0)
        With newCheck
            AddHandler .CheckedChanged, AddressOf CheckedChanged
            AddHandler .Enter, AddressOf CheckboxGotFocus
            ' Assigning CheckControl pushes the item's current Checked state into the checkbox.
            ' Later Checked and ItemEnabled changes on the item then reach this checkbox directly.
            newitem.CheckControl = newCheck
            ' This binding is the link that CheckedChanged and CheckboxGotFocus later use to find
            ' the item that belongs to a checkbox.
            .DataBindings.Add(New Binding("Checked", newitem, "Checked"))
            Me.FlowLayoutPanel1.Controls.Add(newCheck)
            ' A flow break after every checkbox stacks them one per row instead of wrapping them
            ' side by side.
            Me.FlowLayoutPanel1.SetFlowBreak(newCheck, True)
        End With
        ' Called on every Add, so the view switches to the combo as soon as the item count passes
        ' MaximumItemCountToChangeToCombo.
        ChangeControlsVisibility()
        Return iAdd
    End Function


    Protected Overrides Sub OnResize(e As System.EventArgs)
        MyBase.OnResize(e)
        ' Stretches each checkbox to the full control width, so its whole row can be clicked.
        For Each actControl As Control In Me.FlowLayoutPanel1.Controls
            actControl.Width = Me.Width
        Next
    End Sub

    Public ReadOnly Property Items() As ComboBox.ObjectCollection
        Get
            Return Me.Combo.Items
        End Get
    End Property

    Public Property SelectedItem As Object
        Get
            Return Me.Combo.SelectedItem
        End Get

        Set(ByVal value As Object)
        End Set
    End Property

    ''' <summary>
    ''' Last index accepted in single-select mode. Combo_SelectedIndexChanged uses it to roll back a
    ''' selection of a disabled item.
    ''' </summary>
    Private _selectedIndex As Integer = -1 ' im Event kann das gerade geklickte nicht mehr ausgelesen werden, anscheinend nach dem Auslesen des alten Wertes
    Public Property SelectedIndex As Integer
        Get
            Return Me.Combo.SelectedIndex
        End Get
        Set(ByVal value As Integer)
            ' In multi-select mode the new index is applied only when the combo's current
            ' SelectedItem is an enabled MultiSelectionControlComboItem. If that item is disabled,
            ' only the event is raised. If there is no such item, nothing happens. In
            ' single-select mode the index goes straight to the combo, and its
            ' SelectedIndexChanged handler does the enabled check.
            If Me.MultiSelect Then
                Dim newItem As MultiSelectionControlComboItem = TryCast(Me.Combo.SelectedItem, MultiSelectionControlComboItem)
                If Not (newItem Is Nothing) Then
                    If newItem.ItemEnabled Then
                        Me.Combo.SelectedIndex = value
                        Me.Text = Me.Combo.Text
                        _selectedIndex = value
                    Else
                        'D.h. wir sollen auf einen disabled Eintrag umschalten
                        RaiseEvent TriedToSelectDisabledItem(Me, New SelectedIndexEventArgs With {.Index = value})
                    End If
                End If
            Else
                Me.Combo.SelectedIndex = value
            End If
        End Set
    End Property

    Function GetCheckedItems() As System.Collections.Generic.List(Of XPComfoItem)
        Return Me.Combo.GetCheckedItems
    End Function

    ''' <summary>
    ''' Höhe der Liste
    ''' </summary>
    Public Property DropDownHeight() As Integer
        Set(ByVal value As Integer)
            Me.Combo.DropDownHeight = value
        End Set
        Get
            Return Me.Combo.DropDownHeight
        End Get
    End Property
    ''' <summary>
    ''' Erlaubt nach Nummer zu selektieren, mit Enter Eintrag abzuschicken.
    ''' </summary>
    Public Property Ziffernwahl() As Boolean
        Set(ByVal value As Boolean)
            Me.Combo.Ziffernwahl = value
        End Set
        Get
            Return Me.Combo.Ziffernwahl
        End Get
    End Property
    ''' <summary>
    ''' UserControl erlaubt standardmäßig Mehrfachauswahl.
    ''' Bei False wird nur ein Item ausgewählt.
    ''' </summary>
    Public Property MultiSelect() As Boolean
        Set(ByVal value As Boolean)
            Me.Combo.MultiSelect = value
        End Set
        Get
            Return Me.Combo.MultiSelect
        End Get
    End Property
    Public Property ErsterEintragLeer() As Boolean
        Set(ByVal value As Boolean)
            Me.Combo.ErsterEintragLeer = value
        End Set
        Get
            Return Me.Combo.ErsterEintragLeer
        End Get
    End Property
    Public Function FindString(s As String, startIndex As Integer) As Integer
        Return Me.Combo.FindString(s, startIndex)
    End Function
    Public Function FindStringCol(s As String, startIndex As Integer, iCol As Integer) As Integer
        Return Me.Combo.FindStringCol(startIndex, s, iCol)
    End Function

    Public Function FindString(s As String) As Integer
        ' Both calls pass the same arguments, and only the second result is returned.
        Me.Combo.FindString(s)
        Return Me.Combo.FindString(s)
    End Function
    Private Sub CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim checkbox As GraphicalCheckbox = TryCast(sender, GraphicalCheckbox)
        If checkbox IsNot Nothing Then
            ' Only checking a box enforces single selection. Unchecking the other boxes fires this
            ' handler again for each of them, but those calls find an unchecked box and do not
            ' loop.
            If checkbox.Checked Then
                If Me.MultiSelect = False Then
                    For Each actCheck As GraphicalCheckbox In Me.FlowLayoutPanel1.Controls
                        If actCheck IsNot checkbox Then
                            actCheck.Checked = False
                        End If
                    Next
                End If
            End If

            ' When the change came from Combo_ItemCheckedChanged, the item is already up to date
            ' and ItemCheckedChanged is raised there. Skipping here keeps the event from firing
            ' twice.
            If Not Me._IsIn_Combo_ItemCheckedChanged Then
                For Each actBinding As Binding In checkbox.DataBindings
                    Dim actItem As MultiSelectionControlComboItem = TryCast(actBinding.DataSource, MultiSelectionControlComboItem)
                    If actItem IsNot Nothing Then
                        ' Through the item's Checked setter this also writes the checkbox, which
                        ' has the same value, and raises PropertyChanged only if the stored state
                        ' really changed.
                        actItem.Checked = checkbox.Checked
                        RaiseEvent ItemCheckedChanged(Me, New XPComfo.ItemChangedEventArgs(actItem))
                        Exit For 'wird davon ausgegangen, dass hier nur einmal gefunden werden kann
                    End If
                Next
            End If
        End If
    End Sub
    Private Sub CheckboxGotFocus(ByVal sender As Object, ByVal e As EventArgs)
        Dim checkbox As GraphicalCheckbox = TryCast(sender, GraphicalCheckbox)
        If checkbox IsNot Nothing Then
            For Each actBinding As Binding In checkbox.DataBindings
                Dim actItem As MultiSelectionControlComboItem = TryCast(actBinding.DataSource, MultiSelectionControlComboItem)
                If actItem IsNot Nothing Then
                    ' Focusing a checkbox selects the matching combo entry, so SelectedItem and
                    ' SelectedIndex follow keyboard navigation in the list view.
                    Me.Combo.SelectedItem = actItem
                    Exit For 'wird davon ausgegangen, dass hier nur einmal gefunden werden kann
                End If
            Next
        End If
    End Sub

    Friend Class MultiSelectionControlComboItem
        Inherits XPComfoItem
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Shadows the base event so that the Binding added in Add sees this notification when
        ''' Checked changes.
        ''' </summary>
        Public Shadows Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
        Private Overloads Sub OnPropertyChanged(<CallerMemberName> Optional propertyName As String = "")
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

        Private _CheckControl As GraphicalCheckbox
        Property CheckControl As GraphicalCheckbox 'Control, damit Combo_ItemCheckedChanged() auch Combo und Checkbox setzen kann
            Set(value As GraphicalCheckbox)
                _CheckControl = value
                ' Sets the state at assignment time, so a checkbox attached to an already checked
                ' item starts out checked.
                _CheckControl.Checked = Me.Checked
            End Set
            Get
                Return _CheckControl
            End Get
        End Property

        Overloads Property [Checked] As Boolean
            Get
                Return MyBase.Checked
            End Get
            Set(value As Boolean)
                ' The checkbox is updated before the equality check. A call with an unchanged
                ' value therefore still realigns the checkbox, but it raises no PropertyChanged.
                If Me.CheckControl IsNot Nothing Then
                    Me.CheckControl.Checked = value
                End If
                ' Raising PropertyChanged only on a real change keeps the two-way binding from
                ' bouncing the value between item and checkbox.
                If MyBase.Checked() <> value Then
                    MyBase.Checked = value
                    OnPropertyChanged()
                End If

            End Set
        End Property

        Public Sub New(text As String)
            MyBase.New(text)
        End Sub

        ''' <summary>
        ''' Aktiviert bzw. deaktiviert den Eintrag und die zugehörige Checkbox.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Overloads Property ItemEnabled() As Boolean
            Get
                Return MyBase.ItemEnabled
            End Get
            Set(value As Boolean)
                ' Disabling the item also disables its checkbox, so a disabled entry cannot be
                ' toggled in the list view either.
                If Me.CheckControl IsNot Nothing Then
                    Me.CheckControl.Enabled = value
                End If
                If MyBase.ItemEnabled() <> value Then
                    MyBase.ItemEnabled = value
                    OnPropertyChanged()
                End If

            End Set
        End Property
    End Class

    ''' <summary>
    ''' Hüllobjekt zum Weitergeben des Control-Events
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SelectedIndexEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' Index of the item the caller tried to select, not of the item that stays selected.
        ''' </summary>
        Public Property [Index]() As Integer
    End Class

    Private _IsIn_Combo_ItemCheckedChanged As Boolean
    Private Sub Combo_ItemCheckedChanged(sender As Object, eventArgs As galvolin.ui.XPComfo.ItemChangedEventArgs) Handles Combo.ItemCheckedChanged
        ' The flag is reset in Finally, so an exception from a handler of ItemCheckedChanged
        ' cannot leave CheckedChanged muted for good.
        Me._IsIn_Combo_ItemCheckedChanged = True
        Try
            ' The combo item must be a MultiSelectionControlComboItem with CheckControl set, as
            ' Add creates it. Otherwise the casts or the checkbox access fail here.
            With DirectCast(eventArgs.Item, MultiSelectionControlComboItem)
                DirectCast(.CheckControl, CheckBox).Checked = .Checked
            End With
            RaiseEvent ItemCheckedChanged(Me, eventArgs)
        Finally
            Me._IsIn_Combo_ItemCheckedChanged = False
        End Try
    End Sub

    Private Sub Combo_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles Combo.SelectedIndexChanged
        'XPCombo muss SelectedItem immer mit dem richtigen Combo.Text binden, wenn Eintrag selektiert wurde.
        'Leider ist XPCombo nicht in der Lage den Text zu wechseln und das SelectedIndex dabei 
        'Bindungsnotifications für UserControl auszulösen.
        'Die einzelnen Controls sind aber nun mal ausgeblendet

        If (MultiSelect = False) AndAlso (Not Combo.SelectedItem Is Nothing) Then
            Dim nchild As MultiSelectionControlComboItem = TryCast(Combo.SelectedItem, MultiSelectionControlComboItem)
            If Not (nchild Is Nothing) Then
                If Not nchild.ItemEnabled Then
                    'Zugriffstechnisch blocken
                    Dim selectedIndex As Integer = Combo.SelectedIndex
                    ' Rolls back to the last enabled selection and reopens the drop-down, so the
                    ' user can choose again. Returning early means Text and SelectedIndexChanged
                    ' are not updated for the rejected choice.
                    Combo.SelectedIndex = Me._selectedIndex
                    Combo.DroppedDown = True
                    RaiseEvent TriedToSelectDisabledItem(Me, New SelectedIndexEventArgs With {.Index = selectedIndex})
                    Return
                Else
                    Me._selectedIndex = Combo.SelectedIndex
                End If
            Else
                ' An XPComfoItem that is not a MultiSelectionControlComboItem has no checkbox
                ' behind it, so the selection is cleared to -1. Any other selected object unchecks
                ' every checkbox instead.
                If TypeOf (Combo.SelectedItem) Is XPComfoItem Then
                    Me._selectedIndex = -1
                    Me.Combo.SelectedIndex = Me._selectedIndex
                Else
                    For Each CheckBox As GraphicalCheckbox In Me.FlowLayoutPanel1.Controls
                        CheckBox.Checked = False
                    Next

                End If
            End If
        End If
        ' Copied by hand because, as noted above, the combo raises no binding notification for
        ' Text when its selection changes.
        Me.Text = Me.Combo.Text
        RaiseEvent SelectedIndexChanged(Me, e)
    End Sub

    Private Sub ChangeControlsVisibility()
        If Me.ShowBoth Then
            Me.Combo.Visible = True
            Me.FlowLayoutPanel1.Visible = True
        ElseIf Me.Combo.Items.Count > Me.MaximumItemCountToChangeToCombo Then
            Me.Combo.Visible = True
            Me.FlowLayoutPanel1.Visible = False
        Else
            Me.Combo.Visible = False
            Me.FlowLayoutPanel1.Visible = True
        End If
        ' The preferred height follows the visible child. A height of zero, as when nothing is
        ' laid out yet, falls back to the combo height so the control never collapses.
        Dim iNewHeight As Integer = Me.PreferredSize.Height
        If iNewHeight = 0 Then
            iNewHeight = Me.Combo.Height
        End If
        If Me.Height <> iNewHeight Then
            Me.Height = iNewHeight
        End If
    End Sub

    Protected Overrides Sub OnFontChanged(ByVal e As EventArgs) 'Font vererben
        MyBase.OnFontChanged(e)

        ' Actions for FontChanged
        For Each SubControl As Control In Me.Controls
            SubControl.Font = Me.Font
        Next
    End Sub

#Region "Modus im Multiselect - Leave nicht ausgelöst"

    Private Sub Combo_Leave(sender As Object, e As System.EventArgs) Handles Combo.Leave
        validateComboInput()
    End Sub

    Private Sub validateComboInput()
        ' Runs when focus leaves the combo. It turns free text into a real selection or clears the
        ' text.
        Dim cboText As String = Me.Combo.Text

        Dim cboSelectedText As String = String.Empty
        If Not (Me.Combo.SelectedItem Is Nothing) Then
            Try
                ' A selected object that is not a MultiSelectionControlComboItem makes the cast
                ' throw. cboSelectedText then stays empty and the text search below is used
                ' instead.
                cboSelectedText = DirectCast(Me.Combo.SelectedItem, MultiSelectionControlComboItem).Text
            Catch ex As Exception

            End Try

        End If

        If Not String.IsNullOrEmpty(cboText) Then
            If Not String.IsNullOrEmpty(cboSelectedText) Then
                ' When an item is already selected, the typed text is replaced by that item's
                ' exact text.
                Me.Combo.Text = cboSelectedText
            Else
                Dim selIndex As Integer = -1

                Dim iIndex As Integer = 0
                For Each coboItem In Me.Combo.Items
                    Try
                        Dim nchild As MultiSelectionControlComboItem = TryCast(coboItem, MultiSelectionControlComboItem)
                        If Not (nchild Is Nothing) Then
                            ' Matches the first item whose text contains the typed text, ignoring
                            ' case. Example: items "Rot" (disabled) and "Grau", typed "r". "Rot"
                            ' matches but raises TriedToSelectDisabledItem with index 0, then
                            ' "Grau" matches and index 1 is selected.
                            If nchild.Text.IndexOf(cboText, StringComparison.OrdinalIgnoreCase) >= 0 Then
                                If Not nchild.ItemEnabled Then
                                    RaiseEvent TriedToSelectDisabledItem(Me, New SelectedIndexEventArgs With {.Index = iIndex})
                                    ' Increments here because Continue For skips the shared
                                    ' increment at the end of the loop body.
                                    iIndex += 1
                                    Continue For
                                Else
                                    selIndex = iIndex
                                    Exit For
                                End If
                            End If
                        End If
                    Catch

                    End Try
                    iIndex += 1
                Next

                If selIndex >= 0 Then
                    Me.Combo.SelectedIndex = selIndex
                Else
                    ' When no enabled item contains the text, the input is discarded rather than
                    ' kept as free text.
                    Me.Combo.Text = Nothing
                End If

            End If
            Return
        End If
        ' Empty text clears the selection, so leaving an emptied combo deselects everything.
        Me.Combo.SelectedIndex = -1
        Return
    End Sub

#End Region

End Class
End Namespace
