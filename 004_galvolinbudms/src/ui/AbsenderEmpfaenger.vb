' Combines an address combo (cmbAdresse) with an owner-drawn arrow combo (cmbPfeile) so the user
' can pick a participant of a case file and a direction (to or from) for that participant's type.
' Setting Akte reads the participants through clsAktenBeteiligte from PoolPath and fills
' cmbAdresse, with each entry's ItemData holding its clsAktenBet. Selecting an address runs
' cmbAdresseClick, which maps the participant to an EmpfaengerArt and calls InitPfeile to rebuild
' the arrow list for that type only. InitPfeile then calls SetDefaultPfeil and SetPfeil to
' preselect an arrow according to DefaultEingangAusgangMode. Set PoolPath before Akte, because the
' Akte setter reads with the current PoolPath. Listeners can veto entries through BeforeAddItem
' and are told about selections through ClickAbsenderEmpfaenger and ClickEingangAusgang.
Imports System.ComponentModel
Imports galvolin.bu.dms.Data

Imports galvolin.common.contracts
Imports galvolin.common.ramain
imports galvolin.ui
Imports galvolin.stm
Imports System.Windows.Forms
Imports System.Drawing

Namespace ui
''' <summary>
''' Marked obsolete at compile time, so callers get a warning pointing them to AbsenderEmpfaengerV2;
''' the control itself still works as below.
''' </summary>
<Obsolete("Verwenden Sie die Klasse AbsenderEmpfaengerV2")>
Public Class AbsenderEmpfaenger

    Public Delegate Sub ClickAbsenderEmpfaengerEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub ClickEingangAusgangEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Raised once per entry before it is added, both by the Akte setter and by AddItem; a handler
    ''' that sets Cancel keeps the entry out of cmbAdresse, and in AddItem also out of m_clsBet.
    ''' </summary>
    Public Class BeforeAddItemEventArgs
        Inherits EventArgs
        Public Cancel As Boolean = False
        Dim m_Text As String
        Dim m_Adresse As Integer
        Public ReadOnly Property Text() As String
            Get
                Return (m_Text)
            End Get
        End Property
        Public ReadOnly Property Adresse() As Integer
            Get
                Return (m_Adresse)
            End Get
        End Property

        ''' <summary>
        ''' Friend so that only this assembly creates the arguments; handlers can read Text and
        ''' Adresse but can only change Cancel.
        ''' </summary>
        Friend Sub New(ByVal text As String, ByVal Adresse As Integer)
            m_Text = text
            m_Adresse = Adresse
        End Sub


    End Class
    Public Delegate Sub BeforeAddItemDelegate(ByVal sender As Object, ByVal e As BeforeAddItemEventArgs)
    ''' <summary>
    ''' In AddItem this is raised only when m_clsBet exists, so there is no veto while the
    ''' participant collection is missing.
    ''' </summary>
    Public Event BeforeAddItem(ByVal sender As Object, ByVal e As BeforeAddItemEventArgs)


    ''' <summary>
    ''' Direction flags offered by the arrow list: Eingang adds the "von" entries, Ausgang adds the
    ''' "an" entries, and Keine adds a blank first entry.
    ''' </summary>
    Dim m_Mode As EingangAusgangKombiModi

    Dim m_EmpfaengerArt As EmpfaengerArt
    ''' <summary>
    ''' Created in New outside design mode and replaced in the Akte setter; the Text setter queries
    ''' it and AddItem writes to it, so AddItem does nothing while it is Nothing.
    ''' </summary>
    Dim m_clsBet As clsAktenBeteiligte
    Dim m_sAkte As String
    ''' <summary>
    ''' Preferred direction used by SetPfeil when it picks the arrow to preselect; Unknown means no
    ''' match is searched for.
    ''' </summary>
    Dim m_DefaultEingangAusgang As EingangAusgangKombiModi
    ''' <summary>
    ''' Read from DMSSettings.ViewStyle in New; when True the arrow combo stays hidden,
    ''' SetDefaultPfeil does nothing, and SelectedImagePic reports 0.
    ''' </summary>
    Private m_bKeinePfeile As Boolean

