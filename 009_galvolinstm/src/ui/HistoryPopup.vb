' Button that keeps a most-recently-used list of key/text pairs and shows them in a context menu.
' Choosing an entry raises HistoryClick with its key. The list is loaded from a per-user Akte.ini
' on construction and again whenever AndererPoolPath is set, and it is written back in Dispose. A
' single left click within 250 ms toggles the menu. Extra clicks inside that window raise
' DoUnteraktenDropDown instead, but only when EsGibtUnterakten is set. A 300 ms delay before
' clearing Pressed keeps the click that closed the menu from reopening it.
Imports galvolin.common.ramain

Namespace ui
Friend Class HistoryPopup
    Inherits galvolin.ui.SquareButton

    Friend Delegate Sub ClickEventHandler(ByVal Sender As Object, ByVal Value As String)

    Private _items As Object

    Friend Event EnabledChange()
    Friend Event MaxItemsChange()
    Friend Event HistoryClick As ClickEventHandler
    Friend Event OpenPopup(ByVal Sender As Object, ByVal e As PopupEventArgs)
    Friend Event DoUnteraktenDropDown()

    Private WithEvents _contextMenu As ContextMenuStrip
    Private WithEvents _toolTip As ToolTip

    Private Const defaultMaxItemCount As Short = 8
    Private _maxItemCount As Short
    Private _Enabled As Boolean = True
    Private _andererPoolPath As String = ""
    ''' <summary>
    ''' Each entry holds the key in Key and the display text in Value. Index 0 is the most recent
    ''' entry.
    ''' </summary>
    Private _history As Generic.List(Of Generic.KeyValuePair(Of String, String))
    Private _listIndex As Integer
    Private _unteraktenAnzeigen As Boolean = False
    Private _unteraktenColor As Color
    Private _click_timer As Timer
    Private _click_counter As Integer
    Private _unset_timer As Timer

    ''' <summary>
    ''' Holds the count read from the file at the last load, not the current list size.
    ''' </summary>
    Friend historyItemCount As Integer
    Private Const AktenMRUSection As String = "AktenMRU"
    Private Const ItemCountEntry As String = "ItemCount"

    ''' <summary>
    ''' Caps what is saved, independently of MaxItems.
    ''' </summary>
    Private Const MaxHistoryItems As Integer = 8

    Friend Sub New()
        MyBase.New()
        initCtrl()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Saves on every Dispose call, whatever the value of disposing.
        saveAktenHistoryItems()
        MyBase.Dispose(disposing)
    End Sub

    Private Sub itemsChanged()
        refreshMenuItems()
    End Sub

    Private Sub initCtrl()

        ' Not selectable and not validating, so clicking the button neither takes focus nor
        ' triggers validation of the focused control.
        Me.SetStyle(ControlStyles.Selectable, False)
        _contextMenu = New ContextMenuStrip
        _history = New Generic.List(Of Generic.KeyValuePair(Of String, String))

        _maxItemCount = defaultMaxItemCount
        _unteraktenColor = Color.FromArgb(107, 176, 167)

        _click_timer = New Timer
        _click_timer.Interval = 250

        AddHandler _click_timer.Tick, AddressOf click_timer_tick

        _unset_timer = New Timer
        _unset_timer.Interval = 300

        AddHandler _unset_timer.Tick, AddressOf unset_timer_tick

        AddHandler _contextMenu.Closed, AddressOf contextMenu_Closed

        Me.Type = galvolin.ui.SquareButtonType.Ellipse
        Me.BackColor = Color.White
        Me.CausesValidation = False

        _toolTip = New ToolTip
        _toolTip.SetToolTip(Me, "Aktennummern Verlauf")
        _toolTip.Active = True

        If Not Me.DesignMode Then
            loadAktenHistoryItems()
        End If
    End Sub

    Public Sub OpenHistoryPopup()
        If _history.Count = 0 Then Return

        Me.Pressed = True
        ' OpenPopup is raised before the menu is rebuilt and shown. The menu appears centred
        ' horizontally just below the button.
        RaiseEvent OpenPopup(Me, New PopupEventArgs(Me, _contextMenu, True, New Size(20, 0)))
        refreshMenuItems()
        _contextMenu.Show(Me, Me.Width \ 2, Me.Height + 1)
        Me.Refresh()
    End Sub

    Friend Sub PushItem(ByVal strItemText As String, ByVal strItemKey As String)
        ' An existing entry with the same key is removed so it moves to the top. Entries with an
        ' empty key are never deduplicated. The loop exits right after Remove, so the enumerator
        ' is not advanced over the changed list.
        If strItemKey.Length > 0 Then
            For Each kvp As Generic.KeyValuePair(Of String, String) In _history
                If kvp.Key = strItemKey Then
                    _history.Remove(kvp)
                    Exit For
                End If
            Next
        End If

        _history.Insert(0, New Generic.KeyValuePair(Of String, String)(strItemKey, strItemText))
        _listIndex = 0

        ' This trims from the oldest end. With a maximum of 8 and 8 entries, a new push makes 9
        ' and the last entry is dropped. Lowering MaxItems only takes effect on the next push.
        While _history.Count > _maxItemCount
            _history.RemoveAt(_history.Count - 1)
        End While

        Me.Refresh()
    End Sub

    Friend WriteOnly Property AndererPoolPath() As String
        Set(value As String)
            _andererPoolPath = value
            loadAktenHistoryItems()
        End Set
    End Property

    Private Sub refreshMenuItems()
        Dim contextMenuItem As ToolStripMenuItem

        _contextMenu.Items.Clear()

        For i As Integer = 0 To _history.Count - 1
            contextMenuItem = New ToolStripMenuItem

            ' Entries are numbered from 1. Each "&" is doubled so it shows literally instead of
            ' marking a mnemonic.
            contextMenuItem.Text = (i + 1).ToString & "  " & _history(i).Value.Replace("&", "&&")
            contextMenuItem.Tag = _history(i).Key
            ' The menu is rebuilt from scratch each time. History entry i sits at menu index i,
            ' before the separator and the clear entry, which is what onContextMenuItemClick
            ' relies on.
            contextMenuItem.Checked = (_listIndex = i)

            AddHandler contextMenuItem.Click, AddressOf onContextMenuItemClick

            _contextMenu.Items.Add(contextMenuItem)
        Next

        _contextMenu.Items.Add(New ToolStripSeparator)
        contextMenuItem = New ToolStripMenuItem
        contextMenuItem.Text = "Verlauf löschen"
        AddHandler contextMenuItem.Click, AddressOf onContextMenuVerlaufLöschenClick
        _contextMenu.Items.Add(contextMenuItem)

        Me.Refresh()
    End Sub

    ' index der history liste
    Private Sub onContextMenuItemClick(sender As Object, e As System.EventArgs)
        Dim idx As Integer

        ' The menu position equals the history index because refreshMenuItems adds the entries
        ' first and in order.
        idx = _contextMenu.Items.IndexOf(sender)
        Me.ListIndex = idx

        onHistoryItemClick(idx)
    End Sub

    Private Sub onContextMenuVerlaufLöschenClick(sender As Object, e As System.EventArgs)
        _history.Clear()
        refreshMenuItems()
    End Sub

    Friend Sub RemoveItem(ByVal Index As Integer)
        _history.RemoveAt(Index)
    End Sub

    Friend Property ListIndex() As Integer
        Get
            Return _listIndex
        End Get
        Set(ByVal value As Integer)
            ' Values at or beyond the entry count are ignored.
            If value < _history.Count Then
                _listIndex = value
                refreshMenuItems()
            End If
        End Set
    End Property

    Friend Function ItemKey(ByVal Index As Integer) As String
        Return _history(Index).Key
    End Function

    Friend Property MaxItems() As Short
        Get
            Return _maxItemCount
        End Get
        Set(ByVal Value As Short)
            _maxItemCount = Value
            RaiseEvent MaxItemsChange()
        End Set
    End Property

    Friend WriteOnly Property EsGibtUnterakten() As Boolean
        Set(ByVal Value As Boolean)
            _unteraktenAnzeigen = Value
            ' Besides recoloring the button, the flag decides whether multiple clicks raise
            ' DoUnteraktenDropDown.
            If Value = True Then
                Me.ForeColor = _unteraktenColor
            Else
                Me.ForeColor = Color.Black
            End If
        End Set
    End Property

    <System.ComponentModel.DefaultValue(True)>
    Public Shadows Property Enabled() As Boolean
        Get
            Return _Enabled
        End Get
        Set(ByVal Value As Boolean)
            ' Only real changes are applied, so EnabledChange fires once per change.
            If _Enabled <> Value Then
                _Enabled = Value
                MyBase.Enabled = _Enabled
                Me.Refresh()
                RaiseEvent EnabledChange()
            End If
        End Set
    End Property

    Private Sub onHistoryItemClick(ByVal Index As Integer)
        RaiseEvent HistoryClick(Me, Me.ItemKey(Index))
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)

        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' The first left press starts the 250 ms window with a counter of 0. Each further
            ' press inside the window increments the counter, so one click yields 0 and a double
            ' click yields 1.
            If _click_timer.Enabled Then
                _click_counter += 1
            Else
                _click_counter = 0
                _click_timer.Enabled = True
            End If
        End If

        MyBase.OnMouseDown(e)
    End Sub

    Private Sub click_timer_tick(ByVal sender As Object, ByVal e As System.EventArgs)
        _click_timer.Enabled = False

        ' With a single click, the menu opens if the button is not pressed and closes if it is.
        ' Closing the menu starts the 300 ms unset timer. A click on the button that closes the
        ' menu therefore still sees Pressed set when its 250 ms tick fires, and so it does not
        ' reopen the menu.
        If _click_counter = 0 Then
            If Not Me.Pressed Then
                Me.OpenHistoryPopup()
            Else
                _contextMenu.Close()
            End If
        ElseIf _unteraktenAnzeigen AndAlso Not Me.Pressed Then
            RaiseEvent DoUnteraktenDropDown()
        End If
    End Sub

    Protected Sub contextMenu_Closed(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripDropDownClosedEventArgs)
        Dim reason As ToolStripDropDownCloseReason

        reason = e.CloseReason

        Me.UnsetPressed()

    End Sub

    Friend Sub UnsetPressed()
        ' Pressed is cleared after a delay, not at once.
        _unset_timer.Enabled = True
    End Sub

    Private Sub unset_timer_tick(ByVal sender As Object, ByVal e As System.EventArgs)
        _unset_timer.Enabled = False
        Me.Pressed = False
        Me.Refresh()
    End Sub
    Private Function akteIni() As String
        Try
            ' There are three cases. With no other pool, the path is under the normal pool path. A
            ' path starting with the data path (ignoring case) is used as given. Any other path is
            ' treated as relative to the data path. Any exception yields Nothing.
            If String.IsNullOrEmpty(_andererPoolPath) Then
                Return RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) & "Benutzer\" & RARuntime.Instance.RABenutzer.lNummer & "\Akte.ini"
            End If
            If (_andererPoolPath.ToLower).StartsWith(RARuntime.Instance.RAPlatz.sDatPath.ToLower) Then
                Return IO.Path.Combine(_andererPoolPath, "Benutzer\" & RARuntime.Instance.RABenutzer.lNummer & "\Akte.ini")
            End If
            Return IO.Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, _andererPoolPath) & "\Benutzer\" & RARuntime.Instance.RABenutzer.lNummer & "\Akte.ini"
        Catch ex As Exception
            ' deliberately
            Return Nothing
        End Try
    End Function

    Private Sub loadAktenHistoryItems()
        Dim strKey As String
        Dim strText As String
        Dim i As Integer

        Dim akte As clsAkte

        _history.Clear()

        Me.historyItemCount = RARuntime.Instance.RAGetProfileInteger(AktenMRUSection, ItemCountEntry, 0, akteIni)

        Dim oRoutinen As New clsAktenroutinen

        ' Counting down from the stored count means Key1 is pushed last and ends at index 0, which
        ' matches the order saveAktenHistoryItems writes.
        For i = Me.historyItemCount To 1 Step -1
            Try
                strKey = RARuntime.Instance.RAGetProfile(AktenMRUSection, "Key" & i.ToString, "", akteIni)
                strText = RARuntime.Instance.RAGetProfile(AktenMRUSection, "Text" & i.ToString, "", akteIni)

                ' Entries with text are added only when there is no trust relation or the current
                ' user has Aktendaten permission. Entries without text use the key as their text.
                ' A failure on one entry skips just that entry.
                If strKey.Length > 0 Then
                    If strText.Length > 0 Then
                        akte = New clsAkte
                        akte.sAktennummer = strKey
                        If akte.sAktennummer <> "" Then
                            oRoutinen.VertrauensstellungenPruefen(akte)
                            If Not akte.Vertrauensstellung.Vorhanden OrElse akte.Vertrauensstellung.BerechtigungenAktuellerBenutzer.Aktendaten Then
                                PushItem(strText, strKey)
                                'Vorsorge, falls eine Vertrauensstellung existiert aber der Benutzer keine Berechtigung besitzt
                            End If
                        End If
                    Else
                        PushItem(strKey, strKey)
                    End If
                End If
            Catch ex As Exception

            End Try
        Next i

    End Sub

    Private Sub saveAktenHistoryItems()
        Dim i As Integer
        Dim intItemCount As Integer

        intItemCount = _history.Count

        'alle eintrage in der akte.ini durch ganz weglöschen
        RARuntime.Instance.RAPutProfile(AktenMRUSection, Nothing, Nothing, akteIni)

        If intItemCount > 0 Then
            ' At most MaxHistoryItems entries are written, from the top. ItemCount is written only
            ' when the list is non-empty, so an empty history leaves the section cleared and a
            ' later load reads the default 0.
            If intItemCount > MaxHistoryItems Then
                intItemCount = MaxHistoryItems
            End If

            For i = 1 To intItemCount
                Try
                    RARuntime.Instance.RAPutProfile(AktenMRUSection, "Key" & i, _history(i - 1).Key, akteIni)
                    RARuntime.Instance.RAPutProfile(AktenMRUSection, "Text" & i, _history(i - 1).Value, akteIni)
                Catch ex As Exception

                End Try
            Next

            RARuntime.Instance.RAPutProfileInteger(AktenMRUSection, ItemCountEntry, intItemCount, akteIni)
        End If
    End Sub

End Class
End Namespace
