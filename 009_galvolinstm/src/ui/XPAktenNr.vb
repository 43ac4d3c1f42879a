' Provides a composite input control in which a user types an Aktennummer or a search text, and
' which loads the matching Akte or offers a grid of matches to pick from. A key press in the
' nested MainPanel (Enter, Tab, or a sub-file choice) leads to checkAkte, then Validate and
' validateEditText, then executeSearchOrLoadData. That method classifies the text and either calls
' doGetAkte to parse, check and load one Akte through clsAktenroutinen, or calls doShowGrid to
' fill and show a frmGrid, after which doGetAkte runs on the chosen number. Every step shares the
' loaded _clsAkte, the parsed _clsAktennummer, the error pair kept by setError, and the flag
' _searchOrLoadDataInProgress, which blocks re-entry, typing and text handling while a load runs.
' A successful choice raises AuswahlErfolgt and a rejected or cleared one raises AuswahlLeer; a
' BackgroundWorker then fetches the Mahnstufe, which colours the panel and extends the tooltip.
Imports System.ComponentModel
Imports galvolin.ui
Imports galvolin.common.ramain
Imports galvolin.stm.ui

Namespace ui

    '''<summary>
    '''Textbox für Aktennummeneingabe. Für eine ordnungsgemässe Funktion muss als Elternklasse eine Forms6.Form angegeben werden (nicht form5!!).
    '''</summary>
    <System.Drawing.ToolboxBitmap("XPAktenNr.bmp"),
    System.ComponentModel.Description("SELVOLIO NET AktenTextBox")>
    Partial Public Class XPAktenNr
        Inherits System.Windows.Forms.UserControl

        ''' <summary>
        ''' Three-state setting for the history button. historyVisible shows the button for
        ''' everything except Hidden, and aktenHistoryPushItem records loads unless the value is
        ''' Hidden.
        ''' </summary>
        Private m_historyVisibility As VisibilityEnum
        ''' <summary>
        ''' When Default, the note indicator follows the global G.AktenNotizButtonVisible; Visible
        ''' and Hidden override it.
        ''' </summary>
        Private m_aktenNotizButtonVisibility As VisibilityEnum

        ''' <summary>
        ''' Gibt zurück oder legt fest, ob der Aktennotiz-Knopf angezeigt wird.
        ''' </summary>
        <Category("galvolin.ui"), DefaultValue(GetType(VisibilityEnum), "Default"), Description("Gibt zurück oder legt fest, ob der Aktennotiz-Knopf angezeigt wird.")>
        Public Property AktenNotizButtonVisibility() As VisibilityEnum
            Get
                Return m_aktenNotizButtonVisibility
            End Get
            Set(value As VisibilityEnum)
                ' The value is stored and the buttons are recomputed on every assignment, even
                ' when the value is unchanged.
                m_aktenNotizButtonVisibility = value
                setFeatureButton()
            End Set
        End Property

        ''' <summary>
        ''' Recomputes the visibility of the note indicator, the sub-file combo and the history
        ''' button from the current settings and the loaded Akte. It runs after property changes,
        ''' enable changes, state changes in MainPanel and each doGetAkte. Any exception, including
        ''' the one thrown on purpose below, ends in the empty Catch, so later steps are skipped
        ''' without a trace.
        ''' </summary>
        Private Sub setFeatureButton()
            Try

                ' The indicator needs a loaded Akte, so it stays hidden before the first load even
                ' when its visibility is set to Visible.
                If aktenNotizButtonVisible() AndAlso _clsAkte IsNot Nothing Then
                    AktenNotizVisible = True
                Else
                    AktenNotizVisible = False
                End If
                _mainPanel.SetUnterAktenVisibility()

                ' With no history popup this throws into the empty Catch, so only the history
                ' visibility step is skipped; the indicator and sub-file steps have already run.
                If Me._hpVerlauf Is Nothing Then Throw New InvalidOperationException("You shall not pass")
                Me._hpVerlauf.Visible = historyVisible()
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Adds the current Akte to the history popup after each load; getAkte calls it. It returns
        ''' early when history is Hidden (Default still records), when no Akte is loaded, or when
        ''' the Akte has no number, such as the empty clsAkte that getAkte creates for a sub-file
        ''' that is not set up.
        ''' </summary>
        Private Sub aktenHistoryPushItem()

            If Me.m_historyVisibility = VisibilityEnum.Hidden Then Return
            If _clsAkte Is Nothing Then Return

            Dim s As String = _clsAkte.sAktennummer

            If String.IsNullOrEmpty(s) Then Return

            ' Display text is number plus short name, for example "12/24 Meier"; the value is the
            ' bare number "12/24", which hpVerlauf_HistoryClick writes back into the edit field.
            _hpVerlauf.PushItem(s & " " & _clsAkte.sAktenkurzbezeichnung, s)
        End Sub

        ''' <summary>
        ''' Maps the three-state setting to a Boolean. getAkte also uses it to decide whether to add
        ''' RaLeseAktenNotiz to the read mode, so note data is read only when the indicator can be
        ''' shown.
        ''' </summary>
        Private Function aktenNotizButtonVisible() As Boolean
            Select Case m_aktenNotizButtonVisibility
                Case VisibilityEnum.Default
                    Return G.AktenNotizButtonVisible
                Case VisibilityEnum.Hidden
                    Return False
                Case VisibilityEnum.Visible
                    Return True
                Case Else
                    ' Values outside the three named cases keep whatever the indicator currently
                    ' shows.
                    Return AktenNotizVisible
            End Select
        End Function

        Private Function historyVisible() As Boolean
            ' Only Hidden hides the button; Default and Visible both show it.
            If Me.m_historyVisibility = VisibilityEnum.Visible Then Return True
            If Me.m_historyVisibility = VisibilityEnum.Hidden Then Return False
            Return True
        End Function

        ''' <summary>
        ''' Gibt zurück oder legt fest, wie die Sichtbarkeit des History-Knopfes eingestellt ist.
        ''' </summary>
        <Category("galvolin.ui"), DefaultValue(GetType(VisibilityEnum), "Default"), Description("Gibt zurück oder legt fest, wie die Sichtbarkeit des History-Knopfes eingestellt ist.")>
        Public Property HistoryVisibility() As VisibilityEnum
            Get
                Return Me.m_historyVisibility
            End Get
            Set(ByVal value As VisibilityEnum)
                ' Only a real change does work: the history menu entry is enabled for every value
                ' but Hidden, then the buttons are recomputed.
                If Me.m_historyVisibility <> value Then
                    Me.m_historyVisibility = value
                    _mainPanel.EnableContextMenuVerlauf(value <> VisibilityEnum.Hidden)
                    Me.setFeatureButton()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Chooses how getAktenTooltip builds the tooltip for a loaded Akte; changing it refreshes
        ''' the tooltip at once.
        ''' </summary>
        Private _ToolTipFormat As TooltipFormatEnum = TooltipFormatEnum.Default
        ''' <summary>
        ''' Gibt zurück oder legt fest, welches ToolTip-Format benutzt wird.
        ''' </summary>
        <Category("galvolin.ui"), DefaultValue(GetType(TooltipFormatEnum), "Default"), Description("Gibt zurück oder legt fest, welches ToolTip-Format benutzt wird.")>
        Public Property ToolTipformat() As TooltipFormatEnum
            Get
                Return Me._ToolTipFormat
            End Get
            Set(ByVal Value As TooltipFormatEnum)
                ' While a search or load runs, the assignment is dropped, not deferred, so the old
                ' format stays.
                If Me._searchOrLoadDataInProgress Then Return
                Me._ToolTipFormat = Value
                Me.refreshToolTip()
            End Set
        End Property

        ''' <summary>
        ''' Builds the tooltip from the current _clsAkte; the overload with a text argument sets a
        ''' fixed text such as the placeholder shown while typing.
        ''' </summary>
        Private Sub refreshToolTip()
            _mainPanel.SetToolTipText(getAktenTooltip(_clsAkte))
        End Sub

        Private Sub refreshToolTip(text As String)
            _mainPanel.SetToolTipText(text)
        End Sub

        ''' <summary>
        ''' Returns an empty string unless an Akte with a number is given; otherwise the result
        ''' depends on the chosen format. Custom returns the ToolTipText property, and a format not
        ''' listed also yields the empty string.
        ''' </summary>
        Private Function getAktenTooltip(ByVal Akte As clsAkte) As String
            If Akte IsNot Nothing AndAlso Not String.IsNullOrEmpty(Akte.sAktennummer) Then
                Select Case Me._ToolTipFormat
                    Case TooltipFormatEnum.Default
                        Return getDefaultAktenTooltip()
                    Case TooltipFormatEnum.FormatAktenkurzbezeichnung
                        Return Akte.sAktenkurzbezeichnung
                    Case TooltipFormatEnum.FormatAktenlangBezeichnung
                        Return Akte.sAktenlangbezeichnung
                    Case TooltipFormatEnum.FormatAktenBezeichnungenKurzUndLang
                        ' Both names on two lines, short name first.
                        Return Akte.sAktenkurzbezeichnung & vbNewLine & Akte.sAktenlangbezeichnung
                    Case TooltipFormatEnum.Custom
                        Return Me._ToolTipText
                End Select
            End If

            Return String.Empty
        End Function

        ''' <summary>
        ''' Builds the default tooltip from the loaded Akte as number, clerks, Referat and
        ''' Kennzeichen, short name and long name, each group separated by four spaces. It reads
        ''' through the Akte property, so it always describes _clsAkte and not the argument passed
        ''' to getAktenTooltip.
        ''' </summary>
        Private Function getDefaultAktenTooltip() As String
            ' The main clerk comes first; each extra clerk from colSBsZurAkte is appended with a
            ' comma. If the enumeration fails, the clerks collected so far are kept.
            Dim sMsg As String = Akte.sAktensachbearbeiter
            Try
                For Each SB As clsSBsZurAkte In Akte.colSBsZurAkte
                    sMsg = sMsg & "," & SB.sAktensachbearbeiter
                Next
            Catch ex As Exception

            End Try
            ' colReferate is indexed from zero while lReferat counts from one, so lReferat 3 reads
            ' entry 2. An index out of range leaves the Referat empty instead of failing.
            Dim Referate As New colReferate
            Dim sReferat As String = ""
            Try
                sReferat = Referate(Akte.lReferat - 1).Referat
            Catch ex As Exception

            End Try

            ' With number "12/24", clerks "AB" and "CD", Referat "R1" and Kennzeichen " X " the
            ' first part becomes "12/24    AB,CDR1X". There is no separator between the clerks,
            ' the Referat and the trimmed Kennzeichen.
            Dim strTemp As String = Akte.sAktennummer & "    " & sMsg & sReferat & Trim(Akte.sAktenkennzeichen) & "    " & Akte.sAktenkurzbezeichnung & "    " & Akte.sAktenlangbezeichnung
            ' When the Mahnstufe display is configured, a second line shows the value in
            ' MainPanel.Mahnstufe. That value comes from the last finished background check, so it
            ' reads 0 before the check ends or after a reset.
            If stm_akten_ui_info_ini.MahnstufeAnzeigen Then
                Return strTemp & vbNewLine & "Mahnstufe " & Me._mainPanel.Mahnstufe.ToString
            Else
                Return strTemp
            End If
        End Function

        ''' <summary>
        ''' Custom tooltip text. It is used only when ToolTipformat is Custom, and setting it does
        ''' not refresh the tooltip; the new text appears at the next refreshToolTip.
        ''' </summary>
        Dim _ToolTipText As String = String.Empty                       '#1570
        ''' <summary>
        ''' Gibt zurück oder legt fest, welcher Custom-ToolTipText dargestellt wird.
        ''' </summary>
        <Category("galvolin.ui"), DefaultValue(""), Description("Gibt zurück oder legt fest, welcher Custom-ToolTipText dargestellt wird.")>
        Public Property ToolTipText() As String
            Get
                Return Me._ToolTipText
            End Get
            Set(ByVal Value As String)
                Me._ToolTipText = Value
            End Set
        End Property

        ''' <summary>
        ''' Grid vorbereiten
        ''' </summary>
        ''' <param name="grid">Grid das vorbereitet werden soll</param>
        Private Shared Function initialisiereGrid(ByVal grid As XPGrid) As Boolean
            ' Prepares the result grid: it clears the rows, builds six columns from FormatString,
            ' sets widths and sort modes, then applies the stored user sizes. The first and last
            ' columns take part in Fill mode; columns 1 to 4 keep fixed widths. It returns False
            ' on any exception, and its result is not checked by doShowGrid.
            Try
                With grid
                    .Rows.Clear()
                    ' Column 1 holds the Aktennummer; the commit handlers, the single-row shortcut
                    ' and leseadressen all rely on that position, so the column order must not
                    ' change.
                    .FormatString = "< Aktenkurzbezeichnung |> Akte!!! | SB | Ref. | AK |< Aktenbezeichnung "
                    .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                    .Columns(0).Width = 150
                    .Columns(0).SortMode = DataGridViewColumnSortMode.Automatic '#2885
                    .Columns(1).Width = 65
                    .Columns(1).SortMode = DataGridViewColumnSortMode.Automatic '#2885
                    .Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.None '#3629
                    .Columns(2).Width = 30
                    .Columns(2).SortMode = DataGridViewColumnSortMode.Automatic  '#3567
                    .Columns(2).AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Columns(3).Width = 25
                    .Columns(3).SortMode = DataGridViewColumnSortMode.Automatic  '#3567
                    .Columns(3).AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Columns(4).Width = 25
                    .Columns(4).SortMode = DataGridViewColumnSortMode.Automatic  '#3567
                    .Columns(4).AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    .Columns(5).Width = 350
                    .Columns(5).SortMode = DataGridViewColumnSortMode.Automatic  '#3567

                    ' Runs after the default widths so the sizes stored for "Akten" override them.
                    stm_akten_ui_info_ini.LeseGroesse("Akten", grid)
                End With
                Return True
            Catch
            End Try
            Return False
        End Function

        ''' <summary>
        ''' *** VORÜBERGEHEND *** Da DLL processGridEvents noch in V6 Form
        ''' </summary>
        Private Shared Function showGridForm(ByVal gridForm As frmGrid, ByVal anzeigeVisible As Boolean) As Boolean
            ' Shows the grid form modally, with the menu entry for filed files shown or hidden as
            ' asked. It returns True unless the user cancelled, but callers read the form's state
            ' directly afterwards.
            gridForm.mnuAbgelegte.Visible = anzeigeVisible
            gridForm.ShowDialog()
            Return Not gridForm.bAbbruch
        End Function

        ''' <summary>
        ''' Turns the Forderungsunterkonto combo on or off; TriggerGetForderungskonten does nothing
        ''' while this is False.
        ''' </summary>
        Dim _mitForderungsKonto As Boolean = False '#1570
        ''' <summary>
        ''' Gibt zurück oder legt fest, ob Foderungsunterkontos unterstützt werden.
        ''' </summary>
        <Category("galvolin.ui"), DefaultValue(False), Description("Gibt zurück oder legt fest, ob Foderungsunterkontos unterstützt werden.")>
        Public Property MitFokoUnterkonto() As Boolean '#1570
            Get
                Return _mitForderungsKonto
            End Get
            Set(ByVal Value As Boolean)
                ' An unchanged value does nothing; otherwise the combo's visibility follows the
                ' flag, and GetPreferredSize counts the combo's width only while the flag is True.
                If _mitForderungsKonto = Value Then Return

                _mitForderungsKonto = Value '#1570
                _cboFokoUnter.Visible = _mitForderungsKonto   '#3584
            End Set
        End Property

#Region "Forderungsunterkonto"

        ''' <summary>
        ''' Chooses whether the sub-account combo accepts free text; ZVAktennummer reads the combo
        ''' text differently for each style.
        ''' </summary>
        Dim _mitForderungsKontoNeuEingabe As Boolean = False    '#1719
        ''' <summary>
        ''' Gibt zurück oder legt fest, ob neue / unbekannte Foderungsunterkontos eingegeben werden können
        ''' </summary>
        <Category("galvolin.ui"), DefaultValue(False), Description("Gibt zurück oder legt fest, ob neue / unbekannte Foderungsunterkontos eingegeben werden können.")>
        Public Property MitFokoUnterkontoNeuEingabe() As Boolean    '#1719
            Get
                Return _mitForderungsKontoNeuEingabe
            End Get
            Set(ByVal Value As Boolean)
                If _mitForderungsKontoNeuEingabe = Value Then Return
                _mitForderungsKontoNeuEingabe = Value
                ' DropDown lets unknown sub-account numbers be typed; DropDownList restricts input
                ' to the listed items.
                If _mitForderungsKontoNeuEingabe Then
                    _cboFokoUnter.DropDownStyle = ComboBoxStyle.DropDown    '#2443
                Else
                    _cboFokoUnter.DropDownStyle = ComboBoxStyle.DropDownList  '#2443
                End If
            End Set
        End Property

        ''' <summary>
        ''' Does not query any accounts: it clears the list and enables the combo only when the
        ''' feature is on and a number is given. Filling the list is left to
        ''' TriggerGetForderungskonten. The text-change handler passes Nothing for anything that is
        ''' not a plain valid number, which disables the combo.
        ''' </summary>
        Private Sub FokuUnterKontenErmitteln(ByVal Aktennummer As String)
            Dim fSichtbar As Boolean = Me.MitFokoUnterkonto And Len(Aktennummer) > 0    '#3584
            _cboFokoUnter.Items.Clear()
            _cboFokoUnter.Enabled = fSichtbar   '#2601
        End Sub

        Private Sub _cboFokoUnter_EnabledChanged(ByVal s As System.Object,
                                                 e As System.EventArgs) Handles _cboFokoUnter.EnabledChanged
            ' The background follows the enabled state: white when enabled, light grey when
            ' disabled.
            If _cboFokoUnter.Enabled Then
                _cboFokoUnter.BackColor = Color.White                       '#2273
            Else
                _cboFokoUnter.BackColor = Color.FromArgb(240, 240, 240)     '#2273,#1794
            End If
        End Sub

        Private Sub _cboFokoUnter_FontChanged(ByVal s As System.Object,
                                              e As System.EventArgs) Handles _cboFokoUnter.FontChanged
            ' A font change resizes the combo so two digits still fit.
            Me.AdjustFokoUnterkontenWidth() '#1794
        End Sub

        ''' <summary>
        ''' Same as the main overload, without moving the focus to the combo.
        ''' </summary>
        Public Sub TriggerGetForderungskonten()
            TriggerGetForderungskonten(False)
        End Sub

        ''' <summary>
        ''' Asks the host for the sub-accounts of the current edit text through the
        ''' GetForderungskonten event, whose handler fills the ByRef StringCollection. A Nothing
        ''' collection (no handler, or the handler left it unset) disables the combo and clears its
        ''' selection. A filled collection replaces the items, puts the earlier text back where the
        ''' combo style allows, enables the combo and, on request, focuses it.
        ''' </summary>
        Public Sub TriggerGetForderungskonten(do_focus As Boolean)
            If _mitForderungsKonto = False Then Exit Sub    '#2980

            ' Skipped while the parent form closes, so no host handler runs during teardown.
            If _parentFormClosing Then Exit Sub

            Dim sCurrText As String
            Dim myStrCol As System.Collections.Specialized.StringCollection

            _cboFokoUnter.Items.Clear()
            sCurrText = _cboFokoUnter.Text
            ' Must start as Nothing: after the event, Nothing and an empty collection lead to
            ' different results (disabled versus enabled with no items).
            myStrCol = Nothing
            RaiseEvent GetForderungskonten(Me._mainPanel.EditText, myStrCol)
            If myStrCol IsNot Nothing Then
                For Each txt As String In myStrCol
                    _cboFokoUnter.Items.Add(txt)
                Next txt

                _cboFokoUnter.Text = sCurrText
                ' An empty list from the host leaves no item selected.
                If myStrCol.Count = 0 Then _cboFokoUnter.SelectedIndex = -1
                '#2601
                _cboFokoUnter.Enabled = True
                If do_focus Then
                    _cboFokoUnter.Focus()
                End If
            Else
                ' No collection from the host: the combo is disabled and has no selection.
                _cboFokoUnter.Enabled = False
                _cboFokoUnter.SelectedIndex = -1 '#2901
            End If
        End Sub

        ''' <summary>
        ''' The width is the measured width of "99" in the combo font plus the vertical scrollbar
        ''' width plus 4 pixels, which fits the two-character limit set in init.
        ''' </summary>
        Private Sub AdjustFokoUnterkontenWidth()
            _cboFokoUnter.Width = _cboFokoUnter.CreateGraphics.MeasureString("99",
                            _cboFokoUnter.Font).ToSize.Width +
                            SystemInformation.VerticalScrollBarWidth + 4    '#2273
        End Sub

#End Region 'Forderungsunterkonto