#Region " Painten "

    ''' <summary>
    ''' Brushes are cached across paint calls and rebuilt only when the requested colour changes, so
    ''' a new GDI brush is not created for every item.
    ''' </summary>
    Dim foreColorBrush As SolidBrush
    Dim BackColorBrush As SolidBrush

    Private Sub cmbPfeile_MeasureItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MeasureItemEventArgs) Handles cmbPfeile.MeasureItem
        Dim sz = MeasureItem(CType(cmbPfeile.Items(e.Index), PfeileCboItem), e.Graphics)
        e.ItemHeight = sz.Height
        e.ItemWidth = sz.Width
    End Sub

    ''' <summary>
    ''' The height is the larger of text height and image height, and the width is text width plus
    ''' image width plus 1. For text measuring 40x15 with a 16x16 image, the result is 57x16; a
    ''' smaller DropDownWidth becomes 58 and a smaller ItemHeight becomes 16. Both are only ever
    ''' increased here, never reduced. A Nothing item measures a single space and takes its image
    ''' height from the current ItemHeight.
    ''' </summary>
    Private Function MeasureItem(ByVal Item As PfeileCboItem, ByVal g As Graphics) As Size
        Dim Size As Size
        Dim sItem As String = " "
        Dim imgSize As New Size(0, cmbPfeile.ItemHeight)
        If (Item IsNot Nothing) Then
            If (Item.Image IsNot Nothing) Then imgSize = Item.Image.Size

            sItem = StringExtensions.RANoNothing(Item.Text)
            ' A blank text is replaced by a space so that MeasureString still returns a full line
            ' height instead of a collapsed size.
            If sItem.IsEmpty Then sItem = " "

            Item = Nothing
        End If

        Dim szItem As SizeF
        szItem = g.MeasureString(sItem, cmbPfeile.Font)

        Size.Height = System.Math.Max(CInt(szItem.Height), imgSize.Height)
        Size.Width = CInt(szItem.Width) + imgSize.Width + 1

        If cmbPfeile.DropDownWidth < Size.Width Then
            cmbPfeile.DropDownWidth = Size.Width + 1
        End If


        If cmbPfeile.ItemHeight < Size.Height Then
            cmbPfeile.ItemHeight = Size.Height
        End If

        Return (Size)
    End Function

    Private Sub MeasureSizes()

    End Sub

    ''' <summary>
    ''' Draws each arrow entry as its image at the left, then the text 1 pixel to the right of it,
    ''' both centred vertically in cmbPfeile.ItemHeight.
    ''' </summary>
    Private Sub cmbPfeile_DrawItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cmbPfeile.DrawItem
        Try
            e.DrawBackground()

            ' A negative index means there is no item to draw; only the background painted above
            ' is shown.
            If e.Index >= 0 Then
                Dim Item As PfeileCboItem : Dim sItem As String
                Item = CType(cmbPfeile.Items(e.Index), PfeileCboItem)
                If Item IsNot Nothing Then
                    sItem = StringExtensions.RANoNothing(Item.Text)

                    If foreColorBrush Is Nothing Then
                        foreColorBrush = New SolidBrush(e.ForeColor)
                    ElseIf Not foreColorBrush.Color.Equals(e.ForeColor) Then
                        foreColorBrush.Dispose()
                        foreColorBrush = New SolidBrush(e.ForeColor)
                    End If

                    Dim brForeground As Brush
                    ' DrawBackground paints the highlight for a selected row, so the text switches
                    ' to the highlight text brush to stay readable on it.
                    If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                        brForeground = System.Drawing.SystemBrushes.HighlightText
                    Else
                        brForeground = foreColorBrush
                    End If

                    Dim yPos As Integer
                    Dim DrawX As Integer = 0
                    If Item.Image IsNot Nothing Then
                        ' Centres the image vertically; with ItemHeight 20 and a 16 pixel image,
                        ' the image is drawn 2 pixels below the top of the bounds.
                        yPos = e.Bounds.Y + CInt((cmbPfeile.ItemHeight - Item.Image.Height) / 2)
                        e.Graphics.DrawImage(Item.Image, e.Bounds.X, yPos, Item.Image.Width, Item.Image.Height)
                        DrawX = Item.Image.Width
                    End If

                    Dim szItem As SizeF
                    szItem = e.Graphics.MeasureString(sItem, cmbPfeile.Font)
                    yPos = e.Bounds.Y + CInt((cmbPfeile.ItemHeight - szItem.Height) / 2)
                    e.Graphics.DrawString(sItem, cmbPfeile.Font, brForeground, DrawX + 1 + e.Bounds.X, yPos)

                    e.DrawFocusRectangle()

                    Item = Nothing
                End If

            End If
        Catch ex As System.Exception
            ' Exceptions are reported through Tools.ErrorMessage instead of escaping from the
            ' paint handler.
            Tools.ErrorMessage(ex, True)
        End Try

    End Sub

#End Region

    Private Sub cmbPfeile_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPfeile.selectedindexchanged
        cmbPfeile_Click()
    End Sub
    ''' <summary>
    ''' Shows the selected arrow's text as the tooltip, or the fixed hint when nothing is selected,
    ''' then raises ClickEingangAusgang. SetPfeil also calls this directly, so the event fires on
    ''' programmatic selection as well as user selection.
    ''' </summary>
    Private Sub cmbPfeile_Click()
        If String.IsNullOrEmpty(cmbPfeile.Text) Then
            ToolTip1.SetToolTip(cmbPfeile, "Von/An/Zuordnung")
        Else
            ToolTip1.SetToolTip(cmbPfeile, cmbPfeile.Text)
        End If


        RaiseEvent ClickEingangAusgang(Me, EventArgs.Empty)
    End Sub
    Private Sub cmbPfeile_GotFocus(sender As Object, e As EventArgs) Handles cmbPfeile.GotFocus
        Dim count As Integer
        count = cmbPfeile.Items.Count
    End Sub

    ''' <summary>
    ''' Clears and refills the arrow list. The party order is Mandant, Gericht, Gegner, Dritte, with
    ''' "an" before "von" for each party. With both directions and every party enabled there are
    ''' eight entries, plus the blank one when bErsterEintragLeer is set. Example: Eingang only,
    ''' Gericht only and no blank entry gives the single item "von Gericht", which SetPfeil then
    ''' selects because the list has one entry.
    ''' </summary>
    Private Sub InitPfeile(ByVal bEingang As Boolean, ByVal bAusgang As Boolean, ByVal bErsterEintragLeer As Boolean, Optional bMandant As Boolean = True, Optional bGericht As Boolean = True, Optional bGegnerbevollmaechtigten As Boolean = True, Optional bDritte As Boolean = True)
        Dim items As System.Windows.Forms.ComboBox.ObjectCollection
        items = cmbPfeile.Items

        items.Clear()

        If bErsterEintragLeer Then
            items.Add(New PfeileCboItem())
        End If

        If bMandant Then
            If bAusgang Then
                items.Add(New PfeileCboItem("an Mandant", EnumEingangAusgangPics.Ausgang_Mandant))
            End If
            If bEingang Then
                items.Add(New PfeileCboItem("von Mandant", EnumEingangAusgangPics.Eingang_Mandant))
            End If
        End If

        If bGericht Then
            If bAusgang Then
                items.Add(New PfeileCboItem("an Gericht", EnumEingangAusgangPics.Ausgang_Gericht))
            End If
            If bEingang Then
                items.Add(New PfeileCboItem("von Gericht", EnumEingangAusgangPics.Eingang_Gericht))
            End If
        End If

        If bGegnerbevollmaechtigten Then
            If bAusgang Then
                items.Add(New PfeileCboItem("an Gegner", EnumEingangAusgangPics.Ausgang_GegnerBevollmaechtigten))
            End If
            If bEingang Then
                items.Add(New PfeileCboItem("von Gegner", EnumEingangAusgangPics.Eingang_GegnerBevollmaechtigten))
            End If
        End If

        If bDritte Then
            If bAusgang Then
                items.Add(New PfeileCboItem("an Dritte", EnumEingangAusgangPics.Ausgang_Dritte))
            End If
            If bEingang Then
                items.Add(New PfeileCboItem("von Dritte", EnumEingangAusgangPics.Eingang_Dritte))
            End If
        End If

        ' Must run after the list is filled, because the default is searched among the new items.
        SetDefaultPfeil()

        ' The combo is shown only when there is something to choose from and arrows are not
        ' switched off by m_bKeinePfeile.
        If (cmbPfeile.Items.Count > 0) And (m_bKeinePfeile = False) Then
            cmbPfeile.Visible = True
        Else
            cmbPfeile.Visible = False
        End If

        items = Nothing

    End Sub

    ''' <summary>
    ''' Derives the recipient type of the selected address and preselects an arrow for it in the
    ''' default direction. No selection, or a selection whose text is blank, gives -1.
    ''' </summary>
    Private Sub SetDefaultPfeil()
        If Not m_bKeinePfeile Then

            Dim clsBet As clsAktenBet
            ' -1 is used as the "no recipient type" value throughout; CheckEmpfForKeine matches
            ' only this value, and the getters return it when no arrow is selected.
            Dim EmpfArt As EmpfaengerArt = CType(-1, EmpfaengerArt)
            If cmbAdresse.SelectedItem IsNot Nothing Then
                If StringExtensions.RANoNothing(cmbAdresse.SelectedItem.Text).TrimStart.IsEmpty Then
                    EmpfArt = CType(-1, EmpfaengerArt)
                Else
                    clsBet = CType(cmbAdresse.SelectedItem.ItemData, clsAktenBet)
                    If clsBet IsNot Nothing Then
                        EmpfArt = DMSDocument.RABeteiligterToEmpfaengerArt(clsBet.BeteiligtenArt)
                        clsBet = Nothing
                    End If
                End If
            End If
            SetPfeil(m_DefaultEingangAusgang, EmpfArt)

        End If

    End Sub

    ''' <summary>
    ''' Select Case compares the whole flag value, so each combination has its own search order:
    ''' Ausgang first, then Eingang, then Keine, restricted to the flags that are present. Example:
    ''' mode Eingang Or Keine (value 5) with EmpfArt Gericht tries "von Gericht". If that entry is
    ''' not listed, CheckEmpfForKeine returns Nothing, because it matches only -1. Unknown, or a
    ''' value not listed, leaves ItemData as Nothing.
    ''' </summary>
    Private Sub SetPfeil(ByVal mode As EingangAusgangKombiModi, ByVal EmpfArt As EmpfaengerArt)
        Dim ItemData As PfeileCboItem
        ItemData = Nothing

        With cmbPfeile
            If .Items.Count > 0 Then
                Select Case mode
                    Case EingangAusgangKombiModi.Ausgang
                        ItemData = CheckEmpfForAusgang(EmpfArt)

                    Case EingangAusgangKombiModi.Eingang
                        ItemData = CheckEmpfForEingang(EmpfArt)

                    Case EingangAusgangKombiModi.Keine
                        ItemData = CheckEmpfForKeine(EmpfArt)

                    Case EingangAusgangKombiModi.Ausgang Or EingangAusgangKombiModi.Eingang
                        ItemData = CheckEmpfForAusgang(EmpfArt)

                        If ItemData Is Nothing Then
                            ItemData = CheckEmpfForEingang(EmpfArt)
                        End If

                    Case EingangAusgangKombiModi.Ausgang Or EingangAusgangKombiModi.Eingang Or EingangAusgangKombiModi.Keine
                        ItemData = CheckEmpfForAusgang(EmpfArt)

                        If ItemData Is Nothing Then
                            ItemData = CheckEmpfForEingang(EmpfArt)
                        End If

                        If ItemData Is Nothing Then
                            ItemData = CheckEmpfForKeine(EmpfArt)
                        End If

                    Case EingangAusgangKombiModi.Ausgang Or EingangAusgangKombiModi.Keine
                        ItemData = CheckEmpfForAusgang(EmpfArt)

                        If ItemData Is Nothing Then
                            ItemData = CheckEmpfForKeine(EmpfArt)
                        End If

                    Case EingangAusgangKombiModi.Eingang Or EingangAusgangKombiModi.Keine
                        ItemData = CheckEmpfForEingang(EmpfArt)

                        If ItemData Is Nothing Then
                            ItemData = CheckEmpfForKeine(EmpfArt)
                        End If

                    Case EingangAusgangKombiModi.Unknown

                End Select


                ' Wenn nur ein Eintrag in der Combo ist, diesen einfach auswählen
                If .Items.Count = 1 Then
                    ItemData = CType(.Items(0), PfeileCboItem)
                End If

                ' When nothing matched, this sets SelectedItem to Nothing and so clears the arrow
                ' selection.
                .SelectedItem = ItemData

                ' Called explicitly so that the tooltip and ClickEingangAusgang follow this
                ' programmatic selection as well.
                cmbPfeile_Click()

            End If
        End With

    End Sub

    ' wird auch aufgerufen, wenn Wahrscheinlichkeitsliste geräumt wird! beteiligte verfügbar, kann null sein! 
    Private Sub cmbAdresse_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbAdresse.SelectedIndexChanged
        cmbAdresseClick()
    End Sub

    ''' <summary>
    ''' Runs on a click and through SelectedIndexChanged. According to the existing comment it also
    ''' runs when the list of probable participants is cleared, so the selected item or its ItemData
    ''' may be Nothing. It always ends by raising ClickAbsenderEmpfaenger.
    ''' </summary>
    Private Sub cmbAdresseClick() Handles cmbAdresse.Click
        If cmbAdresse.ListIndex > -1 Then
            Dim clsBet As clsAktenBet = Nothing
            If (cmbAdresse.SelectedItem IsNot Nothing) AndAlso StringExtensions.RANoNothing(cmbAdresse.SelectedItem.Text).TrimStart.IsNotEmpty Then
                clsBet = CType(cmbAdresse.SelectedItem.ItemData, clsAktenBet)
            End If

            If clsBet IsNot Nothing Then ' Absender nicht leer
                Dim BeteiligtenArt As RABeteiligtenArt
                Dim bEmpfArtMandant As Boolean
                Dim bEmpfArtGericht As Boolean
                Dim bEmpfArtGegnerbevollmaechtigten As Boolean
                Dim bEmpfArtDritte As Boolean

                BeteiligtenArt = clsBet.BeteiligtenArt
                ' Each flag is true only when the participant's BeteiligtenArt maps to that
                ' EmpfaengerArt, so at most one of the three is set.
                bEmpfArtMandant = DMSDocument.RABeteiligterToEmpfaengerArt(BeteiligtenArt) = EmpfaengerArt.Mandant
                bEmpfArtGericht = DMSDocument.RABeteiligterToEmpfaengerArt(BeteiligtenArt) = EmpfaengerArt.Gericht
                bEmpfArtGegnerbevollmaechtigten = DMSDocument.RABeteiligterToEmpfaengerArt(BeteiligtenArt) = EmpfaengerArt.GegnerbevollmaechtigterBeteiligteStelle
                ' Dritte is the fallback: every type that maps to none of the three named types
                ' gets the "Dritte" arrows.
                bEmpfArtDritte = (bEmpfArtMandant = False) And (bEmpfArtGericht = False) And (bEmpfArtGegnerbevollmaechtigten = False)


                ' The third argument turns the Keine flag of m_Mode into the blank first entry;
                ' the last four arguments limit the arrows to the one party type found above.
                InitPfeile(m_Mode.Contains(EingangAusgangKombiModi.Eingang), m_Mode.Contains(EingangAusgangKombiModi.Ausgang), m_Mode.Contains(EingangAusgangKombiModi.Keine), bEmpfArtMandant, bEmpfArtGericht, bEmpfArtGegnerbevollmaechtigten, bEmpfArtDritte)

            Else 'Absender empfänger ist leer 
                ' An address with blank text or no participant attached gets arrows for all four
                ' party types.
                InitPfeile(m_Mode.Contains(EingangAusgangKombiModi.Eingang), m_Mode.Contains(EingangAusgangKombiModi.Ausgang), m_Mode.Contains(EingangAusgangKombiModi.Keine))
            End If

            ' After the arrows are rebuilt, the address text may be rewritten with the "An "
            ' prefix when the mode is Ausgang only.
            tfs197SetCmbAdressText()

        Else 'nicht ausgewählt
            ' Nothing is selected, so the full arrow list is rebuilt and any arrow text is
            ' cleared.
            InitPfeile(m_Mode.Contains(EingangAusgangKombiModi.Eingang), m_Mode.Contains(EingangAusgangKombiModi.Ausgang), m_Mode.Contains(EingangAusgangKombiModi.Keine))
            cmbPfeile.Text = String.Empty
        End If


        ' TFS121 Verschiebung der Klicklogik aus DMSDateiListe
        RaiseEvent ClickAbsenderEmpfaenger(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Returns the first listed item whose picture is the outgoing one for EmpfArt, or Nothing when
    ''' the type is -1 or that arrow is not in the list. The For Each casts every item to
    ''' PfeileCboItem, which holds because InitPfeile adds only that type.
    ''' </summary>
    Private Function CheckEmpfForAusgang(ByVal EmpfArt As EmpfaengerArt) As PfeileCboItem
        Dim Item As PfeileCboItem
        Item = Nothing
        With cmbPfeile
            If .Items.Count > 0 Then
                For Each CboItem As PfeileCboItem In .Items
                    Select Case EmpfArt
                        Case EmpfaengerArt.Mandant
                            If CboItem.ImagePic = EnumEingangAusgangPics.Ausgang_Mandant Then
                                Item = CboItem
                                Exit For
                            End If
                        Case EmpfaengerArt.GegnerbevollmaechtigterBeteiligteStelle
                            If CboItem.ImagePic = EnumEingangAusgangPics.Ausgang_GegnerBevollmaechtigten Then
                                Item = CboItem
                                Exit For
                            End If
                        Case EmpfaengerArt.Gericht
                            If CboItem.ImagePic = EnumEingangAusgangPics.Ausgang_Gericht Then
                                Item = CboItem
                                Exit For
                            End If
                        Case EmpfaengerArt.Dritte
                            If CboItem.ImagePic = EnumEingangAusgangPics.Ausgang_Dritte Then
                                Item = CboItem
                                Exit For
                            End If
                    End Select
                Next
            End If
        End With
        Return (Item)
    End Function

    ''' <summary>
    ''' Mirrors CheckEmpfForAusgang, using the incoming pictures.
    ''' </summary>
    Private Function CheckEmpfForEingang(ByVal EmpfArt As EmpfaengerArt) As PfeileCboItem
        Dim Item As PfeileCboItem
        Item = Nothing
        With cmbPfeile
            If .Items.Count > 0 Then
                For Each CboItem As PfeileCboItem In .Items
                    Select Case EmpfArt
                        Case EmpfaengerArt.Mandant
                            If CboItem.ImagePic = EnumEingangAusgangPics.Eingang_Mandant Then
                                Item = CboItem
                                Exit For
                            End If
                        Case EmpfaengerArt.GegnerbevollmaechtigterBeteiligteStelle
                            If CboItem.ImagePic = EnumEingangAusgangPics.Eingang_GegnerBevollmaechtigten Then
                                Item = CboItem
                                Exit For
                            End If
                        Case EmpfaengerArt.Gericht
                            If CboItem.ImagePic = EnumEingangAusgangPics.Eingang_Gericht Then
                                Item = CboItem
                                Exit For
                            End If
                        Case EmpfaengerArt.Dritte
                            If CboItem.ImagePic = EnumEingangAusgangPics.Eingang_Dritte Then
                                Item = CboItem
                                Exit For
                            End If
                    End Select
                Next
            End If
        End With
        Return (Item)
    End Function

    ''' <summary>
    ''' Matches only when EmpfArt is -1, meaning no recipient type, and then picks the incoming
    ''' "Dritte" entry; every real type returns Nothing.
    ''' </summary>
    Private Function CheckEmpfForKeine(ByVal EmpfArt As EmpfaengerArt) As PfeileCboItem
        Dim Item As PfeileCboItem
        Item = Nothing
        With cmbPfeile
            If .Items.Count > 0 Then
                For Each CboItem As PfeileCboItem In .Items
                    Select Case EmpfArt
                        Case CType(-1, EmpfaengerArt)
                            If CboItem.ImagePic = EnumEingangAusgangPics.Eingang_Dritte Then
                                Item = CboItem
                                Exit For
                            End If

                        Case Else

                    End Select
                Next
            End If
        End With
        Return (Item)

    End Function

    Private Sub AbsenderEmpfaenger_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        recalcDimensionOnFont()
    End Sub

    Private Sub AbsenderEmpfaenger_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.FontChanged
        recalcDimensionOnFont()
    End Sub

    ''' <summary>
    ''' Runs on Load and on every font change. The control and the layout panel get a minimum height
    ''' of two font lines, and the child combos take over the control's font.
    ''' </summary>
    Private Sub recalcDimensionOnFont()
        Me.MinimumSize = New System.Drawing.Size(Me.MinimumSize.Width, Me.Font.Height * 2)
        With TableLayoutPanel1
            .Font = Me.Font
            .MinimumSize = New System.Drawing.Size(.MinimumSize.Width, Me.Font.Height * 2)
        End With
        TableLayoutPanel1.ColumnStyles(1).Width = 43 ' ausreichend für 2 Zeichen und Pfeil 

        cmbPfeile.Font = Me.Font
        ' Resets ItemHeight to 1, because MeasureItem only ever increases it; this lets it settle
        ' to the size measured with the new font instead of keeping a larger old value.
        cmbPfeile.ItemHeight = 1
        cmbAdresse.Font = Me.Font

        Me.PerformAutoScale()
    End Sub

    ''' <summary>
    ''' Passes focus on to the address combo; any exception while focusing is swallowed.
    ''' </summary>
    Private Sub AbsenderEmpfaenger_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        Try
            If cmbAdresse.CanFocus And Not cmbAdresse.Focused Then
                cmbAdresse.Focus()
            End If
        Catch
            'ignore
        End Try

    End Sub

    ''' <summary>
    ''' The getter returns 0 when arrows are off or none is selected, and the public getters map 0
    ''' to -1 and Unknown. The setter selects the first item with that picture, or clears the
    ''' selection when none has it.
    ''' </summary>
    Private Property SelectedImagePic() As EnumEingangAusgangPics
        Get
            If m_bKeinePfeile Then
                Return CType(0, EnumEingangAusgangPics)
            Else
                If cmbPfeile.SelectedItem IsNot Nothing Then
                    Return (CType(cmbPfeile.SelectedItem, PfeileCboItem).ImagePic)
                Else
                    Return CType(0, EnumEingangAusgangPics)
                End If
            End If
        End Get
        Set(ByVal value As EnumEingangAusgangPics)
            For Each Item As PfeileCboItem In cmbPfeile.Items
                If Item.ImagePic = value Then
                    cmbPfeile.SelectedItem = Item
                    Exit Property
                End If
            Next
            cmbPfeile.SelectedItem = Nothing
        End Set
    End Property
#Region " Public Properties "
    Public Event ClickAbsenderEmpfaenger As ClickAbsenderEmpfaengerEventHandler
    Public Event ClickEingangAusgang As ClickEingangAusgangEventHandler

    ''' <summary>
    ''' Flag values: Eingang Or Ausgang is 3, all three is 7. SetPfeil and tfs197SetCmbAdressText
    ''' compare whole values, not single bits.
    ''' </summary>
    <Flags()>
    Enum EingangAusgangKombiModi
        Unknown = 0
        Eingang = 1
        Ausgang = 2
        Keine = 4
        DefaultSetting = Unknown
        ' The start mode 010's save dialog gives the box (as EingangAusgangModi.SelectionMode).
        SelectionMode = DefaultSetting
    End Enum


    ''' <summary>
    ''' Starts with the pool path of the current runtime workplace, taken when the control is
    ''' constructed; the PoolPath setter can change it.
    ''' </summary>
    Private _PoolPath As String = galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath
    ''' <summary>
    ''' Created on first use in tfs197SetCmbAdressText and reused for later calls.
    ''' </summary>
    Private _theCorrectionTimer As Timer = Nothing


    ''' <summary>
    ''' m_bKeinePfeile must be read before EingangAusgangModi is set, because that setter runs
    ''' InitPfeile, which uses it for visibility. Setting all three flags gives the blank entry plus
    ''' all eight arrows.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.trcFlgRUNTIME) Then Tools.clsDebug.Monitor("AbsenderEmpfaenger.New")
        InitializeComponent()
        cmbPfeile.ItemHeight = 16

        m_bKeinePfeile = DMSSettings.ViewStyle ' TFS56
        If Me.DesignMode = False Then
            m_clsBet = New clsAktenBeteiligte
        End If
        Me.EingangAusgangModi = EingangAusgangKombiModi.Eingang Or EingangAusgangKombiModi.Ausgang Or EingangAusgangKombiModi.Keine
        Me.Style = XPCombo.enumComboStyle.Auto
        Me.m_DefaultEingangAusgang = EingangAusgangKombiModi.Unknown
        If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.trcFlgLOADSAVE) Then Tools.clsDebug.Monitor("AbsenderEmpfaenger.New")
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ' Hier keine Dispose, nur wenn über Designer gezogen
    Public Property Style() As XPCombo.enumComboStyle
        Get
            ' Converts through Integer because cmbAdresse.Style is a different enum type from the
            ' one exposed here.
            Return CType(CType(cmbAdresse.Style, Integer), XPCombo.enumComboStyle)
        End Get
        Set(ByVal Style As XPCombo.enumComboStyle)
            cmbAdresse.Style = Style
        End Set
    End Property

    ''' <summary>
    ''' The setter reruns cmbAdresseClick, so setting it rebuilds the arrows, preselects the new
    ''' default and raises ClickAbsenderEmpfaenger.
    ''' </summary>
    Public Property DefaultEingangAusgangMode As EingangAusgangKombiModi
        Get
            Return m_DefaultEingangAusgang
        End Get
        Set(value As EingangAusgangKombiModi)
            m_DefaultEingangAusgang = value
            If Not Me.DesignMode Then cmbAdresseClick() 'Default Eingang/Ausgang setzen
        End Set
    End Property

    ''' <summary>
    ''' The setter rebuilds the arrow list with all party types, even when an address is selected;
    ''' the address-specific restriction returns only with the next cmbAdresseClick.
    ''' </summary>
    Public Property EingangAusgangModi As EingangAusgangKombiModi
        Get
            Return m_Mode
        End Get
        Set(ByVal Mode As EingangAusgangKombiModi)
            m_Mode = Mode
            If Not Me.DesignMode Then
                InitPfeile(m_Mode.Contains(EingangAusgangKombiModi.Eingang), m_Mode.Contains(EingangAusgangKombiModi.Ausgang), m_Mode.Contains(EingangAusgangKombiModi.Keine))
                tfs197SetCmbAdressText()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The getter is derived from the selected arrow, not from m_EmpfaengerArt. The setter stores
    ''' the type and selects the arrow for it in the default direction.
    ''' </summary>
    Public Property SelectedEmpfaengerArt() As EmpfaengerArt
        Get
            Select Case SelectedImagePic
                Case EnumEingangAusgangPics.Ausgang_Dritte, EnumEingangAusgangPics.Eingang_Dritte
                    Return (EmpfaengerArt.Dritte)
                Case EnumEingangAusgangPics.Ausgang_GegnerBevollmaechtigten, EnumEingangAusgangPics.Eingang_GegnerBevollmaechtigten
                    Return (EmpfaengerArt.GegnerbevollmaechtigterBeteiligteStelle)
                Case EnumEingangAusgangPics.Ausgang_Gericht, EnumEingangAusgangPics.Eingang_Gericht
                    Return (EmpfaengerArt.Gericht)
                Case EnumEingangAusgangPics.Ausgang_Mandant, EnumEingangAusgangPics.Eingang_Mandant
                    Return (EmpfaengerArt.Mandant)
                Case Else
                    Return CType(-1, EmpfaengerArt)
            End Select
        End Get
        Set(ByVal EmpfArt As EmpfaengerArt)
            m_EmpfaengerArt = EmpfArt
            If Not Me.DesignMode Then
                SetPfeil(m_DefaultEingangAusgang, m_EmpfaengerArt)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reduces the selected arrow to its direction; no selection or hidden arrows gives Unknown.
    ''' </summary>
    Public ReadOnly Property SelectedEingangAusgang() As EingangAusgangModi
        Get
            Select Case SelectedImagePic
                Case EnumEingangAusgangPics.Ausgang_Dritte, EnumEingangAusgangPics.Ausgang_GegnerBevollmaechtigten, EnumEingangAusgangPics.Ausgang_Gericht, EnumEingangAusgangPics.Ausgang_Mandant
                    Return (EingangAusgangModi.Ausgang)
                Case EnumEingangAusgangPics.Eingang_Dritte, EnumEingangAusgangPics.Eingang_GegnerBevollmaechtigten, EnumEingangAusgangPics.Eingang_Gericht, EnumEingangAusgangPics.Eingang_Mandant
                    Return (EingangAusgangModi.Eingang)
                Case Else
                    Return (EingangAusgangModi.Unknown)
            End Select
        End Get
    End Property
#End Region

    ''' <summary>
    ''' The setter first looks for a matching entry. If none is found, it asks m_clsBet for probable
    ''' participants, adds the first one with its address number and selects it by its stored name,
    ''' which can differ from the text passed in. If the lookup returns Nothing, the text is put
    ''' into the combo unselected, formatted through tfs197SetCmbAdressText when the development
    ''' switch is on. An empty result list leaves the combo with no selection.
    ''' </summary>
    Public Property Text() As String
        Get
            Return (cmbAdresse.Text)
        End Get
        Set(ByVal Value As String)
            SetCmbAdresseText(Value)
            If cmbAdresse.ListIndex = -1 Then ' nicht in der Combo vorhanden
                Dim lstBet As List(Of clsAktenBet)
                lstBet = m_clsBet.getWahrscheinlicheBeteiligte(Value, True)
                If lstBet IsNot Nothing Then
                    If lstBet.Count > 0 Then
                        AddItem(Value, lstBet.Item(0).lAdressnummer)
                        Value = lstBet.Item(0).sName
                        SetCmbAdresseText(Value)
                    End If
                Else
                    If Tools.IstInEntwicklung("TFS197") Then
                        tfs197SetCmbAdressText(Value)
                    Else
                        'TFS197'text Manuell erfasst keine Zuweisung 
                        cmbAdresse.Text = Value
                    End If

                End If
                lstBet = Nothing
            End If
            SetDefaultPfeil()
        End Set
    End Property

    ''' <summary>
    ''' Selects the entry that cmbAdresse.FindString returns when searching from index 0; a result
    ''' of -1 leaves nothing selected.
    ''' </summary>
    Private Sub SetCmbAdresseText(ByVal text As String)
        Dim idx As Integer = cmbAdresse.FindString(0, text)
        cmbAdresse.ListIndex = idx
    End Sub

    Public ReadOnly Property ListCount() As Integer
        Get
            Return (cmbAdresse.Items.Count)
        End Get
    End Property
    ''' <summary>
    ''' Setting it goes through SelectedIndex and then preselects the default arrow for the new
    ''' address.
    ''' </summary>
    Public Property ListIndex() As Integer
        Get
            Return (cmbAdresse.ListIndex)
        End Get
        Set(ByVal value As Integer)
            cmbAdresse.SelectedIndex = value
            SetDefaultPfeil()
        End Set
    End Property
    ''' <summary>
    ''' Returns the address number of the participant attached to the entry at lIndex; an entry
    ''' without a participant gives 0.
    ''' </summary>
    Default Public ReadOnly Property Adresse(ByVal lIndex As Integer) As Integer
        Get
            Dim lAdresse As Integer
            lAdresse = 0 'wurde keine Adresse gewählt
            Dim cbo As CboItem
            cbo = CType(cmbAdresse.Items(lIndex), CboItem)
            If cbo IsNot Nothing Then
                Dim clsBet As clsAktenBet
                clsBet = CType(cbo.ItemData, clsAktenBet)
                If (clsBet IsNot Nothing) Then lAdresse = clsBet.lAdressnummer
            End If
            Return (lAdresse)
        End Get
    End Property

    ''' <summary>In diese Eigenschaft wird die Akte beim Aufruf von Form_DateiErfassung hineingegeben, da sie die Pools der Akte enthält; sie ermöglicht auch die Zuweisung des aktuellen Pool</summary>
    <System.ComponentModel.Browsable(False)>
    Public Property Akte() As String
        Get
            Return m_sAkte
        End Get
        Set(ByVal Value As String)
            ' The whole participant list is rebuilt from the file: a new collection is configured,
            ' read using the current PoolPath, and the combo is cleared. Each participant that
            ' BeforeAddItem does not veto is then added, with the clsAktenBet stored as ItemData,
            ' which Adresse, TheSelectedBetDKSKey and SetDefaultPfeil later read back.
            m_sAkte = Value

            ' Beteiligten füllen #110292
            m_clsBet = New clsAktenBeteiligte
            With m_clsBet
                .OhneTabs = False ' das ist Anzeige ... also Tabs okay 
                .AngezeigteDaten = Beteiligtendaten.BDStatus
                ' TFS197
                .sWeitereBeteiligteBeschreibungZuKuerzel = "#"
                Tools.EA_DeBug("AbsenderEpfaenger.Akte", PoolPath, m_sAkte)
                .PoolPath = PoolPath

                .Read(m_sAkte)

                cmbAdresse.Items.Clear()
                cmbAdresse.Text = Nothing

                For Each kvp As KeyValuePair(Of String, clsAktenBet) In m_clsBet.ColBeteiligte
                    Dim args As New BeforeAddItemEventArgs(kvp.Value.sName, kvp.Value.lAdressnummer)
                    RaiseEvent BeforeAddItem(Me, args)
                    If Not args.Cancel Then
                        Dim idx As Integer = cmbAdresse.AddItem(kvp.Value.sName)
                        CType(cmbAdresse.Items(idx), CboItem).ItemData = kvp.Value ' BD
                    End If
                Next kvp
            End With
        End Set
    End Property

    ''' <summary>
    ''' Empty string when nothing is selected or the selected entry has no participant attached.
    ''' </summary>
    Public ReadOnly Property TheSelectedBetDKSKey() As String
        Get
            Dim BetPartner As clsAktenBet = Nothing
            Dim cbo As CboItem = cmbAdresse.SelectedItem

            If Not cbo Is Nothing Then
                BetPartner = CType(cbo.ItemData, clsAktenBet)
            End If
            If Not BetPartner Is Nothing Then
                TheSelectedBetDKSKey = BetPartner.sBetDKSKey
            Else
                TheSelectedBetDKSKey = String.Empty
            End If

        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DefaultValue("")>
    <Obsolete("Stattdessen PoolPath verwenden")>
    Public Property Datenpool() As String
        Get
            ' Converts between the short pool name and the full pool path through Main's helpers;
            ' PoolPath holds the stored value.
            Return Main.GetShortPool(PoolPath)
        End Get
        Set(ByVal value As String)
            PoolPath = Main.GetPoolPathFromShort(value)
        End Set
    End Property
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DefaultValue("")>
    Public Property PoolPath() As String
        Get
            Return _PoolPath
        End Get
        Set(ByVal value As String)
            ' Removes a single trailing separator and lowercases the path. Example: "C:\Pool\" is
            ' stored as "c:\pool".
            If Not String.IsNullOrEmpty(value) AndAlso value.EndsWith(System.IO.Path.DirectorySeparatorChar) Then
                value = value.Substring(0, value.Length - 1)
            End If
            _PoolPath = value.ToLower
        End Set
    End Property

    ''' <summary>
    ''' Uses address number 0 and appends at the end.
    ''' </summary>
    Public Overloads Function AddItem(ByVal Text As String) As Integer
        Return (AddItem(Text, 0))
    End Function

    Public Overloads Function AddItem(ByVal Text As String, ByVal Adresse As Integer) As Integer
        Return (AddItem(Text, Adresse, -1))
    End Function

    ''' <summary>
    ''' Returns the combo index of the entry, or -1 when m_clsBet is Nothing or a handler cancels.
    ''' AddBet treats the participant as new when its Index is at or beyond the collection count
    ''' taken before the call. Example: with 3 participants, Index 3 adds a combo entry, while Index
    ''' 1 means a duplicate, and the existing entry holding that same object is searched instead. A
    ''' Nothing result from AddBet is still added, with no participant attached.
    ''' </summary>
    Public Overloads Function AddItem(ByVal Text As String, ByVal Adresse As Integer, ByVal Index As Integer) As Integer
        Dim lIndex As Integer = -1

        Text = StringExtensions.RANoNothing(Text)
        If (m_clsBet IsNot Nothing) Then
            Dim args As New BeforeAddItemEventArgs(Text, Adresse)
            RaiseEvent BeforeAddItem(Me, args)
            If Not args.Cancel Then
                'Beteiligte der Beteiligtenklasse hinzufügen
                Dim Count As Integer = m_clsBet.ColBeteiligte.Count
                Dim clsBet As clsAktenBet
                clsBet = m_clsBet.AddBet(Text, Adresse)

                Dim add2box As Boolean = True
                If (clsBet IsNot Nothing) Then
                    add2box = clsBet.Index >= Count
                End If
                If add2box Then
                    If (Index < 0) Then
                        lIndex = cmbAdresse.AddItem(Text)
                    Else
                        ' A non-negative Index inserts at that position through AddItemEx instead
                        ' of appending.
                        lIndex = cmbAdresse.AddItemEx(Text, Index)
                    End If
                    CType(cmbAdresse.Items(lIndex), galvolin.ui.CboItem).ItemData = clsBet
                Else ' find selected item (duplicate - search for item with this clsBet)
                    Dim found As Boolean = False
                    For lIndex = 0 To cmbAdresse.ListCount - 1 Step 1
                        If CType(cmbAdresse.Items(lIndex), galvolin.ui.CboItem).ItemData Is clsBet Then
                            ' wir haben ihn, er wird automatisch ausgewählt
                            found = True
                            Exit For
                        End If
                    Next
                    ' The participant exists but has no combo entry, for example because an
                    ' earlier addition was vetoed, so the duplicate branch returns -1.
                    If Not found Then lIndex = -1
                End If

            End If
        End If

        Return (lIndex)
    End Function

    Public Function FindString(ByVal lStartIndex As Integer, ByVal sSearchString As String) As Integer
        Dim Index As Integer
        Index = cmbAdresse.FindString(lStartIndex, StringExtensions.RANoNothing(sSearchString))
        Return (Index)
    End Function

    ''' <summary>
    ''' Keeps both child combos in step with the control's own Enabled state.
    ''' </summary>
    Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
        MyBase.OnEnabledChanged(e)
        cmbAdresse.Enabled = Me.Enabled
        cmbPfeile.Enabled = Me.Enabled
    End Sub

    ''' <summary>
    ''' Fills the background with the parent's BackColor so the control blends into its container;
    ''' the brush is cached like the drawing brushes.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim BackColor As Color = Me.Parent.BackColor
        If BackColorBrush Is Nothing Then
            BackColorBrush = New SolidBrush(BackColor)
        ElseIf Not BackColorBrush.Color.Equals(BackColor) Then
            BackColorBrush.Dispose()
            BackColorBrush = New SolidBrush(BackColor)
        End If
        e.Graphics.FillRectangle(BackColorBrush, e.ClipRectangle)
    End Sub

    ''' <summary>
    ''' The control's height always follows the address combo's height.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        Me.Height = cmbAdresse.Height
    End Sub

    ''' <summary>
    ''' Acts only when the mode is exactly Ausgang. Without the development switch, a given text is
    ''' simply written. With the switch, the address text becomes "An " plus the participant's first
    ''' and last name, or plus the entry text when no participant is attached. When no text is
    ''' given, the timer repeats the rewrite 50 ms later.
    ''' </summary>
    Private Sub tfs197SetCmbAdressText(Optional sText As String = Nothing)
        If Me.EingangAusgangModi = EingangAusgangKombiModi.Ausgang Then
            If Not Tools.IstInEntwicklung("TFS197") Then
                'Mit "TFS197" abfangen
                If Not String.IsNullOrEmpty(sText) Then
                    cmbAdresse.Text = sText
                End If
            Else
                'Mit "TFS197" abfangen
                Dim bet As clsAktenBet = Nothing
                If String.IsNullOrEmpty(sText) Then
                    If _theCorrectionTimer Is Nothing Then
                        _theCorrectionTimer = New Timer()
                        AddHandler _theCorrectionTimer.Tick, AddressOf tfs197SetCmbAdressTextTimer
                    End If
                    _theCorrectionTimer.Interval = 50
                    _theCorrectionTimer.Start()
                Else
                    ' This searches for the control's current Text property, not for sText.
                    Dim idx As Integer = cmbAdresse.FindString(0, Text)
                    cmbAdresse.ListIndex = idx
                    If cmbAdresse.SelectedItem IsNot Nothing Then
                        bet = CType(cmbAdresse.SelectedItem.ItemData, clsAktenBet)
                    End If
                End If

                If bet IsNot Nothing Then
                    '08.04.2021 - Job(183834) 
                    cmbAdresse.Text = "An " + bet.sVor_Nachname
                Else
                    If cmbAdresse.SelectedItem IsNot Nothing Then
                        cmbAdresse.Text = "An " + cmbAdresse.SelectedItem.Text
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Timer callback that repeats the "An " rewrite for the selected entry, then stops the timer
    ''' so it runs once per start.
    ''' </summary>
    Private Sub tfs197SetCmbAdressTextTimer(sender As Object, e As EventArgs)
        If Me.EingangAusgangModi = EingangAusgangKombiModi.Ausgang Then
            If Tools.IstInEntwicklung("TFS197") Then
                'Mit "TFS197" abfangen
                Dim bet As clsAktenBet = Nothing
                If cmbAdresse.SelectedItem IsNot Nothing Then
                    bet = CType(cmbAdresse.SelectedItem.ItemData, clsAktenBet)
                End If
                If bet IsNot Nothing Then
                    '08.04.2021 - Job(183834) 
                    cmbAdresse.Text = "An " + bet.sVor_Nachname
                Else
                    If cmbAdresse.SelectedItem IsNot Nothing Then
                        cmbAdresse.Text = "An " + cmbAdresse.SelectedItem.Text
                    End If
                End If
                If (_theCorrectionTimer IsNot Nothing) Then
                    _theCorrectionTimer.Stop()
                End If
            End If
        End If
    End Sub

End Class
End Namespace
