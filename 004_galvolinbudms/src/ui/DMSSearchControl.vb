' A search panel for the documents attached to files. The user chooses a scope: the current file's
' list, all files, or the previous results. They also set search text, target fields, a date
' range, a remark, and checked categories and keywords. Each input change re-evaluates CanSearch,
' enables btnStart and raises OnCheckStartButton so a host can mirror it. QueryDocuments saves the
' inputs to INI settings that OnLoad restores, fills the shared DocumentsSearchOptions object and
' runs the query on ResultsViewDMSDocumentList. The scope options are then adjusted to the
' outcome. InputViewDMSDocumentList must be assigned before QueryDocuments or any first read of
' the results list.
Imports galvolin.common.contracts
Imports galvolin.common.contracts.Exceptions
Imports galvolin.common.ramain
Imports galvolin.common.xptrace
Imports galvolin.ui

Namespace ui
''' <summary>
''' Steuerelement für die Suche in allen angehängten Dokumenten
''' </summary>
Partial Friend Class DMSSearchControl

#Region "Private Consts"

    ''' <summary>
    ''' Holds the inverse of chkDatum.Checked; OnLoad sets it to True together with unchecking the
    ''' box.
    ''' </summary>
    Private _bOhneDatum As Boolean

#End Region

#Region "Private Variables"

    ''' <summary>
    ''' Backing fields for the public properties; _DocumentsSearchOptions is one instance that
    ''' QueryDocuments refills on every search and DocumentsSearchOptions hands out.
    ''' </summary>
    Private _ProgrammMode As EnumProgrammMode = EnumProgrammMode.EAkte
    Private _Aktennummer As [Data].Aktennummer
    Private _Benutzer As String
    Private _InputViewDMSDocumentList As [Data].ViewDMSDocumentList = Nothing
    Private _ResultsViewDMSDocumentList As [Data].ViewDMSDocumentList = Nothing
    Private _DocumentsSearchOptions As New [Data].DocumentsSearchOptions
    Private _Cancel As Boolean = False
    Private _Trace As XPTrace
    ''' <summary>
    ''' Running counts of checked Rubrik and Schlagwort items, kept by adding 1 on check and
    ''' subtracting 1 on uncheck, so CanSearch needs no walk over the combo items.
    ''' </summary>
    Private _CountSchlagwortChecked As Integer = 0
    Private _CountRubrikChecked As Integer = 0
    ''' <summary>
    ''' Whether the filter area is expanded; RefreshFilterButton and ResizeFrames read it.
    ''' </summary>
    Private _FilterOpen As Boolean = False

#End Region

#Region "Public Events"

    ''' <summary>
    ''' Raised after every recomputation of the start button state, so a host that hides btnStart
    ''' (ShowStartButton False) can read CanStartSearch and update its own button.
    ''' </summary>
    Public Event OnCheckStartButton(sender As Object, e As EventArgs)
    Public Event StartClicked(sender As Object, e As EventArgs)

#End Region

#Region "Constructors / Init-Funktions"

    Sub New()
        _Trace = New XPTrace(
            "DMSSearchC",
            Tools.XPtraceAssemblyDebug)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        If components Is Nothing Then
            components = New System.ComponentModel.Container
        End If
    End Sub


    ''' <summary>
    ''' The "current file" scope is offered and preselected only when the input list has at least
    ''' one document; otherwise it is unchecked and disabled.
    ''' </summary>
    Protected Overloads Overrides Sub InitLayout()
        MyBase.InitLayout()

        If Not InputViewDMSDocumentList Is Nothing AndAlso _
            InputViewDMSDocumentList.Count > 0 Then
            Me.optAktuelleEAkte.Checked = True
            Me.optAktuelleEAkte.Enabled = True

        Else
            If Me.optAktuelleEAkte.Checked Then
                Me.optAktuelleEAkte.Checked = False
            End If
            Me.optAktuelleEAkte.Enabled = False

        End If

    End Sub

#End Region

