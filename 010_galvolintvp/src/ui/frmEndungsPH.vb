' Dialog for choosing a grammatical placeholder token for German articles, pronoun endings,
' personal pronouns, noun endings and possessive pronouns, showing the matching word forms for the
' four cases. The selected type (1 to 6, equal to cmbAuswahl2's index plus one) drives
' SwitchEnding. SwitchEnding writes the tokens into grid columns 0 and 1, fills or prepares
' columns 3 to 6 and sets up the second combo, whose selection handler then writes the word forms.
' Clicking a token cell stores its position in mlLastCol/mlLastRow, and ZeigeVorschau writes the
' current stem or noun plus that token into lblStatus. The caller reads that text through Auswahl
' after OK. The upper/lower case options rebuild the grid through the same fill routines, and
' mbInSetMode mutes their change handler while the code sets them itself.
Imports galvolin.common.contracts
Imports galvolin.common.xptrace
Imports galvolin.ui

Namespace ui
''' <summary>
''' Grid layout used throughout: rows 0 to 3 are the four cases, column 2 holds their labels,
''' columns 0 and 1 hold the A and P tokens and columns 3 to 6 the word forms; DataGridView.Item
''' takes the column first and the row second.
''' </summary>
Public Class frmEndungsPH

#Region "  Class level declarations  "
    ''' <summary>
    ''' Possessive forms indexed as (gender 1 to 4 in the order of the type-5 combo list, series 1
    ''' for sein-forms and 2 for ihr-forms, case 1 to 4); built lazily by ErstellePossessivPronomen,
    ''' and index 0 in each dimension stays unused.
    ''' </summary>
    Private arrPossessivPr(,,) As String = Nothing
    ''' <summary>
    ''' Noun or pronoun stem that ZeigeVorschau puts in front of the selected token; empty when only
    ''' the bare placeholder is wanted.
    ''' </summary>
    Private msSubstantiv As String
    ''' <summary>
    ''' True while the code itself changes the case options, so optGrKl0_Click ignores the
    ''' CheckedChanged events this causes.
    ''' </summary>
    Private mbInSetMode As Boolean
    ''' <summary>
    ''' Column and row of the last selected token cell (column 0 or 1); ZeigeVorschau reads this
    ''' cell, and DataGridView1_Click keeps the column when the user clicks into a word-form column.
    ''' </summary>
    Private mlLastCol As Integer
    Private mlLastRow As Integer
    ''' <summary>
    ''' Current type 1 to 6, kept equal to cmbAuswahl2.SelectedIndex + 1: 1 article, 2 pronoun
    ''' ending, 3 personal pronoun, 4 noun ending, 5 possessive pronoun, 6 noun ending in the
    ''' Rubrum.
    ''' </summary>
    Private glPronomenEndungArt As Integer
    Private oXPTrace As XPTrace
    ''' <summary>
    ''' Caller name that is only passed to the trace when the form is created.
    ''' </summary>
    Private sAufrufer As String = String.Empty
#End Region

#Region "    Eigenschaften   "
    ''' <summary>
    ''' Returns the currently selected type number (1 to 6).
    ''' </summary>
    ReadOnly Property PronomenEndungsArt() As Integer
        Get
            PronomenEndungsArt = glPronomenEndungArt
        End Get
    End Property

    ''' <summary>
    ''' Text of the preview label, that is "Vorschau: " followed by stem and token, or empty when no
    ''' preview could be built.
    ''' </summary>
    Public ReadOnly Property Auswahl() As String
        Get
            Auswahl = lblStatus.Text
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Builds the fixed grid frame (four rows, case labels in column 2), fills the type combo and
    ''' sets help and styling; the grid contents are produced later by SwitchEnding from Load and
    ''' from the type combo's handler.
    ''' </summary>
    Public Sub New(ByVal iEndungsArt As Integer, ByVal sHilfedatei As String, Optional ByVal sAufrufInstanz As String = Nothing)
        InitializeComponent()

        mbInSetMode = False
        ' The case options stay disabled until a routine that needs them enables them.
        optGrKl0.Enabled = False
        optGrKl1.Enabled = False

        With DataGridView1
            .Rows.Add(4)
            .Item(2, 0).Value = "1. Fall"
            .Item(2, 1).Value = "2. Fall"
            .Item(2, 2).Value = "3. Fall"
            .Item(2, 3).Value = "4. Fall"
        End With

        msSubstantiv = String.Empty
        lblEndungen.Visible = False

        ' The field has no initializer, so on a new form it is zero here and the dialog starts
        ' with type 1 (Artikel).
        If glPronomenEndungArt = 0 Then
            glPronomenEndungArt = 1
        End If

        ' The order of these entries matters: each index plus one is the type number tested
        ' throughout the form.
        With cmbAuswahl2
            .Add("Artikel")
            .Add("Pronomenendung")
            .Add("Personalpronomen")
            .Add("Substantivendung")
            .Add("Possessivpronomen")
            .Add("Substantivendung im Rubrum")
            cmbSubstantive2.Visible = True
            ' The list index is zero based, hence the minus one.
            .SelectedIndex = glPronomenEndungArt - 1
        End With

        With Me.RaHelpProvider1
            .HelpNamespace = sHilfedatei
            .SetHelpNavigator(Me, HelpNavigator.TopicId)
            .SetHelpKeyword(Me, "1823")
            .SetShowHelp(Me, True)
        End With

        If sAufrufInstanz IsNot Nothing Then
            sAufrufer = sAufrufInstanz
        End If

        oXPTrace = New XPTrace(Me.Name, XPtraceAssemblyDebug.textverarbeitung)
        If oXPTrace IsNot Nothing AndAlso oXPTrace.RADebugFlag(XPtraceSysDebug.sys_Frame) Then oXPTrace.Monitor("New", sAufrufer)

        Me.BackColor = Color.White
        DataGridView1.BackColor = Color.Yellow
        DataGridView1.BackgroundColor = Color.White
        optGrKl0.BackColor = Color.White

        If Helper.IsRMMobilBox() Then
            XpToolBar1.Button(BtnIds.idInfo).Visible = False
        End If

        Dim fntNormal As New Font("Segoe UI", 10.0!)
        Dim fntFett As New Font(fntNormal, FontStyle.Bold)
        XpsAbschluss1.Font = fntNormal

        With DataGridView1
            .EnableHeadersVisualStyles = False
            .ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(102, 102, 102)
            .ColumnHeadersDefaultCellStyle.ForeColor = Color.White
            .RowHeadersVisible = False
            .ColumnHeadersDefaultCellStyle.Font = fntFett
            .RowHeadersDefaultCellStyle.Font = fntNormal
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .RowsDefaultCellStyle.Font = fntNormal
            .RowsDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        End With

        With lblStatus
            .Font = fntNormal
            .Left = Label1.Left
            ' Places the preview label level with the OK/Cancel bar, aligned with Label1.
            .Top = XpsAbschluss1.Top + 9
            .Text = String.Empty
            .Visible = True
        End With

        Helper.SetzeRahmenGrau(DataGridView1, Panel1, Panel2)
    End Sub