#Region "Fehlernummer / text"

        ''' <summary>
        ''' Error state of the last check, set only through setError (and directly in
        ''' reaktiviereAkte). It is read by AktenFehlerNummer, by validateEditText to pick the
        ''' message to show, and by IsOk and AktenNrOk.
        ''' </summary>
        Private m_AktenfehlerNummer As AktenFehlerNummerEnum = AktenFehlerNummerEnum.KeinFehler
        Private m_Aktenfehlertext As String = Nothing
        ''' <summary>
        ''' Overload for errors without a parameter.
        ''' </summary>
        Private Function setError(ByVal fehlerNummer As AktenFehlerNummerEnum) As Boolean
            Return setError(fehlerNummer, "")
        End Function
        ''' <summary>
        ''' Stores the error number and its text, may show a hint box, and returns whether the state
        ''' counts as valid: True only for KeinFehler and Hinweis_Akte_abgelegt. Callers often write
        ''' Return setError(...) so that the function result becomes their own result.
        ''' </summary>
        Private Function setError(ByVal fehlerNummer As AktenFehlerNummerEnum, ByVal parameter As String) As Boolean
            Dim fValidate As Boolean = False                                                                        '#2972
            Me.m_AktenfehlerNummer = fehlerNummer

            Select Case fehlerNummer    'Fehlertext je nach Fehler
                Case AktenFehlerNummerEnum.KeinFehler
                    Me.m_Aktenfehlertext = ""
                    fValidate = True
                Case AktenFehlerNummerEnum.Kleiner_erste_Aktennummer
                    Me.m_Aktenfehlertext =
                                "Erste Aktennummer: " & _kleinsteAktennummer
                Case AktenFehlerNummerEnum.Aktennummer_fehlt              '#2972
                    Me.m_Aktenfehlertext = "Aktennummer fehlt"                                                  '#2972
                Case AktenFehlerNummerEnum.Aktennummer_fehlerhaft
                    'Aktennummer fehlerhaft: Edittext setzen auf nichts, da Aktennummer ungültig ist '#3289
                    _mainPanel.EditText = String.Empty

                    ' For a malformed number the edit text is cleared and the recursive call
                    ' overwrites the stored error with KeinFehler, so this case leaves no error
                    ' behind and returns True.
                    Return setError(AktenFehlerNummerEnum.KeinFehler)
                Case AktenFehlerNummerEnum.Aktenjahrgang_start_Lizenz
                    Me.m_Aktenfehlertext =
                        "Aktenjahrgang bei Start-Lizenz unzulässig"                                             '#1873
                Case AktenFehlerNummerEnum.Lfd_Nummer_Start_lizenz
                    Me.m_Aktenfehlertext =
                        "lfd. Aktennummer bei Start-Lizenz unzulässig"                                          '#1873
                Case AktenFehlerNummerEnum.Lfd_Nummer_zu_gross
                    Me.m_Aktenfehlertext =
                        "lfd. Aktennummer max. 99999"
                Case AktenFehlerNummerEnum.Akte_in_Ablageliste
                    Me.m_Aktenfehlertext = "Akte ist in Ablageliste"
                Case AktenFehlerNummerEnum.Akte_nicht_angelegt                                          '#1570
                    ' Callers reach this case with _clsAkte set. When its password flag is 4 the
                    ' password text is used instead of the "not set up" text.
                    If _clsAkte.yAkteMitPasswort = 4 Then
                        Me.m_Aktenfehlertext = "Akte mit Passwort, Passwort falsch"
                    Else
                        ' A "-" in the parameter marks a sub-file, so "12/24-3" gives "Unterakte
                        ' 12/24-3 ist nicht angelegt." while "12/24" gives the text for an Akte.
                        If parameter.Contains("-") Then
                            Me.m_Aktenfehlertext = String.Format("Unterakte {0} ist nicht angelegt.", parameter)
                        Else
                            Me.m_Aktenfehlertext = String.Format("Akte {0} ist nicht angelegt.", parameter)
                        End If
                    End If
                    ' Shown only when ShowInfos is True; showHint also suppresses a repeat of the
                    ' same text.
                    If _show_infos Then
                        showHint(Me.m_Aktenfehlertext)
                    End If
                Case AktenFehlerNummerEnum.Hinweis_Akte_abgelegt
                    Me.m_Aktenfehlertext = "HINWEIS: Akte bereits abgelegt"
                    If _show_infos Then
                        showHint("Akte bereits abgelegt")   '#3631
                    End If
                    ' A filed Akte that the settings allow counts as valid, so this hint returns
                    ' True.
                    fValidate = True
                Case AktenFehlerNummerEnum.Akte_abgelegt
                    Me.m_Aktenfehlertext = "Akte bereits abgelegt"
                Case AktenFehlerNummerEnum.Akte_nicht_reaktiviert
                    Me.m_Aktenfehlertext = "Akte wurde nicht reaktiviert"
                Case AktenFehlerNummerEnum.KeineBerechtigungWegenVertrauensstellung
                    ' The parameter already holds the complete message from the trust-position
                    ' permission check.
                    Me.m_Aktenfehlertext = parameter
                    If _show_infos Then
                        showHint(Me.m_Aktenfehlertext)
                    End If
            End Select
            Return fValidate                                                                                        '#2972
        End Function

        ''' <summary>
        ''' Gibt die Fehlernummer zurück.
        ''' </summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), System.ComponentModel.Description("Gibt die Fehlernummer zurück.")>
        Public ReadOnly Property AktenFehlerNummer() As AktenFehlerNummerEnum
            Get
                Return Me.m_AktenfehlerNummer
            End Get
        End Property

        ''' <summary>
        ''' Gibt zurück, welcher Fehlertext benutzt wird.
        ''' </summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), System.ComponentModel.Description("Gibt zurück, welcher Fehlertext benutzt wird.")>
        Public ReadOnly Property AktenFehlerText() As String
            Get
                Return Me.m_Aktenfehlertext
            End Get
        End Property

#End Region 'Fehlernummer / text

        ''' <summary>
        ''' Last text shown by showInfo or showHint. Both share it, so the same text twice in a row
        ''' shows only one box, whatever its kind. The value is only replaced when a different text
        ''' is shown.
        ''' </summary>
        Private _last_message_text As String = ""
        Private Sub showInfo(ByVal text As String)
            ' Shows an information box unless this exact text was the last one shown.
            If _last_message_text <> text Then
                _last_message_text = text
                galvolin.common.ramain.RARuntime.Instance.RAMsgBoxEx(text, "Information", MessageBoxIcon.Asterisk, MessageBoxButtons.OK)   '#2550
            End If
        End Sub

        Private Sub showHint(ByVal text As String)
            ' Same as showInfo with the caption "Hinweis"; it shares the repeat check with
            ' showInfo.
            If _last_message_text <> text Then
                _last_message_text = text
                galvolin.common.ramain.RARuntime.Instance.RAMsgBoxEx(text, "Hinweis", MessageBoxIcon.Asterisk, MessageBoxButtons.OK)
            End If
        End Sub

#Region "Documentation region"  '#1970
        ''' <summary>
        ''' Tritt ein, wenn sich der Text ändert.
        ''' </summary>
        ''' <param name="Sender">Enthält das Objekt, das das Ereignis ausgelöst hat</param>
        ''' <param name="e">Enthält Informationen über das ausgelöste Ereignis</param>
        ''' <remarks>Text kann Teil- oder Aktennummern enthalten, nicht immer komplette Aktennummer.</remarks>
        <Browsable(True)>
        Public Event TextChanged(ByVal Sender As System.Object, ByVal e As System.EventArgs)

#End Region 'Documentation region

        <Obsolete("Bitte das Enter Ereignis verwenden.")>
        Public Event GotFocus As System.EventHandler

        <Obsolete("Bitte das Leave Ereignis verwenden.")>
        Public Event LostFocus As System.EventHandler

        ''' <summary>
        ''' The handler must assign a StringCollection to the ByRef parameter; leaving it Nothing
        ''' tells TriggerGetForderungskonten that there are no sub-accounts.
        ''' </summary>
        Public Event GetForderungskonten(ByVal Aktennummer As String, ByRef Forderungskonten As System.Collections.Specialized.StringCollection)
        Public Event AuswahlForderungskontoErfolgt()

        ''' <summary>
        ''' Declared WithEvents so that the commit handlers attach to whichever frmGrid doShowGrid
        ''' assigns here.
        ''' </summary>
        Private WithEvents _gridForm As frmGrid
        'frmgrid hält die/das angezeigten/-s Grid
        Private _tmpGrid As galvolin.ui.XPGrid
        ''' <summary>
        ''' Created in OnCreateControl when MigrationHelp reports that mode, otherwise created on
        ''' demand in doGetAkte with record locking turned off.
        ''' </summary>
        Private _clsAktenroutinen As clsAktenroutinen
        'akte ist die zuletzt geladene Akte
        Private _clsAkte As clsAkte
        'akte nummer
        Private _clsAktennummer As clsAktennummer = Nothing


        ''' <summary>
        ''' Separator between the running number and the year, as in "12/24".
        ''' </summary>
        Private Const cs_slash As String = "/"

        ''' <summary>
        ''' Text der Benutzt wird für den Minimalen Forderungs-Unter-Konto-Knopf
        ''' </summary>
        ''' <remarks></remarks>
        Private Const cs_ToolTipText_FokuButton As String = "Forderungsunterkonto auswählen"
        Private Const cs_ToolTipText_FokuTextBox As String = "Forderungsunterkonto auswählen"

        ''' <summary>
        ''' Smallest permitted Aktennummer; OnCreateControl sets it once and doGetAkte compares each
        ''' year with its year part.
        ''' </summary>
        Private _kleinsteAktennummer As String = String.Empty
        Private m_bBarcodeMitAdressnummer As Boolean = False

        Public Sub New()
            ' Transparent back colours must be enabled before init builds the children.
            Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
            init()
        End Sub

        ''' <summary>
        ''' Builds the child controls in code. A one-row TableLayoutPanel holds, from left to right,
        ''' the bordered MainPanel, the note indicator, the sub-account combo, the history popup and
        ''' the right label. Layout is suspended while the parts are configured and resumed once at
        ''' the end. The Mahnstufe BackgroundWorker is created last.
        ''' </summary>
        Private Sub init()
            Me._rightLabel = New TextRect

            Me._tableLP = New System.Windows.Forms.TableLayoutPanel
            Me._mainPanel = New XPAktenNr.MainPanel(Me)
            Me._cboFokoUnter = New galvolin.ui.XPComboSimple

            Me._hpVerlauf = New HistoryPopup
            ' The history menu entry starts enabled only when the popup already holds items.
            Me._mainPanel.EnableContextMenuVerlauf(_hpVerlauf.historyItemCount > 0)

            ' 
            ' SuspendLayout
            ' 
            Me.SuspendLayout()
            ' 
            ' TableLayoutPanel1
            ' 
            Me._tableLP.SuspendLayout()


            ' 
            ' _cboFokuUnter
            ' 
            Me._cboFokoUnter.FormattingEnabled = True
            ' Sub-account numbers have at most two characters; the KeyDown handler also lets only
            ' digits and navigation keys through.
            Me._cboFokoUnter.MaxLength = 2
            Me._cboFokoUnter.Name = "_cboFokuUnter"
            Me._cboFokoUnter.Dock = System.Windows.Forms.DockStyle.Fill
            Me._cboFokoUnter.TabStop = True
            Me._cboFokoUnter.Margin = New System.Windows.Forms.Padding(1, 0, 0, 0)
            ' Starts as a pick list; MitFokoUnterkontoNeuEingabe switches to free input.
            Me._cboFokoUnter.DropDownStyle = ComboBoxStyle.DropDownList   '#2443
            Me._cboFokoUnter.FlatStyle = FlatStyle.Flat
            ' Hidden until MitFokoUnterkonto is set.
            Me._cboFokoUnter.Visible = False    '#2901
            Me._cboFokoUnter.BorderStyle = BorderStyle.FixedSingle      '#3584
            Me._cboFokoUnter.BorderColor = UIGlobalVars.DefaultBorderColor
            Me._cboFokoUnter.NichtAutomatischSelektieren = True
            _aiNotiz = New AktennotizIndicator
            Me._aiNotiz.Name = "_aiNotiz"
            Me._aiNotiz.TabStop = False
            ' Hidden until setFeatureButton finds a loaded Akte and an allowed visibility.
            Me._aiNotiz.Visible = False
            Me._aiNotiz.Dock = System.Windows.Forms.DockStyle.Top


            Me._hpVerlauf.Name = "_hpVerlauf"
            Me._hpVerlauf.Dock = System.Windows.Forms.DockStyle.Top
            Me._hpVerlauf.TabStop = False
            Me._hpVerlauf.Margin = New System.Windows.Forms.Padding(0)
            Me._hpVerlauf.BorderColor = UIGlobalVars.DefaultBorderColor
            Me._hpVerlauf.Visible = True    '#3314
            Me._hpVerlauf.ForeColor = Color.Black   '#3469

            Me._aiNotiz.BorderColor = UIGlobalVars.DefaultBorderColor

            Me._rightLabel.Dock = System.Windows.Forms.DockStyle.Top
            Me._rightLabel.AutoSize = False
            Me._rightLabel.Name = "_lblRight"
            ' Hidden until LabelVisible is set; doFireAuswahlErfolgt writes the short name into
            ' it.
            Me._rightLabel.Visible = False
            Me._rightLabel.Padding = New System.Windows.Forms.Padding(6, 0, 0, 0)
            ' A width of 0 means AdjustRightLabelWidth measures the width.
            _labelWidth = 0

            Me._borderPanel = New BorderPanel
            Me._borderPanel.BorderColor = UIGlobalVars.DefaultBorderColor
            ' The border panel wraps MainPanel so that BorderColor can draw one frame around the
            ' input.
            Me._borderPanel.Controls.Add(Me._mainPanel)
            Me._borderPanel.Dock = System.Windows.Forms.DockStyle.Top
            Me._mainPanel.Dock = System.Windows.Forms.DockStyle.Fill

            'layout configuration
            Me._tableLP.AutoSize = True
            ' Column 0 takes all remaining width with a percent style; the other four columns use
            ' default styles and size to their controls.
            Me._tableLP.ColumnCount = 5
            Me._tableLP.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
            Me._tableLP.ColumnStyles.Add(New ColumnStyle)
            Me._tableLP.ColumnStyles.Add(New ColumnStyle)
            Me._tableLP.ColumnStyles.Add(New ColumnStyle)
            Me._tableLP.ColumnStyles.Add(New ColumnStyle)
            Me._tableLP.Controls.Add(Me._borderPanel, 0, 0)
            Me._tableLP.Controls.Add(Me._aiNotiz, 1, 0)
            Me._tableLP.Controls.Add(Me._cboFokoUnter, 2, 0)
            Me._tableLP.Controls.Add(Me._hpVerlauf, 3, 0)
            Me._tableLP.Controls.Add(Me._rightLabel, 4, 0)
            Me._tableLP.Dock = System.Windows.Forms.DockStyle.Fill
            Me._tableLP.Name = "TableLayoutPanel1"
            Me._tableLP.RowCount = 1
            Me._tableLP.RowStyles.Add(New RowStyle)
            Me._tableLP.TabIndex = 4
            Me._tableLP.Padding = New System.Windows.Forms.Padding(0)
            _tableLP.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
            Me.Controls.Add(Me._tableLP)

            ' 
            ' XPAktenNr
            ' 

            Me._tableLP.ResumeLayout(False)
            ' Sets the same border colour on all bordered children through the BorderColor
            ' property.
            Me.BorderColor = UIGlobalVars.DefaultBorderColor
            Me.ResumeLayout(False)
            Me.PerformLayout()

            'check Akte in background
            bw_ms = New System.ComponentModel.BackgroundWorker
            ' DoWork reads the Mahnstufe off the UI thread; Completed applies it to MainPanel and
            ' the tooltip.
            AddHandler bw_ms.DoWork, AddressOf bw_ms_DoWork
            AddHandler bw_ms.RunWorkerCompleted, AddressOf bw_ms_Completed
        End Sub

        ''' <summary>
        ''' Finishes setup once the handle exists. When MigrationHelp reports that mode, the
        ''' Aktenroutinen are created first. Then the base handler runs, the smallest Aktennummer is
        ''' fixed, a default number may be filled in, and the placeholder tooltip is set. Exceptions
        ''' in these steps are swallowed; the sizing calls after the Try still run, except when the
        ''' early Return below leaves the method.
        ''' </summary>
        Protected Overrides Sub OnCreateControl()
            Try
                If MigrationHelp.bSELVOLIO() Then
                    _clsAktenroutinen = New clsAktenroutinen
                    If _clsAktenroutinen Is Nothing Then
                        'Standard AktenRoutinen Klasse konnte nicht geladen werden, Control deaktivieren.
                        Me.Enabled = False
                        ' Returning here skips the base OnCreateControl and the sizing calls as
                        ' well.
                        Return
                    End If
                End If

                MyBase.OnCreateControl()

                'ggf. kleinste aktennummer setzen
                If String.IsNullOrEmpty(_kleinsteAktennummer) Then
                    ' The stored smallest number is read only when a pool path is configured.
                    If Not String.IsNullOrEmpty(modmain_adressen.RAPLATZ.sPoolPath) Then
                        _kleinsteAktennummer = galvolin.common.ramain.RARuntime.Instance.RADat(109)
                    End If
                    ' InStr returns 0 when there is no slash, so an empty or missing setting, or
                    ' one without a slash, falls back to "1/70".
                    If InStr(_kleinsteAktennummer, "/") = 0 Then
                        _kleinsteAktennummer = "1/70"
                    End If
                End If

                ' A suggestion is filled in only at run time and only when the global setting asks
                ' for it.
                If Not Me.DesignMode AndAlso G.VorschlagAutomatisch Then '#3595
                    'Anfangswert dem Edit belegen
                    set_default_reference_number()
                End If
                ' The placeholder tooltip stays until an Akte is loaded.
                refreshToolTip("Aktennummer oder Aktenkurzbezeichung")

            Catch ex As Exception

            End Try
            ' Label width, combo width and child heights are computed here because fonts and
            ' handles exist now.
            AdjustRightLabelWidth()
            Me.AdjustFokoUnterkontenWidth() '#1975
            LayoutSizes()
        End Sub
        ''' <summary>
        ''' Set once the parent form starts closing; TriggerGetForderungskonten,
        ''' doFireAuswahlErfolgt and the validating handler check it to skip their work during
        ''' teardown.
        ''' </summary>
        Private _parentFormClosing As Boolean = False
        Private Sub parentform_closing(ByVal sender As Object, ByVal canceleventargs As CancelEventArgs)
            ' Matches the signature of a closing handler; from then on the control stops loading
            ' and raising selection events.
            _parentFormClosing = True
        End Sub

        ''' <summary>
        ''' Gibt zurück oder legt fest, die Rahmenfarbe des Eingabefeldes
        ''' </summary>
        <Description("Gibt zurück oder legt fest, die Rahmenfarbe des Eingabefeldes"),
        Category("galvolin.ui"),
        DefaultValue(GetType(Color), "0x494949")>
        Public Property BorderColor() As Color
            Get
                ' The border panel's colour is the stored value for the whole control.
                Return Me._borderPanel.BorderColor
            End Get
            Set(ByVal Value As Color)
                ' Only a real change is spread to the four bordered children and causes a repaint.
                If Me._borderPanel.BorderColor <> Value Then
                    Me._borderPanel.BorderColor = Value
                    Me._aiNotiz.BorderColor = Value
                    Me._hpVerlauf.BorderColor = Value
                    Me._cboFokoUnter.BorderColor = Value
                    Me.Refresh()
                End If
            End Set
        End Property


        ''' <summary>
        ''' Fills the edit field with a suggested Aktennummer according to AktenNrVorschlag. It acts
        ''' only on an empty field unless force is True, which the click handler passes to overwrite
        ''' the field. lastEntry is set to the suggestion, so if that exact text fails validation,
        ''' validateEditText shows no info box for it.
        ''' </summary>
        Private Sub set_default_reference_number(Optional force As Boolean = False) '#3745

            If force Or String.IsNullOrEmpty(Me._mainPanel.EditText) Then
                Select Case _ANrVorschlag
                    Case AktenNrVorschlagEnum.ZuletztEingegebeneAktenNummer
                        ' Uses the last number stored for this workplace.
                        _mainPanel.EditText = galvolin.common.ramain.RARuntime.Instance.RALetzte_Aktennummer_holen()
                        lastEntry = _mainPanel.EditText
                    Case AktenNrVorschlagEnum.ErsteAktenNummer
                        Dim intJahr1, intJahr2 As Integer
                        ' The routine returns two years in either order; after the swap intJahr1
                        ' is the earlier one. For 2019 and 2024 the field becomes "1/19".
                        If _clsAktenroutinen.AktenDLL_AktenJahrgängeErmitteln(intJahr1, intJahr2) Then
                            If intJahr1 > intJahr2 Then
                                Dim intTemp As Integer = intJahr1
                                intJahr1 = intJahr2
                                intJahr2 = intTemp
                            End If
                            ' Mod 100 with format "00" keeps two digits, so 2005 gives "05".
                            _mainPanel.EditText = "1/" & (intJahr1 Mod 100).ToString("00")
                            lastEntry = _mainPanel.EditText
                        End If
                    Case AktenNrVorschlagEnum.LetzteAktenNummer
                        Dim intJahr1, intJahr2 As Integer
                        If _clsAktenroutinen.AktenDLL_AktenJahrgängeErmitteln(intJahr1, intJahr2) Then
                            If intJahr1 > intJahr2 Then
                                Dim intTemp As Integer = intJahr1
                                intJahr1 = intJahr2
                                intJahr2 = intTemp
                            End If
                            ' Asks for the last number used in the later year: 57 in 2024 gives
                            ' "57/24"; a result of 0 or less falls back to "1/" with the earlier
                            ' year.
                            Dim AktennrVorschlag As Integer = _clsAktenroutinen.AktenDLL_LieferLetzteAktenNr(intJahr2)

                            If AktennrVorschlag > 0 Then
                                _mainPanel.EditText = AktennrVorschlag.ToString() & "/" & (intJahr2 Mod 100).ToString("00")
                            Else
                                _mainPanel.EditText = "1/" & (intJahr1 Mod 100).ToString("00")
                            End If

                            lastEntry = _mainPanel.EditText
                        End If
                End Select
            End If
        End Sub
        ''' <summary>
        ''' Der Event tritt ein, wenn eine Aktennummer aus einer alphabetischen Liste ausgewählt wurde.
        ''' </summary>
        <Category("galvolin.ui")>
        Public Event AuswahlErfolgt()

        ''' <summary>
        ''' Der Event tritt ein, wenn eine Aktennummer aus einer alphabetischen Liste nicht ausgewählt wurde.
        ''' </summary>
        <Category("galvolin.ui")>
        Public Event AuswahlLeer()

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            If Not Me.DesignMode Then
                ' Focus on the user control is passed to the MainPanel so that typing reaches the
                ' text box; the base handler is not called.
                Me._mainPanel.Focus()
            End If
        End Sub

        Private Function compareTextWithAkte() As Boolean
            If _clsAkte Is Nothing Then Return False

            If String.IsNullOrEmpty(Me._mainPanel.EditText) Then Return False
            If String.IsNullOrEmpty(_clsAkte.sAktennummer) Then Return False

            Dim part1 As New clsAktennummer(Me._mainPanel.EditText, Me._mainPanel.MitUnterAktenAnzeige, _mitBeteiligtenZeichen)
            Dim part2 As New clsAktennummer(_clsAkte.sAktennummer, Me._mainPanel.MitUnterAktenAnzeige, _mitBeteiligtenZeichen)
            If part1.CompareAktennummerParts(part2) = 0 Then Return True
            Return False
        End Function

        Public Sub ZeigeGrid()
            ' Runs the search path with showGrid True. That only forces the grid for text
            ' classified as search text; a valid number is still loaded directly.
            executeSearchOrLoadData(True)
        End Sub

        ''' <summary>
        ''' Set by Validate and reset at the end of validateEditText. While set, doGetAkte computes
        ''' the number even when the control is invisible, validating ignores JustKeyEnterConfirms,
        ''' and empty input raises AuswahlLeer.
        ''' </summary>
        Private _force_validate As Boolean = False
        Public Overloads Sub Validate()
            ' Marks the check as explicitly requested, then validates at once, whatever the focus.
            _force_validate = True
            validateEditText()
        End Sub

        ''' <summary>
        ''' Gibt die sAktenkurzbezeichnung zurück.
        ''' </summary>
        <Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), Description("Gibt die sAktenkurzbezeichnung zurück.")>
        Public ReadOnly Property Kurzbez() As String
            Get
                ' Returns an empty string while no Akte is loaded; the accessors below follow the
                ' same rule.
                If Not Me._clsAkte Is Nothing Then
                    Return Me._clsAkte.sAktenkurzbezeichnung
                End If
                Return String.Empty
            End Get
        End Property

        ''' <summary>
        ''' Gibt den sAktensachbearbeiter zurück.
        ''' </summary>
        <Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), Description("Gibt den sAktensachbearbeiter zurück.")>
        Public ReadOnly Property Sachbearbeiter() As String
            Get
                If Not Me._clsAkte Is Nothing Then
                    Return Me._clsAkte.sAktensachbearbeiter
                End If
                Return String.Empty
            End Get
        End Property

        ''' <summary>
        ''' Gibt das lReferat zurück.
        ''' </summary>
        <Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), Description("Gibt das lReferat zurück.")>
        Public ReadOnly Property Referat() As String
            Get
                If Not Me._clsAkte Is Nothing Then
                    ' Formatted with two digits, so Referat 3 reads "03".
                    Return Me._clsAkte.lReferat.ToString("00")
                End If
                Return String.Empty
            End Get
        End Property

        ''' <summary>
        ''' Gibt das Aktenkennzeichen (die sAktenArt) zurück.
        ''' </summary>
        <Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), Description("Gibt das Aktenkennzeichen (die sAktenArt) zurück.")>
        Public ReadOnly Property Aktenkz() As String
            Get
                If Not Me._clsAkte Is Nothing Then
                    Return Me._clsAkte.sAktenArt
                End If
                Return String.Empty
            End Get
        End Property

        ''' <summary>
        ''' Gibt die aktuelle Akte komplette als Typ 'clsAkte' zurück
        ''' </summary>
        <Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), Description("Gibt die aktuelle Akte komplette als Typ 'clsAkte' zurück")>
        Public ReadOnly Property Akte() As clsAkte '#3584
            Get
                Return Me._clsAkte
            End Get
        End Property

        ''' <summary>
        ''' Gibt die aktuelle Art des Beteiligten zurück (Der Buchstabe hinter der Aktennummer)
        ''' </summary>
        <Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), Description("Gibt die aktuelle Art des Beteiligten zurück (Der Buchstabe hinter der Aktennummer)")>
        Public ReadOnly Property BeteiligtenArt() As String                     '#2504
            Get
                ' Read from the parsed input, which may differ from the loaded Akte.
                If Not _clsAktennummer Is Nothing Then
                    Return _clsAktennummer.BeteiligtenArt
                End If
                Return String.Empty
            End Get
        End Property

        ''' <summary>
        ''' Gibt die aktuelle Art des Beteiligten zurück (Der Buchstabe hinter der Aktennummer)
        ''' </summary>
        <Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), Description("Gibt die aktuelle Art des Beteiligten zurück (Der Buchstabe hinter der Aktennummer)")>
        Public ReadOnly Property BeteiligtenNummer() As Int32                     '#2504
            Get
                If Not _clsAktennummer Is Nothing Then
                    Return _clsAktennummer.BeteiligtenNummer
                End If
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Gibt zurück oder legt fest, ob das Steuerelement aktiviert ist.
        ''' </summary>
        <Category("galvolin.ui"), DefaultValue(True), Description("Gibt zurück oder legt fest, ob das Steuerelement aktiviert ist.")>
        Public Overloads Property Enabled() As Boolean
            Get
                Return MyBase.Enabled
            End Get
            Set(ByVal value As Boolean)
                ' The setter goes through setEnabledHelper so the inner panel and the history
                ' popup change too.
                setEnabledHelper(value)
            End Set
        End Property

        ''' <summary>
        ''' Read by doGetAkte: a filed Akte then gets the Hinweis_Akte_abgelegt state, which counts
        ''' as valid, instead of the invalid Akte_abgelegt.
        ''' </summary>
        Private _AbgelegtZulaessig As Boolean = False
        ''' <summary>
        ''' Gibt zurück oder legt fest, ob die Eingabe der Nummer einer abgelegten Akte zulässig ist.
        ''' </summary>
        <Category("galvolin.ui"), DefaultValue(False), Description("Gibt zurück oder legt fest, ob die Eingabe der Nummer einer abgelegten Akte zulässig ist.")>
        Public Property AbgelegtZulaessig() As Boolean
            Get
                Return _AbgelegtZulaessig
            End Get
            Set(ByVal Value As Boolean)
                _AbgelegtZulaessig = Value
            End Set
        End Property

        ''' <summary>
        ''' Makes an Aktennummer mandatory: empty input is no longer accepted without a check, Leave
        ''' pulls the focus back while no Akte is loaded, and several results turn into failures.
        ''' </summary>
        Private _Aktennrpflicht As Boolean = False                              '#2972
        ''' <summary>
        ''' Gibt zurück oder legt fest, ob Aktennummer verpflichtend ist.
        ''' </summary>
        <Category("galvolin.ui"), DefaultValue(False), Description("Gibt zurück oder legt fest, ob Aktennummer verpflichtend ist.")>
        Public Property AktenNrPflicht() As Boolean
            Get
                Return _Aktennrpflicht
            End Get
            Set(ByVal Value As Boolean)
                _Aktennrpflicht = Value
            End Set
        End Property
        ''' <summary>
        ''' Allows doGetAkte to ask once per input whether a filed Akte should be reactivated.
        ''' </summary>
        Private m_bAbgelegteAkteReaktivieren As Boolean
        ''' <summary>
        ''' Gibt zurück oder legt fest, ob abgelegte Akten reaktiviert werden dürfen.
        ''' </summary>
        <Category("galvolin.ui"), DefaultValue(False), Description("Gibt zurück oder legt fest, ob abgelegte Akten reaktiviert werden dürfen.")>
        Public Property bAbgelegteAkteReaktivieren() As Boolean
            Get
                Return m_bAbgelegteAkteReaktivieren
            End Get
            Set(ByVal value As Boolean)
                m_bAbgelegteAkteReaktivieren = value
            End Set
        End Property
        ''' <summary>
        ''' Also written by executeSearchOrLoadData when input without a slash parses as a barcode.
        ''' </summary>
        Private m_lBarcodeAdressnummer As Int32 = 0
        ''' <summary>
        ''' Gibt zurück oder legt fest, die BarcodeAdressnummer.
        ''' </summary>
        <Category("galvolin.ui"), DefaultValue(0), Description("Gibt zurück oder legt fest, die BarcodeAdressnummer.")>
        Public Property lBarcodeAdressnummer() As Int32
            Get
                Return m_lBarcodeAdressnummer
            End Get
            Set(ByVal value As Int32)
                m_lBarcodeAdressnummer = value
            End Set
        End Property
        ''' <summary>
        ''' Lets IsOk, validateEditText and doGetAkte accept a syntactically valid number for which
        ''' no Akte exists.
        ''' </summary>
        Private _NichtAngelegtZulaessig As Boolean = False                                              '#1570
        ''' <summary>
        ''' Gibt zurück oder legt fest, ob Nummern nicht angelegter Akten zulässig sind.
        ''' </summary>
        <Category("galvolin.ui"), DefaultValue(False), Description("Gibt zurück oder legt fest, ob Nummern nicht angelegter Akten zulässig sind.")>
        Public Property NichtAngelegtZulaessig() As Boolean                                             '#1570
            Get
                Return _NichtAngelegtZulaessig
            End Get
            Set(ByVal Value As Boolean)
                _NichtAngelegtZulaessig = Value
            End Set
        End Property

        ''' <summary>
        ''' Passed to every clsAktennummer parse; with it, text after the number may be read as a
        ''' participant part.
        ''' </summary>
        Private _mitBeteiligtenZeichen As Boolean = False
        ''' <summary>
        ''' Gibt zurück oder legt fest, ob die Eingabe eines BeteiligtenZeichens mit zusätzlichen Daten nach der eigentlichen Aktennummer möglich ist.
        ''' </summary>
        <Category("galvolin.ui"), DefaultValue(False),
        Description("Gibt zurück oder legt fest, ob die Eingabe eines BeteiligtenZeichens mit zusätzlichen Daten nach der eigentlichen Aktennummer möglich ist.")>
        Public Property MitBeteiligtenZeichen() As Boolean         '#1570
            Get
                Return _mitBeteiligtenZeichen
            End Get
            Set(ByVal Value As Boolean)
                _mitBeteiligtenZeichen = Value
            End Set
        End Property

        ''' <summary>
        ''' Read by doGetAkte and the Aktennummer setter: 2 accepts every input without parsing, 1
        ''' accepts the single input "0".
        ''' </summary>
        Private m_NotarFlag As Short = 0
        ''' <summary>
        ''' Gibt zurück oder legt fest, NotarFlag.
        ''' </summary>
        <Category("galvolin.ui"), DefaultValue(CShort(0)), Description("Gibt zurück oder legt fest, NotarFlag.")>
        Public Property NotarFlag As Short                                                        '#1687
            Get
                Return m_NotarFlag
            End Get
            Set(ByVal value As Short)
                m_NotarFlag = value
            End Set
        End Property

        ''' <summary>
        ''' Gibt zurück GegnerZwei.
        ''' </summary>
        <Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden),
        Category("galvolin.ui"), Description("Gibt zurück GegnerZwei.")>
        Public ReadOnly Property GegnerZwei As Integer                                           '#1687
            Get
                If _clsAkte IsNot Nothing _
                            AndAlso _clsAkte.colAktenbeteiligte IsNot Nothing Then

                    ' Returns the lAdressnummer of the participant that LiefereBeteiligten gives
                    ' for RABeteiligtenArt.Beteiligter and 1; it returns 0 when no Akte or no
                    ' participant list exists.
                    Return _clsAkte.colAktenbeteiligte.LiefereBeteiligten(RABeteiligtenArt.Beteiligter, 1).lAdressnummer  '#1871
                Else
                    Return 0
                End If
            End Get
        End Property

        ''' <summary>
        ''' Checked in checkAkte to move to the next control when an Akte with a number is loaded.
        ''' </summary>
        Private _AutomatischWeiter As Boolean = False                                   '#1570
        ''' <summary>
        ''' Gibt zurück oder legt fest, AutomatischWeiter.
        ''' </summary>
        <Category("galvolin.ui"), DefaultValue(False), Description("Gibt zurück oder legt fest, AutomatischWeiter.")>
        Public Property AutomatischWeiter() As Boolean '#1570
            Get
                Return _AutomatischWeiter
            End Get
            Set(ByVal Value As Boolean)
                _AutomatischWeiter = Value
            End Set
        End Property

        ''' <summary>
        ''' Alternative pool path. It is handed to clsAktenroutinen as sAlternativerPool before
        ''' searches and loads, and to the history popup.
        ''' </summary>
        Private m_AndererPoolpath As String = String.Empty                              '#1570
        ''' <summary>
        ''' Gibt zurück oder legt fest, AndererPoolpath.
        ''' </summary>
        <Category("galvolin.ui"), DefaultValue(""), Description("Gibt zurück oder legt fest, AndererPoolpath.")>
        Public Property AndererPoolpath() As String                                    '#1570
            Get
                Return m_AndererPoolpath
            End Get
            Set(ByVal Value As String)
                '#3938
                If String.IsNullOrEmpty(Value) Then 'früher wurde der Poolpath einfach auf Value gesetzt, jetzt wird ein leerer Pfad benötigt
                    ' An empty or Nothing value clears the alternative pool, so loads fall back to
                    ' the default pool.
                    m_AndererPoolpath = String.Empty 'früher wurde auch der alt Wert immer auf die neue Akte verwendet, jetzt wird dieser beim Wechsel der Akte auf den Standardpfad gesetzt.
                Else
                    ' An absolute path is kept as given.
                    If IO.Path.IsPathRooted(Value) Then
                        m_AndererPoolpath = Value
                    Else
                        If Not Value.Contains("\") Then 'Wenn kein Backslash drin ist, soll davon ausgegangen werden, dass es ein Unterordner im Pool ist.
                            ' A bare folder name is treated as a subfolder of sDatPath: "Archiv"
                            ' becomes sDatPath combined with "Archiv".
                            m_AndererPoolpath = IO.Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, Value)
                        Else
                            ' A relative path containing a backslash is not accepted and clears
                            ' the setting.
                            m_AndererPoolpath = String.Empty
                        End If
                    End If
                End If

                ' Every assignment, including a cleared one, is passed on so the history popup
                ' uses the same pool.
                Me._hpVerlauf.AndererPoolPath = m_AndererPoolpath
            End Set
        End Property

        ''' <summary>
        ''' Passed by validateEditText to executeSearchOrLoadData as the showGrid flag.
        ''' </summary>
        Private _showSearchResults As Boolean = True
        ''' <summary>
        ''' Gibt zurück oder legt fest, ob im Zweifel der eingegebene Text gesucht werden soll. Das Ergebnis der Suche wird dann in einem Ergebnisfenster angezeigt.
        ''' </summary>
        <Category("galvolin.ui"), DefaultValue(True), Description("Gibt zurück oder legt fest, ob im Zweifel der eingegebene Text gesucht werden soll. Das Ergebnis der Suche wird dann in einem Ergebnisfenster angezeigt.")>
        Public Property ShowSearchResults() As Boolean                                  '#2850
            Get
                Return _showSearchResults
            End Get
            Set(ByVal Value As Boolean)
                _showSearchResults = Value
            End Set
        End Property

        ''' <summary>
        ''' Gibt zurück oder legt fest, den Beginn der Selektion.
        ''' </summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), Category("galvolin.ui"), Browsable(False), DefaultValue(0), Description("Gibt zurück oder legt fest, den Beginn der Selektion.")>
        Public Property SelStart() As Integer
            Get
                ' Selection start and length are passed straight through to the inner text box.
                Return _mainPanel.SelectionStart
            End Get
            Set(ByVal Value As Integer)
                _mainPanel.SelectionStart = Value
            End Set
        End Property

        ''' <summary>
        ''' Gibt zurück oder legt fest, die Länge der Selektion.
        ''' </summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), Category("galvolin.ui"), Browsable(False), DefaultValue(0), Description("Gibt zurück oder legt fest, die Länge der Selektion.")>
        Public Property SelLenght() As Integer
            Get
                Return _mainPanel.SelectionLength
            End Get
            Set(ByVal Value As Integer)
                _mainPanel.SelectionLength = Value
            End Set
        End Property

        ''' <summary>
        ''' Gibt zurück oder legt fest, welche Leseart benutzt wird.
        ''' </summary>
        <Category("galvolin.ui"), DefaultValue(GetType(clsAktenroutinen.raEnumlleseart), "RaLesePB"),
        Description("Gibt zurück oder legt fest, welche Leseart benutzt wird.")>
        Public Property lLeseart() As clsAktenroutinen.raEnumlleseart
            Get
                Return _lLeseart
            End Get
            Set(ByVal Value As clsAktenroutinen.raEnumlleseart)
                _lLeseart = Value
                ' A zero value is replaced with RaLesePB, so the read mode can never be left
                ' empty.
                If _lLeseart = 0 Then                                           '#2993
                    _lLeseart = clsAktenroutinen.raEnumlleseart.RaLesePB     '#3247
                End If
            End Set
        End Property

        Private _lLeseart As clsAktenroutinen.raEnumlleseart = clsAktenroutinen.raEnumlleseart.RaLesePB     '#3247
        ''' <summary>
        ''' Chooses which number set_default_reference_number suggests.
        ''' </summary>
        Private _ANrVorschlag As AktenNrVorschlagEnum = AktenNrVorschlagEnum.ZuletztEingegebeneAktenNummer  '#1832

        ''' <summary>
        ''' Sucht eine Akte zu einer Adressnummer.
        ''' </summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden),
            Category("galvolin.ui"),
            Browsable(False),
            Description("Sucht eine Akte zu einer Adressnummer.")>
        Public WriteOnly Property Adressnummer() As Integer
            Set(ByVal Value As Integer)
                ' Clears the edit field, stores the address number and validates.
                ' executeSearchOrLoadData treats a positive address number as search input and
                ' shows the Akten of that address; doShowGrid resets the number to -1 afterwards.
                _mainPanel.EditText = String.Empty
                _iAdressnummer = Value
                Validate()
            End Set
        End Property

        Private m_KeineListBox As Boolean = False
        ''' <summary>
        ''' Gibt ?? zurück.
        ''' </summary>
        <Category("galvolin.ui"), Browsable(False), DefaultValue(False), ObsoleteAttribute("Verwendung unsicher - falls notwendig bitte bei 'xy' melden. Diese Eigenschift wird sonst nach Juni 2017 entfernt"), Description("Gibt ?? zurück.")>
        Public Property keineListbox() As Boolean
            Get
                Return m_KeineListBox
            End Get
            Set(ByVal value As Boolean)
                m_KeineListBox = value
            End Set
        End Property

        ''' <summary>
        ''' Enables special handling for numbers ending in "50" (year 1950): they are accepted
        ''' without loading an Akte.
        ''' </summary>
        Private _bIs50LogicEnabled As Boolean = False
        ''' <summary>
        ''' Gibt zurück und legt fest, ob die x/50 Aktennummern eingegeben werden können.
        ''' </summary>
        <Category("galvolin.ui"), DefaultValue(False), Description("Gibt zurück und legt fest, ob die x/50 Aktennummern eingegeben werden können.")>
        Public Property Is50LogicEnabled() As Boolean              'RMAK8.02
            Get
                Return _bIs50LogicEnabled
            End Get
            Set(ByVal value As Boolean)
                _bIs50LogicEnabled = value
            End Set
        End Property

        ''' <summary>
        ''' Gibt zurück und legt fest, welche AktenNummer vorgeschlagen wird. Diese wird bei der Initialisierung eingetragen.
        ''' </summary>
        <Category("galvolin.ui"), DefaultValue(GetType(AktenNrVorschlagEnum), "ZuletztEingegebeneAktenNummer"), Description("Gibt zurück und legt fest, welche AktenNummer vorgeschlagen wird. Diese wird bei der Initialisierung eingetragen.")>
        Public Property AktenNrVorschlag() As AktenNrVorschlagEnum            '#1832
            Get
                Return _ANrVorschlag
            End Get
            Set(ByVal value As AktenNrVorschlagEnum)
                _ANrVorschlag = value
            End Set
        End Property