#Region "Form-Events"

    ''' <summary>
    ''' Both date fields feed the start button state, because a set date counts as a search
    ''' criterion when chkDatum is checked.
    ''' </summary>
    Private Sub Datum_TextChanged(sender As Object, e As EventArgs) Handles dcVonDatum.TextChanged, dcBisDatum.TextChanged

        Dim dc As XPDateEdit = CType(sender, XPDateEdit)

        btnStart.Enabled = CanSearch()
        RaiseEvent OnCheckStartButton(Me, EventArgs.Empty)

    End Sub

    ''' <summary>
    ''' Counts checked keywords; for example, checking two items and unchecking one leaves 1, which
    ''' alone is enough for CanSearch to return True.
    ''' </summary>
    Private Sub cmbSchlagwort_ItemCheckedChanged(sender As Object, itemArgs As XPComfo.ItemChangedEventArgs) _
        Handles cmbSchlagwort.ItemCheckedChanged
        _CountSchlagwortChecked += If(itemArgs.Item.Checked, 1, -1)
        btnStart.Enabled = CanSearch()
        RaiseEvent OnCheckStartButton(Me, EventArgs.Empty)
    End Sub

    Private Sub cmbRubrik_ItemCheckedChanged(sender As Object, itemArgs As XPComfo.ItemChangedEventArgs) _
        Handles cmbRubrik.ItemCheckedChanged
        _CountRubrikChecked += If(itemArgs.Item.Checked, 1, -1)
        btnStart.Enabled = CanSearch()
        RaiseEvent OnCheckStartButton(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' One handler for every free-text and selection change that can alter CanSearch's result.
    ''' </summary>
    Private Sub txtSuch_TextChanged(sender As Object, e As EventArgs) Handles txtSuch.TextChanged _
        , cmbSchlagwort.SelectedIndexChanged, cmbRubrik.SelectedIndexChanged, cmbBemerkung.SelectedIndexChanged, _
        cmbBemerkung.TextChanged, dcBisDatum.Validated, dcVonDatum.Validated
        btnStart.Enabled = CanSearch()
        RaiseEvent OnCheckStartButton(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' The date pickers and their labels follow the checkbox, and the start state is re-checked
    ''' because turning the date filter off can remove the only criterion.
    ''' </summary>
    Private Sub chkDatum_CheckedChanged(sender As Object, e As EventArgs) Handles chkDatum.CheckedChanged

        With Me
            .dcVonDatum.Enabled = Me.chkDatum.Checked
            .dcBisDatum.Enabled = Me.chkDatum.Checked
            .lblDatumVon.Enabled = Me.chkDatum.Checked
            .lblDatumBis.Enabled = Me.chkDatum.Checked
        End With
        _bOhneDatum = Not Me.chkDatum.Checked

        btnStart.Enabled = CanSearch()
        RaiseEvent OnCheckStartButton(Me, EventArgs.Empty)

    End Sub

    ''' <summary>
    ''' Resets the date filter and restores the last used search inputs from the INI section
    ''' "Suche". Any exception is reported through ErrorMessage and then rethrown to the caller.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)

        If _Trace.RADebugFlag(XPtraceSysDebug.Debugfn) Then _Trace.Monitor("OnLoad")
        Try

            MyBase.OnLoad(e)

            ' The date filter always starts switched off with both dates empty, whatever was used
            ' last time.
            Using New MyWaitCursor(Me)
                _bOhneDatum = True
                Me.chkDatum.Checked = False
                Me.dcVonDatum.Enabled = False
                Me.dcBisDatum.Enabled = False
                Me.dcBisDatum.Value = Nothing
                Me.dcVonDatum.Value = Nothing
                Me.lblDatumVon.Enabled = False
                Me.lblDatumBis.Enabled = False

                Dim sIni As String

                If _Trace.RADebugFlag Then _Trace.Monitor("OnLoad", "reading INI-File")
                sIni = Main.Settings.IniName_PP_32EAkte
                Dim sRAbem As String = Main.Settings.RAGetProfile("Suche", "Bem", "", sIni)
                If Not String.IsNullOrEmpty(sRAbem) Then Me.cmbBemerkung.Text = sRAbem
                Me.chkDateiname.Visible = True

                Dim sRaS As String
                Dim bRaS As Boolean

                ' Checkbox states are stored as "1" or "0". A box is restored only while it is
                ' still enabled. The CheckedChanged handlers below disable conflicting boxes, so
                ' in this order a restored Absender/Empfänger blocks the restore of Dateiname, SB
                ' and DZ.
                sRaS = Main.Settings.RAGetProfile("Suche", "Abs", "0", sIni)
                bRaS = sRaS.RAToInteger > 0
                If bRaS AndAlso Me.chkAbsenderEmpfaenger.Enabled Then Me.chkAbsenderEmpfaenger.Checked = bRaS

                sRaS = Main.Settings.RAGetProfile("Suche", "Datei", "0", sIni)
                bRaS = sRaS.RAToInteger > 0
                If bRaS AndAlso Me.chkDateiname.Enabled Then Me.chkDateiname.Checked = bRaS

                sRaS = Main.Settings.RAGetProfile("Suche", "SB", "0", sIni)
                bRaS = sRaS.RAToInteger > 0
                If bRaS AndAlso Me.chkSB.Enabled Then Me.chkSB.Checked = bRaS

                sRaS = Main.Settings.RAGetProfile("Suche", "DZ", "0", sIni)
                bRaS = sRaS.RAToInteger > 0
                If bRaS AndAlso Me.chkDZ.Enabled Then Me.chkDZ.Checked = bRaS

                ' The last search text is kept per user, in the user's section of a different INI
                ' file than the other search settings.
                Me.txtSuch.Text = Main.Settings.RAGetProfile(Main.Settings.sRABenutzer, "lSuche", "", Main.Settings.IniName_PP_32EloAkt)

                If _Trace.RADebugFlag Then _Trace.Monitor("OnLoad", "Modes")

                If _Trace.RADebugFlag Then _Trace.Monitor("OnLoad", "Others")

                ' Earlier results do not exist on load, so that scope starts unavailable.
                Me.optResults.Enabled = False
                Me.optResults.Checked = False

                If _Trace.RADebugFlag Then _Trace.Monitor("OnLoad", "Help")

                Me.btnHelpSearch.Image = CType(Main.Settings.IconConverter.ConvertTo(My.Resources.Question, _
                                                                               GetType(Image)), Image)


                're-positioning of the controls.
                _FilterOpen = True


                If _Trace.RADebugFlag Then _Trace.Monitor("OnLoad", "RefreshButton")
                RefreshFilterButton()
                _FilterOpen = Main.Settings.RAGetProfile("Suche", "FO", "1", sIni).RAToInteger > 0
                RefreshFilterButton()


                btnStart.Enabled = CanSearch()
                RaiseEvent OnCheckStartButton(Me, EventArgs.Empty)

                Me.btnHelpSearch.Cursor = Cursors.Help

                ' When the runtime feature list contains this marker and Outlook mail BLOB
                ' indexing is active, the help button is hidden. The scope frame caption then
                ' names the minimum indexed file year if that year is positive.
                If RARuntime.Instance.RADat(RunTimeEkteFeatureFtUse).Contains("#39620") Then

                    'RM-4106 - Volltextsuche in Webakte 
                    If ImportExport.Outlook.IsOutlookMailBLOBDocumentIndexingActive() Then

                        Me.btnHelpSearch.Visible = False

                        If DMSSettings.MinFulltextIndexingYear > 0 Then
                            Me.frameAuswahl.Text = $"Suche ab Aktenjahrgang {DMSSettings.MinFulltextIndexingYear} in"
                        End If
                    End If
                End If
            End Using

        Catch ex As Exception
            ErrorMessage(ex)
            Throw
        Finally
            If _Trace.RADebugFlag(XPtraceSysDebug.LeaveFn) Then _Trace.Monitor("OnLoad")
        End Try

    End Sub

