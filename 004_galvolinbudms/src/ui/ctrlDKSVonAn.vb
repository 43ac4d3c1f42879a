' Combines a combo box for the key with two toggle controls, one for direction and one for Weg,
' and keeps a single working value object that all three edit. A user action in the combo or a
' toggle builds a candidate CDKSVonAnValue. autoCorrectAssigment then decides whether the whole
' candidate is taken or only the changed part is merged into the old value. setInternalData pushes
' the result to the toggles and to an external copy, refreshState re-selects the combo row, and
' then an event is raised. A legacy and a V2 AbsenderEmpfaenger object can push keys in through
' their click events, and only V2 receives the chosen key back. A re-entrancy counter,
' _iOnInternalRefresh, stops code-driven changes from being treated as user input.
Imports galvolin.bu.dms.Data
Imports galvolin.common.contracts
Imports galvolin.ui
Imports galvolin.stm

Namespace ui
''' <summary>
'''Custom Control für die Schreibweise Absender Empfänger 
''' </summary>
Partial Public Class ctrlDKSVonAn

    ''' <summary>
    ''' Each event is raised only after the change has been applied to the working value and the
    ''' combo has been refreshed. DKSKeyClick fires only for selection changes that happen while no
    ''' internal refresh is running.
    ''' </summary>
    Public Event DKSKeyClick(ByVal sender As Object, ByVal e As EventArgs)
    Public Event DKSDirectionClick(ByVal sender As Object, ByVal e As EventArgs)
    Public Event DKSWegClick(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' Assigning this hooks the WithEvents field, so its ClickAbsenderEmpfaenger event pulls the
    ''' selected key into this control; nothing is ever written back to this object.
    ''' </summary>
    Public Property TheAbsenderEmpfaenger() As AbsenderEmpfaenger
        Get
            Return _theAbsenderEmpfaenger
        End Get
        Set(ByVal value As AbsenderEmpfaenger)
            _theAbsenderEmpfaenger = value
        End Set
    End Property

    ''' <summary>
    ''' The V2 source is two-way: its click event pulls a key in, and syncDataToAbsenderEmpfaenger
    ''' writes the combo's chosen key back to TheSelectedBetDKSKey.
    ''' </summary>
    Public Property TheAbsenderEmpfaengerV2() As AbsenderEmpfaengerV2
        Get
            Return _theAbsenderEmpfaengerV2
        End Get
        Set(ByVal value As AbsenderEmpfaengerV2)
            _theAbsenderEmpfaengerV2 = value
        End Set
    End Property


    ''' <summary>
    ''' initInternalData runs before InitializeComponent, so its defaults do not overwrite property
    ''' values the designer sets. initControl runs last and only then sets _bControlInitDone, which
    ''' keeps refreshState and OnResize idle during designer setup.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        initInternalData()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        initControl()
    End Sub
    Private _bControlInitDone As Boolean
    ''' <summary>
    ''' _oValue is the working value. _oValue4Extern is the copy handed out by TheDKSValueObject,
    ''' and its PropertyChanged event feeds outside edits back into the working value.
    ''' </summary>
    Private _oValue As New CDKSVonAnValue
    Private WithEvents _oValue4Extern As New CDKSVonAnValue
    Private _bNoWegSupport As Boolean
    ''' <summary>
    ''' Counter rather than flag: greater than zero means the current change comes from code, so
    ''' event handlers return early; nested increments and decrements must stay balanced.
    ''' </summary>
    Private _iOnInternalRefresh As Integer
    ''' <summary>
    ''' Last index handled by SelectedIndexChanged; refreshState writes it before each SelectedIndex
    ''' assignment, so those assignments are not mistaken for user picks.
    ''' </summary>
    Private _lLastSelectedIndex As Integer
    Private _bNoDirectionSupport As Boolean
    Private _leftCmbPos As Integer
    Private _bSyncWidthToHeight As Boolean
    ''' <summary>
    ''' Set while an enableChanged call is queued through BeginInvoke, so repeated EnabledChanged
    ''' events queue at most one call.
    ''' </summary>
    Private _bOnBeginInvoke As Boolean = False
    '----
    Const C_HEIGHT_MARGIN = 6


#Region "--- API END USER ---"
    '  ---------> see -------   NICHT ENTSORGEN/LÖSCHEN ------- 
    <Obsolete("Nicht mehr unterstützt und korrekt, bitte siehe TheDKSValueObject.TheValue...!"),
        System.ComponentModel.Browsable(False)>
    Public Property TheDKSKeyEx() As String
        Get
            ' The setter takes the same path as TheDKSValueObject: the string goes through
            ' setInternalData, then refreshState re-selects the combo.
            Return TheValueObject.TheValue
        End Get
        Set(ByVal Value As String)
            setInternalData(Value)
            refreshState()
        End Set
    End Property
    '  ---------> see -------   NICHT ENTSORGEN/LÖSCHEN ------- 
    <Obsolete("Nicht mehr unterstützt und korrekt, bitte siehe TheDKSValueObject.TheKuerzel.TheValue...!"),
    System.ComponentModel.Browsable(False)>
    Public ReadOnly Property TheDKSKey() As String
        Get
            Return TheValueObject.TheKuerzel.TheValue
        End Get

    End Property
    '  ---------> see -------   NICHT ENTSORGEN/LÖSCHEN ------- 
    <Obsolete("Nicht mehr unterstützt und korrekt, bitte siehe TheDKSValueObject.TheRichtung.TheValue...!"),
    System.ComponentModel.Browsable(False)>
    Public ReadOnly Property TheDKSDirection() As String
        Get
            Return TheValueObject.TheRichtung.TheStoringValue
        End Get
    End Property

    ''' <summary>
    ''' ACHTUNG: ItemHeight bzw. Size.Height Change führt zu letztlich zu OnResize aller Controls ...!
    ''' </summary>
    <System.ComponentModel.DefaultValue(15)>
    Public Property ItemHeight() As Integer
        Get
            Return cmbDKSVonAn.ItemHeight
        End Get
        Set(ByVal value As Integer)

            ' Changes coming from InitializeComponent, as reported by Tools.ShortCallerName, are
            ' ignored. Otherwise the control's height follows the combo's resulting height, which
            ' triggers OnResize and a full relayout.
            If Not Tools.ShortCallerName() = "InitializeComponent" Then
                If value <> cmbDKSVonAn.ItemHeight Then
                    cmbDKSVonAn.ItemHeight = value
                    Me.Height = cmbDKSVonAn.Size.Height
                End If
            End If

        End Set
    End Property


    ''' <summary>
    ''' Support of Richtung = NICHT_GESETZT...
    ''' </summary>
    <System.ComponentModel.DefaultValue(False)>
    Public Property NODirectionSupport() As Boolean
        Get
            Return _bNoDirectionSupport
        End Get
        Set(ByVal Value As Boolean)
            _bNoDirectionSupport = Value
            ' Relayout hands the hidden toggle's width over to the combo, or takes it back.
            positioniereControls()
        End Set
    End Property

    ''' <summary>
    ''' Support von NON KEY
    '''   '/'  KEINE Protokollierung unerwünsch
    ''' | -> unnötig  KEINE Protokollierung mit und ohne Bedeutung
    ''' \'  Protokollierung erwünsch
    ''' </summary>
    <System.ComponentModel.DefaultValue(False)>
    Public Property NOWegSupport() As Boolean
        Get
            Return _bNoWegSupport
        End Get
        Set(ByVal Value As Boolean)
            _bNoWegSupport = Value
            ' With NOWegSupport True, the Weg toggle is hidden and takes no width in
            ' positioniereControls.
            positioniereControls()
        End Set
    End Property


    Public Property BorderColor() As Color
        Get
            Return cmbDKSVonAn.BorderColor
        End Get
        Set(ByVal value As Color)
            ' The same colour goes to the combo and both toggles, and each is invalidated, so all
            ' borders repaint together.
            cmbDKSVonAn.BorderColor = value
            cmbDKSVonAn.Invalidate()
            CtrlDKSDirectionTGL1.TheBorderColor = value
            CtrlDKSDirectionTGL1.Invalidate()
            CtrlDKSWegTGL1.TheBorderColor = value
            CtrlDKSWegTGL1.Invalidate()
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Immer zulässig und Arbeitserleichterung 'User'
    ''' </summary>
    ''' <remarks>
    ''' Wie bei "IDEA":
    ''' Arbeitserleichterung, die flexibel benutzt werden kann...
    ''' </remarks>
    Public Property DKSDirectionLock() As Boolean
        Get
            Return CtrlDKSDirectionTGL1.LockUserInput
        End Get
        Set(ByVal value As Boolean)
            ' Only the direction toggle's user input is locked; the value can still change through
            ' code or through combo selection.
            CtrlDKSDirectionTGL1.LockUserInput = value
        End Set
    End Property

    ''' <summary>
    ''' Im WF06: NICHT setzen!... /// #if NICHT Kompatibel...### ...
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    Public Property TheDKSValueObject() As CDKSVonAnValue
        Get
            ' Returns the external copy, not the working object, so a caller's edits arrive only
            ' through _oValue4Extern_PropertyChanged. The setter keeps only value.TheValue, not
            ' the object passed in.
            Return TheValue4Extern
        End Get
        Set(ByVal value As CDKSVonAnValue)
            setInternalData(value.TheValue)
            ' Kein weiterreichen der Daten... 
            refreshState()
        End Set
    End Property

    <System.ComponentModel.DefaultValue(True)>
    Public Property SyncWidthToHeight() As Boolean
        Get
            Return _bSyncWidthToHeight
        End Get
        Set(ByVal value As Boolean)
            _bSyncWidthToHeight = value
            positioniereControls()
        End Set
    End Property

    <System.ComponentModel.DefaultValue(False)>
    Public Property DoNotCallDoEvents As Boolean = False

    ''' <summary>
    ''' Lets pending window messages, such as repaints, run after a refresh unless DoNotCallDoEvents
    ''' is set.
    ''' </summary>
    Private Sub ggfDoEvents()
        '15.02.2022   Nur erforderlich für bestimmte Fälle...!
        If Not DoNotCallDoEvents Then
            Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Takes the same route as a click on an AbsenderEmpfaenger object, for callers that hold a key
    ''' but no such object.
    ''' </summary>
    Public Sub manualSync(ByVal sBetDKSKey As String, ByVal ioModi As EingangAusgangModi
                          )
        ' Aufruf eines Sync's von außen...    :-( !!!
        Call syncDataFromAbsenderEmpfaenger(sBetDKSKey, ioModi)
    End Sub

#End Region '  --- API END USER ---

#Region "----  IMPL CONTROL  ----"
    ''' <summary>
    ''' Resets all state before the designer runs. The Weg toggle starts hidden because
    ''' _bNoWegSupport is True here, and toggle widths start synced to height.
    ''' </summary>
    Private Sub initInternalData()
        _bControlInitDone = False
        _theAbsenderEmpfaenger = Nothing
        _theAbsenderEmpfaengerV2 = Nothing
        _oValue = New CDKSVonAnValue
        _bNoDirectionSupport = False
        _leftCmbPos = -4711
        _lLastSelectedIndex = -1
        'Das default... bitte nicht ändern...
        _bNoWegSupport = True

        _bSyncWidthToHeight = True
    End Sub
    ''' <summary>
    ''' The combo is configured as a drop-down list with an edit button and Ziffernwahl, its mask is
    ''' loaded, and the layout is applied. Only after that is init marked done, which enables
    ''' refreshState and OnResize.
    ''' </summary>
    Private Sub initControl()
        With cmbDKSVonAn
            .DropDownStyle = ComboBoxStyle.DropDownList
            .ColorShape = ComfoBoxColorShape.Bounce
            .ShowEditButton = True
            .Width = Me.Width - .Left
            .FilterType = ComfoBoxFilterType.SurpriseMeBaby
            .Ziffernwahl = True
            Call setDKSMaske()
        End With
        positioniereControls()
        _bControlInitDone = True

    End Sub

    ''' <summary>
    ''' Order matters. The working value is set from the string first, so that TheWeg and
    ''' TheRichtung reflect it before they go to the toggles. Last, the external copy takes over the
    ''' whole value. The combo selection is not touched here, so callers follow this with
    ''' refreshState.
    ''' </summary>
    Private Sub setInternalData(ByVal sNewValue As String)
        TheValueObject.TheValue = sNewValue
        CtrlDKSWegTGL1.TheDKSValueObject = TheValueObject.TheWeg
        CtrlDKSDirectionTGL1.TheDKSValueObject = TheValueObject.TheRichtung

        _oValue4Extern.setValue(TheValueObject)
    End Sub

    Private Sub refreshState()
        ' Before init, the combo holds no mask data to search, and during a refresh a nested call
        ' would recurse through the SelectedIndexChanged handlers.
        If Not _bControlInitDone Then Exit Sub
        If _iOnInternalRefresh > 0 Then Exit Sub
        Try
            _iOnInternalRefresh += 1
            ' Finds the row whose first column matches the Kuerzel display text. The selection is
            ' cleared first and then set, so the combo is re-selected even if the index is
            ' unchanged. Both assignments record the index beforehand, so SelectedIndexChanged
            ' ignores them.
            Dim iFound As Integer = cmbDKSVonAn.FindStringCol(0, TheDKSValueObject.TheKuerzel.TheDisplayValue, 0)
            _lLastSelectedIndex = -1
            cmbDKSVonAn.SelectedIndex = -1

            _lLastSelectedIndex = iFound
            cmbDKSVonAn.SelectedIndex = iFound
            ' The combo is disabled whenever Richtung is RichtungUnbestimmt; this raises
            ' cmbDKSVonAn_EnabledChanged, which may move focus away.
            cmbDKSVonAn.Enabled = Not TheDKSValueObject.TheRichtung.TheValue = EingangAusgangModi.RichtungUnbestimmt
            ggfDoEvents()

        Catch ex As Exception
            Tools.ErrorMessage(ex, True)
        Finally
            ' Decrementing in Finally keeps the counter balanced even when an error has been
            ' reported.
            _iOnInternalRefresh -= 1
        End Try
    End Sub

    ''' <summary>
    ''' Example with Height 20, SyncWidthToHeight True, Width 200 and both toggles shown. Each
    ''' toggle is 40 wide. Weg goes at 0 and direction at 39, sharing one pixel of border. The combo
    ''' then gets Left 78+7=85 and Width 122-7=115. With both toggles hidden, the combo fills the
    ''' full width with no gap.
    ''' </summary>
    Private Sub positioniereControls()
        ' Height is set first because getDefaultWidth reads Me.Height.
        Me.Height = cmbDKSVonAn.Size.Height
        With CtrlDKSDirectionTGL1
            .Height = cmbDKSVonAn.Size.Height
            .Width = getDefaultWidth()
        End With
        With CtrlDKSWegTGL1
            .Height = CtrlDKSDirectionTGL1.Height
            .Width = getDefaultWidth()
        End With
        Dim iMarginStart As Integer = 0
        Dim iWidth As Integer = Me.Width
        If Not NOWegSupport Then
            CtrlDKSWegTGL1.Left = iMarginStart
            iMarginStart += CtrlDKSWegTGL1.Width - 1
            iWidth -= CtrlDKSWegTGL1.Width - 1
        End If
        CtrlDKSWegTGL1.Visible = Not NOWegSupport

        If Not NODirectionSupport Then
            CtrlDKSDirectionTGL1.Left = iMarginStart
            iMarginStart += CtrlDKSDirectionTGL1.Width - 1
            iWidth -= CtrlDKSDirectionTGL1.Width - 1
        End If

        CtrlDKSDirectionTGL1.Visible = Not NODirectionSupport

        Dim iSepBox As Integer = 7
        If iMarginStart = 0 Then iSepBox = 0
        cmbDKSVonAn.Left = iMarginStart + iSepBox
        cmbDKSVonAn.Width = iWidth - iSepBox
        cmbDKSVonAn.Invalidate()
    End Sub

    ''' <summary>
    ''' Bestimme default Width aller halbtransparenten Controls Direciton und Weg Control
    ''' </summary>
    ''' <returns>default Width von Direction und Weg</returns>
    Protected Function getDefaultWidth() As Integer
        ' Synced: a height of 21 gives a toggle width of 42. Not synced: a width of 190 gives
        ' CInt(28.5+0.5)=29.
        If SyncWidthToHeight Then
            Return 2 * Me.Height
        End If
        Return CInt(0.15 * Me.Width + 0.5)
    End Function


    ''' <summary>
    ''' IF Change, ONLY IF Eingang_Ausgang <> 0, ELSE DO NOTHING...
    ''' </summary>
    ''' <param name="sBetDKSKey"></param>
    ''' <param name="ioModi"></param>
    ''' <remarks></remarks>
    Private Sub syncDataFromAbsenderEmpfaenger(ByVal sBetDKSKey As String,
                                               ByVal ioModi As EingangAusgangModi
                                               )

        Try
            ' The participant key is mapped to a DKS key and combined with the current Weg and
            ' Richtung. If the mapped key yields no Kuerzel, the current value stays untouched.
            Dim sBetDKSKey4DKS As String = DKSVonAnBeteiligtenArtMAP.BetKey2DKSKey(sBetDKSKey)
            Dim oCDDKSInternCache As CDKSVonAnValue = _
                New CDKSVonAnValue(TheValueObject.TheWeg.TheValue,
                                   TheValueObject.TheRichtung.TheValue,
                                   sBetDKSKey4DKS
                                  )
            If oCDDKSInternCache.TheKuerzel.isNone Then
                'Unerwarteter Fall an Vorkommen... 
                Return
            End If
            Call setInternalData(oCDDKSInternCache.TheValue)
            refreshState()
        Catch ex As Exception
            ' use central Message Box!
            Tools.ErrorMessage(ex, True)
        End Try
    End Sub

#End Region

    
    ''' <summary>
    ''' Only the V2 object is written, and only when a Kuerzel is set. The key is built with
    ''' RABeteiligtenArt.Unknown and EnumAktentyp.Akte. The raised counter makes refreshState return
    ''' early for anything this assignment triggers.
    ''' </summary>
    Protected Sub syncDataToAbsenderEmpfaenger()
        If _iOnInternalRefresh > 0 Then Exit Sub

        _iOnInternalRefresh += 1
        Try
            If _theAbsenderEmpfaengerV2 IsNot Nothing Then
                If Not TheDKSValueObject.TheKuerzel.isNone Then
                    _theAbsenderEmpfaengerV2.TheSelectedBetDKSKey = _
                        DKSVonAnBeteiligtenArtMAP.makeBeteiligtenDKSKey(
                        RABeteiligtenArt.Unknown, TheDKSValueObject.TheKuerzel.TheValue,
                        clsAkte.EnumAktentyp.Akte)
                End If
            End If
        Catch ex As Exception
            Tools.ErrorMessage(ex, True)
        End Try

        _iOnInternalRefresh -= 1
    End Sub

    ''' <summary>
    ''' Reloads the key mask and its data from the shared DKSVonAnBeteiligtenArtMAP; this is called
    ''' on init, on Enter and after a canceled edit.
    ''' </summary>
    Private Sub setDKSMaske()
        cmbDKSVonAn.Maske = XPMasken.MASCARA_TEXT_KEY_TAB
        cmbDKSVonAn.MaskenDaten = DKSVonAnBeteiligtenArtMAP.TheDKSKeyMaskenData
        cmbDKSVonAn.ErsterEintragLeer = False
    End Sub

    ''' <summary>
    ''' The drop-down opens through the timer, so it happens after focus handling finishes; the tick
    ''' opens it only if the combo still has focus and is closed.
    ''' </summary>
    Private Sub droppedDown()
        tmrDropDown.Enabled = True
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)

        MyBase.OnLoad(e)
    End Sub

    Protected Overrides Sub OnResize(e As EventArgs)
        ' Static guard: positioniereControls sets Me.Height, which can raise OnResize again while
        ' the first call is still running.
        Static bInOnResize As Boolean = False

        MyBase.OnResize(e)
        If Not _bControlInitDone Then Exit Sub
        If bInOnResize Then Exit Sub
        bInOnResize = True
        positioniereControls()
        bInOnResize = False
    End Sub
    Protected Overrides Sub OnBackColorChanged(ByVal e As EventArgs)
        MyBase.OnBackColorChanged(e)
        Try
            ' A transparent back colour is not passed on, so the combo keeps its own background.
            If Me.BackColor = Color.Transparent Then
            Else
                cmbDKSVonAn.BackColor = Me.BackColor
            End If
        Catch
        End Try
    End Sub
    Protected Overrides Sub OnForeColorChanged(ByVal e As EventArgs)
        MyBase.OnForeColorChanged(e)
        Try
            cmbDKSVonAn.ForeColor = Me.ForeColor
        Catch
        End Try
    End Sub
    Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
        MyBase.OnEnabledChanged(e)

        ' Disabling the whole control also disables the combo. Re-enabling it turns the combo on
        ' even if Richtung is RichtungUnbestimmt, until the next refreshState.
        cmbDKSVonAn.Enabled = Me.Enabled
    End Sub

#Region "AbsenderEmpfaenger OBSOLETE ..."
    Private WithEvents _theAbsenderEmpfaenger As AbsenderEmpfaenger

#End Region

#Region "New AbsenderEmpfaenger V2"
    Private WithEvents _theAbsenderEmpfaengerV2 As AbsenderEmpfaengerV2
#End Region

#Region "New CDKSKey transactor ..."
    Private ReadOnly Property TheValueObject() As CDKSVonAnValue
        Get
            Return _oValue
        End Get
    End Property

    Private ReadOnly Property TheValue4Extern() As CDKSVonAnValue
        Get
            Return _oValue4Extern
        End Get
    End Property

#End Region '"New CDKSKey transactor ..."

    ''' <summary>
    ''' After a canceled edit the mask is reloaded. refreshState runs in Finally after the counter
    ''' drops, so the current value is re-selected even if reloading failed.
    ''' </summary>
    Private Sub cmbDKSVonAn_EditCanceled(ByVal sender As Object, ByVal e As EventArgs) Handles cmbDKSVonAn.EditCanceled
        If _iOnInternalRefresh > 0 Then Exit Sub
        Try
            _iOnInternalRefresh += 1
            If _bControlInitDone Then
                setDKSMaske()
            End If
        Catch
        Finally
            _iOnInternalRefresh -= 1
            Call refreshState()
        End Try

    End Sub
    Private Sub cmbDKSVonAn_EditClick(ByVal sender As Object, ByVal e As galvolin.ui.EditClickEventArgs) Handles cmbDKSVonAn.EditClick
    End Sub
    ''' <summary>
    ''' On entry the mask is reloaded and the current value re-selected, focus is forced onto the
    ''' combo, and a deferred drop-down is scheduled.
    ''' </summary>
    Private Sub cmbDKSVonAn_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles cmbDKSVonAn.Enter
        setDKSMaske()
        refreshState()
        If Not cmbDKSVonAn.Focused Then cmbDKSVonAn.Focus()
        droppedDown()

    End Sub
    Private Sub cmbDKSVonAn_Loaded(ByVal sender As Object, ByVal e As EventArgs) Handles cmbDKSVonAn.Loaded
        If _iOnInternalRefresh > 0 Then Exit Sub
        Try
            _iOnInternalRefresh += 1
            If _bControlInitDone Then
                ' The combo's changed mask data is handed to the shared map, and the combo then
                ' reads the map's data back.
                DKSVonAnBeteiligtenArtMAP.externMaskeHasChanged(cmbDKSVonAn.getMaskenDaten)
                cmbDKSVonAn.MaskenDaten = DKSVonAnBeteiligtenArtMAP.TheDKSKeyMaskenData
            End If
        Catch
        Finally
            _iOnInternalRefresh -= 1
            refreshState()
        End Try
    End Sub
    Private Sub cmbDKSVonAn_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) _
            Handles cmbDKSVonAn.SelectedIndexChanged

        ' Ignored during any internal refresh, and when the index equals the last one handled;
        ' this covers both refreshState's assignments and repeated events.
        If Not _iOnInternalRefresh <= 0 OrElse _lLastSelectedIndex = cmbDKSVonAn.SelectedIndex Then Exit Sub

        ' eine Ebene höher...
        Try
            _lLastSelectedIndex = cmbDKSVonAn.SelectedIndex
            ' The candidate uses the current Weg, NichtBestimmt as direction and the selected row
            ' text. If autoCorrectAssigment returns True, the whole candidate is taken. Otherwise
            ' the old value is kept and only its Kuerzel is replaced.
            Dim oCDKSVonAnInternCache = New CDKSVonAnValue(TheValueObject.TheWeg.TheValue,
                                                           EingangAusgangModi.NichtBestimmt,
                                                           cmbDKSVonAn.SelectedItem.ToString())
            ' See to that the new TheKuerzel will be mapped (automatic)...
            Dim oOldCache = New CDKSVonAnValue(TheValueObject)
            If oCDKSVonAnInternCache.autoCorrectAssigment() Then
                ' Der neu zugeordnete Kuerzel passt zum bisher nicht zu Verfügung gestanden Weg / Richtung...!
                Call setInternalData(oCDKSVonAnInternCache.TheValue)
            Else
                ' Draufbleiben...   kein Update...
                oOldCache.TheKuerzel = oCDKSVonAnInternCache.TheKuerzel
                Call setInternalData(oOldCache.TheValue)
            End If
            refreshState()
            RaiseEvent DKSKeyClick(Me, New EventArgs)

            '' 10.11.2008
            ' im Zuge der SubTypen im Beteiligtenmanagement ist unklar welcher Beteiligte genau gemeint ist.
            ' es wird nunmehr direkt die DKS zurück gegeben, die durch die DKSCombobox bestimmt wurde...

            syncDataToAbsenderEmpfaenger()
        Catch ex As Exception
            ' use central Message Box!
            Tools.ErrorMessage(ex, True)
        End Try
    End Sub
    Private Sub cmbDKSVonAn_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles cmbDKSVonAn.Validated
        refreshState()
    End Sub
    Private Sub cmbDKSVonAn_Resize(sender As Object, e As EventArgs) Handles cmbDKSVonAn.Resize
        If Me.Height <> cmbDKSVonAn.Size.Height Then
            OnResize(e)
        End If
    End Sub
    Private Sub CtrlDKSDirectionTGL1_DKSDirectionClick(ByVal sender As Object, ByVal e As EventArgs) _
            Handles CtrlDKSDirectionTGL1.DKSDirectionClick
        If _iOnInternalRefresh > 0 Then Exit Sub
        Try
            ' Same merge as for a combo pick, but the candidate carries the toggle's direction and
            ' an empty Kuerzel; on False only the Richtung is merged into the old value.
            Dim oCDKSVonAnInternCache = New CDKSVonAnValue(TheValueObject.TheWeg.TheValue,
                                                           CtrlDKSDirectionTGL1.TheDKSRichtung,
                                                           String.Empty)
            ' See to that the new TheKuerzel will be mapped (automatic)...
            Dim oOldCache = New CDKSVonAnValue(TheValueObject)

            If oCDKSVonAnInternCache.autoCorrectAssigment() Then
                ' Der neu zugeordnete Kuerzel passt zum bisher nicht zu Verfügung gestanden Weg / Richtung...!
                Call setInternalData(oCDKSVonAnInternCache.TheValue)
            Else
                ' Draufbleiben...   kein Update...
                oOldCache.TheRichtung = oCDKSVonAnInternCache.TheRichtung
                Call setInternalData(oOldCache.TheValue)
            End If
            refreshState()
            RaiseEvent DKSDirectionClick(Me, New EventArgs)
        Catch ex As Exception
            ' use central Message Box!
            Tools.ErrorMessage(ex, True)
        End Try
    End Sub
    Private Sub CtrlDKSWegTGL1_DKSWegClick(ByVal sender As Object, ByVal e As EventArgs) _
            Handles CtrlDKSWegTGL1.DKSWegClick
        If _iOnInternalRefresh > 0 Then Exit Sub
        Try
            ' A Weg change skips autoCorrectAssigment: a copy of the current value gets the
            ' toggle's Weg and is applied directly.
            Dim oCDKSVonAnInternCache As New CDKSVonAnValue(TheValueObject)
            oCDKSVonAnInternCache.TheWeg = CtrlDKSWegTGL1.TheDKSValueObject
            setInternalData(oCDKSVonAnInternCache.TheValue)
            refreshState()
            RaiseEvent DKSWegClick(Me, New EventArgs)
        Catch ex As Exception
            Tools.ErrorMessage(ex, True)
        End Try
    End Sub
    Private Sub _theAbsenderEmpfaenger_ClickAbsenderEmpfaenger(ByVal sender As Object, ByVal e As EventArgs) _
            Handles _theAbsenderEmpfaenger.ClickAbsenderEmpfaenger
        Try
            ' s.d.
            Dim sBetDKSKey As String = _
                 _theAbsenderEmpfaenger.TheSelectedBetDKSKey
            ' ioModi is read here, but syncDataFromAbsenderEmpfaenger builds the new value from
            ' the current Richtung.
            Dim ioModi As EingangAusgangModi = _theAbsenderEmpfaenger.SelectedEingangAusgang
            syncDataFromAbsenderEmpfaenger(sBetDKSKey, ioModi)

        Catch ex As Exception
            ' use central Message Box!
            Tools.ErrorMessage(ex, True)
        End Try
    End Sub


    Private Sub _theAbsenderEmpfaengerV2_ClickAbsenderEmpfaenger(ByVal sender As Object, ByVal e As EventArgs) _
            Handles _theAbsenderEmpfaengerV2.ClickAbsenderEmpfaenger

        Try
            Dim sBetDKSKey As String =
                _theAbsenderEmpfaengerV2.TheSelectedBetDKSKey
            Dim ioModi As EingangAusgangModi = _theAbsenderEmpfaengerV2.SelectedEingangAusgang
            syncDataFromAbsenderEmpfaenger(sBetDKSKey, ioModi)

        Catch ex As Exception
            ' use central Message Box!
            Tools.ErrorMessage(ex, True)
        End Try

    End Sub

    Private Sub tmrDropDown_Tick(sender As Object, e As EventArgs) Handles tmrDropDown.Tick
        tmrDropDown.Enabled = False

        If cmbDKSVonAn.Focused AndAlso Not cmbDKSVonAn.DroppedDown Then
            cmbDKSVonAn.DroppedDown = True
        End If
    End Sub

    ''' <summary>
    ''' Edits made through TheDKSValueObject arrive here; the copy's TheStoringValue becomes the new
    ''' working value and the combo is re-selected.
    ''' </summary>
    Private Sub _oValue4Extern_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles _oValue4Extern.PropertyChanged
        Call setInternalData(_oValue4Extern.TheStoringValue)
        refreshState()
    End Sub

    Private Sub cmbDKSVonAn_EnabledChanged(sender As Object, e As EventArgs) Handles cmbDKSVonAn.EnabledChanged
        ' Deferred through BeginInvoke so the check runs after the current enable change finishes;
        ' this needs a window handle, so nothing is queued before one exists.
        If Not _bOnBeginInvoke AndAlso Me.IsHandleCreated Then
            _bOnBeginInvoke = True
            Me.BeginInvoke(New Action(AddressOf enableChanged))
        End If
    End Sub

    Private Sub enableChanged()
        ' Focus moves only when the combo was disabled because Richtung is RichtungUnbestimmt
        ' while it held focus. The handler then walks the parent form's tab order to the first
        ' focusable control that is not a Label.
        If Not cmbDKSVonAn.Enabled AndAlso TheDKSValueObject.TheRichtung.TheValue = EingangAusgangModi.RichtungUnbestimmt _
        AndAlso Me.ActiveControl IsNot Nothing AndAlso Me.ActiveControl Is cmbDKSVonAn Then
            Dim c As Control = Me.ParentForm.GetNextControl(Me, True)
            While c IsNot Nothing
                If Not c.GetType().Name.Equals("Label") Then
                    If c.CanFocus Then
                        c.Focus()
                        Exit While
                    End If
                End If
                c = Me.ParentForm.GetNextControl(c, True)
            End While
        End If

        ' Cleared at the end so the next EnabledChanged can queue a new call.
        _bOnBeginInvoke = False
    End Sub
End Class
End Namespace
