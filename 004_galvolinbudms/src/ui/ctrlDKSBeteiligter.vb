' Builds a single "sender/recipient" input out of three parts: a participant combo (cmbAdresseV2),
' an owner-drawn arrow combo (cmbPfeile) offering "an …"/"von …" entries per party type, and an
' embedded CtrlDKSVonAn1 shown only when DKS is active. Setting Akte reads the case's participants
' through clsAktenBeteiligte and fills the participant combo. Each participant selection runs
' cmbAdresseClick, which rebuilds the arrow list with InitPfeile, picks a default through
' SetDefaultPfeil and SetPfeil, and raises ClickAbsenderEmpfaenger. m_Mode decides which arrow
' entries exist, m_DefaultEingangAusgang decides which one is preferred, and m_bKeinePfeile hides
' the arrows altogether. The sync methods copy the choice between the arrows and the DKS key,
' guarded by m_bInternalSync and m_bDoNotSyncToDKS. PoolPath has to be set before Akte, because
' the Akte setter passes it to the participant pool before reading.
Option Explicit On
Option Strict On
Imports galvolin.common.ramain

Imports galvolin.bu.dms.Data


Namespace ui
    Partial Public Class ctrlDKSBeteiligter

        ''' <summary>
        ''' Raised at the end of cmbAdresseClick, after the arrow list has been rebuilt and
        ''' MyBase.Text updated, so handlers already see the new default arrow.
        ''' </summary>
        Public Delegate Sub ClickAbsenderEmpfaengerEventHandler(sender As Object, e As System.EventArgs)
        Public Event ClickAbsenderEmpfaenger As ClickAbsenderEmpfaengerEventHandler

        ''' <summary>
        ''' Raised from cmbPfeile_Click, which runs for user picks and also when SetPfeil selects a
        ''' default in code.
        ''' </summary>
        Public Delegate Sub ClickEingangAusgangEventHandler(sender As Object, e As System.EventArgs)
        Public Event ClickEingangAusgang As ClickEingangAusgangEventHandler

        ''' <summary>
        ''' Raised once for each participant while Akte fills the list, and by the public AddItem
        ''' overloads; a handler that sets Cancel keeps that entry out of the combo.
        ''' </summary>
        Public Delegate Sub BeforeAddItemEventHandler(sender As Object, e As AbsenderEmpfaenger.BeforeAddItemEventArgs)
        Public Event BeforeAddItem As BeforeAddItemEventHandler

        ''' <summary>
        ''' Raised when the embedded DKS control reports either a direction click or a key click.
        ''' </summary>
        Public Delegate Sub ClickDKSKeyExEventHandler(sender As Object, e As System.EventArgs)
        Public Event ClickDKSKeyEx As ClickDKSKeyExEventHandler



        ''' <summary>
        ''' Flag combination of Eingang, Ausgang and Keine, set through EingangAusgangModi; Eingang
        ''' and Ausgang choose the "von"/"an" entries, and Keine adds the blank first arrow entry.
        ''' </summary>
        Private m_Mode As AbsenderEmpfaenger.EingangAusgangKombiModi
        ''' <summary>
        ''' Stored by the SelectedEmpfaengerArt setter; that property's getter does not read it back
        ''' but works the value out from the selected arrow.
        ''' </summary>
        Private m_EmpfaengerArt As EmpfaengerArt

        ''' <summary>
        ''' Participant pool behind the combo; the constructor creates it outside design mode and
        ''' every Akte assignment replaces it, and AddItem adds nothing while it is Nothing.
        ''' </summary>
        Private m_clsBet As clsAktenBeteiligte
        Private m_sAkte As String
        ''' <summary>
        ''' Preferred direction that SetPfeil uses when choosing a default arrow; with Unknown
        ''' nothing is chosen unless the list has exactly one entry.
        ''' </summary>
        Private m_DefaultEingangAusgang As AbsenderEmpfaenger.EingangAusgangKombiModi
        ''' <summary>
        ''' When True the arrow combo stays hidden, SetDefaultPfeil does nothing and
        ''' SelectedImagePic reports 0.
        ''' </summary>
        Private m_bKeinePfeile As Boolean


        Private _currMaxPart1 As Integer = 25
        Private _CurrMaxPart2 As Integer = 0
        Private _curMaxPart1Text As String = String.Empty
        Private _curMaxPart2Text As String = String.Empty
        Private _dropDownWidth As Integer = 100

        Private _stringFormat As New StringFormat()
        Private _bStillOnInit As Boolean = True
        ''' <summary>
        ''' Child control at index 1 of cmbAdresseV2, declared WithEvents so that its KeyDown can be
        ''' handled below.
        ''' </summary>
        Private WithEvents _cmbAdresseV2TLCtrl As Control = Nothing
        ''' <summary>
        ''' Brush reused by cmbPfeile_DrawItem and replaced only when the item fore color changes,
        ''' so a brush is not allocated on every paint.
        ''' </summary>
        Private foreColorBrush As SolidBrush
        ''' <summary>
        ''' Cached brush in the parent's back color for OnPaintBackground, replaced only when that
        ''' color changes.
        ''' </summary>
        Private BackColorBrush As SolidBrush
        Private _theMinSize As New Size(1, 2)

        ''' <summary>
        ''' Order matters: InitializeComponent must run before any child control is touched, the
        ''' design-time column widths are stored before any column is set to 0, and m_ColWidthDKS is
        ''' what OnResize restores column 0 from later.
        ''' </summary>
        Public Sub New()
            If Tools.clsDebug().RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.Enter) Then
                Tools.clsDebug().Monitor("AbsenderEmpfaenger.New")
            End If
            ' Left False so the setters called below pump pending messages through ggfDoEvents.
            DoNotCallDoEvents = False
            InitializeComponent()
            ' Three arrow-combo widths by one arrow-combo height.
            _theMinSize = New Size(Me.cmbPfeile.Width * 3, Me.cmbPfeile.Height)
            ' -1 matches no EmpfaengerArt case in SetPfeil or the CheckEmpfFor functions, so no
            ' party is preferred until a caller sets one.
            DefaultEmpfaengerArt = CType(-1, EmpfaengerArt)
            m_bKeinePfeile = DMSSettings.ViewStyle
            initDKSTranslationMap()
            ' A stored width of 0 means "not yet captured"; OnResize uses the same guard, so the
            ' design widths are read only once.
            If (Me.m_ColWidthDKS = 0) Then
                m_ColWidthDKS = Me.TableLayoutPanel1.ColumnStyles(0).Width
                m_ColWidthPfeile = Me.TableLayoutPanel1.ColumnStyles(2).Width
            End If
            ' With DKS active the DKS column stays and the arrow column (2) is set to 0; otherwise
            ' the DKS control is disabled and hidden, column 0 is set to 0, and the arrows stay
            ' only if the view style allows them.
            If (Tools.IsDKSActive) Then
                m_bKeinePfeile = True
                Me.TableLayoutPanel1.ColumnStyles(2).Width = 0
            Else
                Me.CtrlDKSVonAn1.Enabled = False
                Me.CtrlDKSVonAn1.Visible = False
                Me.TableLayoutPanel1.ColumnStyles(0).Width = 0
                If m_bKeinePfeile Then
                    Me.TableLayoutPanel1.ColumnStyles(2).Width = 0
                End If
            End If
            If Not Me.DesignMode Then
                m_clsBet = New clsAktenBeteiligte
            End If
            ' All three flags: the arrow list gets a blank first entry plus "an" and "von" entries
            ' for all four party types until a participant narrows it down.
            Me.EingangAusgangModi = AbsenderEmpfaenger.EingangAusgangKombiModi.Eingang Or AbsenderEmpfaenger.EingangAusgangKombiModi.Ausgang Or AbsenderEmpfaenger.EingangAusgangKombiModi.Keine
            Style = galvolin.ui.XPCombo.enumComboStyle.DropdownCombo
            m_DefaultEingangAusgang = AbsenderEmpfaenger.EingangAusgangKombiModi.Unknown
            If Tools.clsDebug().RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.Leave) Then
                Tools.clsDebug().Monitor("AbsenderEmpfaenger.New")
            End If
            ' Runs after InitializeComponent, because the child collection of cmbAdresseV2 exists
            ' only from then on.
            _cmbAdresseV2TLCtrl = Me.cmbAdresseV2.Controls(1)
            Me.cmbAdresseV2.MaxDropDownItems = 10
        End Sub