#End Region

#Region "Public Functions/Subs"

    ''' <summary>
    ''' Prüft anhand der Filter und Suchkriterien, ob der Suchbutton aktiviert werden kann
    ''' </summary>
    Private Function CanSearch() As Boolean

        Dim bRet As Boolean = Nothing
        If IsNotEmpty(RANoNothing(Me.txtSuch.Text).Trim) Then
            bRet = True
            If Me.chkAbsenderEmpfaenger.Checked Then bRet = True
            If Me.chkDateiname.Checked Then bRet = True
            If Me.chkDZ.Checked Then bRet = True
            If Me.chkSB.Checked Then bRet = True

        End If
        ' One set date is enough; the other bound may stay empty.
        If Me.chkDatum.Checked Then
            If Not Me.dcBisDatum.Value Is Nothing OrElse Not _
                Me.dcVonDatum.Value Is Nothing Then bRet = True
        End If

        If Not String.IsNullOrEmpty(Me.cmbBemerkung.Text) Then bRet = True

        If Me._CountRubrikChecked > 0 Then
            bRet = True
        End If
        If Me._CountSchlagwortChecked > 0 Then
            bRet = True
        End If

        Return bRet

    End Function

    ''' <summary>
    ''' Startet die Suchabfrage
    ''' </summary>
    Public Sub QueryDocuments()

        If InputViewDMSDocumentList Is Nothing Then Throw New RADMSException("DMSDocumentList darf nicht Nothing/Null sein")
        _Cancel = False

        Using New MyWaitCursor(Me)

            ' Inputs are saved before the search so the next OnLoad restores them, even if the
            ' query itself fails.
            Dim sIni As String = Main.Settings.IniName_PP_32EAkte
            Main.Settings.RAPutProfile("Suche", "Abs", If(Me.chkAbsenderEmpfaenger.Checked, 1, 0).ToString, sIni)
            Main.Settings.RAPutProfile("Suche", "Bem", RANoNothing(Me.cmbBemerkung.Text).Trim, sIni)
            Main.Settings.RAPutProfile("Suche", "Datei", If(Me.chkDateiname.Checked, 1, 0).ToString, sIni)
            Main.Settings.RAPutProfile("Suche", "SB", If(Me.chkSB.Checked, 1, 0).ToString, sIni)
            Main.Settings.RAPutProfile("Suche", "DZ", If(Me.chkDZ.Checked, 1, 0).ToString, sIni)

            Main.Settings.RAPutProfile(Main.Settings.sRABenutzer, "lSuche", RANoNothing(Me.txtSuch.Text), Main.Settings.IniName_PP_32EloAkt)

            With _DocumentsSearchOptions
                .SearchText = RANoNothing(Me.txtSuch.Text).Trim
                Dim options As New DMSSettings
                ' Full-text search in file contents follows the global DMSSettings switch, not a
                ' control on this panel.
                .SearchTextIn_FileContents = DMSSettings.VolltextSucheAktiviert
                .SearchTextIn_AbsenderEmpfaenger = Me.chkAbsenderEmpfaenger.Checked
                .SearchTextIn_Diktatzeichen = Me.chkDZ.Checked
                .SearchTextIn_FileName = Me.chkDateiname.Checked
                .SearchTextIn_Sachbearbeiter = Me.chkSB.Checked

                ' Reversed bounds are swapped. For example, Von 10.05 and Bis 01.05 become
                ' DateFrom 01.05 and DateTo 10.05. When the date filter is off, both bounds are
                ' cleared, so dates from an earlier search are not reused.
                If Me.chkDatum.Checked Then
                    .Search_DateTo = Me.dcBisDatum.Value
                    .Search_DateFrom = Me.dcVonDatum.Value
                    If Not Me.dcVonDatum.Value Is Nothing And Not _
                        Me.dcBisDatum.Value Is Nothing Then
                        If Me.dcVonDatum.Value.Value.CompareTo(Me.dcBisDatum.Value) > 0 Then
                            .Search_DateFrom = Me.dcBisDatum.Value
                            .Search_DateTo = Me.dcVonDatum.Value
                        End If
                    End If
                    DocumentsSearchOptions.Search_DateFrom = .Search_DateFrom
                    DocumentsSearchOptions.Search_DateTo = .Search_DateTo
                Else
                    .Search_DateFrom = Nothing
                    .Search_DateTo = Nothing
                End If

                ' Rubrik and Schlagwort receive Nothing when no item is checked (see
                ' GetSelectedItemsFromCombo).
                .SearchTextBemerkung = RANoNothing(Me.cmbBemerkung.Text).Trim()
                .SearchTextRubrik = GetSelectedItemsFromCombo(Me.cmbRubrik)
                .SearchTextSchlagwort = GetSelectedItemsFromCombo(Me.cmbSchlagwort)


            End With

            ' For the current-file scope, the results list is rebuilt as a copy of the input list
            ' before querying. For the other scopes the results list is queried as it stands, with
            ' optAlleAkten passed as the second argument.
            If Me.optAktuelleEAkte.Checked Then

                Me.ResultsViewDMSDocumentList.Clear()
                Me.ResultsViewDMSDocumentList.AddRange(_InputViewDMSDocumentList)

            End If

            ResultsViewDMSDocumentList.QueryDocuments(_DocumentsSearchOptions, Me.optAlleAkten.Checked)
            ' The "results" scope becomes selectable only when the search found something, and it
            ' is then preselected.
            If ResultsViewDMSDocumentList.Count > 0 Then
                Me.optResults.Checked = True
                Me.optResults.Enabled = True
            Else
                Me.optResults.Checked = False
                Me.optResults.Enabled = False

            End If

            ' With a non-empty input list, "current file" is selected exactly when no results are
            ' selected. Without one, a checked "current file" switches to "all files" unless
            ' results are selected.
            If Not InputViewDMSDocumentList Is Nothing AndAlso _
                InputViewDMSDocumentList.Count > 0 Then
                Me.optAktuelleEAkte.Checked = Not Me.optResults.Checked
                Me.optAktuelleEAkte.Enabled = True

            Else
                If Me.optAktuelleEAkte.Checked Then
                    Me.optAktuelleEAkte.Checked = False
                    Me.optAlleAkten.Checked = Not Me.optResults.Checked
                End If
                Me.optAktuelleEAkte.Enabled = False

            End If

            ' Ensures one scope option is always checked after a search, falling back to "all
            ' files".
            If Not Me.optAktuelleEAkte.Checked And Not Me.optResults.Checked Then Me.optAlleAkten.Checked = True

        End Using

    End Sub

    ''' <summary>
    ''' Returns the trimmed text before the first tab of each checked item. For example,
    ''' "Post&lt;Tab&gt;extra" gives "Post". Returns Nothing, not an empty array, when no item is
    ''' checked.
    ''' </summary>
    Private Function GetSelectedItemsFromCombo(ByVal combobox As XPComfo) As String()
        Dim itemsList As New List(Of String)
        For Each item As XPComfoItem In combobox.GetCheckedItems()
            Dim rubrikName As String
            Dim index = item.Text.IndexOf(vbTab)
            If (index >= 0) Then
                rubrikName = RANoNothing(item.Text).RALeft(index).Trim()
            Else
                rubrikName = RANoNothing(item.Text).Trim()
            End If
            itemsList.Add(rubrikName)
        Next
        If itemsList.Count > 0 Then
            Return itemsList.ToArray()
        Else
            Return Nothing
        End If


    End Function

#End Region

#Region "Public Properties"

    Public Property ShowStartButton As Boolean
        Get
            Return Me.btnStart.Visible
        End Get
        Set(ByVal value As Boolean)
            Me.btnStart.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' Reflects the last CanSearch evaluation, since every input handler writes it into
    ''' btnStart.Enabled.
    ''' </summary>
    Public ReadOnly Property CanStartSearch() As Boolean
        Get
            Return Me.btnStart.Enabled
        End Get
    End Property

    Public Property Aktennummer As [Data].Aktennummer
        Get
            Return Me._Aktennummer
        End Get
        Set(ByVal value As [Data].Aktennummer)
            Me._Aktennummer = value
        End Set
    End Property

    Public Property Benutzer As String
        Get
            Return Me._Benutzer
        End Get
        Set(ByVal value As String)
            Me._Benutzer = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning the list also resets the "current file" option, as InitLayout does: enabled and
    ''' checked for a non-empty list, otherwise unchecked and disabled.
    ''' </summary>
    Public Property InputViewDMSDocumentList As [Data].ViewDMSDocumentList
        Get
            Return _InputViewDMSDocumentList
        End Get
        Set(ByVal value As [Data].ViewDMSDocumentList)

            _InputViewDMSDocumentList = value

            If Not InputViewDMSDocumentList Is Nothing AndAlso _
                InputViewDMSDocumentList.Count > 0 Then
                Me.optAktuelleEAkte.Checked = True
                Me.optAktuelleEAkte.Enabled = True
            Else
                If Me.optAktuelleEAkte.Checked Then Me.optAktuelleEAkte.Checked = False
                Me.optAktuelleEAkte.Enabled = False

            End If

        End Set
    End Property

    ''' <summary>
    ''' Liefert die Ergebnis-Liste
    ''' </summary>
    Public ReadOnly Property ResultsViewDMSDocumentList As [Data].ViewDMSDocumentList
        Get

            If _ResultsViewDMSDocumentList Is Nothing Then
                _ResultsViewDMSDocumentList = New [Data].ViewDMSDocumentList(InputViewDMSDocumentList.DataSource)
            End If
            Return _ResultsViewDMSDocumentList

        End Get
    End Property

    ''' <summary>
    ''' The same object QueryDocuments fills, so its values describe the last search started.
    ''' </summary>
    Public ReadOnly Property DocumentsSearchOptions As [Data].DocumentsSearchOptions
        Get
            Return Me._DocumentsSearchOptions
        End Get
    End Property

    Public Property ProgrammMode As EnumProgrammMode
        Get
            Return Me._ProgrammMode
        End Get
        Set(ByVal value As EnumProgrammMode)
            Me._ProgrammMode = value
        End Set
    End Property

#End Region

#Region "Eventhandlers"

    ''' <summary>
    ''' The panel does not search on its own here; the host handles StartClicked and calls
    ''' QueryDocuments.
    ''' </summary>
    Private Sub btnStart_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnStart.Click
        RaiseEvent StartClicked(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Tooltip shared by the info panel and both info labels; _stt keeps its text even while
    ''' tooltips are disabled.
    ''' </summary>
    Private _ttInfo01 As New ToolTip
    Private _stt As String = String.Empty

#End Region

    ''' <summary>
    ''' Toggling the filter area is saved immediately as "FO", which OnLoad reads back.
    ''' </summary>
    Private Sub btnFilter_Click(sender As Object, e As EventArgs) Handles btnFilter.Click
        _FilterOpen = Not _FilterOpen
        RefreshFilterButton()
        Main.Settings.RAPutProfile("Suche", "FO", If(_FilterOpen, 1, 0).ToString, Main.Settings.IniName_PP_32EAkte)
    End Sub

    ''' <summary>
    ''' Switches the caption between collapse and expand, shows or hides the filter panel, and
    ''' re-runs the layout because the control height depends on it.
    ''' </summary>
    Private Sub RefreshFilterButton()

        btnFilter.Text = If(_FilterOpen, "Reduzieren", "Erweitern")
        FlowLayoutPanel.Visible = _FilterOpen
        ResizeFrames()

    End Sub

    ''' <summary>
    ''' Layout is computed only when the control is docked to the top. The scope frame grows to the
    ''' lower of its inner panels plus 40 pixels. The filter frame sits 2 pixels below it and is 28
    ''' pixels high when collapsed, otherwise it reaches the lowest group box plus 28. The control's
    ''' own height then follows the filter frame.
    ''' </summary>
    Private Sub ResizeFrames()

        Select Case Dock
            Case DockStyle.Top
                Me.frameAuswahl.SuspendLayout()
                If Me.panelInfo01.Visible Then
                    Me.frameAuswahl.Height = Maximum(Me.panelSource.Bottom, Me.panelInfo01.Bottom) + 40
                Else
                    Me.frameAuswahl.Height = Maximum(Me.panelSource.Bottom, Me.panelSuche.Bottom) + 40
                End If
                Me.frameAuswahl.ResumeLayout()
                ' positioning of the searchbox-button
                Me.btnHelpSearch.Left = Me.txtSuch.Left + Me.txtSuch.Width + btnHelpSearch.Width

                Me.frameFilter.SuspendLayout()
                Me.frameFilter.Top = Me.frameAuswahl.Bottom + 2
                If Not _FilterOpen Then
                    Me.frameFilter.Height = 28
                Else
                    Me.frameFilter.Height = Maximum(Me.gbDate.Bottom, Me.gbOthers.Bottom, Me.gbVolltext.Bottom) + 28
                End If
                Me.Height = Me.frameFilter.Bottom + 2
                Me.frameFilter.ResumeLayout()
        End Select

    End Sub

    Private Sub btnHelpSearch_Click(sender As Object, e As EventArgs) Handles btnHelpSearch.Click
        Help.ShowHelp(Me, "https://onlinehilfen.example/index.php/Volltextsuche_E-Akte")
    End Sub

    ''' <summary>
    ''' Recomputes the layout on every size change, including changes of Dock.
    ''' </summary>
    Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
        MyBase.OnSizeChanged(e)

        ResizeFrames()

    End Sub

    ''' <summary>
    ''' Absender/Empfänger excludes the other target fields: checking it disables Dateiname, SB and
    ''' DZ.
    ''' </summary>
    Private Sub chkAbsenderEmpfaenger_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAbsenderEmpfaenger.CheckedChanged
        Dim bEn As Boolean = Not Me.chkAbsenderEmpfaenger.Checked
        Me.chkDateiname.Enabled = bEn
        Me.chkSB.Enabled = bEn
        Me.chkDZ.Enabled = bEn
    End Sub

    ''' <summary>
    ''' Dateiname is exclusive in the same way.
    ''' </summary>
    Private Sub chkDateiname_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDateiname.CheckedChanged
        Dim bEn As Boolean = Not Me.chkDateiname.Checked
        Me.chkAbsenderEmpfaenger.Enabled = bEn
        Me.chkSB.Enabled = bEn
        Me.chkDZ.Enabled = bEn
    End Sub

    ''' <summary>
    ''' SB and DZ can be combined with each other; the other two fields are enabled again only when
    ''' both are unchecked.
    ''' </summary>
    Private Sub chkDZ_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDZ.CheckedChanged, chkSB.CheckedChanged
        Dim bEn As Boolean = Not Me.chkDZ.Checked And Not Me.chkSB.Checked
        Me.chkDateiname.Enabled = bEn
        Me.chkAbsenderEmpfaenger.Enabled = bEn
    End Sub

    ''' <summary>
    ''' Acts only on a real change. Showing the panel reapplies the current tooltip text and state,
    ''' and both showing and hiding re-run the layout, because the scope frame height depends on the
    ''' panel.
    ''' </summary>
    Public Property InfoPanel01Visible() As Boolean
        Get
            Return Me.panelInfo01.Visible
        End Get
        Set(ByVal value As Boolean)
            If value <> Me.panelInfo01.Visible Then
                Me.panelInfo01.Visible = value
                If Me.panelInfo01.Visible Then
                    Dim szTooltip As String = If(Me.EnablePanel01Tooltip, Me._stt, String.Empty)
                    With Me._ttInfo01
                        .ShowAlways = True
                        .Active = Me.EnablePanel01Tooltip
                        .SetToolTip(Me.panelInfo01, szTooltip)
                        .SetToolTip(Me.lblInfo1, szTooltip)
                        .SetToolTip(Me.lblInfo2, szTooltip)
                    End With
                End If
                ResizeFrames()
            End If
        End Set
    End Property

    Public Property InfoText1() As String
        Get
            Return Me.lblInfo1.Text
        End Get
        Set(ByVal value As String)
            Me.lblInfo1.Text = value
        End Set
    End Property

    Public Property InfoText2() As String
        Get
            Return Me.lblInfo2.Text
        End Get
        Set(ByVal value As String)
            Me.lblInfo2.Text = value
        End Set
    End Property

    Private _bEnableInfo01TT As Boolean = False
    ''' <summary>
    ''' Setting the flag re-runs the InfoPanel01Tooltip setter with the stored text, so the change
    ''' takes effect at once.
    ''' </summary>
    Public Property EnablePanel01Tooltip() As Boolean
        Get
            Return Me._bEnableInfo01TT
        End Get
        Set(ByVal value As Boolean)
            Me._bEnableInfo01TT = value
            Me.InfoPanel01Tooltip = Me._stt
        End Set
    End Property

    ''' <summary>
    ''' The text is stored in every case but shown only while EnablePanel01Tooltip is True.
    ''' Otherwise an empty tooltip is set and the ToolTip is deactivated.
    ''' </summary>
    Public Property InfoPanel01Tooltip() As String
        Get
            Return Me._stt
        End Get
        Set(ByVal value As String)
            Me._stt = value
            Dim szTooltip As String = If(Me.EnablePanel01Tooltip, Me._stt, String.Empty)
            With Me._ttInfo01
                .ShowAlways = True
                .Active = Me.EnablePanel01Tooltip
                .SetToolTip(Me.panelInfo01, szTooltip)
                .SetToolTip(Me.lblInfo1, szTooltip)
                .SetToolTip(Me.lblInfo2, szTooltip)
            End With
        End Set
    End Property
End Class
End Namespace