#Region "comapt members"
        ''' <summary>
        ''' Reads or writes the raw edit text without the normalisation done by the Aktennummer
        ''' property.
        ''' </summary>
        Public Property Text As String
            Get
                Return _mainPanel.EditText
            End Get
            Set(value As String)
                _mainPanel.EditText = value
            End Set
        End Property

        Public ReadOnly Property Parts As clsAktennummer
            Get
                ' The parsed parts of the current input, or Nothing before the first text change.
                Return Me._clsAktennummer
            End Get
        End Property


        ''' <summary>
        ''' Gibt zurück oder legt fest, ob Unterakten (oder Foko unterkonten je nach mod-registry) angezeigt werden.
        ''' § Default Unterakten: Denn bei der Eingabe soll in keinen Fall die Hauptakte versehentlich geöffnet oder ein falsches Foko-Konto angesteuert werden.
        ''' </summary>
        <Category("galvolin.ui"), DefaultValue(True)>
        Public Property MitUnteraktenAnzeige As Boolean
            Get
                ' Sub-file display is only reported and stored while G.UnteraktenVerwenden is on;
                ' otherwise it reads False and is forced off.
                If G.UnteraktenVerwenden Then
                    Return Me._mainPanel.MitUnterAktenAnzeige
                End If
                Return False
            End Get
            Set(value As Boolean)
                If G.UnteraktenVerwenden Then
                    Me._mainPanel.MitUnterAktenAnzeige = value
                Else
                    Me._mainPanel.MitUnterAktenAnzeige = False
                End If
            End Set
        End Property