#Region "XPeditFind"
        ''' <summary>
        ''' If nothing is selected, the text is empty and the first item is the blank entry, that
        ''' blank entry is selected explicitly; then the arrows are rebuilt, the participant's DKS
        ''' key goes to the embedded control (unless a DKS key click has blocked that), and the DKS
        ''' key is mirrored back into the arrows.
        ''' </summary>
        Private Sub cmbAdresseV2_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbAdresseV2.SelectedIndexChanged

            If (cmbAdresseV2.SelectedIndex < 0) AndAlso
              (String.IsNullOrEmpty(cmbAdresseV2.Text)) AndAlso
              (cmbAdresseV2.Items.Count > 0) AndAlso
              (String.IsNullOrEmpty(cmbAdresseV2.Items(0).ToString)) Then

                ' Setting SelectedIndex raises this handler again; in the nested pass the index is
                ' 0, so the condition fails and only the rebuild and sync run.
                cmbAdresseV2.SelectedIndex = 0
            End If
            cmbAdresseClick()


            If (Not m_bDoNotSyncToDKS) Then

                ' Sends the selected participant's sBetDKSKey together with the direction read
                ' from the current arrow.
                Me.CtrlDKSVonAn1.manualSync(Me.TheSelectedBetDKSKey, Me.SelectedEingangAusgang)
            End If

            ' Runs after the push above, so the arrow choice follows whatever key the embedded
            ' control holds now.
            syncDKSExToEingangAusgang(TheDKSKeyEx)
        End Sub

        ''' <summary>
        ''' Keys on the inner child: Ctrl+A selects all text, and Space opens a closed dropdown and
        ''' is marked handled so that no space is typed; Space on an open list passes through
        ''' unchanged.
        ''' </summary>
        Private Sub _cmbAdresseV2TLCtrl_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles _cmbAdresseV2TLCtrl.KeyDown
            If e.Control Then
                Select Case e.KeyCode
                    Case Keys.A
                        Me.cmbAdresseV2.SelectAll()
                End Select
            Else
                Select Case e.KeyCode
                    Case Keys.Space
                        If (Not Me.cmbAdresseV2.DroppedDown) Then
                            Me.cmbAdresseV2.DroppedDown = True
                            e.Handled = True
                        End If
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Ctrl+A on the combo itself; the same key is also caught in PreviewKeyDown and on the
        ''' inner child, so it works whichever part has focus.
        ''' </summary>
        Private Sub cmbAdresseV2_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles cmbAdresseV2.KeyDown
            If (e.Control AndAlso e.KeyCode = Keys.A) Then
                Me.cmbAdresseV2.SelectAll()

            End If
        End Sub
        Private Sub cmbAdresseV2_PreviewKeyDown(sender As Object, e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles cmbAdresseV2.PreviewKeyDown
            If (e.Control AndAlso e.KeyCode = Keys.A) Then
                Me.cmbAdresseV2.SelectAll()

            End If

        End Sub

#End Region

#Region "Pfeile Code"

        ''' <summary>
        ''' Every row gets the uniform height of the ItemHeight property (which reads cmbAdresseV2),
        ''' and only the width comes from the item's own measurement.
        ''' </summary>
        Private Sub cmbPfeile_MeasureItem(sender As Object, e As System.Windows.Forms.MeasureItemEventArgs) Handles cmbPfeile.MeasureItem

            Dim itemSize As Size = MeasureItem(CType(cmbPfeile.Items(e.Index), PfeileCboItem), e.Graphics)
            e.ItemHeight = ItemHeight
            e.ItemWidth = itemSize.Width
        End Sub
        ''' <summary>
        ''' Width is text width plus image width plus 1, and height is the larger of the two; for
        ''' example, text measured at 40.6 px becomes 41, and with a 16x16 image the width is
        ''' 41+16+1 = 58. The dropdown grows to width+1 whenever it is narrower than that.
        ''' </summary>
        Private Function MeasureItem(Item As PfeileCboItem, g As Graphics) As Size

            Dim itemSize As Size
            ' A space gives MeasureString a non-empty string, so a missing item or a blank text
            ' (such as the empty first entry) still gets a text height from the font.
            Dim s As String = " " ' Default to a single space in case we have nothing yet.
            Dim imageSize As New Size(0, Me.cmbPfeile.ItemHeight)
            If (Not Item Is Nothing) Then
                If Not Item.Image Is Nothing Then
                    imageSize = Item.Image.Size
                End If

                s = Item.Text.RANoNothing
                If s.IsEmpty Then
                    s = " "
                End If
                Item = Nothing
            End If
            Dim textSize As SizeF = g.MeasureString(s, Me.cmbPfeile.Font)
            itemSize.Height = Math.Max(CInt(textSize.Height), imageSize.Height)
            itemSize.Width = CInt(textSize.Width) + imageSize.Width + 1
            ' Only ever widens the dropdown, so after a rebuild it keeps the width of the widest
            ' item measured so far.
            If Me.cmbPfeile.DropDownWidth < itemSize.Width Then Me.cmbPfeile.DropDownWidth = itemSize.Width + 1
            Return itemSize
        End Function
        ''' <summary>
        ''' Draws the image at the left edge, centered vertically, then the text 1 px after the
        ''' image, also centered; selected rows use the HighlightText brush. Any exception goes to
        ''' Tools.ErrorMessage instead of leaving the paint handler.
        ''' </summary>
        Private Sub cmbPfeile_DrawItem(sender As Object, e As System.Windows.Forms.DrawItemEventArgs) Handles cmbPfeile.DrawItem
            Try
                e.DrawBackground()
                ' Check that the index is valid.
                If (e.Index >= 0) Then
                    Dim Item As PfeileCboItem = (CType(Me.cmbPfeile.Items(e.Index), PfeileCboItem))
                    If Not Item Is Nothing Then

                        Dim s As String = Item.Text.RANoNothing

                        ' The brush is rebuilt only when the requested fore color differs from the
                        ' cached one.
                        If foreColorBrush Is Nothing Then
                            foreColorBrush = New SolidBrush(e.ForeColor)
                        ElseIf (Not foreColorBrush.Color.Equals(e.ForeColor)) Then
                            foreColorBrush.Dispose()
                            foreColorBrush = New SolidBrush(e.ForeColor)
                        End If

                        Dim textBrush As Brush
                        If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                            textBrush = SystemBrushes.HighlightText
                        Else
                            textBrush = foreColorBrush
                        End If

                        Dim Top As Integer
                        Dim imageWidth As Integer = 0
                        If Not Item.Image Is Nothing Then
                            ' CInt rounds the halved gap to the nearest even number: with
                            ' ItemHeight 21 and a 16 px image, (21-16)/2 = 2.5 gives a top offset
                            ' of 2, while with ItemHeight 20 the offset is exactly 2.
                            Top = e.Bounds.Y + CInt((Me.cmbPfeile.ItemHeight - Item.Image.Height) / 2)
                            e.Graphics.DrawImage(Item.Image, e.Bounds.X, Top, Item.Image.Width, Item.Image.Height)
                            imageWidth = Item.Image.Width
                        End If

                        Dim textSize As SizeF = e.Graphics.MeasureString(s, Me.cmbPfeile.Font)
                        Top = e.Bounds.Y + CInt((Me.cmbPfeile.ItemHeight - textSize.Height) / 2)

                        ' The text x position is image width + 1 px past the bounds; with no image
                        ' that is 1 px.
                        e.Graphics.DrawString(s, Me.cmbPfeile.Font, textBrush, imageWidth + 1 + e.Bounds.X, Top)
                        e.DrawFocusRectangle()

                        Item = Nothing
                    End If
                End If
            Catch ex As Exception
                Tools.ErrorMessage(ex, True)
            End Try
        End Sub

        Private Sub cmbPfeile_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbPfeile.SelectedIndexChanged
            cmbPfeile_Click()
        End Sub
        ''' <summary>
        ''' The tooltip shows the arrow text, or a generic "Von/An/Zuordnung" label for the blank
        ''' entry. The choice is then pushed to the DKS key and ClickEingangAusgang is raised; this
        ''' runs after every programmatic selection in SetPfeil as well.
        ''' </summary>
        Private Sub cmbPfeile_Click()

            If (String.IsNullOrEmpty(Me.cmbPfeile.Text)) Then
                Me.ToolTip1.SetToolTip(Me.cmbPfeile, "Von/An/Zuordnung")
            Else

                Me.ToolTip1.SetToolTip(Me.cmbPfeile, cmbPfeile.Text)
            End If
            Me.syncEingangAusgangToDKSEx(Me.SelectedImagePic)
            RaiseEvent ClickEingangAusgang(Me, EventArgs.Empty)
        End Sub

        Private Sub cmbPfeile_GotFocus(sender As Object, e As System.EventArgs) Handles cmbPfeile.GotFocus
            Dim iAnzahl As Integer = Me.cmbPfeile.Items.Count

        End Sub

        ''' <summary>
        ''' Rebuilds the arrow list from scratch in a fixed order: Mandant, Gericht, Gegner, Dritte,
        ''' with "an" before "von" for each. For example, mode Eingang|Ausgang|Keine with only
        ''' bGericht true gives: blank, "an Gericht", "von Gericht". The default is then selected
        ''' and visibility updated.
        ''' </summary>
        Private Sub InitPfeile(bEingang As Boolean, _
                               bAusgang As Boolean, _
                               bErsterEintragLeer As Boolean,
                               Optional bMandant As Boolean = True,
                               Optional bGericht As Boolean = True,
                               Optional bGegnerbevollmaechtigten As Boolean = True,
                               Optional bDritte As Boolean = True)

            Dim Items As Windows.Forms.ComboBox.ObjectCollection = cmbPfeile.Items
            ' Clearing also drops the current selection, which is why SetDefaultPfeil runs after
            ' the entries are added.
            Items.Clear()

            ' A PfeileCboItem built without arguments is the blank entry; callers pass the Keine
            ' flag here.
            If bErsterEintragLeer Then
                Items.Add(New PfeileCboItem)

            End If

            If (bMandant) Then
                If bAusgang Then Items.Add(New PfeileCboItem("an Mandant", EnumEingangAusgangPics.Ausgang_Mandant))
                If bEingang Then Items.Add(New PfeileCboItem("von Mandant", EnumEingangAusgangPics.Eingang_Mandant))
            End If
            If (bGericht) Then
                If bAusgang Then Items.Add(New PfeileCboItem("an Gericht", EnumEingangAusgangPics.Ausgang_Gericht))
                If bEingang Then Items.Add(New PfeileCboItem("von Gericht", EnumEingangAusgangPics.Eingang_Gericht))
            End If
            If (bGegnerbevollmaechtigten) Then
                If bAusgang Then Items.Add(New PfeileCboItem("an Gegner", EnumEingangAusgangPics.Ausgang_GegnerBevollmaechtigten))
                If bEingang Then Items.Add(New PfeileCboItem("von Gegner", EnumEingangAusgangPics.Eingang_GegnerBevollmaechtigten))
            End If
            If (bDritte) Then
                If bAusgang Then Items.Add(New PfeileCboItem("an Dritten", EnumEingangAusgangPics.Ausgang_Dritte))
                If bEingang Then Items.Add(New PfeileCboItem("von Dritten", EnumEingangAusgangPics.Eingang_Dritte))
            End If

            SetDefaultPfeil()

            ' Shown only when there is at least one entry and arrows are not switched off by
            ' settings or by DKS.
            If (Me.cmbPfeile.Items.Count > 0) And (Not m_bKeinePfeile) Then
                cmbPfeile.Visible = True
            Else
                cmbPfeile.Visible = False
            End If
            Items = Nothing
        End Sub
        ''' <summary>
        ''' Works out the party type for the default arrow: DefaultEmpfaengerArt when no
        ''' participant, a blank participant, or no participant data is present; otherwise the
        ''' selected participant's BeteiligtenArt mapped by
        ''' DMSDocument.RABeteiligterToEmpfaengerArt.
        ''' </summary>
        Private Sub SetDefaultPfeil()
            If Not m_bKeinePfeile Then
                Dim clsBet As clsAktenBet
                Dim EmpfArt As EmpfaengerArt = Me.DefaultEmpfaengerArt
                Dim BetEntry As MyComboItem = TryCast(cmbAdresseV2.SelectedItem, MyComboItem)
                If (Not BetEntry Is Nothing) Then

                    If (BetEntry.Text.RANoNothing().TrimStart().IsEmpty()) Then
                        EmpfArt = Me.DefaultEmpfaengerArt

                    Else

                        clsBet = CType(BetEntry.ItemData, clsAktenBet)
                        If (Not clsBet Is Nothing) Then
                            EmpfArt = DMSDocument.RABeteiligterToEmpfaengerArt(clsBet.BeteiligtenArt)
                            clsBet = Nothing
                        End If

                    End If
                End If
                SetPfeil(m_DefaultEingangAusgang, EmpfArt)

            End If
        End Sub
        ''' <summary>
        ''' Picks the arrow for a direction mode and party type. Combined modes try Ausgang first,
        ''' then Eingang, then Keine; for example, mode Eingang|Ausgang with Mandant and both
        ''' Mandant entries listed selects "an Mandant". Unknown and unlisted combinations select
        ''' nothing. With an empty list nothing happens and no event is raised.
        ''' </summary>
        Private Sub SetPfeil(mode As AbsenderEmpfaenger.EingangAusgangKombiModi, EmpfArt As EmpfaengerArt)

            Dim PfeileCboItem As PfeileCboItem = Nothing
            With Me.cmbPfeile
                If .Items.Count > 0 Then
                    Select Case mode
                        Case AbsenderEmpfaenger.EingangAusgangKombiModi.Ausgang
                            PfeileCboItem = CheckEmpfForAusgang(EmpfArt)


                        Case AbsenderEmpfaenger.EingangAusgangKombiModi.Eingang
                            PfeileCboItem = CheckEmpfForEingang(EmpfArt)


                        Case AbsenderEmpfaenger.EingangAusgangKombiModi.Keine
                            PfeileCboItem = CheckEmpfForKeine(EmpfArt)


                        Case AbsenderEmpfaenger.EingangAusgangKombiModi.Eingang Or AbsenderEmpfaenger.EingangAusgangKombiModi.Ausgang
                            PfeileCboItem = CheckEmpfForAusgang(EmpfArt)
                            If (PfeileCboItem Is Nothing) Then PfeileCboItem = CheckEmpfForEingang(EmpfArt)


                        Case AbsenderEmpfaenger.EingangAusgangKombiModi.Eingang Or AbsenderEmpfaenger.EingangAusgangKombiModi.Ausgang Or AbsenderEmpfaenger.EingangAusgangKombiModi.Keine
                            PfeileCboItem = CheckEmpfForAusgang(EmpfArt)
                            If (PfeileCboItem Is Nothing) Then PfeileCboItem = CheckEmpfForEingang(EmpfArt)
                            If (PfeileCboItem Is Nothing) Then PfeileCboItem = CheckEmpfForKeine(EmpfArt)


                        Case AbsenderEmpfaenger.EingangAusgangKombiModi.Ausgang Or AbsenderEmpfaenger.EingangAusgangKombiModi.Keine
                            PfeileCboItem = CheckEmpfForAusgang(EmpfArt)
                            If (PfeileCboItem Is Nothing) Then PfeileCboItem = CheckEmpfForKeine(EmpfArt)


                        Case AbsenderEmpfaenger.EingangAusgangKombiModi.Eingang Or AbsenderEmpfaenger.EingangAusgangKombiModi.Keine
                            PfeileCboItem = CheckEmpfForEingang(EmpfArt)
                            If (PfeileCboItem Is Nothing) Then PfeileCboItem = CheckEmpfForKeine(EmpfArt)

                        Case AbsenderEmpfaenger.EingangAusgangKombiModi.Unknown

                    End Select
                    ' A list with exactly one entry always gets that entry selected, whatever the
                    ' mode matched.
                    If (.Items.Count = 1) Then PfeileCboItem = CType(.Items(0), PfeileCboItem)
                    ' Assigning Nothing clears the arrow selection; cmbPfeile_Click still runs
                    ' afterwards and updates the tooltip and the DKS sync.
                    .SelectedItem = PfeileCboItem
                    cmbPfeile_Click()
                End If
            End With
        End Sub

        ''' <summary>
        ''' Same blank-entry rule as the selection handler: clearing the text while the first item
        ''' is blank selects that blank entry.
        ''' </summary>
        Private Sub cmbAdresseV2_TextChanged(sender As Object, e As System.EventArgs) Handles cmbAdresseV2.TextChanged
            If (cmbAdresseV2.SelectedIndex < 0) AndAlso
                  (String.IsNullOrEmpty(cmbAdresseV2.Text)) AndAlso
                  (cmbAdresseV2.Items.Count > 0) AndAlso
                  (String.IsNullOrEmpty(cmbAdresseV2.Items(0).ToString)) Then

                cmbAdresseV2.SelectedIndex = 0
            End If


        End Sub

        ''' <summary>
        ''' Same sequence as cmbAdresseV2_SelectedIndexChanged but without selecting the blank entry
        ''' first.
        ''' </summary>
        Private Sub cmbAdresse_SelectedIndexChanged(sender As Object, e As System.EventArgs)
            cmbAdresseClick()

            If (Not m_bDoNotSyncToDKS) Then
                Me.CtrlDKSVonAn1.manualSync(Me.TheSelectedBetDKSKey, Me.SelectedEingangAusgang)
            End If

            syncDKSExToEingangAusgang(TheDKSKeyEx)
        End Sub
        ''' <summary>
        ''' Narrows the arrow list to the selected participant's party type. A blank or data-less
        ''' participant gets all four parties, and with no selection at all the arrow text is also
        ''' cleared. Ends by refreshing MyBase.Text from the tab-split combo text and raising
        ''' ClickAbsenderEmpfaenger.
        ''' </summary>
        Private Sub cmbAdresseClick()
            Dim cboItem As MyComboItem = TryCast(Me.cmbAdresseV2.SelectedItem, MyComboItem)
            Dim clsBet As clsAktenBet
            Dim MandantIstEmpfaenger As Boolean
            Dim GerichtIstEmpfaenger As Boolean
            Dim GegnerbevollmaechtigterIstEmpfaenger As Boolean
            Dim DritteIstEmpfaenger As Boolean
            If (Not cboItem Is Nothing) Then
                clsBet = Nothing
                If cboItem.Text.RANoNothing().TrimStart().IsNotEmpty Then
                    clsBet = CType(cboItem.ItemData, clsAktenBet)
                End If
                If Not clsBet Is Nothing Then
                    Dim betArt As galvolin.stm.RABeteiligtenArt = clsBet.BeteiligtenArt
                    MandantIstEmpfaenger = DMSDocument.RABeteiligterToEmpfaengerArt(betArt) = EmpfaengerArt.Mandant
                    GerichtIstEmpfaenger = DMSDocument.RABeteiligterToEmpfaengerArt(betArt) = EmpfaengerArt.Gericht
                    GegnerbevollmaechtigterIstEmpfaenger = DMSDocument.RABeteiligterToEmpfaengerArt(betArt) = EmpfaengerArt.GegnerBevollmaechtigter
                    ' Dritte covers every participant type that maps to none of the other three,
                    ' so exactly one of the four party flags is True.
                    DritteIstEmpfaenger = Not MandantIstEmpfaenger And Not GerichtIstEmpfaenger And Not GegnerbevollmaechtigterIstEmpfaenger
                    ' Direction flags come from m_Mode; the Keine flag decides whether the list
                    ' starts with the blank entry.
                    InitPfeile(m_Mode.Contains(AbsenderEmpfaenger.EingangAusgangKombiModi.Eingang), _
                               m_Mode.Contains(AbsenderEmpfaenger.EingangAusgangKombiModi.Ausgang), _
                               m_Mode.Contains(AbsenderEmpfaenger.EingangAusgangKombiModi.Keine), MandantIstEmpfaenger, GerichtIstEmpfaenger, _
                               GegnerbevollmaechtigterIstEmpfaenger, DritteIstEmpfaenger)
                Else
                    InitPfeile(m_Mode.Contains(AbsenderEmpfaenger.EingangAusgangKombiModi.Eingang), _
                               m_Mode.Contains(AbsenderEmpfaenger.EingangAusgangKombiModi.Ausgang), _
                               m_Mode.Contains(AbsenderEmpfaenger.EingangAusgangKombiModi.Keine))

                End If

                ' Runs after the rebuild; it changes the text only when the mode is exactly
                ' Ausgang.
                tfs197SetCmbAdressText()
            Else
                InitPfeile(m_Mode.Contains(AbsenderEmpfaenger.EingangAusgangKombiModi.Eingang), _
                                              m_Mode.Contains(AbsenderEmpfaenger.EingangAusgangKombiModi.Ausgang), _
                                              m_Mode.Contains(AbsenderEmpfaenger.EingangAusgangKombiModi.Keine))
                cmbPfeile.Text = String.Empty
            End If

            ' Only the second tab-separated field (or the whole text if there is no tab) becomes
            ' the control's Text.
            MyBase.Text = getTextValue()
            RaiseEvent ClickAbsenderEmpfaenger(Me, System.EventArgs.Empty)
        End Sub
        ''' <summary>
        ''' Returns the first arrow entry whose picture is the Ausgang picture for the given party
        ''' type, or Nothing when the list has no such entry or the type is none of the four handled
        ''' here (for example the -1 default).
        ''' </summary>
        Private Function CheckEmpfForAusgang(EmpfArt As EmpfaengerArt) As PfeileCboItem

            Dim PfeileCboItem As PfeileCboItem = Nothing
            With Me.cmbPfeile
                If .Items.Count > 0 Then
                    ' Every entry is read as a PfeileCboItem; InitPfeile only ever adds that type.
                    For Each PfItem As PfeileCboItem In .Items
                        Select Case EmpfArt

                            Case EmpfaengerArt.Mandant
                                If (PfItem.ImagePic = EnumEingangAusgangPics.Ausgang_Mandant) Then
                                    PfeileCboItem = PfItem
                                    Exit For
                                End If

                            Case EmpfaengerArt.GegnerBevollmaechtigter
                                If (PfItem.ImagePic = EnumEingangAusgangPics.Ausgang_GegnerBevollmaechtigten) Then
                                    PfeileCboItem = PfItem
                                    Exit For
                                End If

                            Case EmpfaengerArt.Gericht
                                If (PfItem.ImagePic = EnumEingangAusgangPics.Ausgang_Gericht) Then
                                    PfeileCboItem = PfItem
                                    Exit For
                                End If

                            Case EmpfaengerArt.Dritter
                                If (PfItem.ImagePic = EnumEingangAusgangPics.Ausgang_Dritte) Then
                                    PfeileCboItem = PfItem
                                    Exit For
                                End If
                        End Select
                    Next
                End If

            End With

            Return PfeileCboItem
        End Function
        ''' <summary>
        ''' Mirror of CheckEmpfForAusgang, matching the Eingang pictures.
        ''' </summary>
        Private Function CheckEmpfForEingang(EmpfArt As EmpfaengerArt) As PfeileCboItem

            Dim PfeileCboItem As PfeileCboItem = Nothing
            With Me.cmbPfeile
                If .Items.Count > 0 Then
                    For Each PfItem As PfeileCboItem In .Items
                        Select Case EmpfArt

                            Case EmpfaengerArt.Mandant
                                If (PfItem.ImagePic = EnumEingangAusgangPics.Eingang_Mandant) Then
                                    PfeileCboItem = PfItem
                                    Exit For
                                End If

                            Case EmpfaengerArt.GegnerBevollmaechtigter
                                If (PfItem.ImagePic = EnumEingangAusgangPics.Eingang_GegnerBevollmaechtigten) Then
                                    PfeileCboItem = PfItem
                                    Exit For
                                End If

                            Case EmpfaengerArt.Gericht
                                If (PfItem.ImagePic = EnumEingangAusgangPics.Eingang_Gericht) Then
                                    PfeileCboItem = PfItem
                                    Exit For
                                End If

                            Case EmpfaengerArt.Dritter
                                If (PfItem.ImagePic = EnumEingangAusgangPics.Eingang_Dritte) Then
                                    PfeileCboItem = PfItem
                                    Exit For
                                End If
                        End Select
                    Next
                End If

            End With

            Return PfeileCboItem
        End Function
        ''' <summary>
        ''' Only EmpfaengerArt.Sender gives a match here, and it returns the "von Dritten" entry;
        ''' every other type returns Nothing.
        ''' </summary>
        Private Function CheckEmpfForKeine(EmpfArt As EmpfaengerArt) As PfeileCboItem

            Dim PfeileCboItem As PfeileCboItem = Nothing
            With Me.cmbPfeile
                If .Items.Count > 0 Then
                    For Each PfItem As PfeileCboItem In .Items
                        Select Case EmpfArt
                            Case EmpfaengerArt.Sender
                                If (PfItem.ImagePic = EnumEingangAusgangPics.Eingang_Dritte) Then
                                    PfeileCboItem = PfItem
                                    Exit For
                                End If

                        End Select
                    Next
                End If

            End With

            Return PfeileCboItem
        End Function