#Region "  Hilfsroutinen  "
    ''' <summary>
    ''' Clears the word-form columns 3 to 6 in all four rows; the outer variable is passed as the
    ''' column index and the inner one as the row index, matching Item(column, row).
    ''' </summary>
    Private Sub LeereGrid()
        Dim lRow As Integer
        For lRow = 3 To 6
            For lCol = 0 To 3
                DataGridView1.Item(lRow, lCol).Value = String.Empty
            Next lCol
        Next lRow
    End Sub

    ''' <summary>
    ''' Drops any stem and refreshes the preview, so the preview shows the bare token.
    ''' </summary>
    Private Sub OhneSubstantiv()
        LeereGrid()
        msSubstantiv = String.Empty
        ZeigeVorschau()
    End Sub

    Private Sub ZeigeVorschau()
        Dim sText As String
        Dim ex As Exception

        Try
            sText = DataGridView1.Item(mlLastCol, mlLastRow).Value.ToString
            lblStatus.Text = "Vorschau: " & msSubstantiv & sText
        Catch ex
            lblStatus.Text = String.Empty
            MsgBox(ex.Message, , "ZeigeVorschau")
        End Try
    End Sub

    ''' <summary>
    ''' Moves Label1 two pixels lower for the types that show the case options rather than
    ''' lblEndungen.
    ''' </summary>
    Private Sub KorrigierTopp(ByVal bListModus As Boolean)
        If bListModus Then
            Label1.Top = lblEndungen.Top + 2
        Else
            Label1.Top = lblEndungen.Top
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the whole dialog for glPronomenEndungArt: tokens in columns 0 and 1, fixed forms
    ''' where the type has them, the visible controls, the window title, the help topic and the
    ''' contents of cmbSubstantive2.
    ''' </summary>
    Private Sub SwitchEnding()
        Dim i As Integer
        Dim j As Integer
        Dim N As Integer
        Dim bstr As String = String.Empty
        Dim lstSubstantive(0) As String
        Dim sInhalt As String = Nothing

        With DataGridView1
            Select Case glPronomenEndungArt
                Case 2
                    .Item(0, 0).Value = "<@P1A>"
                    .Item(1, 0).Value = "<@P1P>"
                    .Item(0, 1).Value = "<@P2A>"
                    .Item(1, 1).Value = "<@P2P>"
                    .Item(0, 2).Value = "<@P3A>"
                    .Item(1, 2).Value = "<@P3P>"
                    .Item(0, 3).Value = "<@P4A>"
                    .Item(1, 3).Value = "<@P4P>"
                Case 4
                    .Item(0, 0).Value = "<@S1A>"
                    .Item(1, 0).Value = "<@S1P>"
                    .Item(0, 1).Value = "<@S2A>"
                    .Item(1, 1).Value = "<@S2P>"
                    .Item(0, 2).Value = "<@S3A>"
                    .Item(1, 2).Value = "<@S3P>"
                    .Item(0, 3).Value = "<@S4A>"
                    .Item(1, 3).Value = "<@S4P>"
                Case 5
                    .Item(0, 0).Value = "<@ps11A>"
                    .Item(1, 0).Value = "<@ps11P>"
                    .Item(0, 1).Value = "<@ps21A>"
                    .Item(1, 1).Value = "<@ps21P>"
                    .Item(0, 2).Value = "<@ps31A>"
                    .Item(1, 2).Value = "<@ps31P>"
                    .Item(0, 3).Value = "<@ps41A>"
                    .Item(1, 3).Value = "<@ps41P>"
                ' Articles and personal pronouns have fixed forms, so columns 3 to 6 are filled
                ' right here; column 6 repeats column 5 in every row.
                Case 1
                    .Item(0, 0).Value = "<@a1A>"
                    .Item(1, 0).Value = "<@a1P>"
                    .Item(0, 1).Value = "<@a2A>"
                    .Item(1, 1).Value = "<@a2P>"
                    .Item(0, 2).Value = "<@a3A>"
                    .Item(1, 2).Value = "<@a3P>"
                    .Item(0, 3).Value = "<@a4A>"
                    .Item(1, 3).Value = "<@a4P>"
                    .Item(3, 0).Value = "der"
                    .Item(4, 0).Value = "die"
                    .Item(3, 1).Value = "des"
                    .Item(4, 1).Value = "der"
                    .Item(3, 2).Value = "dem"
                    .Item(4, 2).Value = "der"
                    .Item(3, 3).Value = "den"
                    .Item(4, 3).Value = "die"
                    .Item(5, 0).Value = "die"
                    .Item(6, 0).Value = "die"
                    .Item(5, 1).Value = "der"
                    .Item(6, 1).Value = "der"
                    .Item(5, 2).Value = "den"
                    .Item(6, 2).Value = "den"
                    .Item(5, 3).Value = "die"
                    .Item(6, 3).Value = "die"
                Case 3
                    .Item(0, 0).Value = "<@pp1A>"
                    .Item(1, 0).Value = "<@pp1P>"
                    .Item(0, 1).Value = "<@pp2A>"
                    .Item(1, 1).Value = "<@pp2P>"
                    .Item(0, 2).Value = "<@pp3A>"
                    .Item(1, 2).Value = "<@pp3P>"
                    .Item(0, 3).Value = "<@pp4A>"
                    .Item(1, 3).Value = "<@pp4P>"
                    .Item(3, 0).Value = "er"
                    .Item(4, 0).Value = "sie"
                    .Item(3, 1).Value = "seiner"
                    .Item(4, 1).Value = "ihrer"
                    .Item(3, 2).Value = "ihm"
                    .Item(4, 2).Value = "ihr"
                    .Item(3, 3).Value = "ihn"
                    .Item(4, 3).Value = "sie"
                    .Item(5, 0).Value = "sie"
                    .Item(6, 0).Value = "sie"
                    .Item(5, 1).Value = "ihrer"
                    .Item(6, 1).Value = "ihrer"
                    .Item(5, 2).Value = "ihnen"
                    .Item(6, 2).Value = "ihnen"
                    .Item(5, 3).Value = "sie"
                    .Item(6, 3).Value = "sie"
                ' Type 6 has a nominative only: row 0 gets the tokens, the other token cells are
                ' cleared, and rows 1 to 3 are hidden until cmbAuswahl_SelectedIndexChanged shows
                ' them again for another type.
                Case 6
                    .Item(0, 0).Value = "<@NA>"
                    .Item(1, 0).Value = "<@NP>"
                    .Item(0, 1).Value = String.Empty
                    .Item(1, 1).Value = String.Empty
                    .Item(0, 2).Value = String.Empty
                    .Item(1, 2).Value = String.Empty
                    .Item(0, 3).Value = String.Empty
                    .Item(1, 3).Value = String.Empty
                    .Rows(1).Visible = False
                    .Rows(2).Visible = False
                    .Rows(3).Visible = False

                    .Item(3, 0).Value = "-r"
                    .Item(4, 0).Value = "-"
                    .Item(5, 0).Value = "-"
                    .Item(6, 0).Value = "-"
            End Select
            .AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
        End With

        ' Type 6 uses neither the options nor the ending list; type 4 shows the list of known
        ' ending classes in lblEndungen instead of the options; all other types show and enable
        ' the case options.
        If glPronomenEndungArt = 6 Then
            lblEndungen.Visible = False
            optGrKl0.Visible = False
            optGrKl1.Visible = False
        Else
            If glPronomenEndungArt <> 4 Then
                lblEndungen.Visible = False
                optGrKl0.Visible = True
                optGrKl1.Visible = True
                optGrKl0.Enabled = True
                optGrKl1.Enabled = True
            Else
                lblEndungen.Visible = True
                optGrKl0.Visible = False
                optGrKl1.Visible = False
            End If
        End If
        If glPronomenEndungArt = 6 Then
            lblErlaeuterung.Visible = True
            lblErlaeuterung.Text = "Substantivendung benötigt keinen Artikel (z.B. Beklagter, Beklagte)"
        Else
            If glPronomenEndungArt = 4 Then
                lblErlaeuterung.Visible = True
                lblErlaeuterung.Text = "Substantivendung benötigt einen Artikel (z.B. der Beklagte, die Beklagte, die Beklagten)"
            Else
                lblErlaeuterung.Visible = False
            End If
        End If

        ' True for types 1, 2, 3 and 5.
        KorrigierTopp(Not (glPronomenEndungArt = 6) And Not (glPronomenEndungArt = 4))
        Select Case glPronomenEndungArt
            Case 1
                Me.Text = "Artikel"
                sInhalt = "3250"
                Label1.Visible = False
                cmbSubstantive2.Visible = False
                optGrKl1.Checked = True
            Case 2
                Me.Text = "Pronomenendung"
                sInhalt = "1825"
                Label1.Visible = True
                Label1.Text = "&Auswahl Pronomen:"
                ' Index 0 means placeholder only; for the other entries TragPronomenEin receives
                ' the stem and appends the endings.
                Dim lstPossessivPronomen() As String = {"nur Platzhalter einfügen", "ein", "mein", "dein", "sein", "ihr", "unser"}
                FillListcontrol(cmbSubstantive2, lstPossessivPronomen)
                optGrKl1.Checked = True
            Case 3
                Me.Text = "Personalpronomen"
                sInhalt = "1824"
                Label1.Visible = False
                cmbSubstantive2.Visible = False
                optGrKl1.Checked = True
            Case 5
                Me.Text = "Possessivpronomen"
                sInhalt = "1826"
                Label1.Visible = True
                Label1.Text = "Zugehöriges Subst&antiv:"
                ' Both checking optGrKl1 and selecting the first gender entry can lead to
                ' TragePossessivPronomenEin, which reads this array, so it is built first.
                ErstellePossessivPronomen()
                optGrKl1.Checked = True
                Dim lstGeschlecht() As String = {"männlich", "weiblich", "sächlich", "Mehrzahl"}
                FillListcontrol(cmbSubstantive2, lstGeschlecht)
            Case 4, 6
                Me.Text = "Endungsplatzhalter"
                sInhalt = "1827"
                Label1.Visible = True
                Label1.Text = "&Auswahl Substantive:"
                ' The noun combo becomes editable so the user can type a noun that is not listed;
                ' EingabeAusfuehren evaluates such text on validation.
                With cmbSubstantive2
                    .Items.Clear()
                    .DropDownStyle = ComboBoxStyle.DropDown
                    .Add("nur Platzhalter einfügen")

                    ' The keyword table in clsPartrollenplatzhalter is loaded on first use; if it
                    ' stays empty, the combo holds only the placeholder-only entry.
                    If (clsPartrollenplatzhalter.glKeywords = 0) Then
                        clsPartrollenplatzhalter.LeseEndungsDatei()
                    End If

                    If clsPartrollenplatzhalter.glKeywords <> 0 Then
                        lblEndungen.Text = ""

                        ' Keywords starting with an uppercase ASCII letter (codes 65 to 90) are
                        ' whole nouns and become list entries for type 4. The ending keys "e",
                        ' "er" and "g" add fixed sample nouns and a hint for lblEndungen; "er" and
                        ' "g" do so only for type 4.
                        For i = 0 To clsPartrollenplatzhalter.glKeywords - 1
                            If Asc(clsPartrollenplatzhalter.gsKeyword(i, 0)) > 64 AndAlso Asc(clsPartrollenplatzhalter.gsKeyword(i, 0)) < 91 Then
                                If (glPronomenEndungArt = 4) Then
                                    ' Each addition grows the array with ReDim Preserve; index 0
                                    ' stays empty and is skipped later, and a key that occurs
                                    ' twice adds its nouns twice.
                                    N = UBound(lstSubstantive)
                                    ReDim Preserve lstSubstantive(N + 1)
                                    lstSubstantive(N + 1) = clsPartrollenplatzhalter.gsKeyword(i, 0)
                                End If
                            Else
                                Select Case clsPartrollenplatzhalter.gsKeyword(i, 0)
                                    Case "e"  'Typ e (Endung e): der Fall ab dem 2. Fall --> z.B. "der Beklagte" oder "des Beklagten"
                                        bstr = bstr & ",e(z.B. Beklagte)"
                                        N = UBound(lstSubstantive)
                                        ReDim Preserve lstSubstantive(N + 7)
                                        lstSubstantive(N + 1) = "Angeklagte"
                                        lstSubstantive(N + 2) = "Beklagte"
                                        lstSubstantive(N + 3) = "Beteiligte"
                                        lstSubstantive(N + 4) = "Betroffene"
                                        lstSubstantive(N + 5) = "Bevollmächtigte"
                                        lstSubstantive(N + 6) = "Geschädigte"
                                        lstSubstantive(N + 7) = "Widerbeklagte"


                                    Case "er"  'Typ er: der Fall ab dem 2. Fall --> z.B. "der Beklagte" oder "des Klägers"
                                        If glPronomenEndungArt = 4 Then
                                            bstr = bstr & ",er(z.B. Gegner)"
                                            N = UBound(lstSubstantive)
                                            ReDim Preserve lstSubstantive(N + 7)
                                            lstSubstantive(N + 1) = "Antragsteller"
                                            lstSubstantive(N + 2) = "Auftraggeber"
                                            lstSubstantive(N + 3) = "Gegner"
                                            lstSubstantive(N + 4) = "Gutachter"
                                            lstSubstantive(N + 5) = "Kläger"
                                            lstSubstantive(N + 6) = "Versicherungsnehmer"
                                            lstSubstantive(N + 7) = "Widerkläger"
                                        End If

                                    Case "g" ' Typ ge: "der Zeuge" oder "des Zuschauers"
                                        If glPronomenEndungArt = 4 Then
                                            bstr = bstr & ",ge/gin(z.B. Zeuge)"
                                            N = UBound(lstSubstantive)
                                            ReDim Preserve lstSubstantive(N + 3)
                                            lstSubstantive(N + 1) = "Kollege"
                                            lstSubstantive(N + 2) = "Pathologe"
                                            lstSubstantive(N + 3) = "Zeuge"
                                        End If
                                End Select
                            End If
                        Next

                        ' Drops the leading comma, e.g. ",e(z.B. Beklagte),er(z.B. Gegner)"
                        ' becomes "e(z.B. Beklagte),er(z.B. Gegner)". This must happen before the
                        ' sort, which reuses bstr as its swap buffer.
                        lblEndungen.Text = Mid$(bstr, 2)
                        ' Selection sort over indices 1 to UBound: each pass finds the smallest
                        ' remaining string and swaps it to position j, so "Angeklagte" ends up
                        ' before "Antragsteller".
                        For j = 1 To UBound(lstSubstantive) - 1
                            N = j
                            For i = j + 1 To UBound(lstSubstantive)
                                If lstSubstantive(i) < lstSubstantive(N) Then N = i
                            Next i
                            If N <> j Then
                                bstr = lstSubstantive(j)
                                lstSubstantive(j) = lstSubstantive(N)
                                lstSubstantive(N) = bstr
                            End If
                        Next j

                        For i = 1 To UBound(lstSubstantive)
                            If Len(lstSubstantive(i)) <> 0 Then
                                .Add(lstSubstantive(i))
                            End If
                        Next i
                    End If

                    Me.cmbSubstantive2.Visible = True

                    ' When this changes the selection, cmbSubstantive_Click runs and, with index
                    ' 0, resets the grid through OhneSubstantiv.
                    If modExtensions.ListCount(Me.cmbSubstantive2) Then
                        Me.cmbSubstantive2.SelectedIndex = 0
                    End If

                End With
        End Select

        ' Actualize HelpPage 
        With Me.RaHelpProvider1
            .SetHelpNavigator(Me, HelpNavigator.TopicId)
            .SetHelpKeyword(Me, sInhalt)
            .SetShowHelp(Me, True)
        End With

        ' Starts with the first A token selected; for types 1 and 3 the forms are already
        ' complete, so the preview can be shown at once.
        MarkiereZelle(0, 0)
        If (glPronomenEndungArt = 1 Or glPronomenEndungArt = 3) Then
            ZeigeVorschau()
        End If
    End Sub


    ''' <summary>
    ''' Refills a combo as a fixed, non-editable list and selects its first entry; that selection
    ''' can raise the selection event and so fill the grid.
    ''' </summary>
    Private Sub FillListcontrol(ByRef ctrlKomfo As XPComfo, ByVal lstEntries() As String)
        With ctrlKomfo
            .Visible = False
            .Items.Clear()
            .DropDownStyle = ComboBoxStyle.DropDownList
            For Each element In lstEntries
                .Add(element)
            Next
            .Visible = True
            .SelectedIndex = 0
        End With
    End Sub


    ''' <summary>
    ''' Same as the overload above, for the XPCombo control through its Style, AddItem and ListIndex
    ''' members.
    ''' </summary>
    Private Sub FillListcontrol(ByRef ctrlKombo As XPCombo, ByVal lstEntries() As String)
        With ctrlKombo
            .Visible = False
            .Items.Clear()
            .Style = XPCombo.enumComboStyle.Dropdown_Liste
            For Each element In lstEntries
                .AddItem(element)
            Next
            .Visible = True
            .ListIndex = 0
        End With
    End Sub

    ''' <summary>
    ''' Takes the row before the column, while Item takes the column before the row.
    ''' </summary>
    Private Sub MarkiereZelle(ByVal vlRow As Integer, ByVal vlCol As Integer)
        DataGridView1.Item(vlCol, vlRow).Selected = True
    End Sub

    ''' <summary>
    ''' Builds the table only once per form instance; later calls return at once.
    ''' </summary>
    Private Sub ErstellePossessivPronomen()

        If arrPossessivPr Is Nothing Then
            ReDim arrPossessivPr(4, 2, 4)

            ' Read as (gender, series, case): for example (3, 1, 4) is "sein", the accusative of
            ' the neuter form in the sein series.
            arrPossessivPr(1, 1, 1) = "sein"
            arrPossessivPr(1, 1, 2) = "seines"
            arrPossessivPr(1, 1, 3) = "seinem"
            arrPossessivPr(1, 1, 4) = "seinen"

            arrPossessivPr(1, 2, 1) = "ihr"
            arrPossessivPr(1, 2, 2) = "ihres"
            arrPossessivPr(1, 2, 3) = "ihrem"
            arrPossessivPr(1, 2, 4) = "ihren"

            arrPossessivPr(2, 1, 1) = "seine"
            arrPossessivPr(2, 1, 2) = "seiner"
            arrPossessivPr(2, 1, 3) = "seiner"
            arrPossessivPr(2, 1, 4) = "seine"

            arrPossessivPr(2, 2, 1) = "ihre"
            arrPossessivPr(2, 2, 2) = "ihrer"
            arrPossessivPr(2, 2, 3) = "ihrer"
            arrPossessivPr(2, 2, 4) = "ihre"

            arrPossessivPr(3, 1, 1) = "sein"
            arrPossessivPr(3, 1, 2) = "seines"
            arrPossessivPr(3, 1, 3) = "seinem"
            arrPossessivPr(3, 1, 4) = "sein"

            arrPossessivPr(3, 2, 1) = "ihr"
            arrPossessivPr(3, 2, 2) = "ihres"
            arrPossessivPr(3, 2, 3) = "ihrem"
            arrPossessivPr(3, 2, 4) = "ihr"

            arrPossessivPr(4, 1, 1) = "seine"
            arrPossessivPr(4, 1, 2) = "seiner"
            arrPossessivPr(4, 1, 3) = "seinen"
            arrPossessivPr(4, 1, 4) = "seine"

            arrPossessivPr(4, 2, 1) = "ihre"
            arrPossessivPr(4, 2, 2) = "ihrer"
            arrPossessivPr(4, 2, 3) = "ihren"
            arrPossessivPr(4, 2, 4) = "ihre"
        End If

    End Sub