#End Region 'compat members
        <Obsolete("Does nothing"), System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
        Public Property FokoUnterFontSizeKorrektur() As Single
            Get
                Return _FokoUnterFontSizeKorrektur
            End Get
            Set(ByVal Value As Single)
                _FokoUnterFontSizeKorrektur = Value
            End Set
        End Property

        Private _FokoUnterFontSizeKorrektur As Single '#1913

        ''' <summary>
        ''' Leaving the control while a search runs, or while the number is mandatory and no Akte
        ''' with a number is loaded, returns the focus to the input, so the user cannot tab away.
        ''' </summary>
        Private Sub XPAktenNr_Leave(sender As Object, e As EventArgs) Handles Me.Leave  'siehe #4429
            If _searchOrLoadDataInProgress OrElse (_Aktennrpflicht AndAlso (_clsAkte Is Nothing OrElse _clsAkte.sAktennummer.Length <= 0)) Then   'RMAK1062.200 '#2972
                Me._mainPanel.Focus()   'Aktennummernsuche in Progress bzw. Pflichteingabeuebung: Focus zurueckgeben
            End If
        End Sub

        ''' <summary>
        ''' Gibt zurück oder legt fest, die aktuelle Aktenummer - dazu wird die Akte geladen!
        ''' </summary>
        <Category("galvolin.ui"), Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), Description("Gibt zurück oder legt fest, die aktuelle Aktenummer - dazu wird die Akte geladen!")>
        Public Property Aktennummer() As String
            Get
                ' In the designer the property reads empty.
                If Not Me.DesignMode Then
                    Dim sTemp As String = Me._mainPanel.EditText
                    If Not String.IsNullOrEmpty(sTemp) Then
                        ' Leading zeros are removed only when the text contains a slash: "007/24"
                        ' becomes "7/24" and is written back to the field, which raises the
                        ' text-change handling; "0042" is kept.
                        If InStr(sTemp, cs_slash) > 0 Then
                            Do While (sTemp.StartsWith("0"))
                                sTemp = sTemp.Substring(1)
                            Loop
                            If Me._mainPanel.EditText <> sTemp Then               '#1570
                                Me._mainPanel.EditText = sTemp
                            End If
                        End If
                        ' The trimmed text is returned even when no Akte has been loaded for it.
                        Return sTemp.Trim
                    End If
                End If
                Return String.Empty
            End Get
            Set(ByVal Value As String)
                ' Normalises the given number before putting it into the edit field; writing the
                ' field starts the text-change processing. Nothing happens except clearing the
                ' right label while a search or load runs, and an empty value just clears the
                ' field.
                Dim newText As String = Nothing
                Dim strParts() As String

                Me._rightLabel.Text = String.Empty
                If Me._searchOrLoadDataInProgress Then Return

                If String.IsNullOrEmpty(Value) Then
                    _mainPanel.EditText = String.Empty
                    Return
                End If

                If _mainPanel.MitUnterAktenAnzeige Then
                    If _mitForderungsKonto Then
                        ' InStr counts from 1, so in "12/24+3" the "+" sits at 6, beyond 3, and
                        ' the value goes to ZVAktennummer, which splits number, sub-file and
                        ' sub-account.
                        If Microsoft.VisualBasic.InStr(Value, "+") > 3 Then
                            ZVAktennummer = Value
                            Return
                        End If
                    End If
                Else
                    ' Without sub-file display a "-" suffix is cut off: "12/24-05" keeps "12/24";
                    ' with sub-accounts on, "05" goes into the sub-account combo.
                    strParts = Split(Value, "-")
                    If _mitForderungsKonto Then
                        If UBound(strParts) > 0 Then
                            Value = strParts(0)
                            _cboFokoUnter.Text = strParts(1)
                        End If
                    Else
                        If UBound(strParts) > 0 Then
                            Value = strParts(0)
                        End If
                    End If
                End If
                ' While this flag is True the text-change handler tells UnterAktenAnzeigen the
                ' text was not typed by hand, so the sub-file list is filled but not dropped down.
                m_AktenNrEingetragenUeberProperty = True
                ' Only text with a slash and a positive leading number counts as a number; newText
                ' then holds its trimmed form. Other text leaves newText Nothing, and the flag
                ' stays True after the setter returns.
                If InStr(Value, cs_slash) > 0 AndAlso MigrationHelp.iVal(Value) > 0 Then  'RMAK10.110
                    If Not _mitForderungsKonto AndAlso Not _mainPanel.MitUnterAktenAnzeige Then
                        ' Value is passed to RASplitABC with "-" only when neither sub-accounts
                        ' nor sub-file display are on.
                        RARuntime.Instance.RASplitABC(Value, Nothing, "-") '#2167
                    End If
                    newText = Trim(Value)
                Else
                    newText = Nothing
                End If
                ' With NotarFlag 1 the single input "0" is kept as a number.
                If m_NotarFlag = 1 Then                     '#1687
                    If Value = "0" Then
                        newText = "0"
                    End If
                End If


                If String.IsNullOrEmpty(Value) Then
                    Value = String.Empty
                End If
                ' The raw value is written first while the flag is still set; the normalised text
                ' is written again below with the flag cleared.
                Me._mainPanel.EditText = Value
                If Not String.IsNullOrEmpty(newText) Then
                    If _bIs50LogicEnabled Then
                        ' With the 50 handling on, numbers not ending in "50" (or too short to)
                        ' return here; both paths end with newText in the field and the flag
                        ' cleared.
                        If newText.Length <= 3 OrElse newText.Substring(newText.Length - 2, 2) <> "50" Then
                            Me._mainPanel.EditText = newText
                            m_AktenNrEingetragenUeberProperty = False
                            Return
                        End If
                    End If
                    m_AktenNrEingetragenUeberProperty = False
                    Me._mainPanel.EditText = newText        'Progress: Eintrag weiter verarbeiten
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gibt zurück oder legt fest, die ZVAktennummer (Aktennummer und Unterfoku).
        ''' </summary>
        <Category("galvolin.ui"), Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), Description("Gibt zurück oder legt fest, die ZVAktennummer (Aktennummer und Unterfoku).")>
        Public Property ZVAktennummer() As String
            Get
                ' Returns Nothing when there is no number. Otherwise the result is the number with
                ' its sub-file "-" turned into "+", followed by "-" and the sub-account: "12/24-3"
                ' with sub-account "05" gives "12/24+3-05".
                If String.IsNullOrEmpty(Aktennummer) Then Return Nothing
                Dim strUnterkonto As String = String.Empty
                ' With free-input styles any typed sub-account counts.
                If Me._cboFokoUnter.DropDownStyle = ComboBoxStyle.DropDown OrElse
               Me._cboFokoUnter.DropDownStyle = ComboBoxStyle.Simple Then '#1571 #2443
                    strUnterkonto = If(String.IsNullOrEmpty(_cboFokoUnter.Text), String.Empty, "-" & _cboFokoUnter.Text)
                ElseIf Me._cboFokoUnter.DropDownStyle = ComboBoxStyle.DropDownList Then
                    ' With a pick list only a selected, non-empty item counts, and only while the
                    ' list has items.
                    If _cboFokoUnter.Items.Count > 0 Then
                        strUnterkonto = If(
                            _cboFokoUnter.SelectedIndex >= 0 AndAlso Not String.IsNullOrEmpty(_cboFokoUnter.Text),
                            "-" & _cboFokoUnter.Text,
                            String.Empty
                        )
                    End If
                End If
                ' The "+" keeps the sub-file apart from the sub-account, which uses "-".
                Return Aktennummer.Replace("-", "+") & strUnterkonto
            End Get
            Set(ByVal Value As String)

                'Container beim Cfw und Control zurücksetzen
                If Len(Value) = 0 Then
                    ' Empty input is passed on as Nothing, which clears the edit field.
                    Aktennummer = Nothing
                    Return
                End If

                Dim strParts() As String
                Dim clsAktennummer As clsAktennummer

                ' With sub-accounts, "-" separates the sub-account and "+" marks the sub-file:
                ' "12/24+3-05" is parsed as "12/24-3" with sub-account "05".
                If MitFokoUnterkonto Then
                    strParts = Split(Value, "-")                            '#2909
                    If strParts.Count > 1 Then  'RMAK10.110
                        clsAktennummer = New clsAktennummer(strParts(0).Replace("+", "-"), True, False)
                    Else
                        clsAktennummer = New clsAktennummer(Value.Replace("+", "-"), True, False)
                        ' Input without a sub-account clears the combo text.
                        _cboFokoUnter.Text = ""
                    End If

                    ' Input that does not parse leaves the control unchanged.
                    If clsAktennummer.OK Then
                        If _mainPanel.MitUnterAktenAnzeige Then
                            ' The sub-file part is kept only while the sub-file display is on;
                            ' otherwise the main number is loaded.
                            Aktennummer = clsAktennummer.GetAktennummerMitUnterakte
                        Else
                            Aktennummer = clsAktennummer.GetAktennummerHauptakte
                        End If

                        ' Validation comes first because doGetAkte may refill the combo through
                        ' TriggerGetForderungskonten; the sub-account is added and selected
                        ' afterwards so it is not lost.
                        Validate()                                          '#2112
                        _mainPanel.setlbAnzeigeText()                       '#1340

                        If strParts.Count > 1 Then  'RMAK10.110
                            ' An unknown sub-account is added as an item so that even a pick list
                            ' can show it.
                            If _cboFokoUnter.Items.Count = 0 OrElse _cboFokoUnter.Items.IndexOf(strParts(1)) = -1 Then
                                _cboFokoUnter.Items.Add(strParts(1))
                            End If

                            _cboFokoUnter.Text = strParts(1)
                        End If
                    End If
                Else
                    ' Without sub-accounts the value goes unchanged to the Aktennummer setter.
                    Aktennummer = Value
                End If

            End Set

        End Property

        ''' <summary>
        ''' Gibt zurück oder legt fest, ob die Aktennummer nach der aktuellen Logik überprüft werden soll.
        ''' </summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden),
        Category("galvolin.ui"),
        Browsable(False),
        Obsolete(vbCrLf & "Bitte benutzen Sie 'IsOk' um die Eingabe entsprechend der Properties und Daten zu überprüfen." & vbCrLf & "Sie können aber auch direkt 'AktenFehlerNummer' und 'AktenFehlerText' nutzen." & vbCrLf & "Zusätzlich enthält die Eigenschaft 'Parts' die Ergebnisse der syntaktischen Analyse (also Jahrgang, Beteiligtennummer, ...).")>
        Public ReadOnly Property AktenNrOk() As Short
            Get
                ' Returns a status code: 1 when the loaded Akte matches the text and the error is
                ' none or the filing hint, 2 when no matching Akte is loaded and the number is
                ' optional, 3 on an exception, and 0 otherwise. A loaded Akte with another error
                ' also yields 0 whether or not the number is mandatory.
                Try
                    ' The compare uses the raw edit text, so any edit after the load counts as no
                    ' Akte, and the error is set to Aktennummer_fehlt as a side effect.
                    If _clsAkte Is Nothing OrElse _clsAkte.sAktennummer <> Me._mainPanel.EditText Then
                        setError(AktenFehlerNummerEnum.Aktennummer_fehlt)
                        If _Aktennrpflicht Then
                            Return 0
                        Else
                            Return 2
                        End If
                    Else
                        If (m_AktenfehlerNummer = AktenFehlerNummerEnum.KeinFehler) _
                                OrElse (m_AktenfehlerNummer = AktenFehlerNummerEnum.Hinweis_Akte_abgelegt) Then
                            Return 1
                        Else
                            If _Aktennrpflicht Then                                                             '#2972
                                setError(AktenFehlerNummerEnum.Aktennummer_fehlt)
                                Return 0
                            End If
                        End If
                    End If

                Catch ex As Exception
                    Return 3
                End Try
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Gibt zurück oder legt fest, ob die Aktennummer nach der aktuellen Logik überprüft werden soll.
        ''' </summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden),
        Category("galvolin.ui"),
        Browsable(False)>
        Public ReadOnly Property IsOk() As Boolean
            Get

                ' True when the loaded Akte matches the text with no error or only the filing
                ' hint. Text with no matching loaded Akte is also accepted when it is longer than
                ' three characters and either ends in "/50" with the 50 handling on, or parses as
                ' a valid number while NichtAngelegtZulaessig is set. Anything else, including an
                ' exception, gives False.
                Try
                    If _clsAkte Is Nothing OrElse _clsAkte.sAktennummer <> Me._mainPanel.EditText Then
                        ' The length is taken from the Aktennummer getter, after leading zeros are
                        ' removed; "1/2" and shorter text set Aktennummer_fehlt.
                        If Me.Aktennummer.Length > 3 Then

                            'Wenn Is50LogicEnabled, sollte Eingabe mit "/50" als akzeptabel angesehen werden
                            If Is50LogicEnabled AndAlso Me.Aktennummer.EndsWith("/50") Then
                                setError(AktenFehlerNummerEnum.KeinFehler)
                                Return True
                            End If

                            If NichtAngelegtZulaessig AndAlso
                                New clsAktennummer(Me.Aktennummer).OK Then

                                setError(AktenFehlerNummerEnum.KeinFehler)
                                Return True
                            End If
                        Else
                            setError(AktenFehlerNummerEnum.Aktennummer_fehlt)
                        End If
                    Else
                        If (m_AktenfehlerNummer = AktenFehlerNummerEnum.KeinFehler) _
                                OrElse (m_AktenfehlerNummer = AktenFehlerNummerEnum.Hinweis_Akte_abgelegt) Then
                            Return True
                        Else
                            If _Aktennrpflicht Then                                                             '#2972
                                setError(AktenFehlerNummerEnum.Aktennummer_fehlt)
                            End If
                        End If
                    End If

                Catch ex As Exception
                End Try

                Return False
            End Get
        End Property

        ''' <summary>
        ''' The last text for which an info box was shown or a suggestion was filled in. The
        ''' text-change handler clears it, so typing the same wrong number again shows the message
        ''' again.
        ''' </summary>
        Private lastEntry As String

#Region "private functions"
        ''' <summary>
        ''' Decides whether input contains anything besides digits, "/" (ASCII 47) and "-" (ASCII
        ''' 45), the range 47 to 57 covering "/" and "0" to "9". Any other character gives True, and
        ''' so does text of one or two characters, so "12/24" gives False while "12" and "Meier"
        ''' give True; empty text gives False.
        ''' </summary>
        Private Function bEnthältBuchstaben(ByVal lsEingabe As String) As Boolean
            Dim liPos As Integer
            Dim liX As Integer

            For liPos = 0 To lsEingabe.Length - 1
                liX = Asc(lsEingabe.Substring(liPos, 1))
                If (liX < 47 Or liX > 57) And liX <> 45 Then
                    Return True
                End If
            Next liPos

            If lsEingabe.Length > 0 AndAlso lsEingabe.Length < 3 Then
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Richtet den Control auf die neue Enabled-Eigenschaft ein
        ''' </summary>
        ''' <param name="bEnabled">Neuer Wert für Enabled</param>
        Private Sub setEnabledHelper(ByVal bEnabled As Boolean)

            ' The children change first, then the base state, and the buttons are recomputed last
            ' because setFeatureButton reads the new state.
            Me._mainPanel.Enabled = bEnabled
            Me._hpVerlauf.Enabled = bEnabled
            MyBase.Enabled = bEnabled
            Me.setFeatureButton()
        End Sub

        Private Sub getAkte(ByVal strAktennummer As String)
            ' Note data is added to the read mode with a bitwise Or only when the note indicator
            ' can be shown.
            If aktenNotizButtonVisible() Then
                getAkte(strAktennummer, _lLeseart Or clsAktenroutinen.raEnumlleseart.RaLeseAktenNotiz)
            Else
                getAkte(strAktennummer, _lLeseart)
            End If
        End Sub

        ''' <summary>
        ''' Re-entry guard for loading; executeSearchOrLoadData also checks it and skips its text
        ''' check during a load.
        ''' </summary>
        Private _alreadyGettingAkte As Boolean = False
        Private Sub getAkte(ByVal strAktennummer As String, ByVal lLeseart As clsAktenroutinen.raEnumlleseart)
            If _alreadyGettingAkte Then Return
            _alreadyGettingAkte = True
            Try
                ' A number of at least four characters ending in "50" is not loaded while the 50
                ' handling is on, so _clsAkte keeps its earlier value; the Finally still resets
                ' the guard.
                If _bIs50LogicEnabled AndAlso
                    (strAktennummer.Length >= 4) AndAlso (strAktennummer.Substring(strAktennummer.Length - 2, 2) = "50") Then      'RMAK8.02
                    Exit Sub
                End If

                ' The substitute flag is cleared before each call so it only reports this load.
                ' When the routine returned the main file in place of a missing sub-file, that
                ' data is discarded for an empty clsAkte and Akte_nicht_angelegt is recorded.
                Me._clsAktenroutinen.AktenDLL_bHauptAkteStattUnterAkte = False
                Me._clsAkte = _clsAktenroutinen.getakte_net(strAktennummer, lLeseart, False)                          '#1714
                If Me._clsAktenroutinen.AktenDLL_bHauptAkteStattUnterAkte Then          '#1570
                    Me._clsAkte = New clsAkte                                           '#1570
                    setError(AktenFehlerNummerEnum.Akte_nicht_angelegt, strAktennummer)
                End If
                ' Every completed load is offered to the history; the empty clsAkte above is
                ' skipped because it has no number.
                aktenHistoryPushItem()
                Return
            Catch ex As Exception
            Finally
                _alreadyGettingAkte = False
            End Try
        End Sub

        ''' <summary>
        ''' Set once the reactivation question has been asked for the current input; the text-change
        ''' handler resets it so a new input can ask again.
        ''' </summary>
        Private _bAktivieren_schon_abgefragt As Boolean
        ''' <summary>
        ''' Reactivates a filed Akte in memory. The Akte must first be locked; when another user
        ''' holds the lock, an info box names the user number and the error becomes
        ''' Akte_nicht_reaktiviert. Otherwise the full record is read if needed, the filing fields
        ''' are cleared and the lock is released.
        ''' </summary>
        Private Function reaktiviereAkte(ByVal lsAktennummer As String) As Boolean
            Dim Sperren As New SperrenClass

            If Not Sperren.Sperren(lsAktennummer) Then
                ' The user number is read from the lock info by removing "BenutzerNr:" and taking
                ' Val, so "BenutzerNr:12" gives 12.
                showInfo("Reaktivieren nicht möglich, diese Akte wird von Benutzer " & Val(Sperren.SperrInfoLesen(lsAktennummer).Replace("BenutzerNr:", vbNullString)) & " bearbeitet.")
                m_AktenfehlerNummer = AktenFehlerNummerEnum.Akte_nicht_reaktiviert

            Else
                ' The full record is read so the object holds every field, not only those of the
                ' normal read mode.
                If Me._lLeseart <> clsAktenroutinen.raEnumlleseart.RaAlleDatenLesen Then
                    getAkte(lsAktennummer, clsAktenroutinen.raEnumlleseart.RaAlleDatenLesen)
                    If Not _clsAkte Is Nothing Then
                        If _clsAkte.sAktennummer <> lsAktennummer Then          '#1570
                        End If
                    End If
                End If
                ' With lAblagenummer at 0, the later check in doGetAkte no longer treats the Akte
                ' as filed.
                _clsAkte.lAblagenummer = 0
                _clsAkte.dtAblagedatum = New Date
                _clsAkte.bAkteIstAbgelegt = False
                _clsAkte.sMandatsstatus = Nothing
                Sperren.Entsperren(lsAktennummer)
            End If
        End Function

        ''' <summary>
        ''' Fills the result grid from a text search in the name files. The control is disabled
        ''' during the search and restored to its earlier state in the Finally, which also sets
        ''' gyAktenanzeige to 1. Errors are shown in a message box with the stack trace.
        ''' </summary>
        Private Sub lesenamdateien(ByVal suchString As String)
            Dim canSort As Boolean = Me.Enabled
            Try

                Me.Enabled = False
                Dim colSuche = New colNamSuche
                If String.IsNullOrEmpty(m_AndererPoolpath) Then
                    _clsAktenroutinen.sAlternativerPool = String.Empty
                Else
                    _clsAktenroutinen.sAlternativerPool = m_AndererPoolpath
                End If

                ' A leading slash turns the rest into a pattern with "*g" appended, so "/24" is
                ' searched as "24*g"; a lone "/" is searched unchanged.
                If suchString.Length > 1 AndAlso suchString.StartsWith(cs_slash) Then
                    suchString = suchString.Substring(1) & "*g"
                End If
                ' Empty text and the bare pattern "*g" start no search, so the grid stays empty.
                If suchString.Length > 0 AndAlso suchString <> "*g" Then
                    If _clsAktenroutinen.AktenDLL_LeseNamDateien(suchString, colSuche, True) AndAlso colSuche.Count > 0 Then
                        'Grid mit akten anfuellen
                        For Each Akte As clsGefundeneAkte In colSuche
                            ' Sub-file numbers, which contain "-", are listed only while
                            ' G.UnteraktenVerwenden is on; filed Akten are shown in the filed
                            ' colour.
                            If G.UnteraktenVerwenden OrElse Akte.sAktenNr.Contains("-") = False Then
                                Me._tmpGrid.AddItem(Akte.sZeile)
                                If Akte.bAbgelegt Then
                                    Me._tmpGrid.Rows(Me._tmpGrid.RowCount - 1).DefaultCellStyle.ForeColor = frmGrid.abgelegt_color
                                End If
                            End If
                        Next
                    End If
                End If

            Catch ex As Exception                                               '#2304
                MsgBox(ex.Message.ToString & vbCrLf & ex.StackTrace.ToString, MsgBoxStyle.Critical + MsgBoxStyle.Question _
                                    + MsgBoxStyle.SystemModal, "Akteneingabe-Lesenamdateien")
            Finally
                Me.Enabled = canSort
                stm_akten_ui_info_ini.gyAktenanzeige = 1    'RMAK10.118
            End Try

        End Sub

        ''' <summary>
        ''' Fills the result grid with every Akte linked to _iAdressnummer, whatever the participant
        ''' position or status, using the same six-column order as initialisiereGrid. The control is
        ''' disabled meanwhile, and the alternative pool is passed on even when empty.
        ''' </summary>
        Private Sub leseadressen()

            Dim canSort As Boolean = Me.Enabled
            Try
                Me.Enabled = False
                _clsAktenroutinen.sAlternativerPool = Me.m_AndererPoolpath  '#2072

                Dim adrakte As New AdrInAkte
                adrakte.Get_Akten(_iAdressnummer, AdrInAkte.Beteiligtenposition.eNichtdefiniert, AdrInAkte.eAktenstatus.eAlleAkten)
                If adrakte.colAkten.Count > 0 Then
                    'Grid mit akten anfuellen
                    For Each Akte As adrAkte In adrakte.colAkten '"Aktenkurzbez. | Akte | SB | Ref. | AKz | Aktenbez. "
                        ' Sub-files are listed only while G.UnteraktenVerwenden is on.
                        If G.UnteraktenVerwenden OrElse Akte.Akte.Contains("-") = False Then 'RMAK10.111

                            Me._tmpGrid.Rows.Add(New Object() {Akte.Aktenkurzbezeichnung, Akte.Akte, Akte.SB, Akte.Referat, Akte.Aktenkennzeichen, Akte.Aktenlangbezeichnung})

                            ' A filing date later than the default Date value marks the row as
                            ' filed.
                            If Akte.Ablagedatum > Nothing Then
                                Me._tmpGrid.Rows(Me._tmpGrid.RowCount - 1).DefaultCellStyle.ForeColor = frmGrid.abgelegt_color
                            End If
                        End If
                    Next
                End If

            Catch ex As Exception
                MsgBox(ex.Message.ToString & vbCrLf & ex.StackTrace.ToString, MsgBoxStyle.Critical + MsgBoxStyle.Question _
                                    + MsgBoxStyle.SystemModal, "Akteneingabe-Leseadressen")
            Finally
                Me.Enabled = canSort
                stm_akten_ui_info_ini.gyAktenanzeige = 1    'RMAK10.118
            End Try

        End Sub

#Region "events"

        ''' <summary>
        ''' Stores a new note colour as an OLE colour on the loaded Akte and writes the Akte back
        ''' with the edit text as its key. Nothing is written when the colour is unchanged or when
        ''' no Akte or routines exist.
        ''' </summary>
        Private Sub _aiNotiz_AktennotitzFarbe(ByVal newColor As System.Drawing.Color) Handles _aiNotiz.On_AktenNotiz_Farbe
            If Not Me._clsAkte Is Nothing AndAlso Not _clsAktenroutinen Is Nothing Then
                If Me._clsAkte.lFarbeAktennotiz <> ColorTranslator.ToOle(newColor) Then
                    Me._clsAkte.lFarbeAktennotiz = ColorTranslator.ToOle(newColor)
                    Me._clsAktenroutinen.PutAkte(Me._mainPanel.EditText, Me._clsAkte)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Main busy flag. executeSearchOrLoadData and doGetAkte set it; while it is set, typing is
        ''' swallowed in MainPanel, text changes are ignored, the Aktennummer and ToolTipformat
        ''' setters do nothing, validating lets the focus go, and Leave pulls the focus back.
        ''' </summary>
        Private _searchOrLoadDataInProgress As Boolean = False
        ''' <summary>
        ''' Decides whether the focus may leave the input; setting e.Cancel keeps it there. The
        ''' checks run in this order: parent closing, Enter-only confirmation, busy state, unchanged
        ''' loaded number, then full validation.
        ''' </summary>
        Private Sub tbEingabe_Validating(ByVal sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles _mainPanel.Eingabe_Validating

            If Me._parentFormClosing Then 'Leere Daten bei dispose übertragen
                ' During closing the busy flag stays set for good, so the text cleared here starts
                ' no more loading.
                Me._searchOrLoadDataInProgress = True
                e.Cancel = False
                _mainPanel.EditText = String.Empty
                Return
            End If

            ' With JustKeyEnterConfirms, leaving without Enter while the sub-file list is closed
            ' and no Akte with a number is loaded discards the text and lets the focus go; with a
            ' loaded Akte the normal checks follow.
            If _force_validate = False AndAlso
               Me.JustKeyEnterConfirms AndAlso
               Me._mainPanel.DroppedDown = False AndAlso
               Me._key_enter_pressed = False Then

                '_key_enter_pressed prueft, ob enter gedrueckt wurde. Nur bei enter push soll ueberprueft werden
                If _clsAkte Is Nothing OrElse String.IsNullOrEmpty(_clsAkte.sAktennummer) Then
                    'eingabe ist noch leer
                    Me._searchOrLoadDataInProgress = False
                    ' Leaving is allowed and the unconfirmed text is discarded.
                    e.Cancel = False
                    _mainPanel.EditText = String.Empty
                    Return
                End If
            End If

            'wenn e.Cancel=True, wird das letzte Zeichen des Textes abgeschnitten
            If Me._searchOrLoadDataInProgress Then e.Cancel = False : Return

            ' The text still matches the loaded Akte, so nothing needs to be checked again.
            If Not _clsAkte Is Nothing AndAlso _mainPanel.EditText = _clsAkte.sAktennummer Then
                e.Cancel = False
                Return
            End If

            ' A failed validation keeps the focus and raises AuswahlLeer.
            e.Cancel = Not validateEditText()
            If e.Cancel Then 'Text ungültig
                Me.doFireAuswahlLeer() '#1959
                Return
            End If
            If _bAuswahlSchonErfolgt Then Return                             '#1959

            Return
        End Sub

        ''' <summary>
        ''' Runs the search or load and then judges the outcome. fReturnFalse holds the value
        ''' returned: True means the input is accepted and the focus may leave. It also starts the
        ''' Mahnstufe check and stores the last number. The early Exit Function paths skip the reset
        ''' of _force_validate and the closing of the drop-down at the end.
        ''' </summary>
        Private Function validateEditText() As Boolean

            Dim fReturnFalse As Boolean = False

            Try 'Text verarbeiten

                ' ShowSearchResults decides whether doubtful input opens the result grid.
                Dim suchErfolgreich = Me.executeSearchOrLoadData(_showSearchResults)

                If Not suchErfolgreich Then
                    Me._mainPanel.Mahnstufe = 0 '#3422

                    ' For a malformed number, or a filed Akte while ShowInfos is on, the message
                    ' is shown once per text; without the mandatory flag the input is still
                    ' accepted.
                    If m_AktenfehlerNummer = AktenFehlerNummerEnum.Aktennummer_fehlerhaft OrElse (m_AktenfehlerNummer = AktenFehlerNummerEnum.Akte_abgelegt AndAlso _show_infos) Then
                        If lastEntry <> _mainPanel.EditText Then
                            lastEntry = _mainPanel.EditText
                            showInfo(m_Aktenfehlertext)
                        End If
                        fReturnFalse = Not _Aktennrpflicht  '#2972
                        Exit Function
                    End If
                    ' An explicit Validate on an empty field raises AuswahlLeer so the host can
                    ' react to the cleared choice.
                    If m_AktenfehlerNummer = AktenFehlerNummerEnum.KeinFehler AndAlso
                        String.IsNullOrEmpty(_mainPanel.EditText) AndAlso
                        Me._force_validate Then

                        Me._mainPanel.Mahnstufe = 0 '#3422
                        Me.doFireAuswahlLeer()
                    End If
                End If

                ' From here on the input is accepted unless one of the checks below rejects it.
                fReturnFalse = True

                ' The checks run only for non-empty text or when the number is mandatory.
                If Not String.IsNullOrEmpty(_mainPanel.EditText) OrElse _Aktennrpflicht Then

                    Dim slashPos As Integer = _mainPanel.EditText.IndexOf(cs_slash)
                    ' fFake50 is True for text such as "7/50": a slash after the first character,
                    ' more than three characters and the ending "50".
                    Dim fFake50 As Boolean = Me._bIs50LogicEnabled AndAlso slashPos > 0 AndAlso _mainPanel.EditText.Length > 3 AndAlso _mainPanel.EditText.Substring(_mainPanel.EditText.Length - 2, 2) = "50"

                    If suchErfolgreich Then
                        If fFake50 Then
                            Me._bAuswahlSchonErfolgt = True
                            Return True
                        End If
                    End If

                    ' While the sub-file list is open the choice is not marked as made, so the
                    ' selection from the list can still raise the event.
                    If Not Me._mainPanel.DroppedDown Then
                        If suchErfolgreich AndAlso
                           Not _bAuswahlSchonErfolgt AndAlso
                           _clsAkte IsNot Nothing Then

                            Me._bAuswahlSchonErfolgt = True
                        End If
                    End If

                    If _clsAkte IsNot Nothing Then

                        ' An Akte object without a number means nothing was found, like the empty
                        ' clsAkte that getAkte creates for a missing sub-file.
                        If String.IsNullOrEmpty(_clsAkte.sAktennummer) Then

                            If Me._NichtAngelegtZulaessig = False Then
                                'Fehler setzen
                                If String.IsNullOrEmpty(_clsAkte.Vertrauensstellung.BerechtigungenAktuellerBenutzer.TextVorschlagKeineBerechtigungAktendaten) Then
                                    ' The trust-position text is used when the permission check
                                    ' supplies one; otherwise the "not set up" message is used
                                    ' with the entered text.
                                    setError(AktenFehlerNummerEnum.Akte_nicht_angelegt, Text)
                                Else
                                    setError(AktenFehlerNummerEnum.KeineBerechtigungWegenVertrauensstellung, _clsAkte.Vertrauensstellung.BerechtigungenAktuellerBenutzer.TextVorschlagKeineBerechtigungAktendaten)
                                End If
                                'nicht ausgewählt
                                clear_akte(True)
                                ' clear_akte has emptied the field and raised AuswahlLeer; the
                                ' function returns with the value still True, so the focus may
                                ' leave the empty field.
                                Exit Function
                            Else
                                ' An allowed but unknown number is still refused when the number
                                ' is mandatory; otherwise it counts as chosen.
                                If Me._Aktennrpflicht = True Then                                                       '#2972
                                    fReturnFalse = False
                                    Me._bAuswahlSchonErfolgt = False
                                Else
                                    Me._bAuswahlSchonErfolgt = True
                                End If
                            End If
                        End If

                    ElseIf Me._Aktennrpflicht = True Then                                                       '#2972
                        ' No Akte object at all is refused when the number is mandatory and
                        ' accepted otherwise.
                        fReturnFalse = False
                        Me._bAuswahlSchonErfolgt = False
                    Else
                        Me._bAuswahlSchonErfolgt = True

                    End If

                End If

                'RMVFW71
                If Me.Visible AndAlso _clsAkte IsNot Nothing AndAlso Not String.IsNullOrEmpty(_clsAkte.sAktennummer) Then

                    'Mahnstufe im Hintergrund ermitteln
                    If stm_akten_ui_info_ini.MahnstufeAnzeigen Then
                        ' When the worker is still busy, RunWorkerAsync throws, and the empty
                        ' Catch also skips storing the last number.
                        bw_ms.RunWorkerAsync()
                    End If

                    'Information schreiben
                    If Not _do_not_save_last_entry Then
                        ' Stores the number as the last one entered, which
                        ' set_default_reference_number can suggest later, unless
                        ' DoNotSaveLastEntry is set.
                        RARuntime.Instance.RALetzte_Aktennummer_schreiben(_clsAkte.sAktennummer)
                    End If

                End If

            Catch ex As Exception
            End Try

            ' Paths that reach the end always clear the forced flag and close the sub-file list.
            _force_validate = False
            Me._mainPanel.CloseAndHideDropDown(False)
            Return fReturnFalse
        End Function

        'RMVFW71
        Private Sub bw_ms_DoWork(ByVal sender As System.Object,
                                 ByVal e As System.ComponentModel.DoWorkEventArgs)
            ' Runs on a worker thread and reads the number of whatever Akte is loaded when it
            ' starts.
            e.Result = FibuDynamisch.GetMahnStatus(Me._clsAkte.sAktennummer)
        End Sub

        Private Sub bw_ms_Completed(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
            ' Runs back on the UI thread; the Mahnstufe sets the panel colour and the tooltip is
            ' rebuilt to show it.
            Me._mainPanel.Mahnstufe = DirectCast(e.Result, Integer)
            refreshToolTip()
        End Sub

        ''' <summary>
        ''' Handles Enter, Tab and a sub-file picked from the list. It marks Enter as pressed for
        ''' the validating handler, clears the choice flag and the loaded Akte so that validation
        ''' loads again, then validates and refreshes the display label.
        ''' </summary>
        Private Sub checkAkte() Handles _mainPanel.CheckAkte
            Me._key_enter_pressed = True
            Me._bAuswahlSchonErfolgt = False        '#3892 das ist das Flag für die Returntaste
            _clsAkte = Nothing
            If Me._searchOrLoadDataInProgress Then Return
            If Me._AutomatischWeiter AndAlso
                Not Me._clsAkte Is Nothing AndAlso
                 Not String.IsNullOrEmpty(Me._clsAkte.sAktennummer) Then

                Me.Parent.SelectNextControl(Me, True, True, False, True)     '#1570
            Else
                Me.Validate() '#1427
                Me._mainPanel.setlbAnzeigeText()                                        '#1340
            End If
        End Sub

        ''' <summary>
        ''' Forgets the loaded Akte, hides the note indicator, clears the panel (and its text on
        ''' request), raises AuswahlLeer and resets the choice flag.
        ''' </summary>
        Private Sub clear_akte(ByVal clearText As Boolean)
            _clsAkte = Nothing
            AktenNotizVisible = False
            _mainPanel.Clear(clearText)
            doFireAuswahlLeer()
            _bAuswahlSchonErfolgt = False
        End Sub

        ''' <summary>
        ''' Reacts to edits of the input. It does nothing while busy or when the text equals the
        ''' loaded number. Otherwise it drops an earlier choice, parses the text again, resets the
        ''' reactivation question, shows the placeholder tooltip, updates the sub-file and
        ''' sub-account controls according to the parse result, and finally raises the public
        ''' TextChanged.
        ''' </summary>
        Private Sub tbEingabe_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _mainPanel.EditTextChanged
            If Me._searchOrLoadDataInProgress Then Return

            lastEntry = String.Empty
            If _clsAkte Is Nothing OrElse _mainPanel.EditText <> _clsAkte.sAktennummer Then
                Try
                    If _bAuswahlSchonErfolgt Then
                        ' A choice already made is dropped, so the host gets AuswahlLeer as soon
                        ' as the confirmed number is edited.
                        clear_akte(False)
                    End If

                    _clsAktennummer = New clsAktennummer(_mainPanel.EditText, _mainPanel.MitUnterAktenAnzeige, _mitBeteiligtenZeichen)
                    Dim pruefung As PruefungEnum = _clsAktennummer.istAktenNummer()
                    Dim hauptakte As String = _clsAktennummer.GetAktennummerHauptakte()
                    _bAktivieren_schon_abgefragt = False
                    refreshToolTip("Aktennummer oder Aktenkurzbezeichung")

                    If _mainPanel.MitUnterAktenAnzeige Then
                        Dim esGibtUnterakten As Boolean = False
                        Select Case pruefung
                            Case PruefungEnum.KeineAktennummer
                                ' Text that is no number may still match a sub-file list; the
                                ' sub-account combo is disabled and the remembered main number is
                                ' cleared.
                                esGibtUnterakten = _mainPanel.UnterAktenAnzeigen(_clsAktennummer, Not m_AktenNrEingetragenUeberProperty)
                                FokuUnterKontenErmitteln(Nothing)
                                m_strAktennummerRecentlyUsed = Nothing
                            Case PruefungEnum.KorrekteAktennummer
                                ' The sub-file list is queried again only when the main number
                                ' differs from the one last used, or the text is not exactly the
                                ' main number; typing "12/24" twice queries once.
                                If m_strAktennummerRecentlyUsed <> hauptakte Or hauptakte <> _mainPanel.EditText Then
                                    m_strAktennummerRecentlyUsed = _mainPanel.EditText
                                    If _mainPanel.EditText.Contains(cs_slash) Then
                                        esGibtUnterakten = _mainPanel.UnterAktenAnzeigen(_clsAktennummer, Not m_AktenNrEingetragenUeberProperty)
                                    End If
                                End If
                                ' A plain valid number enables the sub-account combo.
                                FokuUnterKontenErmitteln(_mainPanel.EditText)
                            Case PruefungEnum.KorrekteAktennummerMitUnterakte
                                esGibtUnterakten = True
                                If m_strAktennummerRecentlyUsed <> hauptakte Or hauptakte <> _mainPanel.EditText Then
                                    m_strAktennummerRecentlyUsed = _mainPanel.EditText
                                    ' While the flag is set, for example after a history click or
                                    ' during a load, the list is not refreshed for a full sub-file
                                    ' number.
                                    If Not m_preventUnterAktenDropDown Then
                                        _mainPanel.UnterAktenAnzeigen(_clsAktennummer, Not m_AktenNrEingetragenUeberProperty)
                                    End If
                                End If
                                FokuUnterKontenErmitteln(Nothing)
                        End Select
                        ' The history popup is told whether sub-files exist so that it can offer
                        ' the sub-file drop-down.
                        _hpVerlauf.EsGibtUnterakten = esGibtUnterakten
                    Else
                        _hpVerlauf.EsGibtUnterakten = False
                    End If
                Catch ex As Exception
                End Try

                RaiseEvent TextChanged(sender, e)
            End If
        End Sub

#End Region 'events

        ''' <summary>
        ''' Für die Feste Größe ist die im Parent erstellte Font nicht passend 
        ''' -> in der Ui-Library war diese 7.8pt (diese durfte ja keiner ändern)
        ''' </summary>
        Protected Overloads Overrides ReadOnly Property DefaultSize() As Size
            Get
                ' Designer default size; the real size comes from GetPreferredSize.
                Return New Size(500, 500)
            End Get
        End Property

        Protected Overrides Sub OnFontChanged(e As EventArgs)

            ' Layout is suspended so that LayoutSizes calls caused by child font and size changes
            ' during the base handler are counted and then run once at resume.
            InternalSuspendLayout()

            Try
                MyBase.OnFontChanged(e)
            Finally
                InternalResumeLayout()
            End Try

        End Sub

        Private m_preventUnterAktenDropDown As Boolean = False
        Private m_strAktennummerRecentlyUsed As String

        ''' <summary>
        ''' -1 means the sort order has not yet been read from the stored settings.
        ''' </summary>
        Private _lastSortColumnIndex As Integer = -1
        Private _lastSortDescending As Boolean = False

        ''' <summary>
        ''' After a grid row is committed, the Aktennummer from column 1 of the last selected row
        ''' goes into the edit field; doShowGrid then loads it. Errors are shown in a message box.
        ''' </summary>
        Private Sub m_gridForm_AfterCommitSelection() Handles _gridForm.AfterCommitSelection
            Try
                If Me._gridForm.XpGrid1.SelectedRows.Count > 0 Then
                    If Not String.IsNullOrEmpty(_gridForm.XpGrid1.SelectedRows(0).Cells(1).FormattedValue.ToString) Then
                        'Akte
                        Me._mainPanel.EditText = Me._gridForm.XpGrid1.Rows(Me._gridForm.lastSelectedRowIndex).Cells(1).FormattedValue.ToString
                    End If
                End If
            Catch ex As Exception
                MsgBox("Operation aborted." & vbNewLine & vbNewLine & "Application error message : " & vbNewLine & ex.Message & vbNewLine & "Error Stack Information : " & vbNewLine & vbNewLine & "Project Name : (Aktennrocx)" & vbNewLine & "Module Name : (AdrControl)" & vbNewLine & "Routine Name : (m_gridFormEvents_BeforeCommitSelection)" & vbNewLine & ex.Source, MsgBoxStyle.Exclamation)
            End Try
        End Sub

        ''' <summary>
        ''' Cancels the commit unless the selected row has text in column 1, so placeholder rows
        ''' such as "Keine Akte gefunden", which sit in column 0, cannot be chosen.
        ''' </summary>
        Private Sub m_gridForm_BeforeCommitSelection(ByRef Cancel As Boolean) Handles _gridForm.BeforeCommitSelection
            Try
                Cancel = True
                If _gridForm.XpGrid1.SelectedRows.Count > 0 Then
                    If Not String.IsNullOrEmpty(_gridForm.XpGrid1.SelectedRows(0).Cells(1).FormattedValue.ToString) Then
                        Cancel = False
                    End If
                End If
            Catch ex As Exception
                MsgBox("Operation aborted." & vbNewLine & vbNewLine & "Application error message : " & vbNewLine & ex.Message & vbNewLine & "Error Stack Information : " & vbNewLine & vbNewLine & "Project Name : (Aktennrocx)" & vbNewLine & "Module Name : (AdrControl)" & vbNewLine & "Routine Name : (m_gridFormEvents_BeforeCommitSelection)" & vbNewLine & ex.Source, MsgBoxStyle.Exclamation)
            End Try
        End Sub
        ''' <summary>
        ''' Set by Enter or Tab (through checkAkte) and by a history click; any other key in
        ''' MainPanel clears it. The validating handler reads it for JustKeyEnterConfirms.
        ''' </summary>
        Private _key_enter_pressed As Boolean = False
        ''' <summary>
        ''' A history pick acts like typing the number and pressing Enter, with the sub-file
        ''' drop-down held back.
        ''' </summary>
        Private Sub hpVerlauf_HistoryClick(ByVal Sender As System.Object, ByVal Value As System.String) Handles _hpVerlauf.HistoryClick
            _key_enter_pressed = True
            m_preventUnterAktenDropDown = True
            Me._mainPanel.EditText = Value
            Me.Validate()
            Me._mainPanel.setlbAnzeigeText() '#1340

        End Sub

        ''' <summary>
        ''' Gibt zurück oder legt fest, ob die Schrift Fett dargestellt wird.
        ''' </summary>
        <Category("galvolin.ui"), Browsable(False), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), DefaultValue(False), Description("Gibt zurück oder legt fest, ob die Schrift Fett dargestellt wird."), Obsolete("Please use SetBold extension directly - this Property will be deleted soon")>
        Public Property FontBold() As Boolean
            Get
                Return Me.Font.Bold
            End Get
            Set(ByVal Value As Boolean)
                ' Bold is changed only when it differs, but the control is repainted on every
                ' assignment.
                If Me.Font.Bold <> Value Then
                    Me.Font = Me.Font.SetBold(Value)
                End If
                Me.Refresh()
            End Set
        End Property

        ''' <summary>
        ''' Gibt zurück oder legt fest, welche Schrift verwendet wird.
        ''' </summary>
        <Category("galvolin.ui"), Browsable(False), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), DefaultValue("Microsoft Sans Serif"), Description("Gibt zurück oder legt fest, welche Schrift verwendet wird."), Obsolete("Please set font directly - this Property will be deleted soon")>
        Public Property FontName() As String
            Get
                Return Me.Font.Name
            End Get
            Set(ByVal Value As String)
                If Me.Font.Name <> Value Then
                    Try
                        ' An unusable font name leaves the old font in place.
                        Me.Font = New System.Drawing.Font(Value, Me.Font.Size, Me.Font.Style)
                    Catch ex As Exception
                        'Schriftart ist fehlerhaft und damit nicht verwendbar. Control behält seine alte Schriftart.
                    End Try
                    Me.Refresh()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gibt zurück oder legt fest, die Größe der Schrift.
        ''' </summary>
        <Category("galvolin.ui"), Browsable(False), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), DefaultValue(8.25F), Description("Gibt zurück oder legt fest, die Größe der Schrift."), Obsolete("Please use SetSize extension directly - this Property will be deleted soon")>
        Public Property FontSize() As Single
            Get
                Return Me.Font.Size
            End Get
            Set(ByVal Value As Single)
                If Me.Font.Size <> Value Then
                    ' Size is changed only when it differs; the repaint happens every time.
                    Me.Font = Me.Font.SetSize(Value)
                End If
                Me.Refresh()
            End Set
        End Property

        ''' <summary>
        ''' Veraltet. Und ohne Funktion. Wird bald gelöscht.
        ''' </summary>
        <Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), Category("galvolin.ui"), DefaultValue(True), ObsoleteAttribute("Veraltet. Und ohne Funktion. Wird bald gelöscht.")>
        Public Property GrößeNichtAutomatischAnpassen() As Boolean '#2898
            Get
                ' Always reads True and ignores assignments.
                Return True
            End Get
            Set(ByVal Value As Boolean)
                'Property veraltet 
            End Set
        End Property

        ''' <summary>
        ''' Gibt zurück oder legt fest, ob die Eingabe eines Korrespondenzbuchstabens mit zusätzlichen Daten nach der eigentlichen Aktennummer möglich ist.
        ''' </summary>
        <Category("galvolin.ui"), Browsable(False), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), DefaultValue(False),
        Obsolete("Bitte benutzen Sie die Eigenschaft 'MitBeteiligtenZeichen'"), Description("Gibt zurück oder legt fest, ob die Eingabe eines Korrespondenzbuchstabens mit zusätzlichen Daten nach der eigentlichen Aktennummer möglich ist.")>
        Public Property MitKorrBuchstabe() As Boolean
            Get
                ' Alias of MitBeteiligtenZeichen that reads and writes the same field.
                Return _mitBeteiligtenZeichen
            End Get
            Set(ByVal Value As Boolean)
                _mitBeteiligtenZeichen = Value
            End Set
        End Property

        ''' <summary>
        ''' Gibt zurück oder legt fest, KeinGridbeiLostfocus.
        ''' </summary>
        <Category("galvolin.ui"),
        Browsable(False),
        DefaultValue(False),
        ObsoleteAttribute("Bitte benutzen Sie die Eigenschaft 'ShowSearchResults'). Beachten Sie bitte dabei, dass die Logik umgekehrt ist."),
        Description("Gibt zurück oder legt fest, KeinGridbeiLostfocus.")>
        Public Property KeinGridbeiLostfocus() As Boolean '#1970
            Get
                ' Always reads False and ignores assignments.
                Return False
            End Get
            Set(ByVal Value As Boolean)
            End Set
        End Property

        <DefaultValue(2), Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
        Public Property LeftPadding() As Integer
            Get
                ' Passed through to the inner text box and the display label.
                Return _mainPanel.LeftPadding
            End Get
            Set(ByVal value As Integer)
                _mainPanel.LeftPadding = value
            End Set
        End Property

        ''' <summary>
        ''' Führt die Suche oder das (ggf. mehrmalige) Laden der Akte durch.
        ''' </summary>
        ''' <param name="showGrid">Soll eine Grid-anzeige erzwungen werden?</param>
        ''' <remarks>Enthält der Rückgabewert false, wurde keine Akte gefunden bzw. kein Grid angezeigt.</remarks>
        Private Function executeSearchOrLoadData(ByVal showGrid As Boolean) As Boolean
            ' Central check. It returns False while busy or for empty optional input. Otherwise it
            ' classifies the edit text: search text leads to the result grid through doShowGrid,
            ' and an Aktennummer is loaded through doGetAkte. The busy flag is set for the whole
            ' run and cleared in the Finally, and errors are shown in a message box. The result is
            ' True when an Akte was found or a grid was shown.
            Dim preventDropDownZuruecksetzen As Boolean = False

            ' A nested call during a load returns False without touching anything.
            If Me._searchOrLoadDataInProgress Then Return False

            Dim bReturnValue As Boolean = False

            Me._searchOrLoadDataInProgress = True
            Try

                If Not _Aktennrpflicht AndAlso
                    String.IsNullOrEmpty(_mainPanel.EditText) AndAlso
                    Me._iAdressnummer <= 0 Then

                    ' Empty optional input is no error; the Finally still resets the flags.
                    setError(AktenFehlerNummerEnum.KeinFehler)              '#2972
                    Return False
                End If

                'Eine Aktennummer vorhanden

                If _mainPanel.MitUnterAktenAnzeige Then
                    ' The sub-file drop-down is held back during the check; the flag is reset
                    ' afterwards only if this call set it, so a flag set by a history click stays.
                    If Me.m_preventUnterAktenDropDown = False Then
                        Me.m_preventUnterAktenDropDown = True
                        preventDropDownZuruecksetzen = True
                    End If

                    'Leere Unteraktennummer am Ende abschneiden
                    Dim strParts() As String = Split(Me.Aktennummer, "-")
                    ' A trailing empty sub-file part, as in "12/24-", is detected here.
                    If UBound(strParts) > 0 AndAlso Len(strParts(1)) = 0 Then
                        Me.Aktennummer = strParts(0)
                    End If
                Else
                    ' Without sub-file display any open sub-file list is closed.
                    Me._mainPanel.CloseAndHideDropDown(False)                '#1244
                End If

                ' No classification while getAkte is loading.
                If Not Me._alreadyGettingAkte Then
                    ' Set by doShowGrid: the nested validation right after the grid consumes the
                    ' flag once and skips classification.
                    If Me._bGridanzeige Then                                                            '#2404#2879 '#3894
                        Me._bGridanzeige = False
                    Else
                        'Check,ob int. Wert bzw.String
                        setError(AktenFehlerNummerEnum.KeinFehler)
                        ' Classifies the text: Ziffern leads to the search and grid branch,
                        ' Buchstaben to loading, and Leer to neither.
                        Dim iTextTyp As TextTypEnum
                        Dim clsAktennummerBarcode As clsAktennummerBarcode
                        Dim eingabeLaenge As Integer

                        ' A pending address number always leads to the grid of that address's
                        ' Akten.
                        If Me._iAdressnummer > 0 Then
                            iTextTyp = TextTypEnum.Ziffern
                        Else
                            Dim slashPos As Integer = InStr(Me.Aktennummer, cs_slash)
                            eingabeLaenge = Me.Aktennummer.Length
                            If slashPos = 0 Then
                                ' Input without a slash is tried as a barcode; when it parses, the
                                ' address number in it is kept in m_lBarcodeAdressnummer.
                                clsAktennummerBarcode = New clsAktennummerBarcode(Me.Aktennummer) '#1939
                                If clsAktennummerBarcode.OK Then
                                    Me.Aktennummer = clsAktennummerBarcode.GetAktennummer                   '#1939
                                    Me.m_lBarcodeAdressnummer = clsAktennummerBarcode.Adressnummer          '#1939
                                End If

                                eingabeLaenge = InStr(Me.Aktennummer, cs_slash)
                                eingabeLaenge = Me.Aktennummer.Length
                            End If

                            If Not String.IsNullOrEmpty(Me._mainPanel.EditText) Then
                                Try

                                    ' Search text is text whose Val is 0 while it does not start
                                    ' with "0", text with other characters or under three
                                    ' characters, or text longer than 13. So "Meier" and "12" are
                                    ' searched, while "12/24" and "0/24" are loaded.
                                    If ((Val(Me._mainPanel.EditText) = 0 AndAlso Me._mainPanel.EditText.Substring(0, 1) <> "0") _
                                                            Or bEnthältBuchstaben(Me._mainPanel.EditText) _
                                                            Or eingabeLaenge > 13) Then                                     '#1586

                                        iTextTyp = TextTypEnum.Ziffern
                                    Else
                                        iTextTyp = TextTypEnum.Buchstaben
                                    End If
                                Catch ex As Exception                                                               '#2304
                                    ' Text that cannot be classified is treated as search text.
                                    iTextTyp = TextTypEnum.Ziffern
                                End Try

                                ' A leading slash always means a search; lesenamdateien turns
                                ' "/24" into the pattern "24*g".
                                If Me._mainPanel.EditText.StartsWith(cs_slash) Then 'Aktennummer beginnt mit Slash
                                    iTextTyp = TextTypEnum.Ziffern
                                End If
                            Else
                                ' Empty text, reached only when the number is mandatory, starts
                                ' neither branch and returns False.
                                iTextTyp = TextTypEnum.Leer                                         '#2208
                            End If
                        End If

                        Select Case iTextTyp
                            Case TextTypEnum.Ziffern
                                ' Text starting with "*A" searches addresses: "*A123" takes 123 as
                                ' the address number and "*AMeier" searches names. The grid of
                                ' Akten is forced when more than one address was counted.
                                If Me._mainPanel.EditText.Length > 2 AndAlso
                                    Me._mainPanel.EditText.StartsWith("*A") Then    '#2844

                                    Dim count As Integer = Me.adress_suche(Me._mainPanel.EditText.Substring(2))
                                    bReturnValue = count > 0
                                    showGrid = (count > 1)  'Grid zeigen, wenn mehr als ein Datensatz gefunden wurde
                                End If

                                'hier wird jetzt das Grid angezeigt
                                If showGrid Or Me._iAdressnummer > 0 Then
                                    doShowGrid()
                                    bReturnValue = True
                                End If

                            Case TextTypEnum.Buchstaben
                                ' A number is loaded and checked directly.
                                bReturnValue = Me.doGetAkte(Me._mainPanel.EditText)

                        End Select
                    End If
                End If

                If preventDropDownZuruecksetzen Then
                    Me.m_preventUnterAktenDropDown = False
                End If

            Catch ex As Exception
                MsgBox(ex.Message.ToString & vbCrLf & ex.StackTrace.ToString, MsgBoxStyle.Critical + MsgBoxStyle.Question +
                        MsgBoxStyle.SystemModal, "Akteneingabe-eSORLD")
            Finally
                ' Always cleared, even after an error, so the next check classifies normally.
                Me._bGridanzeige = False                    '#2879
                Me._searchOrLoadDataInProgress = False
            End Try

            Return bReturnValue
        End Function
        Private _bGridanzeige As Boolean                    '#2879
        ''' <summary>
        ''' True once AuswahlErfolgt has been raised for the current input; it makes sure the event
        ''' fires once and that the next edit first raises AuswahlLeer.
        ''' </summary>
        Private _bAuswahlSchonErfolgt As Boolean = False
        ''' <summary>
        ''' -1 means no address is pending; values above 0 send the next check to the grid of that
        ''' address's Akten.
        ''' </summary>
        Private _iAdressnummer As Integer = -1
        Private _sAdressname As String = String.Empty

        ''' <summary>
        ''' Analysiert den Eingabetext als Adressname o.ä. und startet ggf. die Suche in der Adressdatei
        ''' </summary>
        ''' <param name="searchText">Suchtext (also Adressname, etc.)</param>
        ''' <returns>die Anzahl der gefundenen Adressen </returns>
        Private Function adress_suche(ByVal searchText As String) As Integer
            ' Reads the text after the first two characters ("*A") straight from the edit field.
            ' Digits set the address number directly and leave the count at 0. A name starts a
            ' surname search: exactly one hit sets its address number with the count still 0, and
            ' several hits open a pick dialog. The caller shows the grid of Akten whenever an
            ' address number is set afterwards.
            Dim count As Integer = 0
            Dim strFind As String = Me._mainPanel.EditText.Substring(2) 'RMAK10.155 ohne "*A"
            Dim iAdrNr As Integer = -1
            Me._iAdressnummer = -1
            Me._sAdressname = String.Empty
            If Integer.TryParse(strFind, iAdrNr) Then                                   '#3548
                Me._iAdressnummer = iAdrNr
            Else
                _sAdressname = strFind
            End If

            If Not String.IsNullOrEmpty(Me._sAdressname) Then
                Dim _adressenClass_net As New AdressenClass
                Dim _colSuchNachnamenEx As New colSuchNachnamenEx
                _adressenClass_net.AdressDLL_SucheNachnamenEx(Me._sAdressname, _colSuchNachnamenEx)
                If _colSuchNachnamenEx.Count = 1 Then
                    Me._iAdressnummer = _colSuchNachnamenEx.Item(0).lAdressnummer
                Else
                    'Grid
                    Dim frmGrid As New frmGrid
                    ' The dialog is positioned under the control with the search name in its
                    ' caption.
                    frmGrid.Text = "Auswahl der gefundenen Namen (" & Me._sAdressname & ")"
                    ' Column 0 holds the address number, which is parsed back after the pick.
                    frmGrid.XpGrid1.FormatString = " AdressNr |- |< Name |< Vorname | PLZ |< Ort |< Straße | K1 | K2 | K3 | Zusatz | Telefon | Fax | Tel2 | Mobil | Geb. | EMail "  '#3226
                    For Each adrInfo As clsAdrInfo In _colSuchNachnamenEx
                        If Not String.IsNullOrEmpty(adrInfo.sTabellenEintragNeu) Then       '#2758
                            frmGrid.XpGrid1.AddItem(adrInfo.sTabellenEintragNeu)
                        End If
                    Next

                    count = frmGrid.XpGrid1.RowCount
                    frmGrid.XpGrid1.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
                    frmGrid.Location = Me.PointToScreen(New System.Drawing.Point(0, Me.Height))

                    frmGrid.mnuAbgelegte.Visible = False
                    ' No hit shows a placeholder row, then clears the edit field; no address
                    ' number is set.
                    If count = 0 Then
                        frmGrid.XpGrid1.Rows.Add("Kein Name gefunden")  'RMAK10.118
                        frmGrid.ShowDialog()
                        Me._mainPanel.EditText = String.Empty
                    ElseIf count > 1 Then
                        ' With several rows the dialog is modal and owned by the control. A
                        ' confirmed pick sets the address number from column 0 of the selected
                        ' row, and a cancel clears the edit field. When exactly one row is left,
                        ' no dialog is shown and no address number is set.
                        frmGrid.ShowDialog(Me)
                        If Not frmGrid.bAbbruch Then
                            Int32.TryParse(frmGrid.XpGrid1.SelectedRows(0).Cells(0).Value.ToString, Me._iAdressnummer)
                            count = frmGrid.XpGrid1.RowCount
                        Else
                            Me._mainPanel.EditText = String.Empty '#3395
                        End If
                    End If
                End If
            End If
            Return count
        End Function

        ''' <summary>
        ''' Parses, checks and loads one Aktennummer. It returns True when a loaded Akte, or an
        ''' input accepted by the settings, is valid, and then raises AuswahlErfolgt once. Syntax
        ''' and licence checks return early through setError. The sub-account combo, tooltip and
        ''' buttons are updated after the load. The busy flag is set here too because doShowGrid
        ''' calls this method directly, and the Finally clears it.
        ''' </summary>
        Private Function doGetAkte(ByVal sAktennummer As String) As Boolean
            Dim bReturnValue As Boolean = False
            Dim vbMsgboxResult As MsgBoxResult

            Try
                Me._searchOrLoadDataInProgress = True
                ' The old parse is dropped so nothing stale remains when the checks below return
                ' early.
                If Me._clsAktennummer IsNot Nothing Then                                '#1612
                    Me._clsAktennummer = Nothing                                        '#1612
                End If

                If m_NotarFlag = 2 Then
                    ' NotarFlag 2 accepts every input without parsing or loading.
                    Return setError(AktenFehlerNummerEnum.KeinFehler)                                        '#1687
                End If
                If m_NotarFlag = 1 Then                                                 '#1687
                    ' NotarFlag 1 accepts the single input "0".
                    If sAktennummer = "0" Then
                        Return setError(AktenFehlerNummerEnum.KeinFehler)
                    End If
                End If

                Me._clsAktennummer = New clsAktennummer(sAktennummer, _mainPanel.MitUnterAktenAnzeige, _mitBeteiligtenZeichen)

                'Check,ob Akten nummer in Ordnung ist
                If Me._clsAktennummer.OK = False Then
                    ' setError clears the text for a malformed number and returns True.
                    Return setError(AktenFehlerNummerEnum.Aktennummer_fehlerhaft)
                End If

                ' With the 50 handling on, year 1950 is accepted without loading: the field is
                ' reduced to the main number and the choice is reported at once.
                If _bIs50LogicEnabled AndAlso _clsAktennummer.Jahrgang = 1950 Then
                    If Me._mainPanel.EditText <> Me._clsAktennummer.GetAktennummerHauptakte Then
                        Me._mainPanel.EditText = Me._clsAktennummer.GetAktennummerHauptakte
                    End If
                    doFireAuswahlErfolgt()
                    setError(AktenFehlerNummerEnum.KeinFehler)
                    Return True
                End If

                If Me._clsAktennummer.Adressnummer > 0 Then
                    ' A number that carries an address number is handed to the Adressnummer
                    ' setter, which clears the field and validates again for that address.
                    Me.Adressnummer = Me._clsAktennummer.Adressnummer
                    Return False
                Else
                    If Me._clsAktennummer.istAktenNummer() = PruefungEnum.KeineAktennummer Then
                        setError(AktenFehlerNummerEnum.Aktennummer_fehlerhaft)
                    Else
                        Dim Aktennummer As String = String.Empty

                        'Fehler, wenn Akte bzw. StartLizenz in Kraft ist #1688
                        If modmain_adressen.RAPLATZ.lStartLizenz > 1 Then
                            ' With a start licence above 1, a Jahrgang below lStartLizenz is
                            ' refused; at or above it, a LaufendeNummer above 200 is refused.
                            If Me._clsAktennummer.Jahrgang < modmain_adressen.RAPLATZ.lStartLizenz Then
                                Return setError(AktenFehlerNummerEnum.Aktenjahrgang_start_Lizenz)
                            Else
                                If Me._clsAktennummer.LaufendeNummer > 200 Then
                                    Return setError(AktenFehlerNummerEnum.Lfd_Nummer_Start_lizenz)
                                End If
                            End If
                        End If

                        ' Running numbers above 99999 are refused unless the SQL backend is in
                        ' use.
                        If (Me._clsAktennummer.LaufendeNummer > 99999) AndAlso Not G.IsSql Then
                            'Fehler, wenn Akte fehlerhaft
                            Return setError(AktenFehlerNummerEnum.Lfd_Nummer_zu_gross)
                        End If

                        ' The number to load is computed only while the control is visible or
                        ' validation was forced; otherwise it stays empty. The main number is used
                        ' unless sub-files are in use.
                        If Me.Visible OrElse _force_validate Then
                            If G.UnteraktenVerwenden = False Then
                                Aktennummer = Me._clsAktennummer.GetAktennummerHauptakte
                            Else
                                Aktennummer = Me._clsAktennummer.GetAktennummerMitUnterakte
                            End If
                            _force_validate = False
                        End If
                        ' The year check below needs a slash after the first character of the
                        ' smallest number; "1/70" has it at index 1.
                        Dim slash As Integer = 0
                        If Not String.IsNullOrEmpty(_kleinsteAktennummer) Then                                              '#1707
                            slash = _kleinsteAktennummer.IndexOf(cs_slash)
                        End If
                        If slash >= 1 Then
                            ' With the 50 handling on, year 1950 is exempt from the
                            ' smallest-number check.
                            If _bIs50LogicEnabled Then                                                      'RMAK8.02
                                If _clsAktennummer.Jahrgang <> 1950 Then
                                    If (clsAktennummerZV.AktenJahrgang(_kleinsteAktennummer, slash) > Me._clsAktennummer.Jahrgang _
                                      Or Me._clsAktennummer.Jahrgang < 1970) Then

                                        setError(AktenFehlerNummerEnum.Kleiner_erste_Aktennummer)
                                    End If
                                End If
                            Else

                                ' A year before the smallest number's year, or before 1970,
                                ' records Kleiner_erste_Aktennummer but does not stop the load, so
                                ' a later setError may replace the error.
                                If (clsAktennummerZV.AktenJahrgang(_kleinsteAktennummer, slash) > Me._clsAktennummer.Jahrgang _
                                    Or Me._clsAktennummer.Jahrgang < 1970) Then

                                    setError(AktenFehlerNummerEnum.Kleiner_erste_Aktennummer)
                                End If
                            End If
                        End If

                        ' Created on demand with record locking off when OnCreateControl did not
                        ' create it.
                        If Me._clsAktenroutinen Is Nothing Then
                            Me._clsAktenroutinen = New clsAktenroutinen
                            Me._clsAktenroutinen.AktenDLL_KeinenDatensatzLock = True
                        End If

                        ' The alternative pool is set before each load so a cleared setting takes
                        ' effect at once.
                        If Not String.IsNullOrEmpty(Me.m_AndererPoolpath) Then
                            Me._clsAktenroutinen.sAlternativerPool = Me.m_AndererPoolpath
                        Else
                            Me._clsAktenroutinen.sAlternativerPool = String.Empty
                        End If

                        ' When the sub-file number returns no Akte while sub-files are in use, the
                        ' main number is loaded instead.
                        getAkte(Aktennummer)

                        If _clsAkte Is Nothing AndAlso G.UnteraktenVerwenden Then
                            getAkte(_clsAktennummer.GetAktennummerHauptakte)
                        End If

                        'Aktennotiz: edit forecolor
                        Me._aiNotiz.UpdatePic(Akte)
                        ' An Akte counts as found when it has a number and a creation date, or
                        ' when unknown numbers are allowed.
                        If Not _clsAkte Is Nothing AndAlso Not String.IsNullOrEmpty(Me._clsAkte.sAktennummer) AndAlso
                            (Me._clsAkte.dtAnlagedatum <> Nothing OrElse Me._NichtAngelegtZulaessig) Then  '#1570

                            ' The loaded number replaces the text when the routine substituted the
                            ' main file or the text differs, for example in its form.
                            If Me._clsAktenroutinen.AktenDLL_bHauptAkteStattUnterAkte OrElse Me._mainPanel.EditText <> Me._clsAkte.sAktennummer Then  '#1177
                                Me._mainPanel.EditText = Me._clsAkte.sAktennummer
                            End If
                            ' A found Akte counts as success unless the filing checks below change
                            ' that.
                            bReturnValue = True
                            'Prüfen,ob Akte schon abgelegt ist
                            If Me._clsAkte.lAblagenummer > 0 Then
                                'Aktivieren abgelegter Akten
                                If Me.m_bAbgelegteAkteReaktivieren AndAlso Not _bAktivieren_schon_abgefragt Then
                                    ' Asked once per input, with No as the default button.
                                    _bAktivieren_schon_abgefragt = True
                                    'Reaktivierung nur erlaubt, wenn bAbgelegteAkteReaktivieren = true
                                    vbMsgboxResult = MsgBox("Die Akte " & Aktennummer & " " & _clsAkte.sAktenkurzinfo & " wurde am " & _clsAkte.dtAblagedatum & " abgelegt." & Chr(13) & Chr(13) & "Soll diese Akte reaktiviert werden?", MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.Question)
                                    ' The result of the reactivation is not checked; the filing
                                    ' check below decides from the Akte fields.
                                    If vbMsgboxResult = MsgBoxResult.Yes Then
                                        If reaktiviereAkte(Aktennummer) Then

                                        End If
                                    Else
                                        ' Declining reactivation records the error and returns
                                        ' False.
                                        Return setError(AktenFehlerNummerEnum.Akte_nicht_reaktiviert)
                                    End If
                                End If

                                ' An Akte that is still filed is a valid hint only when
                                ' AbgelegtZulaessig is set; otherwise it becomes an invalid error.
                                If Me._clsAkte.lAblagenummer > 0 Then
                                    If Me._AbgelegtZulaessig Then
                                        bReturnValue = setError(AktenFehlerNummerEnum.Hinweis_Akte_abgelegt)
                                    Else
                                        bReturnValue = setError(AktenFehlerNummerEnum.Akte_abgelegt)
                                    End If
                                End If
                            End If
                        Else
                            'Fehler, wenn Akte nicht angelegt
                            Me._mainPanel.EditText = Aktennummer
                            ' The message comes from the trust-position permission check when it
                            ' supplies one, otherwise from the "not set up" text.
                            If String.IsNullOrEmpty(_clsAkte.Vertrauensstellung.BerechtigungenAktuellerBenutzer.TextVorschlagKeineBerechtigungAktendaten) Then
                                setError(AktenFehlerNummerEnum.Akte_nicht_angelegt, Aktennummer)
                            Else
                                setError(AktenFehlerNummerEnum.KeineBerechtigungWegenVertrauensstellung, _clsAkte.Vertrauensstellung.BerechtigungenAktuellerBenutzer.TextVorschlagKeineBerechtigungAktendaten)
                            End If
                            bReturnValue = False
                        End If

                        ' After a successful load the sub-accounts are fetched and the combo is
                        ' focused.
                        If bReturnValue AndAlso Me._mitForderungsKonto Then
                            Me.TriggerGetForderungskonten(True)                             '#2431
                        End If
                        refreshToolTip()
                    End If
                End If

                ' Buttons are recomputed after every path that does not return early.
                Me.setFeatureButton()

                ' The busy flag is cleared before the event so that AuswahlErfolgt handlers can
                ' set properties such as Aktennummer, which ignore assignments while busy.
                If bReturnValue AndAlso Not Me._bAuswahlSchonErfolgt AndAlso Not _clsAkte Is Nothing Then
                    Me._bAuswahlSchonErfolgt = True                                             '#1959
                    Me._searchOrLoadDataInProgress = False  '#3877
                    Me.doFireAuswahlErfolgt()
                End If

            Catch
            Finally
                Me._searchOrLoadDataInProgress = False
            End Try

            Return bReturnValue
        End Function

        ''' <summary>
        ''' Shows a new result grid each time. Rows come from the address's Akten or from a name
        ''' search. A single row is taken at once. Otherwise the grid is sorted, shown modally, its
        ''' sort order and size are stored, and doGetAkte loads whatever the edit field then holds.
        ''' It returns True when an Akte was taken.
        ''' </summary>
        Private Function doShowGrid() As Boolean
            Dim bReturnValue As Boolean = False
            Dim vEditText As String

            Dim frmMyGrid As frmGrid
            Try


                ' Set before any early return so that the nested validation skips its
                ' classification once.
                Me._bGridanzeige = True                                                                                 '#2404, vor return false 
                bReturnValue = False
                vEditText = Me._mainPanel.EditText
                'Grid aktivieren
                frmMyGrid = New frmGrid
                ' Assigning the WithEvents field attaches the commit handlers to this form.
                _gridForm = frmMyGrid
                Me._tmpGrid = Me._gridForm.XpGrid1
                XPAktenNr.initialisiereGrid(Me._tmpGrid)

                If Me._iAdressnummer > 0 Then
                    leseadressen()
                    ' The caption shows the address number instead of the text.
                    vEditText = Me._iAdressnummer.ToString
                Else
                    lesenamdateien(vEditText)
                End If

                'Wenn nur 1 Eintrag vorliegt, diesen automatisch wählen.
                If Me._tmpGrid.RowCount = 1 Then
                    ' With exactly one row, the flags are cleared so the setter and Validate are
                    ' not blocked, the address is dropped, and the number from column 1 is set and
                    ' validated.
                    Try
                        Me._bGridanzeige = False                                    '#2404
                        Me._searchOrLoadDataInProgress = False  '#3902
                        Me._iAdressnummer = -1                                      '#3122
                        Me.Aktennummer = Me._tmpGrid.Rows(0).Cells(1).FormattedValue.ToString
                        Me.Validate()           '#3125
                        bReturnValue = True
                    Catch ex As Exception

                    End Try
                Else
                    'Anzeigen, wenn Ergebnisliste > 0
                    If Me._tmpGrid.RowCount >= 0 Then
                        Dim strCaption As String
                        strCaption = vEditText

                        Me._gridForm.Location = Me.PointToScreen(New System.Drawing.Point(0, Me.Height))
                        ' The caption text is cut to five characters plus "...", so "Meierhof"
                        ' shows "Meier...".
                        If strCaption.Length > 5 Then
                            strCaption = strCaption.Substring(0, 5) & "..."                     '#1266
                        End If
                        If Me._iAdressnummer > 0 Then
                            Me._gridForm.Text = "Auswahl der gefundenen Akten zur Adresse (" _
                                & strCaption & ")"
                            Me._iAdressnummer = -1                                      '#3122
                        Else
                            Me._gridForm.Text = "Auswahl der gefundenen Akten (" _
                                & strCaption & ")"
                        End If
                        Try
                            ' The sort order is read from the stored settings once per control; a
                            ' missing entry falls back to column 1 ascending.
                            If _lastSortColumnIndex = -1 Then
                                'Aus RI lesen
                                _lastSortColumnIndex = stm_akten_ui_info_ini.GridSortColumnIndex("Akten")
                                _lastSortDescending = stm_akten_ui_info_ini.GridSortDescending("Akten")
                                If _lastSortColumnIndex < 0 Then        '#3567
                                    _lastSortColumnIndex = 1            '#3388 #3567
                                    _lastSortDescending = False
                                End If
                            End If
                        Catch ex As Exception
                        End Try
                        Try
                            If _lastSortDescending Then
                                Me._tmpGrid.Sort(Me._tmpGrid.Columns.Item(_lastSortColumnIndex), System.ComponentModel.ListSortDirection.Descending) '#3567
                            Else
                                Me._tmpGrid.Sort(Me._tmpGrid.Columns.Item(_lastSortColumnIndex), System.ComponentModel.ListSortDirection.Ascending)
                            End If
                            'the cell with information is selected
                            If Me._tmpGrid.RowCount > 0 Then
                                ' The first cell becomes current so keyboard navigation starts at
                                ' the top.
                                Me._tmpGrid.CurrentCell = Me._tmpGrid(0, 0)
                            End If
                        Catch ex As Exception
                        End Try

                        Try
                            If Me._tmpGrid.RowCount = 0 Then
                                bReturnValue = False
                                ' The placeholder goes into column 0, leaving column 1 empty, so
                                ' BeforeCommitSelection refuses it.
                                Me._tmpGrid.Rows.Add("Keine Akte gefunden")
                                XPAktenNr.showGridForm(Me._gridForm, True)
                            Else
                                XPAktenNr.showGridForm(Me._gridForm, True)

                                Try
                                    ' The sort the user last applied is stored in the fields and
                                    ' the settings; with no sorted column this throws and the old
                                    ' values remain.
                                    _lastSortColumnIndex = Me._tmpGrid.SortedColumn.Index
                                    _lastSortDescending = _gridForm.XpGrid1.SortOrder = SortOrder.Descending
                                    stm_akten_ui_info_ini.GridSortColumnIndex("Akten") = _lastSortColumnIndex '#4047
                                    stm_akten_ui_info_ini.GridSortDescending("Akten") = _lastSortDescending
                                Catch ex As Exception
                                End Try

                                ' The grid size is stored only when the form is not maximised.
                                If _gridForm.WindowState <> System.Windows.Forms.FormWindowState.Maximized Then
                                    stm_akten_ui_info_ini.SchreibeGroesse("Akten", _tmpGrid)
                                End If

                                If Not _gridForm.bAbbruch _
                                    AndAlso Not _mainPanel.MitUnterAktenAnzeige _
                                    AndAlso _mainPanel.EditText.Contains("-") Then 'RMAK10.150

                                    ' Without sub-file display, a chosen number containing "-" is
                                    ' passed to RASplitABC.
                                    RARuntime.Instance.RASplitABC(Me._mainPanel.EditText, Nothing, "-")
                                End If


                            End If
                        Catch
                        End Try
                        ' The focus returns to the input before the form closes, then the edit
                        ' field is loaded: either the number committed from the grid or the
                        ' unchanged text after a cancel.
                        Me._mainPanel.Focus()
                        Me._gridForm.Close()


                        bReturnValue = Me.doGetAkte(Me._mainPanel.EditText)

                    Else
                        bReturnValue = False
                    End If
                End If

            Catch ex As Exception
                Return False
            End Try

            Return bReturnValue
        End Function

        Private m_AktenNrEingetragenUeberProperty As Boolean = False
        Private m_FokuUnterkontoNummer As String

        ''' <summary>
        ''' When set, validateEditText does not store the loaded number as the last one entered.
        ''' </summary>
        Private _do_not_save_last_entry As Boolean = False

        <DefaultValue(False)>
        Public Property DoNotSaveLastEntry As Boolean
            Get
                Return _do_not_save_last_entry
            End Get
            Set(value As Boolean)
                _do_not_save_last_entry = value
            End Set
        End Property

        ''' <summary>
        ''' Dispatches the context-menu entries of MainPanel by name.
        ''' </summary>
        Private Sub on_tbeingabe_cm_click(ByVal what As String) Handles _mainPanel.On_ContextMenu_Click
            Select Case what
                Case "info"
                    Selvolio.Central.Ui.Dialogs.MessageDialog.Show("Content:BedienhinweisAktenNr", "")
                Case "search"
                    ' In SendKeys syntax "%" is Alt and "^" is Ctrl, so this sends Ctrl+Alt+X, the
                    ' same as the AltGr+X named in the menu entry.
                    Windows.Forms.SendKeys.Send("%(^x)")
                Case "history"

                    ' Opens the history popup directly.
                    _hpVerlauf.OpenHistoryPopup()
            End Select
        End Sub

        <DefaultValue(False),
        Browsable(False),
        Obsolete("Da es keiner nutzt, kommte es Juni 2017 weg.")>
        Public Property AutoSizeFont() As Boolean
            Get
                ' Always reads False and ignores assignments.
                Return False
            End Get
            Set(ByVal Value As Boolean)
                'nothing
            End Set
        End Property

        <DefaultValue(False)>
        Public Property LabelVisible() As Boolean
            Get
                ' Shows or hides the right label that doFireAuswahlErfolgt fills with the short
                ' name.
                Return Me._rightLabel.Visible
            End Get
            Set(ByVal Value As Boolean)
                Me._rightLabel.Visible = Value
            End Set
        End Property

        <Browsable(False), System.Obsolete("Bitte nicht mehr benutzen")>
        Public ReadOnly Property Label() As System.Windows.Forms.Label
            Get
                ' Always returns Nothing.
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' 0 lets AdjustRightLabelWidth measure the width from a test string.
        ''' </summary>
        Private _labelWidth As Integer = 0
        ''' <summary>
        ''' Legt die Breite des Labels fest
        ''' </summary>
        ''' <value>Breite des Labels (0 für automatische Breite)</value>
        ''' <returns>Für Breite des Labels</returns>
        <DefaultValue(0)>
        Public Property LabelWidth() As Integer
            Get
                Return _labelWidth
            End Get
            Set(ByVal value As Integer)
                ' Negative widths are rejected; 0 switches to measured width.
                If value < 0 Then
                    Throw New ArgumentException
                End If
                _labelWidth = value
                AdjustRightLabelWidth()
                LayoutSizes()
            End Set
        End Property

        ''' <summary>
        ''' Number of LayoutSizes calls that arrived while layout was suspended.
        ''' </summary>
        Private _pendingLayoutCounter As Integer = 0
        ''' <summary>
        ''' Suspension depth; LayoutSizes only runs when it is 0.
        ''' </summary>
        Private _pendingLayoutLevel As Integer = 0

        ''' <summary>
        ''' Thirty "X" characters measured in the label font give the automatic label width.
        ''' </summary>
        Private _rightLabel_testString As String = New String("X"c, 30)

        ''' <summary>
        ''' When set, leaving the input without Enter discards an unconfirmed text instead of
        ''' validating it.
        ''' </summary>
        Private _just_key_enter_confirms As Boolean = False
        <DefaultValue(False), System.ComponentModel.Category("galvolin.ui")>
        Public Property JustKeyEnterConfirms As Boolean
            Get
                Return _just_key_enter_confirms
            End Get
            Set(value As Boolean)
                _just_key_enter_confirms = value
            End Set
        End Property


        <DefaultValue(True), System.ComponentModel.Category("galvolin.ui")>
        Public Property ShowInfos As Boolean
            Get
                Return _show_infos
            End Get
            Set(value As Boolean)
                _show_infos = value
            End Set
        End Property
        ''' <summary>
        ''' When False, setError shows no hint boxes and validateEditText shows no info box for a
        ''' filed Akte.
        ''' </summary>
        Private _show_infos As Boolean = True

        ''' <summary>
        ''' Interne Routine, die den Eventzugriff kapselt
        ''' </summary>
        Private Sub doFireAuswahlErfolgt()
            ' No selection events while the parent form closes.
            If Me._parentFormClosing Then Return

            'textbox updaten
            If Not Akte Is Nothing Then
                ' The right label shows the short name of the loaded Akte; without one, both
                ' branches clear it.
                Me._rightLabel.Text = Akte.sAktenkurzbezeichnung
            Else
                If Me._bIs50LogicEnabled AndAlso Me._mainPanel.EditText.Length > 3 AndAlso (Me._mainPanel.EditText.Substring(Me._mainPanel.EditText.Length - 2, 2) = "50") Then 'RMAK10.150
                    Me._rightLabel.Text = String.Empty
                Else
                    Me._rightLabel.Text = String.Empty
                End If
            End If
            ' The label and tooltip are updated, the sub-file list closed and the history button
            ' released before the host hears the event, so handlers see the final display.
            _rightLabel.Invalidate()
            refreshToolTip()
            Me._mainPanel.CloseAndHideDropDown(False)
            Me._hpVerlauf.UnsetPressed()
            Me.Refresh()
            RaiseEvent AuswahlErfolgt()
        End Sub

        Private Sub doFireAuswahlLeer()

            'ruecksetzen
            Me._rightLabel.Text = String.Empty
            ' With sub-accounts on, the combo text and selection are cleared together with the
            ' choice.
            If Me._mitForderungsKonto = True Then                                       '#2431
                Me._cboFokoUnter.Text = String.Empty
                _cboFokoUnter.SelectedIndex = -1
            End If

            _rightLabel.Invalidate()
            ' Without a loaded Akte the rebuilt tooltip is empty.
            refreshToolTip()

            RaiseEvent AuswahlLeer()
        End Sub

        ''' <summary>
        ''' Wird nach updaten des buttonstatus aufgerufen
        ''' </summary>
        Private Sub cboUnterAkten_DoSetFeatureButton() Handles _mainPanel.StateChanged
            'der FeatureButton kann sich nur ändern, wenn die Akte ordnungsgemäss geladen ist

            Me.setFeatureButton()
        End Sub

        Private Sub _cboFokuUnter_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles _cboFokoUnter.Validated
            ' Leaving the sub-account combo reports the sub-account choice.
            RaiseEvent AuswahlForderungskontoErfolgt()
        End Sub

        Private Sub _cboFokuUnter_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles _cboFokoUnter.KeyDown
            'nur Zahlentasten zulassen
            If Not (e.KeyCode >= Keys.D0 AndAlso e.KeyCode <= Keys.D9 OrElse e.KeyCode >= Keys.NumPad0 AndAlso e.KeyCode <= Keys.NumPad9) Then
                ' Only digits from the top row or the number pad, and editing or navigation keys,
                ' get through; every other key is suppressed.
                If Not (e.KeyCode = Keys.Delete OrElse e.KeyCode = Keys.Back OrElse e.KeyCode = Keys.Tab OrElse e.KeyCode = Keys.Enter _
                        OrElse e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down OrElse e.KeyCode = Keys.PageUp OrElse e.KeyCode = Keys.PageDown _
                        OrElse e.KeyCode = Keys.F4 OrElse e.KeyCode = Keys.Left OrElse e.KeyCode = Keys.Right) Then
                    e.Handled = True : e.SuppressKeyPress = True
                    Return
                End If
            End If
            If e.KeyCode = Keys.Space Then
                _cboFokoUnter.DroppedDown = Not _cboFokoUnter.DroppedDown
            ElseIf e.KeyCode = Keys.Enter Then
                ' Enter in the sub-account combo also reports the choice.
                RaiseEvent AuswahlForderungskontoErfolgt()
            End If
        End Sub

#End Region 'private functions

        ''' <summary>
        ''' Worker that fetches the Mahnstufe after a successful validation.
        ''' </summary>
        Private bw_ms As System.ComponentModel.BackgroundWorker

        Protected Sub _cboFokoUnter_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _cboFokoUnter.SizeChanged
            ' The combo height sets the height of every other child, so a size change lays them
            ' out again.
            LayoutSizes()
        End Sub

        Public Sub SetProperty(ByVal propName As String, ByVal value As Object)
            ' Only "Kein_SB_REF_Anzeige" with a Boolean value is recognised; other names and types
            ' are ignored.
            If propName = "Kein_SB_REF_Anzeige" AndAlso TypeOf value Is Boolean Then
                _mainPanel.KeinSBREF = DirectCast(value, Boolean)
            End If
        End Sub

        <System.Diagnostics.DebuggerStepThrough()>
        Public Overrides Function GetPreferredSize(proposedSize As System.Drawing.Size) As System.Drawing.Size
            ' Height is the taller of the panel (plus 2 for the border) and the combo. Width adds
            ' each part that may be shown: the note indicator and history popup unless their
            ' visibility is Hidden, the combo while sub-accounts are on, and the label while
            ' visible. In GrowAndShrink mode the exact sum is returned; otherwise the current
            ' width is kept when it is larger.
            Dim panelSize As System.Drawing.Size = _mainPanel.PreferredSize
            Dim prefH As Integer = Math.Max(panelSize.Height + 2, _cboFokoUnter.Height)
            Dim prefW As Integer = panelSize.Width + 2
            If AktenNotizButtonVisibility <> VisibilityEnum.Hidden Then
                prefW += _aiNotiz.Width
            End If
            If MitFokoUnterkonto Then
                prefW += _cboFokoUnter.Width + _cboFokoUnter.Margin.Horizontal
            End If
            If HistoryVisibility <> VisibilityEnum.Hidden Then
                prefW += _hpVerlauf.Width
            End If
            If LabelVisible Then
                prefW += _rightLabel.Width + _rightLabel.Margin.Horizontal
            End If
            If Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink Then
                Return New System.Drawing.Size(prefW + Me.Padding.Horizontal, prefH + Me.Padding.Vertical)
            Else
                Return New System.Drawing.Size(Math.Max(Me.Width, prefW + Me.Padding.Horizontal), prefH + Me.Padding.Vertical)
            End If
        End Function

        Private Property AktenNotizVisible As Boolean
            Get
                ' The note indicator's own visibility is the state.
                Return _aiNotiz.Visible
            End Get
            Set(value As Boolean)
                _aiNotiz.Visible = value
            End Set
        End Property

        Private Function InternalSuspendLayout() As Integer
            ' Nested suspensions are counted; each must be matched by InternalResumeLayout.
            _pendingLayoutLevel += 1
            Return _pendingLayoutLevel
        End Function

        Private Function InternalResumeLayout() As Integer
            ' The level never drops below 0. Reaching 0 with pending requests runs one deferred
            ' LayoutSizes.
            If _pendingLayoutLevel > 0 Then
                _pendingLayoutLevel -= 1
            End If
            If _pendingLayoutLevel = 0 AndAlso _pendingLayoutCounter > 0 Then
                LayoutSizes()
            End If
            Return _pendingLayoutLevel
        End Function

        Private Sub LayoutSizes()
            ' Sets the note indicator to a square and gives the history popup, border panel and
            ' right label the combo's height, so the row lines up. While suspended, the call is
            ' only counted.
            If _pendingLayoutLevel = 0 Then
                Dim h As Integer = _cboFokoUnter.Height
                _aiNotiz.Size = New System.Drawing.Size(h, h)
                _hpVerlauf.Height = h
                _borderPanel.Height = h
                _rightLabel.Height = h
                _pendingLayoutCounter = 0
                Return
            End If
            _pendingLayoutCounter += 1
        End Sub

        Private Sub AdjustRightLabelWidth()
            ' A fixed LabelWidth wins; otherwise the width is measured from the test string in the
            ' label's current font.
            If LabelWidth > 0 Then
                _rightLabel.Width = LabelWidth
                Return
            End If
            Using g As System.Drawing.Graphics = _rightLabel.CreateGraphics()
                _rightLabel.Width = CInt(g.MeasureString(_rightLabel_testString, _rightLabel.Font).Width)
            End Using
        End Sub

        Private Sub _rightLabel_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _rightLabel.FontChanged
            ' A font change on the label measures its width again.
            AdjustRightLabelWidth()
        End Sub

        Private Sub _hpVerlauf_EnabledChanged() Handles _hpVerlauf.EnabledChange
            If _hpVerlauf.Enabled Then
                ' The history popup shows white when enabled and the shared disabled colour
                ' otherwise.
                _hpVerlauf.BackColor = Color.White
            Else
                _hpVerlauf.BackColor = UIGlobalVars.DefaultDisabledBGColor
            End If
        End Sub

        Private Sub EditText_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _mainPanel.EditTextClick
            ' A click on the input fills in the suggested number and overwrites the current text
            ' when the global setting asks for it.
            If G.VorschlagBeiClick Then
                set_default_reference_number(True)
            End If
        End Sub

        Private Sub _mainPanel_CboUnteraktenDropDown() Handles _mainPanel.CboUnteraktenDropDown
            ' The history button stays pressed while the sub-file list is open and is released
            ' when it closes.
            _hpVerlauf.Pressed = True
            _hpVerlauf.Refresh()
        End Sub

        Private Sub _mainPanel_CboUnteraktenDropDownClosed() Handles _mainPanel.CboUnteraktenDropDownClosed
            _hpVerlauf.UnsetPressed()
        End Sub

        Private Sub _hpVerlauf_DoUnteraktenDropDown() Handles _hpVerlauf.DoUnteraktenDropDown
            ' The history popup can ask the panel to open the sub-file list.
            Me._mainPanel.UnteraktenDropDown()
        End Sub