#End Region
        Protected Overrides Sub OnLoad(e As System.EventArgs)
            MyBase.OnLoad(e)
            recalcDimensionOnFont()
        End Sub

        Protected Overrides Sub OnFontChanged(e As System.EventArgs)
            MyBase.OnFontChanged(e)
            recalcDimensionOnFont()
        End Sub

        Private Sub recalcDimensionOnFont()
        End Sub
        ''' <summary>
        ''' Entering the user control passes focus on to the participant combo; any exception from
        ''' Focus is caught and dropped, so entering never throws.
        ''' </summary>
        Protected Overrides Sub OnEnter(e As System.EventArgs)
            MyBase.OnEnter(e)
            Try
                If (cmbAdresseV2.CanFocus And Not cmbAdresseV2.Focused) Then
                    cmbAdresseV2.Focus()
                End If
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Getter returns 0 when arrows are switched off or nothing is selected. Setter selects the
        ''' first entry with the given picture and pushes it to the DKS key; with no match it clears
        ''' the selection without a push. The selection change also runs cmbPfeile_Click, where
        ''' m_bInternalSync decides whether a second push happens.
        ''' </summary>
        Private Property SelectedImagePic As EnumEingangAusgangPics
            Get
                If (Me.m_bKeinePfeile) Then
                    Return CType(0, EnumEingangAusgangPics)
                Else

                    If (Me.cmbPfeile.SelectedItem IsNot Nothing) Then
                        Return CType(Me.cmbPfeile.SelectedItem, PfeileCboItem).ImagePic
                    End If
                End If
                Return CType(0, EnumEingangAusgangPics)
            End Get
            Set(value As EnumEingangAusgangPics)

                For Each Item As PfeileCboItem In Me.cmbPfeile.Items
                    If (Item.ImagePic = value) Then
                        Me.cmbPfeile.SelectedItem = Item
                        Me.syncEingangAusgangToDKSEx(Item.ImagePic)
                        Exit Property
                    End If
                Next

                Me.cmbPfeile.SelectedItem = Nothing

            End Set
        End Property

        ''' <summary>
        ''' The setter is ignored when called from InitializeComponent (checked through
        ''' Tools.shortCallerName), for negative values and when unchanged; otherwise it sets all
        ''' three combos and shrinks the control to the participant combo's height.
        ''' </summary>
        <System.ComponentModel.DefaultValue(-1)>
        Public Property ItemHeight As Integer
            Get
                Return Me.cmbAdresseV2.ItemHeight
            End Get
            Set(value As Integer)
                If Tools.shortCallerName() <> "InitializeComponent" AndAlso
                   value >= 0 AndAlso
                   Me.cmbAdresseV2.ItemHeight <> value Then
                    Me.CtrlDKSVonAn1.ItemHeight = value
                    Me.cmbPfeile.ItemHeight = value
                    Me.cmbAdresseV2.ItemHeight = value
                    Me.Height = Me.cmbAdresseV2.Size.Height
                End If
            End Set
        End Property

        ''' <summary>
        ''' Only DropDown reads back as DropdownCombo, and every other style reads as DropdownList;
        ''' when writing, any value other than DropdownCombo becomes DropDownList.
        ''' </summary>
        Public Property Style As galvolin.ui.XPCombo.enumComboStyle
            Get
                Select Case Me.cmbAdresseV2.DropDownStyle
                    Case ComboBoxStyle.DropDown
                        Return galvolin.ui.XPCombo.enumComboStyle.DropdownCombo
                    Case ComboBoxStyle.DropDownList
                        Return galvolin.ui.XPCombo.enumComboStyle.DropdownList
                    Case ComboBoxStyle.Simple
                        Return galvolin.ui.XPCombo.enumComboStyle.DropdownList
                    Case Else
                        Return galvolin.ui.XPCombo.enumComboStyle.DropdownList
                End Select
            End Get
            Set(value As galvolin.ui.XPCombo.enumComboStyle)
                If value = galvolin.ui.XPCombo.enumComboStyle.DropdownCombo Then
                    Me.cmbAdresseV2.DropDownStyle = ComboBoxStyle.DropDown
                Else
                    Me.cmbAdresseV2.DropDownStyle = ComboBoxStyle.DropDownList
                End If
            End Set
        End Property

        ''' <summary>
        ''' Changing the preferred direction reruns cmbAdresseClick, so the arrow list and its
        ''' default selection are rebuilt immediately for the current participant.
        ''' </summary>
        Public Property DefaultEingangAusgangMode As AbsenderEmpfaenger.EingangAusgangKombiModi
            Get
                Return m_DefaultEingangAusgang
            End Get
            Set(value As AbsenderEmpfaenger.EingangAusgangKombiModi)
                m_DefaultEingangAusgang = value
                If Not Me.DesignMode Then
                    cmbAdresseClick()
                    ggfDoEvents()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Rebuilds the arrows for all four parties directly through InitPfeile, not filtered by
        ''' the selected participant; the next selection change narrows the list again.
        ''' </summary>
        Public Property EingangAusgangModi As AbsenderEmpfaenger.EingangAusgangKombiModi
            Set(value As AbsenderEmpfaenger.EingangAusgangKombiModi)
                m_Mode = value
                If Me.DesignMode Then Exit Property
                InitPfeile(m_Mode.Contains(AbsenderEmpfaenger.EingangAusgangKombiModi.Eingang), _
                           m_Mode.Contains(AbsenderEmpfaenger.EingangAusgangKombiModi.Ausgang), _
                           m_Mode.Contains(AbsenderEmpfaenger.EingangAusgangKombiModi.Keine))

                tfs197SetCmbAdressText()

                ggfDoEvents()
            End Set
            Get
                Return m_Mode
            End Get
        End Property
        ''' <summary>
        ''' Both directions map to the same party type, so "an Gericht" and "von Gericht" both read
        ''' as Gericht; a picture outside the eight cases gives -1. The setter selects through
        ''' SetPfeil with the current default direction.
        ''' </summary>
        Public Property SelectedEmpfaengerArt As EmpfaengerArt
            Get

                Select Case SelectedImagePic

                    Case EnumEingangAusgangPics.Ausgang_Dritte, EnumEingangAusgangPics.Eingang_Dritte
                        Return EmpfaengerArt.Dritter

                    Case EnumEingangAusgangPics.Ausgang_GegnerBevollmaechtigten, EnumEingangAusgangPics.Eingang_GegnerBevollmaechtigten
                        Return EmpfaengerArt.GegnerBevollmaechtigter

                    Case EnumEingangAusgangPics.Ausgang_Gericht, EnumEingangAusgangPics.Eingang_Gericht
                        Return EmpfaengerArt.Gericht

                    Case EnumEingangAusgangPics.Eingang_Mandant, EnumEingangAusgangPics.Ausgang_Mandant
                        Return EmpfaengerArt.Mandant

                End Select
                Return CType(-1, EmpfaengerArt)
            End Get
            Set(value As EmpfaengerArt)
                m_EmpfaengerArt = value
                If Me.DesignMode Then Exit Property
                SetPfeil(m_DefaultEingangAusgang, m_EmpfaengerArt)
            End Set
        End Property
        ''' <summary>
        ''' Turns the selected picture into a direction through the shared PfeileCboItem conversion;
        ''' with arrows off that is the conversion of 0.
        ''' </summary>
        Public ReadOnly Property SelectedEingangAusgang As EingangAusgangModi
            Get
                Return PfeileCboItem.EingangAusgangsPicsToEingangAusgang(SelectedImagePic)
            End Get
        End Property
        ''' <summary>
        ''' Items may hold tab-separated fields: "K1&lt;Tab&gt;Müller&lt;Tab&gt;…" returns "Müller",
        ''' and a text without tabs is returned whole.
        ''' </summary>
        Private Function getTextValue() As String
            If String.IsNullOrEmpty(cmbAdresseV2.Text) Then
                Return String.Empty
            End If
            Dim TA() As String = cmbAdresseV2.Text.Split(ChrW(9))
            If TA.Length > 1 Then
                Return TA(1)
            ElseIf TA.Length > 0 Then
                Return TA(0)
            Else
                Return String.Empty
            End If

        End Function
        ''' <summary>
        ''' Tries to select an existing entry first. Only when nothing is selected does it ask the
        ''' pool for likely participants: the first candidate is added and then selected by its
        ''' name. When the pool returns Nothing, the text goes straight into the combo, or through
        ''' the Ausgang text correction when its development switch is on. Afterwards the default
        ''' arrow is set and MyBase.Text takes the combo text.
        ''' </summary>
        Public Shadows Property Text() As String
            Get
                Return getTextValue()
            End Get
            Set(value As String)

                SetCmbAdresseText(value)

                'fügt neue Betreffparteien dem Pool hinzu
                If (Me.cmbAdresseV2.SelectedIndex = -1) Then
                    Dim ColBet As List(Of clsAktenBet)
                    ColBet = Me.m_clsBet.getWahrscheinlicheBeteiligte(value, True)
                    If Not ColBet Is Nothing Then
                        If (ColBet.Count > 0) Then
                            ' The new entry shows the typed value but carries the candidate's
                            ' address number; the reselect then uses the candidate's sName.
                            AddItem(value, ColBet(0).lAdressnummer)
                            value = ColBet(0).sName
                            SetCmbAdresseText(value)
                        End If
                    Else
                        If Tools.IstInEntwicklung("TFS197") Then
                            tfs197SetCmbAdressText(value)
                        Else
                            Me.cmbAdresseV2.Text = value
                        End If

                    End If
                    ColBet = Nothing
                End If

                SetDefaultPfeil()
                ggfDoEvents()
                MyBase.Text = Me.cmbAdresseV2.Text

            End Set
        End Property
        ''' <summary>
        ''' Tries the combo's FindStringCol lookup first and falls back to a prefix FindString; with
        ''' no match the current selection is left as it is.
        ''' </summary>
        Private Sub SetCmbAdresseText(text As String)
            Dim iIndex As Integer = Me.cmbAdresseV2.FindStringCol(0, text, 1)
            If iIndex < 0 Then iIndex = Me.cmbAdresseV2.FindString(text)
            If iIndex >= 0 Then Me.cmbAdresseV2.SelectedIndex = iIndex
        End Sub

        Public ReadOnly Property ListCount As Integer
            Get
                Return Me.cmbAdresseV2.Items.Count
            End Get
        End Property
        ''' <summary>
        ''' Setting the index already rebuilds the arrows through the selection handler;
        ''' SetDefaultPfeil then applies the default for the new participant once more.
        ''' </summary>
        Public Property ListIndex As Integer
            Get
                Return Me.cmbAdresseV2.SelectedIndex
            End Get
            Set(value As Integer)
                Me.cmbAdresseV2.SelectedIndex = value
                SetDefaultPfeil()
            End Set
        End Property
        ''' <summary>
        ''' Address number of the participant at the given index, or 0 for entries without
        ''' participant data such as the blank first entry; an index out of range throws from
        ''' Items.Item.
        ''' </summary>
        Default Public ReadOnly Property Adresse(lIndex As Integer) As Integer
            Get
                Dim lRet As Integer = 0
                Dim CboItem As MyComboItem = CType(Me.cmbAdresseV2.Items.Item(lIndex), MyComboItem)
                If (CboItem IsNot Nothing) Then
                    Dim Bet As clsAktenBet = CType(CboItem.ItemData, clsAktenBet)
                    If (Bet IsNot Nothing) Then lRet = Bet.lAdressnummer
                End If
                Return lRet
            End Get
        End Property

        ''' <summary>
        ''' Replaces the pool with a fresh one for the new case and reads it from PoolPath, then
        ''' refills the combo: a blank entry first (without BeforeAddItem), then one entry per
        ''' participant in ColBeteiligte order unless a handler cancels it.
        ''' </summary>
        <System.ComponentModel.Browsable(False)>
        Public Property Akte() As String
            Get
                Return m_sAkte
            End Get
            Set(value As String)
                Tools.EA_DeBug("AbsenderEmpfaenger", "Beginn: Akte setzen...")
                With Me
                    m_sAkte = value

                    m_clsBet = New clsAktenBeteiligte
                    With m_clsBet
                        .OhneTabs = False
                        .AngezeigteDaten = Beteiligtendaten.BDStatus
                        .sWeitereBeteiligteBeschreibungZuKuerzel = "#"
                        Tools.EA_DeBug("AbsenderEpfaenger.Akte", PoolPath, m_sAkte)
                        .PoolPath = PoolPath
                        .Read(m_sAkte)
                    End With

                    'Das Statement Me.cmbAdresse.Items.Clear() muss als erste Anweisung erfolgen
                    'weil sonst Deadlock mit GetFirstKuerzelToBeteiligten
                    cmbAdresseV2.Items.Clear()
                    cmbAdresseV2.Text = Nothing
                    Me.cmbAdresseV2.Items.Clear()
                    Me.cmbAdresseV2.Text = Nothing
                    ' The blank entry also goes through m_clsBet.AddBet, so it is registered in
                    ' the new pool before the participant entries.
                    AddItem("", 0, -1, False)
                    For Each clsBet As KeyValuePair(Of String, clsAktenBet) In Me.m_clsBet.ColBeteiligte
                        Dim e As New AbsenderEmpfaenger.BeforeAddItemEventArgs(clsBet.Value.sName, clsBet.Value.lAdressnummer)
                        RaiseEvent BeforeAddItem(Me, e)
                        If Not e.Cancel Then
                            Dim EntragsString As String = String.Format("{0}", clsBet.Value.sName)
                            Dim myItem As New MyComboItem(EntragsString)
                            myItem.ItemData = clsBet.Value
                            Me.cmbAdresseV2.Items.Add(myItem)

                        End If
                    Next
                    ' A new case re-enables pushing the participant's DKS key after an earlier DKS
                    ' key click had blocked it.
                    m_bDoNotSyncToDKS = False


                End With 'Me
                Tools.EA_DeBug("AbsenderEmpfaenger", "End: Akte setzen...")
            End Set
        End Property

        Private _DefaultEmpfaengerArt As EmpfaengerArt
        ''' <summary>
        ''' Fallback party type for SetDefaultPfeil when no participant, or a blank one, is
        ''' selected; the constructor sets it to -1.
        ''' </summary>
        Public Property DefaultEmpfaengerArt() As EmpfaengerArt
            Get
                Return _DefaultEmpfaengerArt
            End Get
            Set(value As EmpfaengerArt)
                _DefaultEmpfaengerArt = value
            End Set
        End Property


        Private _DoNotCallDoEvents As Boolean

        ''' <summary>
        ''' When True, ggfDoEvents skips Application.DoEvents, so setters such as Text,
        ''' EingangAusgangModi and DefaultEingangAusgangMode do not process pending messages in the
        ''' middle of a caller's setup.
        ''' </summary>
        Public Property DoNotCallDoEvents() As Boolean
            Get
                Return _DoNotCallDoEvents
            End Get
            Set(value As Boolean)
                _DoNotCallDoEvents = value
            End Set
        End Property
        Private Sub ggfDoEvents()
            If Not Me.DoNotCallDoEvents Then
                System.Windows.Forms.Application.DoEvents()
            End If
        End Sub


        ''' <summary>
        ''' Getter returns the selected participant's sBetDKSKey, or an empty string. The setter
        ''' selects the first item whose participant has that key, counting every item including the
        ''' blank one; with no match the selection stays.
        ''' </summary>
        Public Property TheSelectedBetDKSKey() As String
            Get
                Dim BetItem As MyComboItem = TryCast(cmbAdresseV2.SelectedItem, MyComboItem)
                Dim ClsB As clsAktenBet = Nothing
                If (Not BetItem Is Nothing) Then
                    ClsB = CType(BetItem.ItemData, clsAktenBet)

                End If
                If ClsB IsNot Nothing Then
                    Return ClsB.sBetDKSKey
                Else
                    Return String.Empty

                End If
            End Get
            Friend Set(value As String)
                Dim indx As Integer = -1
                For Each ValObj In Me.cmbAdresseV2.Items

                    indx += 1
                    Dim BetItem As MyComboItem = TryCast(ValObj, MyComboItem)
                    If (Not BetItem Is Nothing) Then

                        Dim ClsB As clsAktenBet = CType(BetItem.ItemData, clsAktenBet)
                        If (ClsB IsNot Nothing) Then
                            If ClsB.sBetDKSKey = value Then
                                Me.cmbAdresseV2.SelectedIndex = indx
                                Exit Property
                            End If

                        End If
                    End If

                Next
            End Set
        End Property
        ''' <summary>
        ''' Pass-through to the embedded DKS control's extended key.
        ''' </summary>
        Public Property TheDKSKeyEx() As String
            Get
                '   #;@
                Return Me.CtrlDKSVonAn1.TheDKSKeyEx
            End Get
            Set(value As String)
                Me.CtrlDKSVonAn1.TheDKSKeyEx = value

            End Set
        End Property

        Private m_bNODKSSupport As Boolean = True
        ''' <summary>
        ''' Default True; OnResize reads it, and only while DKS is active, to show or hide the DKS
        ''' column.
        ''' </summary>
        Public Property NODKSSupport() As Boolean
            Get
                Return m_bNODKSSupport
            End Get
            Set(value As Boolean)
                m_bNODKSSupport = value
                Me.Invalidate()
            End Set
        End Property
        ''' <summary>
        ''' Converts between PoolPath and its short form through Main.GetShortPool and
        ''' Main.GetPoolPathFromShort.
        ''' </summary>
        <System.ComponentModel.Browsable(False)>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
        <System.ComponentModel.DefaultValue("")>
        <Obsolete("Stattdessen PoolPath verwenden")> _
        Public Property Datenpool() As String
            Get
                Return Main.GetShortPool(Me.PoolPath)
            End Get
            Set(value As String)
                Me.PoolPath = Main.GetPoolPathFromShort(value)
            End Set
        End Property

        ''' <summary>
        ''' The initial value comes straight from the runtime workstation's pool path and is not
        ''' normalized like values set through PoolPath.
        ''' </summary>
        Private _PoolPath As String = RARuntime.Instance.RAPlatz.sPoolPath
        <System.ComponentModel.Browsable(False)>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
        <System.ComponentModel.DefaultValue("")>
        Public Property PoolPath() As String
            Get
                Return _PoolPath
            End Get
            Set(value As String)
                ' Drops one trailing separator and lowercases, so "C:\Pool\" is stored as
                ' "c:\pool"; values are compared and stored in this form.
                If (Not String.IsNullOrEmpty(value)) AndAlso
                   (value.EndsWith(System.IO.Path.DirectorySeparatorChar)) Then
                    value = value.Substring(0, value.Length - 1)
                End If
                _PoolPath = value.ToLower()
            End Set
        End Property

        ''' <summary>
        ''' Defaults for the overloads: address 0, index -1 (append) and BeforeAddItem raised.
        ''' </summary>
        Public Function AddItem(Text As String) As Integer
            Return AddItem(Text, 0)
        End Function
        Public Function AddItem(Text As String, Adresse As Integer) As Integer
            Return AddItem(Text, Adresse, -1)
        End Function

        Public Function AddItem(Text As String, Adresse As Integer, Index As Integer) As Integer
            Return AddItem(Text, Adresse, Index, True)
        End Function

        ''' <summary>
        ''' Returns -1 when there is no pool or the add is cancelled. The text is registered through
        ''' m_clsBet.AddBet; a combo entry is created only when AddBet returns Nothing or a
        ''' participant whose Index is at least the count from before the call, i.e. newly added.
        ''' For example, with 5 participants already in the pool and AddBet returning Index 2, no
        ''' new entry is created.
        ''' </summary>
        Private Function AddItem(Text As String, Adresse As Integer, Index As Integer, sendevent As Boolean) As Integer

            Dim lRet As Integer = -1
            Text = Text.RANoNothing
            If (Me.m_clsBet IsNot Nothing) Then
                Dim e As New AbsenderEmpfaenger.BeforeAddItemEventArgs(Text, Adresse)
                If sendevent Then
                    RaiseEvent BeforeAddItem(Me, e)
                End If

                If Not e.Cancel Then
                    Dim countBefore As Integer = Me.m_clsBet.ColBeteiligte.Count
                    Dim clsBet As clsAktenBet = Me.m_clsBet.AddBet(Text, Adresse)
                    Dim bCanAddItem As Boolean = True
                    If clsBet IsNot Nothing Then

                        bCanAddItem = clsBet.Index >= countBefore

                    End If
                    If bCanAddItem Then

                        Dim cboItem As New MyComboItem(Text)
                        cboItem.ItemData = clsBet
                        If Index < 0 Then

                            ' Appending returns the new position from Items.Add; inserting returns
                            ' the requested Index.
                            lRet = Me.cmbAdresseV2.Items.Add(cboItem)
                        Else
                            lRet = Index
                            Me.cmbAdresseV2.Items.Insert(Index, cboItem)
                        End If


                    Else
                        Dim bFound As Boolean = False
                        For Each cboItem As MyComboItem In Me.cmbAdresseV2.Items
                            If Object.ReferenceEquals(cboItem.ItemData, clsBet) Then
                                bFound = True
                                Exit For
                            End If
                        Next

                        If Not bFound Then
                            lRet = -1
                        End If
                    End If

                End If
            End If

            Return lRet
        End Function

        ''' <summary>
        ''' Prefix search through cmbAdresseV2.FindString; returns -1 when no item text starts with
        ''' the search string.
        ''' </summary>
        Public Function FindString(lStartIndex As Integer, sSearchString As String) As Integer

            Dim lRet As Integer = Me.cmbAdresseV2.FindString(sSearchString.RANoNothing)

            Return lRet

        End Function


        ''' <summary>
        ''' Only the two combos follow Enabled; the DKS control's state is set in the constructor
        ''' and in OnResize.
        ''' </summary>
        Protected Overrides Sub OnEnabledChanged(e As System.EventArgs)
            MyBase.OnEnabledChanged(e)
            Me.cmbAdresseV2.Enabled = Me.Enabled
            Me.cmbPfeile.Enabled = Me.Enabled
        End Sub

        ''' <summary>
        ''' Fills the clip area with the parent's back color, so the panel gaps around the combos
        ''' blend into the parent.
        ''' </summary>
        Protected Overrides Sub OnPaintBackground(e As System.Windows.Forms.PaintEventArgs)


            Dim colTheParentBackColor As Color = Me.Parent.BackColor

            If BackColorBrush Is Nothing Then
                BackColorBrush = New SolidBrush(colTheParentBackColor)
            ElseIf Not BackColorBrush.Color.Equals(colTheParentBackColor) Then
                BackColorBrush.Dispose()
                BackColorBrush = New SolidBrush(colTheParentBackColor)
            End If

            e.Graphics.FillRectangle(BackColorBrush, e.ClipRectangle)

        End Sub
        ''' <summary>
        ''' Design-time widths of the DKS column (0) and the arrow column (2); 0 means not yet
        ''' captured, and the stored values let a zeroed column be restored.
        ''' </summary>
        Private m_ColWidthDKS As Single
        Private m_ColWidthPfeile As Single

        ''' <summary>
        ''' While DKS is active, NODKSSupport decides whether the DKS column is shown at its stored
        ''' width or set to 0. The control height is always set to the participant combo's height,
        ''' and cmbAdresseV2_Resize calls this again whenever the combo changes size.
        ''' </summary>
        Protected Overrides Sub OnResize(e As System.EventArgs)
            MyBase.OnResize(e)

            If (Me.m_ColWidthDKS = 0) Then
                m_ColWidthDKS = Me.TableLayoutPanel1.ColumnStyles(0).Width
                m_ColWidthPfeile = Me.TableLayoutPanel1.ColumnStyles(2).Width
            End If


            If (Tools.IsDKSActive) Then

                If (Not NODKSSupport) Then
                    Me.CtrlDKSVonAn1.Enabled = True
                    Me.CtrlDKSVonAn1.Visible = True
                    Me.CtrlDKSVonAn1.TabStop = True
                    Me.TableLayoutPanel1.ColumnStyles(0).Width = Me.m_ColWidthDKS
                Else
                    Me.CtrlDKSVonAn1.TabStop = False
                    Me.CtrlDKSVonAn1.Enabled = False
                    Me.CtrlDKSVonAn1.Visible = False
                    Me.TableLayoutPanel1.ColumnStyles(0).Width = 0

                End If
            End If
            Me.Height = Me.cmbAdresseV2.Size.Height

        End Sub
        ''' <summary>
        ''' Acts only when the mode is exactly Ausgang; combined modes leave the text alone. With
        ''' the development switch off, a non-empty text goes into the combo and the base Text
        ''' unchanged. With it on, no text starts the deferred correction; with a text, the entry
        ''' found by prefix is selected and shown as "An " plus the name.
        ''' </summary>
        Private Sub tfs197SetCmbAdressText(Optional sText As String = Nothing)

            If Me.EingangAusgangModi = AbsenderEmpfaenger.EingangAusgangKombiModi.Ausgang Then
                If Not Tools.IstInEntwicklung("TFS197") Then
                    If Not String.IsNullOrEmpty(sText) Then
                        Me.cmbAdresseV2.Text = sText
                        MyBase.Text = sText
                    End If

                    Exit Sub
                End If
            Else
                Exit Sub
            End If


            Dim clsBet As clsAktenBet = Nothing
            Dim cboItem As MyComboItem = Nothing
            If String.IsNullOrEmpty(sText) Then

                ' The timer is created and its handler attached only once, so repeated calls do
                ' not stack Tick handlers; each call only restarts it.
                If _theCorrectionTimer Is Nothing Then
                    _theCorrectionTimer = New Timer()
                    AddHandler _theCorrectionTimer.Tick, AddressOf tfs197SetCmbAdressTextTimer

                End If
                ' The correction runs on a tick 50 ms later instead of inside the current call.
                _theCorrectionTimer.Interval = 50
                _theCorrectionTimer.Start()

                Exit Sub

            Else
                Dim idx As Integer
                idx = Me.cmbAdresseV2.FindString(Text)
                Me.cmbAdresseV2.SelectedIndex = idx
                cboItem = TryCast(Me.cmbAdresseV2.SelectedItem, MyComboItem)

                If (cboItem IsNot Nothing) Then
                    clsBet = CType(cboItem.ItemData, clsAktenBet)
                End If

            End If

            ' Prefers the participant's sVor_Nachname and falls back to the item text when the
            ' item has no participant data.
            If Not clsBet Is Nothing Then
                Me.cmbAdresseV2.Text = "An " & clsBet.sVor_Nachname
            ElseIf Not cboItem Is Nothing Then
                Me.cmbAdresseV2.Text = "An " & cboItem.Text

            End If

        End Sub
        Private _theCorrectionTimer As Timer = Nothing
        ''' <summary>
        ''' Tick handler for the deferred correction: checks the mode and the development switch
        ''' again because they can change between Start and Tick, writes "An " plus the name into
        ''' the combo, then stops the timer so a single Start gives a single correction.
        ''' </summary>
        Private Sub tfs197SetCmbAdressTextTimer(sender As Object, e As System.EventArgs)
            If Not Me.EingangAusgangModi = AbsenderEmpfaenger.EingangAusgangKombiModi.Ausgang Then

                Exit Sub
            End If

            If Not Tools.IstInEntwicklung("TFS197") Then

                Exit Sub
            End If
            Dim clsBet As clsAktenBet = Nothing
            Dim cboItem As MyComboItem = TryCast(Me.cmbAdresseV2.SelectedItem, MyComboItem)
            If cboItem IsNot Nothing Then
                clsBet = CType(cboItem.ItemData, clsAktenBet)
            End If
            If Not clsBet Is Nothing Then
                Me.cmbAdresseV2.Text = "An " & clsBet.sVor_Nachname
            ElseIf Not cboItem Is Nothing Then
                Me.cmbAdresseV2.Text = "An " & cboItem.Text

            End If
            If _theCorrectionTimer IsNot Nothing Then
                _theCorrectionTimer.Stop()
            End If

        End Sub

#Region "DKS Key Support"
        ''' <summary>
        ''' Lookup tables between arrow pictures and DKS extended keys, one per direction; the sync
        ''' methods act only for keys present in them.
        ''' </summary>
        Private m_dicDKSTranslationMap As Dictionary(Of EnumEingangAusgangPics, String) = New Dictionary(Of EnumEingangAusgangPics, String)
        Private m_dicEATranslationMap As Dictionary(Of String, EnumEingangAusgangPics) = New Dictionary(Of String, EnumEingangAusgangPics)
        Private Sub initDKSTranslationMap()

        End Sub
        ''' <summary>
        ''' True while one sync direction runs, so the selection change it causes does not
        ''' immediately start the opposite sync and loop.
        ''' </summary>
        Private m_bInternalSync As Boolean = False
        ''' <summary>
        ''' Set by a DKS key click and cleared by Akte; while True, the participant key and the
        ''' arrow choice are not pushed to the embedded control.
        ''' </summary>
        Private m_bDoNotSyncToDKS As Boolean = False
        ''' <summary>
        ''' Pushes the arrow choice to the DKS control as its mapped key plus the direction derived
        ''' from the picture; the reentry flag is always reset afterwards.
        ''' </summary>
        Private Sub syncEingangAusgangToDKSEx(ea As EnumEingangAusgangPics)

            If Not m_bInternalSync AndAlso
               Me.m_dicDKSTranslationMap.ContainsKey(ea) Then
                Dim sdks As String = Me.m_dicDKSTranslationMap(ea)
                m_bInternalSync = True
                If Not m_bDoNotSyncToDKS Then
                    Me.CtrlDKSVonAn1.manualSync(sdks, PfeileCboItem.EingangAusgangsPicsToEingangAusgang(ea))
                End If

                m_bInternalSync = False
            End If
        End Sub
        ''' <summary>
        ''' Looks up the embedded control's current TheDKSKeyEx in the reverse map and selects the
        ''' matching arrow; the SelectedImagePic setter tries to push back, and the flag set here
        ''' stops that.
        ''' </summary>
        Private Sub syncDKSExToEingangAusgang(sDKSKeyEx As String)

            If Not m_bInternalSync AndAlso
               Me.m_dicEATranslationMap.ContainsKey(Me.TheDKSKeyEx) Then
                m_bInternalSync = True
                Me.SelectedImagePic = Me.m_dicEATranslationMap(Me.TheDKSKeyEx)
                m_bInternalSync = False
            End If
        End Sub

#End Region

        ''' <summary>
        ''' A direction change in the DKS control is mirrored into the arrows before ClickDKSKeyEx
        ''' is raised, so handlers see both in step.
        ''' </summary>
        Private Sub CtrlDKSVonAn1_DKSDirectionClick(sender As Object, e As EventArgs) Handles CtrlDKSVonAn1.DKSDirectionClick


            syncDKSExToEingangAusgang(Me.TheDKSKeyEx)
            RaiseEvent ClickDKSKeyEx(Me, New System.EventArgs)

        End Sub

        ''' <summary>
        ''' After the user picks a DKS key directly, participant and arrow changes stop overwriting
        ''' it until the next Akte assignment.
        ''' </summary>
        Private Sub CtrlDKSVonAn1_DKSKeyClick(sender As Object, e As EventArgs) Handles CtrlDKSVonAn1.DKSKeyClick
            m_bDoNotSyncToDKS = True

            RaiseEvent ClickDKSKeyEx(Me, New System.EventArgs)

        End Sub

        ''' <summary>
        ''' Only the participant combo gets the new font explicitly.
        ''' </summary>
        Public Overrides Property Font() As Font
            Get
                Return MyBase.Font
            End Get
            Set(value As Font)
                MyBase.Font = value
                Me.cmbAdresseV2.Font = value
            End Set
        End Property

        ''' <summary>
        ''' Any size change of the participant combo runs the control's own resize logic, which sets
        ''' its height to match.
        ''' </summary>
        Private Sub cmbAdresseV2_Resize(sender As Object, e As System.EventArgs) Handles cmbAdresseV2.Resize
            OnResize(e)

        End Sub
    End Class
End Namespace