#End Region


#Region "Tag-Behandlung"


#Region "Komponents   "

    ''' <summary>
    ''' Cancel closes with DialogResult.Abort, which is how the caller tells it apart from OK.
    ''' </summary>
    Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        Me.DialogResult = DialogResult.Abort
        Me.Close()
    End Sub

    ''' <summary>
    ''' OK closes with DialogResult.OK; the preview text stays readable through Auswahl.
    ''' </summary>
    Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Trägt die Endung des ausgewählten Substantivs ins Datagrid ein
    ''' </summary>
    Private Sub cmbSubstantive_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmbSubstantive2.SelectedIndexChanged
        ' Fills the grid for the chosen entry of cmbSubstantive2; types 1 and 3 need nothing here
        ' because SwitchEnding already wrote their fixed forms.
        If oXPTrace.RADebugFlag(XPtraceSysDebug.sys_Frame) Then oXPTrace.Monitor("cmbSubstantive_Click", glPronomenEndungArt.ToString)

        Select Case glPronomenEndungArt
            ' Index 0 stands for placeholder only and is passed as "-"; index -1 (typed text
            ' matching no entry) is left to EingabeAusfuehren on validation.
            Case 2

                If cmbSubstantive2.SelectedIndex = 0 Then
                    TragPronomenEin("-")
                ElseIf cmbSubstantive2.SelectedIndex > 0 Then
                    TragPronomenEin(cmbSubstantive2.Text)
                End If

            Case 4
                'EndungsPlatzhalter

                If cmbSubstantive2.SelectedIndex = 0 Then
                    OhneSubstantiv()


                ElseIf Not TragSubstantivEin(cmbSubstantive2.Text) Then
                    ' Reached when no keyword in the table matches the noun's ending; the grid
                    ' keeps its previous contents.
                    Helper.NewMsgTip(">" & cmbSubstantive2.Text & "< kann nicht mit einem Endungsplatzhalter versehen werden!", "SELVOLIO Datenschnittstelle")


                End If

            Case 5

                ' Index plus one gives the gender 1 to 4 used by arrPossessivPr; with no selection
                ' this is 0, which TragePossessivPronomenEin ignores.
                TragePossessivPronomenEin(cmbSubstantive2.SelectedIndex + 1) 'Possessivpronomen

            Case 6
                'NoEndungsPlatzhalter

                If cmbSubstantive2.SelectedIndex = 0 Then
                    OhneSubstantiv()
                Else
                    ' Type 6 entries are written directly: nominative only, with "r" added for
                    ' column 3.
                    TragSonderSubstantivEin(cmbSubstantive2.Text)
                End If

        End Select
        If oXPTrace.RADebugFlag(XPtraceSysDebug.sys_Frame_End) Then oXPTrace.Monitor("cmbSubstantive_Click")
    End Sub


    ''' <summary>
    ''' Writes stem plus ending into columns 3 to 6 for all four cases; "-" stands for placeholder
    ''' only and also switches the case options off until a real stem is chosen.
    ''' </summary>
    Private Sub TragPronomenEin(ByVal vsWort As String)
        Dim lRow As Integer
        Dim lCol As Integer
        Dim sPronom(4, 3) As String
        ' Endings by (case, pattern): pattern 1 is the masculine series, 2 the feminine and 3 the
        ' plural, which also feeds grid column 6; e.g. "mein" in case 2 gives meines, meiner,
        ' meiner, meiner.
        sPronom(1, 1) = ""
        sPronom(1, 2) = "e"
        sPronom(1, 3) = "e"
        sPronom(2, 1) = "es"
        sPronom(2, 2) = "er"
        sPronom(2, 3) = "er"
        sPronom(3, 1) = "em"
        sPronom(3, 2) = "er"
        sPronom(3, 3) = "en"
        sPronom(4, 1) = "en"
        sPronom(4, 2) = "e"
        sPronom(4, 3) = "e"

        ' The Tag remembers whether uppercase was on, so that choice can be restored when a real
        ' stem is picked again; mbInSetMode keeps optGrKl0_Click from reacting to the unchecking.
        If vsWort = "-" Then
            mbInSetMode = True
            If optGrKl0.Checked Then
                optGrKl0.Tag = "aktiv"
            End If
            optGrKl0.Enabled = False
            optGrKl1.Enabled = False
            optGrKl0.Checked = False
            optGrKl1.Checked = False
            mbInSetMode = False
            msSubstantiv = ""
        Else
            ' The options are re-enabled only on the way back from "-": uppercase is restored when
            ' the Tag says "aktiv", and lowercase otherwise.
            If Not optGrKl0.Enabled Then
                mbInSetMode = True
                optGrKl0.Enabled = True
                optGrKl1.Enabled = True
                If Not optGrKl0.Tag Is Nothing Then
                    If optGrKl0.Tag.ToString = "aktiv" Then
                        optGrKl0.Checked = True
                    Else
                        optGrKl1.Checked = True
                    End If
                Else
                    optGrKl1.Checked = True
                End If
                mbInSetMode = False
            End If
            optGrKl0.Tag = String.Empty
            msSubstantiv = vsWort
        End If

        ' Uppercase capitalises the stem, e.g. "mein" becomes "Mein"; "-" has length 1 and is
        ' never changed.
        If optGrKl0.Checked = True Then
            If Len(vsWort) > 1 Then
                vsWort = UCase(Strings.Left(vsWort, 1)) & Mid$(vsWort, 2)
                msSubstantiv = vsWort
            End If
        End If
        ' lCol 1 to 3 map to grid columns 3 to 5 and lCol 4 to column 6 with the plural endings;
        ' lRow 1 to 4 map to grid rows 0 to 3.
        For lCol = 1 To 4
            For lRow = 1 To 4
                If lCol > 3 Then
                    DataGridView1.Item(lCol + 2, lRow - 1).Value = vsWort & sPronom(lRow, 3)
                Else
                    DataGridView1.Item(lCol + 2, lRow - 1).Value = vsWort & sPronom(lRow, lCol)
                End If
            Next lRow
        Next lCol
        DataGridView1.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
        ZeigeVorschau()
    End Sub

    Private Sub cmbSubstantive_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSubstantive2.GotFocus
    End Sub

    Private Sub cmbSubstantive_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSubstantive2.LostFocus

    End Sub

    Private Sub cmbSubstantive2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSubstantive2.Validated

        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("cmbSubstantive2_Validated", cmbSubstantive2.SelectedIndex.ToString)

        ' Acts only on free text: SelectedIndex -1 means the typed text matches no list entry.
        If cmbSubstantive2.SelectedIndex = -1 Then
            If cmbSubstantive2.Visible = True Then
                EingabeAusfuehren()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Turns free text in cmbSubstantive2 into a list selection or into filled grid rows, depending
    ''' on the type.
    ''' </summary>
    Private Sub EingabeAusfuehren()
        If oXPTrace.RADebugFlag(XPtraceSysDebug.sys_Frame) Then oXPTrace.Monitor("EingabeAusfuehren", "Art = " & glPronomenEndungArt.ToString)

        Dim bstr As String
        If glPronomenEndungArt = 2 Then 'Pronomenendung
            If cmbSubstantive2.SelectedIndex = -1 Then
                bstr = cmbSubstantive2.Text
                ' WertePronomenAus returns 0 when nothing matches, which selects placeholder only.
                cmbSubstantive2.SelectedIndex = WertePronomenAus(bstr)
            End If
        ElseIf glPronomenEndungArt = 5 Then ' Possessivpronomen
            If cmbSubstantive2.SelectedIndex = -1 Then
                ' Maps the first letter to an entry: "w" to index 1, "s" to 2, "m" to 3 and
                ' anything else to index 0.
                Select Case LCase(Strings.Left(cmbSubstantive2.Text, 1))
                    Case "w"
                        cmbSubstantive2.SelectedIndex = 1
                    Case "s"
                        cmbSubstantive2.SelectedIndex = 2
                    Case "m"
                        cmbSubstantive2.SelectedIndex = 3
                    Case Else
                        cmbSubstantive2.SelectedIndex = 0
                End Select
            End If

        ElseIf glPronomenEndungArt = 1 Or glPronomenEndungArt = 3 Then
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("EingabeAusfuehren", "WHY? " & glPronomenEndungArt.ToString)
        Else
            ' Types 4 and 6: an empty entry falls back to placeholder only; otherwise the noun is
            ' analysed, and type 6 uses the te/ene rule.
            If cmbSubstantive2.SelectedIndex = -1 Then
                bstr = Trim$(cmbSubstantive2.Text)
                If Len(bstr) <> 0 Then
                    If Not WerteSubstantivAus(bstr, glPronomenEndungArt = 6) Then
                        Helper.NewMsgTip(">" & bstr & "< kann nicht mit einem Endungsplatzhalter versehen werden!", "SELVOLIO Datenschnittstelle")
                        cmbSubstantive2.Focus()
                    Else
                        ' On success focus moves to the OK button; on failure it goes back to the
                        ' combo for correction.
                        XpsAbschluss1.Button(XPSAbschluss.btnIds.idOK).Focus()
                    End If
                Else
                    cmbSubstantive2.SelectedIndex = 0
                End If
            End If
        End If

        If oXPTrace.RADebugFlag(XPtraceSysDebug.sys_Frame_End) Then oXPTrace.Monitor("EingabeAusfuehren")
    End Sub

    ''' <summary>
    ''' Fills the grid for one gender (1 to 4) from arrPossessivPr and builds the matching tokens; 0
    ''' means nothing is selected and leaves the grid unchanged.
    ''' </summary>
    Private Sub TragePossessivPronomenEin(ByVal vlIndexGeschlecht As Integer)
        Dim vlFall As Integer
        Dim vsWort As String
        Dim vlWortZeile As String
        Dim bGross As Boolean
        Dim vlGeschlecht As String
        Dim vsPS As String

        If oXPTrace.RADebugFlag(XPtraceSysDebug.sys_Frame) Then oXPTrace.Monitor("TragPossPronEin", vlIndexGeschlecht.ToString)

        If vlIndexGeschlecht <> 0 Then
            ' optGrKl0 is the uppercase option; its state chooses both the token prefix and the
            ' capitalised forms.
            bGross = optGrKl0.Checked  'der Modus GROSS oder klein
            If bGross Then
                vsPS = "PS"
            Else
                vsPS = "ps"
            End If
            vlGeschlecht = CStr(vlIndexGeschlecht)

            For vlFall = 1 To 4
                If bGross Then
                    vsWort = arrPossessivPr(vlIndexGeschlecht, 1, vlFall)
                    ' Both this line and the one for column 4 capitalise only the first letter,
                    ' e.g. "seinem" becomes "Seinem".
                    DataGridView1.Item(3, vlFall - 1).Value = vsWort.Substring(0, 1).ToUpper & vsWort.Substring(1)

                    vsWort = arrPossessivPr(vlIndexGeschlecht, 2, vlFall)
                    DataGridView1.Item(4, vlFall - 1).Value = UCase(Strings.Left(vsWort, 1)) & Mid$(vsWort, 2)
                Else
                    DataGridView1.Item(3, vlFall - 1).Value = arrPossessivPr(vlIndexGeschlecht, 1, vlFall)
                    DataGridView1.Item(4, vlFall - 1).Value = arrPossessivPr(vlIndexGeschlecht, 2, vlFall)
                End If
                ' Columns 5 and 6 copy the ihr-form from column 4.
                DataGridView1.Item(5, vlFall - 1).Value = DataGridView1.Item(4, vlFall - 1).Value  'man müsste jedesmal umrechnen
                DataGridView1.Item(6, vlFall - 1).Value = DataGridView1.Item(4, vlFall - 1).Value

                vlWortZeile = vlFall.ToString
                ' Token is "<@" + ps or PS + case + gender + A or P; for example case 3, gender 2
                ' in lowercase gives "<@ps32A>" and "<@ps32P>".
                DataGridView1.Item(0, vlFall - 1).Value = "<@" & vsPS & vlWortZeile & vlGeschlecht & "A>"
                DataGridView1.Item(1, vlFall - 1).Value = "<@" & vsPS & vlWortZeile & vlGeschlecht & "P>"
            Next
            DataGridView1.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
            ZeigeVorschau()
        End If
        If oXPTrace.RADebugFlag(XPtraceSysDebug.sys_Frame_End) Then oXPTrace.Monitor("TragPossPronEin")
    End Sub

    ''' <summary>
    ''' Rule for type 6: only words ending in "te" or "ene" qualify. For example "Beklagte" yields
    ''' "Beklagter" in column 3 and "Beklagte" in columns 4 to 6.
    ''' </summary>
    Private Function WerteSubstantivAus2(ByVal sBezeichnung As String) As Boolean
        Dim bReturn As Boolean = False
        If sBezeichnung.EndsWith("te") OrElse sBezeichnung.EndsWith("ene") Then
            TragSonderSubstantivEin(sBezeichnung.Trim)
            bReturn = True
        End If
        WerteSubstantivAus2 = bReturn
    End Function

    ''' <summary>
    ''' Tries the word as typed first. If its ending is unknown, strips one inflectional suffix and
    ''' tries the stem. bSonderfkt switches to the type 6 rule in WerteSubstantivAus2 instead.
    ''' </summary>
    Private Function WerteSubstantivAus(ByVal vsWort As String, Optional ByVal bSonderfkt As Boolean = False) As Boolean
        Dim vlLen As Integer
        Dim vsEndung(5) As String
        Dim vlEndi As Integer
        Dim vsOhneEndung As String
        Dim bReturn As Boolean = False

        If bSonderfkt Then
            bReturn = WerteSubstantivAus2(vsWort)
        ElseIf TragSubstantivEin(vsWort) Then
            bReturn = True
        Else

            ' Where suffixes overlap the longer one is checked first, so "Klägerinnen" loses
            ' "innen" rather than "en" or "n".
            vsEndung(1) = "innen"
            vsEndung(2) = "in"
            vsEndung(3) = "s"
            vsEndung(4) = "en"
            vsEndung(5) = "n"

            For vlEndi = 1 To 5
                vlLen = vsEndung(vlEndi).Length
                If Strings.Right(vsWort, vlLen) = vsEndung(vlEndi) Then
                    vsOhneEndung = Strings.Left(vsWort, Len(vsWort) - vlLen)
                    If TragSubstantivEin(vsOhneEndung) Then
                        bReturn = True
                        Exit For
                    ElseIf vsWort.Contains("ä") Then
                        If TragSubstantivEin(Strings.Left(Replace(vsWort, "ä", "a"), Len(vsWort) - vlLen)) Then
                            bReturn = True
                            Exit For
                        End If
                    End If
                    ' After a matching "innen", "in" or "s" the search stops even on failure;
                    ' after a failing "en" it goes on to try "n".
                    If vlEndi < 4 Then Exit For
                End If
            Next
        End If
        WerteSubstantivAus = bReturn
    End Function

    ''' <summary>
    ''' Writes only the nominative row: column 3 gets the word plus "r", columns 4 to 6 the word
    ''' itself.
    ''' </summary>
    Private Sub TragSonderSubstantivEin(vsWort As String)
        Dim vlFall As Integer

        DataGridView1.Item(3, 0).Value = vsWort & "r"
        For vlFall = 1 To 3
            DataGridView1.Item(vlFall + 3, 0).Value = vsWort
        Next vlFall

        msSubstantiv = vsWort
        ZeigeVorschau()

        DataGridView1.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
    End Sub

    ''' <summary>
    ''' Trägt den Endungsplatzhalter des Substantivs ins Datagrid ein
    ''' </summary>
    ''' <param name="vsWort">das Substantiv das um den Platzhalter erweitert werden soll</param>
    ''' <returns>True, wenn eine passende Endung gefunden wurde</returns>
    Private Function TragSubstantivEin(ByVal vsWort As String) As Boolean

        Dim vlEnd As Integer
        Dim vlZeile As Integer

        TragSubstantivEin = False
        If oXPTrace.RADebugFlag(XPtraceSysDebug.sys_Frame) Then oXPTrace.Monitor("TragSubstantivEin", vsWort)

        ' Problem mit der Bezeichnung Jugendliche/Angeklagte
        If Strings.Right(vsWort, 2) = "ge" Then
            ' A word ending in "ge" loses its final "e", e.g. "Zeuge" is matched as "Zeug"; the
            ' shortened word is also what msSubstantiv receives.
            vsWort = Strings.Left(vsWort, Len(vsWort) - 1)
        End If

        ' The first keyword in table order whose text equals the word's last glKeylen(i, 0)
        ' characters wins; the part in front of it is the stem passed to BestimmeForm for each of
        ' the four form columns (0 to 3) and the four cases.
        For vlEnd = 0 To clsPartrollenplatzhalter.glKeywords - 1
            If clsPartrollenplatzhalter.gsKeyword(vlEnd, 0) = Strings.Right(vsWort, clsPartrollenplatzhalter.glKeylen(vlEnd, 0)) Then
                For vlSpalte = 0 To 3
                    For vlZeile = 1 To 4

                        DataGridView1.Item(CInt(vlSpalte + 3), vlZeile - 1).Value = BestimmeForm(vlEnd, Strings.Left(vsWort, Len(vsWort) - clsPartrollenplatzhalter.glKeylen(vlEnd, 0)), vlZeile, vlSpalte)

                    Next vlZeile
                Next vlSpalte
                msSubstantiv = vsWort
                ZeigeVorschau()
                TragSubstantivEin = True
                Exit For
            End If
        Next vlEnd
        ' This also runs when no keyword matched; the grid then keeps its previous contents and
        ' the result stays False.
        DataGridView1.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
        If oXPTrace.RADebugFlag(XPtraceSysDebug.sys_Frame_End) Then oXPTrace.Monitor("TragSubstantivEin", TragSubstantivEin.ToString)
    End Function