#Region "MainPanel"

        ''' <summary>
        ''' Inner panel holding the sub-file combo at the back, the input text box and a display
        ''' label in front. While the input is unfocused, the label shows the loaded number with
        ''' clerk, Referat and Kennzeichen; on focus the text box comes to the front. Its Friend
        ''' events forward key commands, text changes, validation, clicks and menu choices to the
        ''' outer control, and its background shows the Mahnstufe.
        ''' </summary>
        Private Class MainPanel
            Inherits Panel

            Private WithEvents _cboUnterAkten As New CboUnterAkten
            Private WithEvents _tbEingabe As New ClsEingabe
            Private WithEvents _lbAnzeige As New TextRect
            Private tsmi_history As System.Windows.Forms.ToolStripMenuItem '#3289
            Private WithEvents tooltip As ToolTip

            Friend Event On_ContextMenu_Click(ByVal WhatToDo As String)
            Friend Event StateChanged()
            Friend Event EditTextChanged(ByVal sender As Object, e As EventArgs)
            Friend Event EditTextClick(ByVal sender As Object, e As EventArgs)
            Friend Event CheckAkte()
            Friend Event Eingabe_Validating(ByVal sender As Object, e As System.ComponentModel.CancelEventArgs)
            Friend Event CboUnteraktenDropDown()
            Friend Event CboUnteraktenDropDownClosed()

            ''' <summary>
            ''' Back reference used to read the busy flag, the Enter flag and the loaded Akte.
            ''' </summary>
            Private _parent_akten_control As XPAktenNr

            Public Sub New(ByVal xpaktennr As XPAktenNr)
                MyBase.New()

                ' The text box's own context menu is reused for the panel and extended with a
                ' separator, help, search and history entries.
                Me.ContextMenuStrip = _tbEingabe.ContextMenuStrip
                Me.ContextMenuStrip.Items.Add("-")
                Dim item = New System.Windows.Forms.ToolStripMenuItem("Bedienhinweis", My.Resources.selvolio20, AddressOf cm_info_click) '#3957  '#4074
                Me.ContextMenuStrip.Items.Add(item)
                item = New System.Windows.Forms.ToolStripMenuItem("Aktensuche (AltGr+X)", My.Resources.Gridform_Picture1.ToBitmap, AddressOf mc_search_click) '#4074  '#3782
                Me.ContextMenuStrip.Items.Add(item)
                ' Kept in a field so that EnableContextMenuVerlauf can enable or disable it.
                tsmi_history = New Windows.Forms.ToolStripMenuItem("Aktennummern-Vorschläge", Nothing, AddressOf cm_history_click) '#2240
                Me.ContextMenuStrip.Items.Add(tsmi_history)

                Me._space_timer = New System.Windows.Forms.Timer

                tooltip = New ToolTip
                Me.SuspendLayout()
                _parent_akten_control = xpaktennr
                ' Space presses within 300 ms count together before _space_timer_Tick adds a year.
                Me._space_timer.Interval = 300
                Me.tooltip.Active = True
                ' 
                ' _cboUnterAkten
                ' 
                Me._cboUnterAkten.Location = New System.Drawing.Point(0)
                Me._cboUnterAkten.Name = "_cboUnterAkten"
                Me._cboUnterAkten.Dock = System.Windows.Forms.DockStyle.Fill
                Me._cboUnterAkten.TabStop = False
                Me._cboUnterAkten.Margin = New System.Windows.Forms.Padding(0)
                Me._cboUnterAkten.BorderStyle = System.Windows.Forms.BorderStyle.None

                ' 
                ' _tbEingabe
                ' 
                Me._tbEingabe.AcceptsTab = True
                Me._tbEingabe.Location = New System.Drawing.Point(0)
                Me._tbEingabe.Name = "_tbEingabe"
                Me._tbEingabe.Margin = New System.Windows.Forms.Padding(0)
                Me._tbEingabe.TabIndex = 0
                Me._tbEingabe.BorderStyle = BorderStyle.None
                Me._lbAnzeige.Name = "_lbAnzeige"

                Me._lbAnzeige.AutoSize = False
                Me._lbAnzeige.Location = New System.Drawing.Point(0)
                Me._lbAnzeige.Margin = New System.Windows.Forms.Padding(0)
                Me._lbAnzeige.Padding = New System.Windows.Forms.Padding(2, 0, 0, 0)

                Me.Controls.Add(Me._cboUnterAkten)
                Me.Controls.Add(Me._tbEingabe)
                Me.Controls.Add(Me._lbAnzeige)


                ' The combo stays at the back; the display label starts in front until the text
                ' box gets the focus.
                Me._cboUnterAkten.SendToBack()
                Me._lbAnzeige.BringToFront()
                Me.BorderStyle = System.Windows.Forms.BorderStyle.None
                Me.Name = "_pnlLeft"
                ' Goes through the Mahnstufe setter so the initial background colour is applied.
                Me.Mahnstufe = 0 'RMVFW71
                Me.Margin = New System.Windows.Forms.Padding(0)
                Me.Padding = New System.Windows.Forms.Padding(0)

                Me.TabStop = True
                Me.ResumeLayout()
            End Sub

            <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), Category("galvolin.ui"), Browsable(False), DefaultValue(0), Description("Gibt zurück oder legt fest, den Beginn der Selektion.")>
            Public Property SelectionStart() As Integer
                Get
                    Return Me._tbEingabe.SelectionStart
                End Get
                Set(ByVal Value As Integer)
                    Me._tbEingabe.SelectionStart = Value
                End Set
            End Property

            <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), Category("galvolin.ui"), Browsable(False), DefaultValue(0), Description("Gibt zurück oder legt fest, die Länge der Selektion.")>
            Public Property SelectionLength() As Integer
                Get
                    Return Me._tbEingabe.SelectionLength
                End Get
                Set(ByVal Value As Integer)
                    Me._tbEingabe.SelectionLength = Value
                End Set
            End Property

            Public Property LeftPadding() As Integer
                Get
                    Return Me._tbEingabe.LeftPadding
                End Get
                Set(ByVal Value As Integer)
                    Me._tbEingabe.LeftPadding = Value
                    Me._lbAnzeige.Padding = New Padding(Value, 0, 0, 0)
                    Me._lbAnzeige.Invalidate()
                End Set
            End Property

            Protected Overrides Sub OnBackColorChanged(ByVal e As EventArgs)
                MyBase.OnBackColorChanged(e)
                ' The text box and the label share the panel's background, which carries the
                ' Mahnstufe colour.
                Me._tbEingabe.BackColor = Me.BackColor
                Me._lbAnzeige.BackColor = Me.BackColor
            End Sub

            Public Sub EnableContextMenuVerlauf(ByVal value As Boolean)
                tsmi_history.Enabled = value
            End Sub

            Public Property EditText As String
                Get
                    ' Text is trimmed both on reading and writing; Nothing stays Nothing.
                    If Not _tbEingabe.Text Is Nothing Then
                        Return _tbEingabe.Text.Trim
                    End If
                    Return _tbEingabe.Text
                End Get
                Set(value As String)
                    If Not value Is Nothing Then
                        Me._tbEingabe.Text = value.Trim
                    Else
                        Me._tbEingabe.Text = value
                    End If
                    ' Each write also refreshes the display label.
                    Me.setlbAnzeigeText()
                End Set
            End Property

            ''' <summary>
            ''' Fires 300 ms after the last space press. An integer of fewer than seven characters
            ''' gets a year appended: one press gives Year minus 2000 for the current year, two
            ''' presses the year before, and three or more presses go back at most two years; "12"
            ''' with one press gives "12/" plus that value, without zero padding. The caret moves to
            ''' the end.
            ''' </summary>
            Private Sub _space_timer_Tick(sender As Object, e As EventArgs) Handles _space_timer.Tick
                _space_timer.Enabled = False
                Dim iTemp As Integer
                If Not String.IsNullOrEmpty(EditText) AndAlso EditText.Length < 7 AndAlso Integer.TryParse(EditText, iTemp) Then
                    If _space_counter > 3 Then
                        _space_counter = 3
                    End If
                    EditText = iTemp.ToString & "/" & (Date.Today.Year - 1999 - _space_counter).ToString
                    _tbEingabe.SelectionStart = EditText.Length
                End If
            End Sub

            Dim WithEvents _space_timer As System.Windows.Forms.Timer
            Dim _space_counter As Integer

            ''' <summary>
            ''' Gibt zurück oder legt fest, ob ZVUnterakte im ZB/Aktenfeld angezeigt oder ob per Crtl Shift Pfeil switchbar ist
            ''' </summary>
            Public Property MitUnterAktenAnzeige() As Boolean
                Get
                    ' Passed straight through to the sub-file combo.
                    Return Me._cboUnterAkten.MitUnteraktenAnzeige
                End Get
                Set(ByVal Value As Boolean)
                    Me._cboUnterAkten.MitUnteraktenAnzeige = Value
                End Set
            End Property

            Public Sub CloseAndHideDropDown(ByVal hide As Boolean)
                ' Passing False closes the list without hiding the combo.
                Me._cboUnterAkten.CloseAndHideDropDown(hide)    '#2055
            End Sub

            Private Sub cboUnterAkten_DoSetFocus() Handles _cboUnterAkten.DoSetFocus
                'Setzen Focus in Abhängigkeit von Text oder Combo                           '#2189
                Me._tbEingabe.SetFocus()
            End Sub

            Private Sub cboUnterAkten_DoSetFeatureButton() Handles _cboUnterAkten.DoSetFeatureButton
                'der FeatureButton kann sich nur ändern, wenn die Akte ordnungsgemäss geladen ist
                RaiseEvent StateChanged()
            End Sub


            Public ReadOnly Property DroppedDown As Boolean
                Get
                    Return Me._cboUnterAkten.DroppedDown
                End Get
            End Property

            ''' <summary>
            ''' Setzen der Sichtbarkeit der Unterakten-Combobox
            ''' </summary>
            Public Sub SetUnterAktenVisibility()
                ' The sub-file combo is shown only when it lists more than one entry.
                If Me._cboUnterAkten.Items IsNot Nothing AndAlso Me._cboUnterAkten.Items.Count > 1 Then
                    Me._cboUnterAkten.Visible = True
                Else
                    Me._cboUnterAkten.Visible = False
                End If
            End Sub

            Private Sub on_tbeingabe_text_changed(ByVal sender As Object, e As System.EventArgs) Handles _tbEingabe.TextChanged
                RaiseEvent EditTextChanged(sender, e)
            End Sub

            Dim _mahnstufe As Integer
            ''' <summary>
            ''' Mahnstufe fuer die Hintergundfarbe
            ''' </summary>
            Public Property Mahnstufe As Integer
                Get
                    Return _mahnstufe
                End Get
                Set(value As Integer)
                    ' The value is stored even while disabled, but the colour only changes while
                    ' enabled.
                    _mahnstufe = value
                    If Not Me.Enabled Then Return
                    Dim col As Color = GetAktenNrBackgroundColor()

                    ' With the display on, stage 1 is gold, 2 orange, 3 or 4 red, and anything
                    ' else the normal background; with the display off the normal background is
                    ' always used.
                    If stm_akten_ui_info_ini.MahnstufeAnzeigen Then
                        If _mahnstufe = 1 Then
                            col = Color.Gold
                        ElseIf _mahnstufe = 2 Then
                            col = Color.Orange
                        ElseIf (_mahnstufe = 3 Or Mahnstufe = 4) Then
                            col = Color.Red
                        Else
                            col = GetAktenNrBackgroundColor()
                        End If
                    End If

                    Me.BackColor = col
                End Set
            End Property


            ''' <summary>
            ''' Handles keys in the input. Everything is swallowed while a search or load runs.
            ''' Alt+Up or Alt+Down toggles the sub-file list. Otherwise the text is classified and
            ''' certain keys get special handling: Tab and Return confirm, Space appends a year, the
            ''' decimal keys insert a slash, and numpad minus inserts a slash before the last three
            ''' digits.
            ''' </summary>
            Private Sub _tbEingabe_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles _tbEingabe.KeyDown

                If _parent_akten_control._searchOrLoadDataInProgress Then
                    e.Handled = True
                    e.SuppressKeyPress = True
                    Return
                End If

                If e.Alt Then
                    Select Case e.KeyCode
                        Case Keys.Down, Keys.Up
                            _cboUnterAkten.ToggleUnteraktenDropDownState()
                    End Select
                    Return
                End If

                Dim intLen As Integer
                Dim intSlash As Integer
                intLen = Me.EditText.Length
                intSlash = InStr(Me.EditText, "/")

                ' Every key that reaches here clears the Enter flag; Tab and Return set it again
                ' through CheckAkte.
                _parent_akten_control._key_enter_pressed = False

                Dim TextTyp As TextTypEnum = TextTypEnum.Leer
                ' Text is classified unless it is fully selected, because then the key replaces
                ' it. Here a Val of 0 without a leading "0" gives Ziffern, and a leading slash
                ' gives Buchstaben.
                If intLen > 0 AndAlso Me._tbEingabe.SelectionLength <> intLen Then
                    Dim pos1 As String = Me.EditText.Substring(0, 1)
                    Try
                        If (MigrationHelp.iVal(Me.EditText) = 0 AndAlso pos1 <> "0") Then
                            TextTyp = TextTypEnum.Ziffern
                        Else
                            TextTyp = TextTypEnum.Buchstaben
                        End If

                    Catch ex As Exception
                        TextTyp = TextTypEnum.Ziffern
                    End Try
                    If pos1 = cs_slash Then
                        TextTyp = TextTypEnum.Buchstaben
                    End If
                End If

                Select Case e.KeyCode
                    ' AcceptsTab makes Tab arrive here, so Tab and Return both start the check
                    ' through CheckAkte.
                    Case Keys.Tab, Keys.Return
                        RaiseEvent CheckAkte()
                        Return
                    Case Keys.Space
                        ' After a positive number, Space is swallowed and counted for the year
                        ' timer; a second press within 300 ms restarts the timer and raises the
                        ' count.
                        If MigrationHelp.iVal(EditText) > 0 Then
                            If _space_timer.Enabled Then
                                _space_timer.Enabled = False
                                _space_timer.Enabled = True
                                _space_counter += 1
                            Else
                                _space_counter = 1
                                _space_timer.Enabled = True
                            End If
                            e.Handled = True : e.SuppressKeyPress = True
                            Return
                        End If
                        ' Otherwise Space is dropped for Buchstaben text and at the start of the
                        ' field.
                        If TextTyp = TextTypEnum.Buchstaben Or Me._tbEingabe.SelectionStart < 1 Then
                            e.SuppressKeyPress = True
                            Return
                        End If
                    Case Keys.Up
                        ' Up and Down step through the sub-file list without opening it.
                        _cboUnterAkten.MoveNextPrevious(True)   '#1317
                        e.Handled = True
                        Return
                    Case Keys.Down
                        _cboUnterAkten.MoveNextPrevious(False)  '#1317
                        e.Handled = True
                        Return
                    Case Keys.Multiply
                        TextTyp = TextTypEnum.Ziffern
                        Return
                    ' For Buchstaben text the first decimal, comma or period key becomes "/"
                    ' through SendKeys, so "12" then "." gives "12/"; later ones are swallowed.
                    ' For Ziffern text the key is only blocked at the start of the field.
                    Case Keys.Decimal, Keys.Oemcomma, Keys.OemPeriod
                        If TextTyp = TextTypEnum.Ziffern Then
                            If Me._tbEingabe.SelectionStart < 1 Then
                                e.Handled = True : e.SuppressKeyPress = True : Return    '#1146
                            End If
                        Else
                            If intSlash = 0 AndAlso Len(Me.EditText) > 0 Then
                                e.Handled = True : e.SuppressKeyPress = True                    '#1146
                                SendKeys.Send(cs_slash)
                            Else
                                e.Handled = True : e.SuppressKeyPress = True                    '#1146
                                Return
                            End If
                        End If
                    Case Keys.Subtract
                        ' With sub-file display, a caret at the end, more than two characters and
                        ' no slash yet, numpad minus inserts "/" three characters from the end:
                        ' "12345" becomes "12/345".
                        If (_cboUnterAkten.MitUnteraktenAnzeige AndAlso intSlash = 0 AndAlso intLen > 2 AndAlso Me._tbEingabe.SelectionStart = intLen AndAlso TextTyp = TextTypEnum.Buchstaben) Then '#2259
                            Windows.Forms.SendKeys.Send("{LEFT}{LEFT}{LEFT}" & cs_slash & "{RIGHT}{RIGHT}{RIGHT}")
                            Return
                        End If
                    Case Keys.F4
                        ' F4 opens or closes the sub-file list.
                        _cboUnterAkten.ToggleUnteraktenDropDownState()
                        Return
                End Select

            End Sub

            Private Sub tbEingabe_key_up(ByVal sender As Object, ByVal e As KeyEventArgs) Handles _tbEingabe.KeyUp
            End Sub

            Private Sub tbEingabe_Validating(ByVal sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles _tbEingabe.Validating
                ' The outer control decides through its validating handler whether the focus may
                ' leave.
                RaiseEvent Eingabe_Validating(sender, e)

            End Sub

            Private _tooltip_text As String

            Protected Overrides Sub OnMouseEnter(e As EventArgs)
                MyBase.OnMouseEnter(e)
                ' The stored text is applied again on each mouse entry.
                If Not Me.tooltip Is Nothing Then Me.SetToolTipText(_tooltip_text)
            End Sub

            ''' <summary>
            ''' The tooltip text is stored and set on the panel, the label and the text box, so it
            ''' shows wherever the mouse rests.
            ''' </summary>
            Public Sub SetToolTipText(ByVal text As String)
                Try
                    Me._tooltip_text = text
                    If Not tooltip Is Nothing Then
                        tooltip.SetToolTip(Me, Me._tooltip_text)
                        tooltip.SetToolTip(Me._lbAnzeige, Me._tooltip_text)
                        tooltip.SetToolTip(Me._tbEingabe, Me._tooltip_text)
                    End If
                Catch ex As Exception

                End Try
            End Sub

            Private Sub adjust_sizes()
                adjust_height()
                ' Height is adjusted each time; width only when it differs from the panel width
                ' minus padding.
                If Me._tbEingabe.Width <> Me.Width - Me.Padding.Horizontal Then
                    adjust_width()
                End If
            End Sub

            Private Sub adjust_height()
                ' Centres the text box vertically: a client height of 24 and a box height of 20
                ' give a top of 2. When the box is at least as tall as the client area, the top
                ' becomes a twentieth of the box height.
                Dim top As Integer = CInt((Me.ClientRectangle.Height - Me._tbEingabe.Height) / 2.0)
                If top > 0 Then
                    Me._tbEingabe.Top = top
                Else
                    Me._tbEingabe.Top = CInt(Me._tbEingabe.Height / 20)
                End If
            End Sub

            Private Sub adjust_width()
                Me._tbEingabe.Width = Me.Width - Me.Padding.Horizontal
            End Sub

            Private _kein_sb_ref As Boolean
            ''' <summary>
            ''' Gibt zurück oder legt fest, ob der Sachbearbeiter und das Referat Label angezeigt wird
            ''' </summary>
            Public Property KeinSBREF As Boolean
                Get
                    Return _kein_sb_ref
                End Get
                Set(value As Boolean)
                    _kein_sb_ref = value
                    Me.setlbAnzeigeText()
                End Set
            End Property

            Private Sub _tbEingabe_Enter(sender As Object, e As EventArgs) Handles _tbEingabe.Enter
                ' Focus moves the text box to the front; Enter and GotFocus both do this.
                set_layer_order(True)
            End Sub

            Private Sub _tbEingabe_GotFocus(sender As Object, e As EventArgs) Handles _tbEingabe.GotFocus
                set_layer_order(True)
            End Sub

            Private Sub _tbEingabe_Leave(sender As Object, e As EventArgs) Handles _tbEingabe.LostFocus
                ' On losing focus the label text is rebuilt from the loaded Akte and moved to the
                ' front.
                setlbAnzeigeText()
                set_layer_order(False)
            End Sub

            Private Sub _tbEingabe_MouseDown(sender As Object, e As MouseEventArgs) Handles _tbEingabe.MouseDown
                If e.Button = Windows.Forms.MouseButtons.Left Then
                    ' A left click on the text box or the label raises EditTextClick, which the
                    ' outer control uses to fill in a suggestion.
                    RaiseEvent EditTextClick(sender, e)
                End If
            End Sub

            Private Sub _lblEingabe_MouseDown(sender As Object, e As MouseEventArgs) Handles _lbAnzeige.MouseDown
                If e.Button = Windows.Forms.MouseButtons.Left Then
                    RaiseEvent EditTextClick(sender, e)
                End If
            End Sub


            ''' <summary>
            ''' Sorgt dafür, dass das tbeingabfeld im fokus ist oder eben nicht
            ''' </summary>
            ''' <param name="have_focus"></param>
            ''' <remarks></remarks>
            Private Sub set_layer_order(ByVal have_focus As Boolean)
                ' With focus, the label's text colour is set to its background colour and the text
                ' box comes to the front. Without focus, the label shows in the normal text colour
                ' on top.
                If have_focus Then
                    _lbAnzeige.ForeColor = _lbAnzeige.BackColor
                    Me._tbEingabe.BringToFront()
                Else
                    _lbAnzeige.ForeColor = Me.ForeColor
                    _lbAnzeige.BringToFront()
                End If
            End Sub

            Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
                MyBase.OnEnabledChanged(e)

                'Enabled wird auf die anderen Kontrollelemente weitergeleitet
                Dim bNewEnabled As Boolean = Me.Enabled
                ' The enabled state is passed to the text box, its tab stop and the sub-file
                ' combo; disabled parts take the shared disabled background.
                Me._tbEingabe.Enabled = bNewEnabled
                Me._tbEingabe.TabStop = bNewEnabled
                Me._cboUnterAkten.Enabled = bNewEnabled

                If bNewEnabled Then
                    Me._tbEingabe.BackColor = Me.BackColor
                    Me._lbAnzeige.BackColor = Me.BackColor                       '#1013
                Else
                    Me._tbEingabe.BackColor = UIGlobalVars.DefaultDisabledBGColor
                    Me._lbAnzeige.BackColor = UIGlobalVars.DefaultDisabledBGColor
                End If

            End Sub

            Private Sub lbAnzeige_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles _lbAnzeige.MouseDown
                Try
                    'Focussierung/Selektion in der Unterklasse checken und ggf. anpassen        '#1195
                    If Me._tbEingabe.CanFocus Then
                        ' A click on the label selects the text box when it can take the focus, so
                        ' the user can type.
                        Me._tbEingabe.Select()                                              '#1546
                    End If
                Catch ex As Exception

                End Try
            End Sub

            Protected Overrides Sub OnClientSizeChanged(ByVal e As EventArgs)
                MyBase.OnClientSizeChanged(e)
                ' After a resize the text box is placed again and the label fills the display
                ' area.
                adjust_sizes()
                Me._lbAnzeige.Size = Me.DisplayRectangle.Size
            End Sub

            ''' <summary>
            ''' Refreshes the label shown while the input is unfocused. Without a loaded Akte it
            ''' mirrors the raw text. Otherwise it shows the number, followed (when configured and
            ''' KeinSBREF is off) by clerk, Referat and Kennzeichen without separators: "12/24" with
            ''' "AB" and "R1" gives "12/24ABR1".
            ''' </summary>
            Friend Sub setlbAnzeigeText()
                Dim aktuelleAkte As clsAkte = Me._parent_akten_control.Akte
                If aktuelleAkte Is Nothing OrElse String.IsNullOrEmpty(aktuelleAkte.sAktennummer) Then
                    _lbAnzeige.Text = Me._tbEingabe.Text
                    _lbAnzeige.Invalidate()
                    Return
                End If

                Dim newText As String = aktuelleAkte.sAktennummer
                If Not Me.KeinSBREF Then
                    If stm_akten_ui_info_ini.SachbearbeiterReferatAnzeigen Then
                        Dim Referate As New colReferate
                        Dim sReferat As String = ""
                        Try
                            ' lReferat counts from one; an index out of range leaves the Referat
                            ' empty.
                            sReferat = Referate(aktuelleAkte.lReferat - 1).Referat
                        Catch ex As Exception

                        End Try
                        ' An empty Kennzeichen or a single space is left out.
                        If String.IsNullOrEmpty(aktuelleAkte.sAktenkennzeichen) OrElse aktuelleAkte.sAktenkennzeichen = " " Then
                            newText = newText & aktuelleAkte.sAktensachbearbeiter & sReferat
                        Else
                            newText = newText & aktuelleAkte.sAktensachbearbeiter & sReferat & aktuelleAkte.sAktenkennzeichen
                        End If
                    End If
                End If

                _lbAnzeige.Text = newText
                _lbAnzeige.Invalidate()
            End Sub

            <System.Diagnostics.DebuggerStepThrough()>
            Public Overrides Function GetPreferredSize(proposedSize As Drawing.Size) As Drawing.Size
                ' Preferred size is the text box's preferred width and its current height plus the
                ' panel padding.
                Dim prefW As Integer = Me._tbEingabe.PreferredSize.Width + Me.Padding.Horizontal
                Dim prefH As Integer = Me._tbEingabe.Height + Me.Padding.Vertical
                Return New Size(prefW, prefH)
            End Function

            ''' <summary>
            ''' Fills or reuses the sub-file list for the main number of the given parse and returns
            ''' True when sub-files are listed. The list opens by itself only for manual input while
            ''' the text box has the focus.
            ''' </summary>
            Friend Function UnterAktenAnzeigen(ByVal aktennummer As clsAktennummer, ByVal valueEnteredManualy As Boolean) As Boolean

                Dim unterakte As adrAkte

                Dim hauptakte As String = aktennummer.GetAktennummerHauptakte

                valueEnteredManualy = valueEnteredManualy AndAlso Me._tbEingabe.Focused

                ' Items have the form "number, tab, short name, tab, long name". When the first
                ' item's number equals the main number, the list is reused: the item whose part
                ' after "-" equals UnteraktenNummer is selected, so "12/24-3" matches 3, and the
                ' first item is selected when none matches.
                If Not Me._cboUnterAkten.Items Is Nothing AndAlso Me._cboUnterAkten.Items.Count > 0 Then
                    Dim tb_items As String() = Me._cboUnterAkten.Items(0).ToString.Split(ControlChars.Tab)
                    If hauptakte = tb_items(0) Then
                        Dim fokuparts As String()
                        Dim i As Integer
                        For i = 0 To Me._cboUnterAkten.Items.Count - 1
                            fokuparts = DirectCast(Me._cboUnterAkten.Items(i), String).Split(ControlChars.Tab)(0).Split("-"c)
                            If fokuparts.Count = 2 AndAlso fokuparts(1) = aktennummer.UnteraktenNummer.ToString Then
                                Me._cboUnterAkten.SelectedIndex = i
                                Return True
                            End If
                        Next
                        ' UnteraktenNummer nicht gefunden
                        Me._cboUnterAkten.SelectedIndex = 0
                        Return True
                    Else
                        '#1716 bei Eingabe einer anderen Hauptakte sollen die alten Daten nicht angezeigt werden.
                        Me._cboUnterAkten.Items.Clear()
                        ' Another main number clears the old entries and closes the list so old
                        ' data is not shown.
                        Me.CloseAndHideDropDown(False)                                                           '#2055
                    End If
                Else
                    Me.CloseAndHideDropDown(False)                                                              '#2055
                End If

                If Len(Trim(hauptakte)) > 0 Then
                    Dim clsUnterakten As List(Of adrAkte) = Nothing
                    Dim clsAdrInAkte = New AdrInAkte

                    clsUnterakten = clsAdrInAkte.Get_UnteraktenZurHauptAkte(hauptakte)
                    ' The list is filled only when the lookup returns more than one entry; items
                    ' without a number are skipped.
                    If clsUnterakten IsNot Nothing AndAlso clsUnterakten.Count > 1 Then

                        Me._cboUnterAkten.BeginUpdate()
                        For Each unterakte In clsUnterakten
                            If Not String.IsNullOrEmpty(unterakte.Akte) Then
                                Me._cboUnterAkten.Items.Add(unterakte.Akte & ControlChars.Tab & unterakte.Aktenkurzbezeichnung & ControlChars.Tab & unterakte.Aktenlangbezeichnung)
                            End If
                        Next
                        Me._cboUnterAkten.EndUpdate()

                        ' For manual input the first entry is selected and the list opens.
                        If valueEnteredManualy Then
                            Me._cboUnterAkten.SelectedIndex = 0
                            Me._cboUnterAkten.UnteraktenDropDown()
                        End If
                        Return True
                    End If
                End If

                Return False
            End Function


            Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
                MyBase.OnPaint(e)
                ControlPaint.DrawBorder(e.Graphics, e.ClipRectangle, Color.Red, ButtonBorderStyle.Solid)
            End Sub

            'event handler rechtsclick menu
            Private Sub cm_info_click(ByVal sender As System.Object, ByVal ea As System.EventArgs)
                ' The three menu handlers forward a fixed key that on_tbeingabe_cm_click in the
                ' outer control dispatches.
                RaiseEvent On_ContextMenu_Click("info")
            End Sub

            Private Sub mc_search_click(ByVal sender As System.Object, ByVal ea As System.EventArgs)
                RaiseEvent On_ContextMenu_Click("search")
            End Sub

            Private Sub cm_history_click(ByVal sender As System.Object, ByVal ea As System.EventArgs)
                RaiseEvent On_ContextMenu_Click("history")
            End Sub

            ''' <summary>
            ''' Clears the label and resets the Mahnstufe, which restores the normal colour; the
            ''' text is cleared only on request.
            ''' </summary>
            Friend Sub Clear(ByVal clearText As Boolean)
                If clearText Then
                    _tbEingabe.Text = ""
                End If
                _lbAnzeige.Text = ""
                Mahnstufe = 0 'RMVFW71
            End Sub

            Friend Sub UnteraktenDropDown()
                _cboUnterAkten.UnteraktenDropDown()
            End Sub

            Private Sub _cboUnterAkten_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles _cboUnterAkten.DropDown
                RaiseEvent CboUnteraktenDropDown()
            End Sub

            Private Sub _cboUnterAkten_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles _cboUnterAkten.DropDownClosed
                ' Picking an entry puts its number, the part before the first tab, into the edit
                ' field and starts the same check as Enter.
                If Me._cboUnterAkten.SelectedIndex >= 0 Then
                    Try
                        If Me._cboUnterAkten.SelectedItem IsNot Nothing Then
                            Me.EditText = Me._cboUnterAkten.SelectedItem.ToString.Split(ControlChars.Tab)(0)
                            RaiseEvent CheckAkte()
                        End If
                    Catch ex As Exception

                    End Try
                End If
                RaiseEvent CboUnteraktenDropDownClosed()
                ' Unless the text box has the focus, the label returns to the front.
                If Not Me._tbEingabe.Focused Then _lbAnzeige.BringToFront()
            End Sub

            Private Sub _cboUnterAkten_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _cboUnterAkten.SelectedIndexChanged
                ' Moving through the list updates the edit text at once, which starts the
                ' text-change handling.
                If Me._cboUnterAkten.SelectedItem IsNot Nothing Then
                    Me.EditText = Me._cboUnterAkten.SelectedItem.ToString.Split(ControlChars.Tab)(0)
                End If
            End Sub

        End Class

#End Region 'MainPanel

    End Class
End Namespace