#Region "Helper BestimmeForm "
    ''' <summary>
    ''' Builds one form as stem + keyword + ending. The ending is gsKeyword(i, 4 * column + 4 +
    ''' case): column 0 reads entries 5 to 8, column 1 entries 9 to 12, column 2 entries 13 to 16
    ''' and column 3 entries 17 to 20, so column 2, case 3 reads entry 15.
    ''' </summary>
    Private Function BestimmeForm(ByVal lIndex As Integer, ByVal vsWort As String, ByVal lFall As Integer, ByVal lGeschlecht As Integer) As String

        Dim vsSubstantiv As String
        Dim vsEndung As String

        vsSubstantiv = clsPartrollenplatzhalter.gsKeyword(lIndex, 0)

        If lGeschlecht = 1 AndAlso clsPartrollenplatzhalter.glKeylen(lIndex, 1) > 0 Then
            ' The Mid$ statement overwrites one character of the keyword in place. Column 1 uses
            ' position glKeylen(i, 1) and gsKeyword(i, 2); columns 2 and 3 use glKeylen(i, 2) and
            ' gsKeyword(i, 4); a position of 0 leaves the keyword unchanged.
            Mid$(vsSubstantiv, clsPartrollenplatzhalter.glKeylen(lIndex, 1), 1) = clsPartrollenplatzhalter.gsKeyword(lIndex, 2)

        ElseIf lGeschlecht > 1 AndAlso clsPartrollenplatzhalter.glKeylen(lIndex, 2) > 0 Then
            Mid$(vsSubstantiv, clsPartrollenplatzhalter.glKeylen(lIndex, 2), 1) = clsPartrollenplatzhalter.gsKeyword(lIndex, 4)

        End If
        vsEndung = clsPartrollenplatzhalter.gsKeyword(lIndex, (4 * lGeschlecht) + 4 + lFall)
        BestimmeForm = vsWort & vsSubstantiv & vsEndung
    End Function
#End Region

    ''' <summary>
    ''' Maps typed text to an index in the pronoun list and sets the case option from its first
    ''' letter; returns 0 (placeholder only) when nothing fits.
    ''' </summary>
    Private Function WertePronomenAus(ByVal vsWort As String) As Integer
        Dim vlAnz As Integer
        Dim vlEi As Integer

        WertePronomenAus = 0
        ' Cuts the word just after "ein" (case sensitive) or else after "ihr" (any case): "meinen"
        ' becomes "mein" and "Ihres" becomes "Ihr".
        vlEi = InStr(vsWort, "ein")
        If vlEi = 0 Then vlEi = InStr(LCase(vsWort), "ihr")
        If vlEi <> 0 Then vsWort = Strings.Left(vsWort, vlEi + 2)

        ' Entry 0 (placeholder only) is skipped; the first entry whose ItemData text contains the
        ' lowercased word wins, and an uppercase first letter (codes 65 to 90) checks the
        ' uppercase option.
        For vlAnz = 1 To modExtensions.ListCount(Me.cmbSubstantive2) - 1
            If InStr(modExtensions.List(Me.cmbSubstantive2, vlAnz).ItemData.ToString, LCase(vsWort)) > 0 Then
                WertePronomenAus = vlAnz
                If Asc(vsWort) > 64 AndAlso Asc(vsWort) < 91 Then
                    optGrKl0.Checked = True
                Else
                    optGrKl1.Checked = True
                End If
                Exit For
            End If
        Next vlAnz
    End Function
#End Region
#End Region


    Private Sub frmEndungsPH_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)

    End Sub

#Region "KeyHandler"

    ''' <summary>
    ''' Alt+Enter confirms from anywhere. Keys in the grid go to DataGridView1_KeyDownF first, and
    ''' only keys it does not consume are passed on to RAclsRAKeys.RA_Keys.
    ''' </summary>
    Private Sub frmEndungsPH_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        Dim bWindowHandlesKey As Boolean = True
        'Handle Alt enter
        If e.Alt AndAlso ((e.KeyCode = Keys.Enter) Or _
        (e.KeyCode = Keys.Enter)) Then
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("Form_KeyDown", "ALT + ENTER")

            Me.XpsAbschluss1_ButtonOKClick(sender, New EventArgs)
            Exit Sub

        ElseIf Me.ActiveControl IsNot Nothing AndAlso Me.ActiveControl.Name = "DataGridView1" Then
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("Form_KeyDown", "Grid handles it")

            If DataGridView1_KeyDownF(sender, e) Then
                bWindowHandlesKey = False
            End If

        End If

        If bWindowHandlesKey = True Then
            Dim k As New galvolin.common.ramain.RAclsRAKeys
            k.RA_Keys(True, e, "32WORD")   ' Pass Word branch to RAkey
        End If

    End Sub

    ''' <summary>
    ''' Keeps the selection on a token cell. A click in column 0 or 1 records that cell and
    ''' refreshes the preview; the same cell again with sender Nothing (the Enter path) moves focus
    ''' to OK. A click in a word column keeps the remembered token column and moves to the clicked
    ''' row, e.g. last cell (1, 0) and a click on (4, 2) select (1, 2).
    ''' </summary>
    Private Sub DataGridView1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DataGridView1.Click
        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("DataGridView1", "Click")
        With DataGridView1
            If .CurrentCell.ColumnIndex < 2 Then
                If mlLastCol = .CurrentCell.ColumnIndex AndAlso _
                mlLastRow = .CurrentCell.RowIndex Then
                    If sender Is Nothing Then XpsAbschluss1.Button(XPSAbschluss.btnIds.idOK).Focus()
                Else
                    mlLastCol = .CurrentCell.ColumnIndex
                    mlLastRow = .CurrentCell.RowIndex

                    ZeigeVorschau()
                End If


            Else
                ' Selektion fixieren
                If mlLastRow = .CurrentCell.RowIndex Then
                    MarkiereZelle(mlLastRow, mlLastCol)
                Else
                    mlLastRow = .CurrentCell.RowIndex
                    MarkiereZelle(mlLastRow, mlLastCol)
                    ZeigeVorschau()
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Alt+Enter inside the grid confirms the dialog here.
    ''' </summary>
    Private Sub DataGridView1_PreviewKeyDown(ByVal sender As Object, ByVal e As PreviewKeyDownEventArgs) Handles DataGridView1.PreviewKeyDown

        If (e.KeyCode = Keys.Enter) Or _
        (e.KeyCode = Keys.Enter) Then

            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("DtaGrdV1_PrevKeyDown", "Shift = " & e.Shift.ToString, "Alt = " & e.Alt.ToString, "STRG = " & e.Control.ToString)
            If e.Alt Then
                Me.XpsAbschluss1_ButtonOKClick(sender, New EventArgs)
            End If
        End If
    End Sub

#Region "  DataGridView1_KeyDownF  "
    ''' <summary>
    ''' Returns True when the key was consumed, so the form does not pass it on: the Alt key itself,
    ''' plain Enter and Alt+Enter. Plain Enter acts like a click with sender Nothing, so a first
    ''' Enter on a new cell updates the preview and a second one on the same cell focuses OK.
    ''' </summary>
    Private Function DataGridView1_KeyDownF(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) As Boolean
        Dim blnReturn As Boolean
        Dim skipped As Boolean = False

        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("DataGridView1_KeyDownF", e.KeyCode.ToString)

        ' Keys.Menu is the Alt key; it is swallowed while the grid has focus.
        If e.KeyCode = Keys.Menu Then
            e.Handled = True
            e.SuppressKeyPress = True
            skipped = True
            blnReturn = skipped

        ElseIf (e.KeyCode = Keys.Enter) OrElse _
        (e.KeyCode = Keys.Enter) Then

            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("DataGridView1_KeyDownF", "ENTER")

            If Not (e.Shift Or e.Alt Or e.Control) Then
                ' plain enter

                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("DataGridView1_KeyDownF", "pur")

                Dim lRow = DataGridView1.CurrentCell.RowIndex
                Dim lCol = DataGridView1.CurrentCell.ColumnIndex

                DataGridView1_Click(Nothing, e)

                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("DataGridView1_KeyDownF", "after click")


                e.Handled = True
                e.SuppressKeyPress = True
                skipped = True

            Else
                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("DataGridView1_KeyDownF", "Shift = " & e.Shift.ToString, "Alt = " & e.Alt.ToString, "STRG = " & e.Control.ToString)
                If e.Alt Then
                    ' Process alt enter (ok)
                    Me.XpsAbschluss1_ButtonOKClick(sender, New EventArgs)
                    skipped = True
                End If
            End If

        End If

        blnReturn = skipped
        DataGridView1_KeyDownF = blnReturn
    End Function

#End Region



    ''' <summary>
    ''' Bound to optGrKl1.CheckedChanged only, so it runs whenever optGrKl1 changes state, and it
    ''' does nothing while mbInSetMode is set. Types 2 and 4 rerun the combo handler, 1 and 3
    ''' convert the case of the fixed forms, 5 refills the possessive forms and 6 does nothing.
    ''' </summary>
    Private Sub optGrKl0_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles optGrKl1.CheckedChanged

        If Not mbInSetMode Then
            Select Case glPronomenEndungArt
                Case 2, 4
                    cmbSubstantive_Click(sender, e)
                Case 1, 3
                    PasseEintraegeAn(glPronomenEndungArt)
                Case 5
                Case Else
                    Exit Sub
            End Select
        Else
            Exit Sub
        End If

        If glPronomenEndungArt <> 5 Then Exit Sub

        'Possessivpronomen
        TragePossessivPronomenEin(cmbSubstantive2.SelectedIndex + 1)

    End Sub
    ''' <summary>
    ''' Switches letter case in place by adding vlA to character codes: +32 turns "Der" into "der"
    ''' and -32 does the reverse. Lowercase is only applied if grid cell (3, 1) starts with a code
    ''' below 97, while uppercase is always applied.
    ''' </summary>
    Private Sub PasseEintraegeAn(ByVal vlAnzahl As Long)
        If oXPTrace.RADebugFlag(XPtraceSysDebug.sys_Frame) Then oXPTrace.Monitor("PasseEintraegeAn", vlAnzahl.ToString)
        Dim vlCol As Integer
        Dim vlRow As Integer
        Dim vsWort As String
        Dim vsNeu As String
        Dim vlA As Integer

        If optGrKl1.Checked Then
            If Asc(DataGridView1.Item(3, 1).Value.ToString) < 97 Then
                vlA = 32
            Else
                vlA = 0
                If oXPTrace.RADebugFlag(XPtraceSysDebug.sys_Frame_End) Then oXPTrace.Monitor("PasseEintraegeAn", "nicht notwendig")
                Exit Sub
            End If
        Else
            vlA = -32
        End If

        With DataGridView1
            For vlRow = 1 To 4  'Zeilen
                For vlCol = 3 To 6  'Spalten
                    vsWort = .Item(vlCol, vlRow - 1).Value.ToString
                    .Item(vlCol, vlRow - 1).Value = Chr(Asc(Strings.Left(vsWort, 1)) + vlA) & Mid$(vsWort, 2)
                Next vlCol
                For vlCol = 0 To 1
                    vsWort = .Item(vlCol, vlRow - 1).Value.ToString
                    ' In the tokens the third character, and for types other than 1 also the
                    ' fourth, is shifted: "<@a1A>" becomes "<@A1A>" and "<@pp2P>" becomes
                    ' "<@PP2P>".
                    vsNeu = Strings.Left(vsWort, 2) & Chr(Asc(Mid$(vsWort, 3, 1)) + vlA)
                    If vlAnzahl <> 1 Then
                        vsNeu = vsNeu & Chr(Asc(Mid$(vsWort, 4, 1)) + vlA) & Mid$(vsWort, 5)
                    Else
                        vsNeu = vsNeu & Mid$(vsWort, 4)
                    End If
                    .Item(vlCol, vlRow - 1).Value = vsNeu
                Next vlCol
            Next vlRow
            .AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
        End With
        ZeigeVorschau()
        If oXPTrace.RADebugFlag(XPtraceSysDebug.sys_Frame_End) Then oXPTrace.Monitor("PasseEintraegeAn")

    End Sub
#End Region

#Region "Hilfebehandlung"

    ''' <summary>
    ''' Hilfebehandlung
    ''' </summary>
    Private Sub XpToolBar1_ButtonInfoClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpToolBar1.ButtonInfoClick
        ' Forwards Ctrl+Alt+F1 to RAclsRAKeys.RA_Keys, but only when Helper.HauptmenueGestartet
        ' reports true.
        If Helper.HauptmenueGestartet() Then
            Dim k As New galvolin.common.ramain.RAclsRAKeys
            k.RA_Keys(False, New KeyEventArgs(Keys.F1 Or Keys.Control Or Keys.Alt), "32word")
        End If
    End Sub


#Region "Einbinden des Hilfesystems"
    ''' <summary>
    ''' On a 144-DPI display with the setting checked by Helper.AufParameterAktiv switched on, the
    ''' form is scaled by 1.3. Most fonts then grow by 3 points, the combos shrink by 1 point, and
    ''' the grid switches to fill and row autosizing. SwitchEnding then builds grid and combos for
    ''' the current type.
    ''' </summary>
    Private Sub frmEndungsPH_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.Icon = Helper.GetActualIconWord(False)
        If (Me.CreateGraphics().DpiX = 144.0F) Then
            If Helper.AufParameterAktiv(60023, 0) Then

                Dim size As SizeF = New SizeF(1.3F, 1.3F)
                Me.Scale(size)
                Dim controls As Control() = New Control() {Label1, lblEndungen, optGrKl0, optGrKl1, DataGridView1, XpsAbschluss1}

                For Each ctrl As Control In controls
                    ctrl.Font = New Font(ctrl.Font.Name, ctrl.Font.Size + 3, ctrl.Font.Style)
                Next

                Dim comboControls As Control() = New Control() {cmbAuswahl2, cmbSubstantive2}
                For Each combo As Control In comboControls
                    combo.Font = New Font(combo.Font.Name, combo.Font.Size - 1, combo.Font.Style)
                Next

                DataGridView1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

                Me.cmbSubstantive2.Size = New Size(cmbSubstantive2.Width - 18, cmbSubstantive2.Height)
                Me.cmbSubstantive2.Location = New System.Drawing.Point(Me.cmbSubstantive2.Location.X + 10, cmbSubstantive2.Location.Y)

                DataGridView1.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells

                Me.cmbAuswahl2.Size = New Size(Me.cmbAuswahl2.Width + 20, Me.cmbAuswahl2.Height + 20)

            End If
        End If

        SwitchEnding()
    End Sub

#End Region


#End Region


    ''' <summary>
    ''' Changing the type resets the state tied to the old grid: rows hidden for type 6 are shown
    ''' again, the remembered token cell goes back to (0, 0), stem and preview are cleared and
    ''' columns 3 to 6 emptied. SwitchEnding runs even when the type is unchanged.
    ''' </summary>
    Private Sub cmbAuswahl_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbAuswahl2.SelectedIndexChanged

        'Check if changed
        Dim index As Integer = (cmbAuswahl2.SelectedIndex + 1)
        If (index) <> glPronomenEndungArt Then
            If (glPronomenEndungArt = 6) Then
                With DataGridView1
                    .Rows(1).Visible = True
                    .Rows(2).Visible = True
                    .Rows(3).Visible = True
                End With
            End If
            glPronomenEndungArt = cmbAuswahl2.SelectedIndex + 1
            mlLastCol = 0
            mlLastRow = 0
            msSubstantiv = String.Empty
            lblStatus.Text = String.Empty
            LeereGrid()
        End If
        SwitchEnding()

    End Sub
    ''' <summary>
    ''' Brings the dialog forward and runs the click handler once to align the remembered cell with
    ''' the current cell; the sender is not Nothing, so focus is not moved to OK.
    ''' </summary>
    Private Sub frmEndungsPH_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Me.BringToFront()
        Me.Activate()
        Me.Focus()
        DataGridView1_Click(sender, e)
    End Sub

End Class
End Namespace
