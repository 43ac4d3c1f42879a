' A dialog where the user enters a file number or reference line and, in full mode, picks a
' letterhead from a combo box. Load builds the list through clsBKsWW, choosing the RTF or HTML
' list by BKModus, and preselects an entry from INI values. Typing starts BarcodeTimer, and once
' the text stops growing a numeric barcode is turned into a file number with a participant code.
' On OK, the mode decides whether "#n" (the chosen letterhead number) or a trailing separator is
' added to InputboxResultString. BKModus must be set before the form loads, because Load and the
' closing and OK handlers all read it.
Imports Selvolio.Central.Help
Imports galvolin.stm

Namespace ui
''' <summary>
''' Eingabedialog für die Eingabe von Betreff- und Referenzfelder mit Briefkopfauswahl
''' </summary>
Partial Public Class frmAnschreibenMitBriefkopf

    ''' <summary>
    ''' Picks the letterhead list Load fills, whether a saved number is preselected, whether Label3
    ''' becomes a link, and whether plain input gets the letterhead suffix on OK.
    ''' </summary>
    Public Enum E_BKMODE As Short
        E_BKMODE_RTF = 0
        E_BKMODE_HTML = 1
    End Enum

    ''' <summary>
    ''' Der Modus gibt an wie umfangreich die Dialog dargestellt werden soll
    ''' </summary>
    Public Enum E_MODUS As Short
        ''' <summary>
        ''' Only KOMPLETT fills and shows the combo box. KOMPLETT and AKTENNR get letterhead suffix
        ''' handling on OK, ADRESSE_KURZ gets a trailing "," and ADRESSE_LANG gets a trailing ";".
        ''' </summary>
        E_MODUS_KOMPLETT = 1
        E_MODUS_ADRESSE_KURZ = 2
        E_MODUS_ADRESSE_LANG = 3
        E_MODUS_AKTENNR = 4
    End Enum

    ''' <summary>
    ''' Holds the result. It is filled only by the OK handler and emptied in Load and on Abbruch.
    ''' </summary>
    Dim sInputboxResultString As String = String.Empty
    ''' <summary>
    ''' Makes the Activated handler set focus and trace only on the first activation.
    ''' </summary>
    Dim bInit As Boolean = True
    Private sIniFile As String = String.Empty
    ''' <summary>
    ''' Holds the TextBox1 length from the previous timer tick. A barcode is translated only when
    ''' two ticks in a row see the same length.
    ''' </summary>
    Dim LastLen As Integer = 0
    Private oXPTrace As galvolin.common.xptrace.XPTrace
    ''' <summary>
    ''' Caller name that is passed into every trace entry.
    ''' </summary>
    Private sAufrufInstanz As String = String.Empty
    Dim iModus As E_MODUS = E_MODUS.E_MODUS_KOMPLETT
    Dim _BKModus As E_BKMODE = E_BKMODE.E_BKMODE_RTF

    Public Property BKModus() As E_BKMODE
        Get
            Return _BKModus
        End Get
        Set(ByVal value As E_BKMODE)
            _BKModus = value
        End Set
    End Property

    Property Infozeile() As String
        Get
            Return Me.TextBox2.Text
        End Get
        Set(ByVal value As String)
            ' IIf turns Nothing into an empty string before it is written to TextBox2.
            Me.TextBox2.Text = IIf(value Is Nothing, String.Empty, value).ToString
        End Set
    End Property

    ''' <summary>
    ''' Presets TextBox1. Assigning it fires TextChanged, which starts the barcode timer and sets
    ''' whether OK is enabled. The edited result is read back through InputboxResultString.
    ''' </summary>
    WriteOnly Property Eingabezeile() As String
        Set(ByVal value As String)
            Me.TextBox1.Text = IIf(value Is Nothing, String.Empty, value).ToString
        End Set
    End Property

    ReadOnly Property InputboxResultString() As String
        Get
            Return sInputboxResultString
        End Get
    End Property

    ''' <summary>
    ''' Returns -1 when nothing is selected. Val gives 0 for ItemData that is not numeric.
    ''' </summary>
    ReadOnly Property BKNr() As Integer
        Get
            Dim iBkNummer As Integer = -1
            If Me.ComboBox1.SelectedItem IsNot Nothing Then
                iBkNummer = Val(CType(ComboBox1.SelectedItem, galvolin.ui.XPComfoItem).ItemData)
            End If
            Return iBkNummer
        End Get
    End Property

    ''' <summary>
    ''' Returns the visible combo text. This may be the INI-restored HTMLBriefkopf text even when no
    ''' item is selected.
    ''' </summary>
    ReadOnly Property EBK As String
        Get
            Return Me.ComboBox1.Text
        End Get
    End Property

    ''' <summary>
    ''' The mode is fixed here and sets the help keyword: ADRESSE_KURZ uses "700", ADRESSE_LANG uses
    ''' "800", and all other modes use "200". In HTML mode, Load later replaces it with "7000". If
    ''' the INI or help file argument is Nothing, the default field value is kept.
    ''' </summary>
    Sub New(ByVal sIniDatei As String, ByVal sHilfedatei As String, Optional sAufufer As String = Nothing, Optional ByVal iMode As E_MODUS = E_MODUS.E_MODUS_KOMPLETT)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        Me.iModus = iMode

        If sAufufer IsNot Nothing Then
            sAufrufInstanz = sAufufer
        End If
        ' The tracer is created before the first Monitor call. The constructor logs only when the
        ' ProcEnter flag is set.
        oXPTrace = New galvolin.common.xptrace.XPTrace(Me.Name, galvolin.common.contracts.XPtraceAssemblyDebug.TvpNeu)
        If oXPTrace IsNot Nothing AndAlso oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.ProcEnter) Then
            oXPTrace.Monitor("New", sAufrufInstanz)
        End If

        If sIniDatei IsNot Nothing Then
            sIniFile = sIniDatei
        End If

        If sHilfedatei IsNot Nothing Then
            Me.RaHelpProvider1.HelpNamespace = sHilfedatei
        End If
        With Me.RaHelpProvider1
            Select Case iMode
                Case E_MODUS.E_MODUS_ADRESSE_KURZ
                    .SetHelpKeyword(Me, "700")
                Case E_MODUS.E_MODUS_ADRESSE_LANG
                    .SetHelpKeyword(Me, "800")
                Case E_MODUS.E_MODUS_AKTENNR
                    .SetHelpKeyword(Me, "200")
                Case Else
                    .SetHelpKeyword(Me, "200")
            End Select
            .SetHelpNavigator(Me, HelpNavigator.TopicId)
            .SetShowHelp(Me, True)
        End With
    End Sub

    Private Sub frmAnschreibenMitBriefkopf_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Activated fires on every activation, so without bInit focus would jump back to TextBox1
        ' each time the dialog regains focus.
        If bInit Then
            If Me.TextBox1.Enabled Then Me.TextBox1.Focus()
            bInit = False
            If oXPTrace IsNot Nothing AndAlso oXPTrace.RADebugFlag() Then
                oXPTrace.Monitor("Activated", sAufrufInstanz)
            End If
        End If

    End Sub

    Private Sub frmAnschreibenMitBriefkopf_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        If oXPTrace IsNot Nothing AndAlso oXPTrace.RADebugFlag() Then
            oXPTrace.Monitor("Closed", sAufrufInstanz)
        End If
    End Sub

    Private Sub frmAnschreibenMitBriefkopf_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Removes the Label3 click handler that Load adds only in HTML mode.
        If _BKModus = E_BKMODE.E_BKMODE_HTML Then
            RemoveHandler Label3.Click, AddressOf Label3_Clicked
        End If
        ' Any close that did not go through OK reports Abort, so callers only need to tell OK from
        ' Abort.
        If Me.DialogResult <> Windows.Forms.DialogResult.OK Then Me.DialogResult = Windows.Forms.DialogResult.Abort
    End Sub

    Private Sub frmAnschreibenMitBriefkopf_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' A new key helper is created for each key press and gets the "32WORD" topic with True as
        ' its first argument.
        Dim clsRAKeys As New galvolin.common.ramain.RAclsRAKeys
        clsRAKeys.RA_Keys(True, e, "32WORD")
    End Sub

    Private Sub frmAnschreibenMitBriefkopf_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sBK As String
        Dim iBK As Integer
        sInputboxResultString = String.Empty

        ' Scales only when DPI is exactly 144 and parameter 60023 is active. The form grows by a
        ' factor of 1.35, and the four listed controls get fonts 3 points larger. The combo is
        ' then stretched to end where TextBox1 ends: Left 100 and TextBox1.Right 400 give a width
        ' of 300.
        If Me.CreateGraphics.DpiX = 144.0F AndAlso AufParameterAktiv(60023, 0) Then
            Dim sizef As SizeF = New Drawing.SizeF(1.35, 1.35)
            Me.Scale(sizef)
            Dim controls() As Control = New Control() {Me.TextBox1, Me.TextBox2, Me.Label3, Me.ComboBox1}
            For Each ctrl As Control In controls
                ctrl.Font = New Font(ctrl.Font.Name, ctrl.Font.Size + 3, ctrl.Font.Style)
            Next

            Me.ComboBox1.Width = TextBox1.Right - ComboBox1.Left
            Me.StartPosition = FormStartPosition.CenterScreen
        End If

        Me.XpsAbschluss1.BackColor = Color.White
        Me.XpToolBar1.BackColor = Color.White
        Me.BackColor = Color.White
        ' XpFrame2 is moved out of XpFrame1 so it stays visible when XpFrame1 is hidden. Its new
        ' Top is the sum of both tops so it keeps its place on screen: 10 + 40 gives 50.
        Dim iFrameTop As Integer = Me.XpFrame2.Top + XpFrame1.Top
        Me.XpFrame2.Parent = Me
        Me.XpFrame2.Top = iFrameTop
        Me.XpFrame2.Style = galvolin.ui.XPFameStyle.XPFameFlat
        Me.XpFrame2.BackColor = Color.White
        Me.XpFrame1.Visible = False
        SetzeRahmenGrau(Me.TextBox1, Me.Panel1, Me.Panel2)
        Me.TextBox2.BackColor = Color.White
        Me.XpFrame1.BackColor = Color.White
        Me.Icon = GetActualIconWord(False)

        If IsRMMobilBox() Then
            ' The print button is hidden on the mobile box.
            Me.XpToolBar1.Button(galvolin.ui.BtnIds.btnAusdruck).Visible = False
        End If
        ' The combo is filled only in full mode. Each entry's letterhead number goes into the
        ' ItemData of the item at the index that Add returns. oBK is disposed as soon as the list
        ' has been fetched.
        If iModus = E_MODUS.E_MODUS_KOMPLETT Then
            Dim BriefkopfListe As List(Of clsBKsWW.ComboFeldEintrag)
            Using oBK As New clsBKsWW(Me.Name)
                If _BKModus = E_BKMODE.E_BKMODE_RTF Then
                    BriefkopfListe = New List(Of clsBKsWW.ComboFeldEintrag)(oBK.LoadBriefkopfNummer())
                Else
                    BriefkopfListe = oBK.LoadBriefkopfNummerHTML()
                End If
            End Using
            For Each Eintrag As clsBKsWW.ComboFeldEintrag In BriefkopfListe
                Dim iPos As Integer
                iPos = ComboBox1.Add(Eintrag.Anzeige)
                CType(ComboBox1.Items(iPos), galvolin.ui.XPComfoItem).ItemData = Eintrag.BKNr
            Next
            ' The saved HTMLBriefkopf text is restored in both letterhead modes. In RTF mode, the
            ' numeric preselection below runs after it.
            Dim sLastHtmlBriefKopfTxt As String = GetIniEntryGgfMobil("Briefkopf", "HTMLBriefkopf", String.Empty, sIniFile)
            If Not String.IsNullOrEmpty(sLastHtmlBriefKopfTxt) Then
                ComboBox1.Text = sLastHtmlBriefKopfTxt
            End If
        End If
        If iModus <> E_MODUS.E_MODUS_KOMPLETT Then
            ComboBox1.Visible = False
            Label3.Visible = False
            ' Shrinks the form by the hidden combo's height plus 8 so no gap is left.
            Me.Height = Me.Height - (ComboBox1.Height + 8)
        End If

        If iModus = E_MODUS.E_MODUS_AKTENNR Then
            Me.Text = "Aktennummer"
        End If

        ' RTF preselection from the saved number. "3" selects the item whose ItemData is 3, while
        ' "abc" or a missing entry clears the selection. In modes other than KOMPLETT the combo is
        ' empty, so nothing gets selected.
        If _BKModus = E_BKMODE.E_BKMODE_RTF Then
            sBK = GetIniEntryGgfMobil("Briefkopf", "Briefkopfnummer", "", sIniFile)
            If Not (sBK Is Nothing) Then
                If IsNumeric(sBK) Then
                    If sBK <> String.Empty Then
                        iBK = CInt(sBK)
                        SetBKNr(iBK)
                    Else
                        ComboBox1.SelectedIndex = -1
                    End If
                Else
                    ComboBox1.SelectedIndex = -1
                End If
            Else
                ComboBox1.SelectedIndex = -1
            End If
        End If

        ' HTML mode changes the help topic, styles Label3 as a link, and hooks its click (unhooked
        ' in FormClosing). The title casing depends on parameter 60022.
        If _BKModus = E_BKMODE.E_BKMODE_HTML Then
            With Me.RaHelpProvider1
                .SetHelpKeyword(Me, "7000")
                .SetHelpNavigator(Me, HelpNavigator.TopicId)
                .SetShowHelp(Me, True)
            End With
            Me.Label3.Text = "E-Briefkopf"
            Me.Label3.ForeColor = SystemColors.HotTrack
            Me.Label3.Font = New Font(Me.Label3.Font, FontStyle.Underline)
            AddHandler Me.Label3.Click, AddressOf Label3_Clicked
            If AufParameterAktiv(60022, 0) Then
                Me.Text = "SELVOLIO " + talrevik.central.Assemblies.E_Brief.Title
            Else
                Me.Text = "selvolio " + talrevik.central.Assemblies.E_Brief.Title
            End If
        End If

    End Sub

    ''' <summary>
    ''' With parameter 60063 active, an HTML hint with two links is shown and OnLinkClicked is
    ''' subscribed to the shared HintDialog.LinkClicked event. Otherwise the older hint form is
    ''' shown modally. The link text depends on IsPD9.
    ''' </summary>
    Private Sub Label3_Clicked(ByVal sender As Object, ByVal e As EventArgs)
        If AufParameterAktiv(60063, 0) Then
            Selvolio.Central.Ui.Dialogs.SharedProperties.Buttons = Selvolio.Central.Ui.Dialogs.DialogButtons.Ok
            Dim firstSentence As String = "Vor der Erstellung eines ersten E-Briefes muss der von<br />" & _
                    "Ihnen gewählte Musterbriefkopf ""Dr. Recht und Partner""<br />" & _
                    "im "
            Dim secondSentence As String = " an Ihre Kanzleibezeich-<br />" & _
                    "nung angepasst werden. Weitere Informationen zur<br />" & _
                    "Briefkopfeinrichtung enthält der Clip "
            ' This is the file: link. Only links like it are handled in OnLinkClicked.
            Dim data_link As String = "file:///d:/RA/Benutzer/99"
            Dim shop_data_link As String = "http://www.google.de"
            Dim linkText As String = Nothing
            If IsPD9() Then
                linkText = "Briefköpfe / Formulare Editor"
            Else
                linkText = "Briefkopfdesigner"
            End If
            Dim thirdSentence As String = "E-Briefkopf einrichten"
            AddHandler Selvolio.Central.Ui.Dialogs.HintDialog.LinkClicked, AddressOf Me.OnLinkClicked
            Selvolio.Central.Ui.Dialogs.SharedProperties.Buttons = Selvolio.Central.Ui.Dialogs.DialogButtons.Ok
            Selvolio.Central.Ui.Dialogs.SharedProperties.Width = 670
            Selvolio.Central.Ui.Dialogs.SharedProperties.Height = 300
            NewHinweisHtmlmit2Link(firstSentence, secondSentence, data_link, shop_data_link, linkText, thirdSentence, "HW", "")
            Exit Sub
        End If
        Using hinweis As New frmEBriefkopfErstellungHinweis
            hinweis.StartPosition = FormStartPosition.CenterScreen
            hinweis.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Reacts only to hrefs that contain "file:". Without the main menu it only shows a message.
    ''' With the main menu and RMX running, it starts 32Kopf.exe from the exe path with argument
    ''' "100000" if that file exists. In every other case it sends "/M:D34" through RASendTo32RA.
    ''' </summary>
    Private Sub OnLinkClicked(ByVal href As String)
        If href.Contains("file:") Then
            If HauptmenueGestartet() Then
                If TestRMXRunning("") Then
                    Dim sDesigner As String = System.IO.Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sExePath, "32Kopf.exe")
                    If System.IO.File.Exists(sDesigner) Then
                        System.Diagnostics.Process.Start(sDesigner, "100000")
                    Else
                        Dim sRaRmx As String = galvolin.common.ramain.RARuntime.Instance.RASendTo32RA("", "/M:D34", "")
                    End If
                Else
                    Dim sRaRmx As String = galvolin.common.ramain.RARuntime.Instance.RASendTo32RA("", "/M:D34", "")
                End If
            Else
                MsgBox("Der Briefkopfdesigner steht nur bei laufendem" & vbCr & "SELVOLIO zur Verfügung!", MsgBoxStyle.Information)
            End If
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Linear search that selects the first item whose numeric ItemData equals iNr. Items with no
    ''' ItemData are skipped, and if nothing matches the current selection is left as it is.
    ''' </summary>
    Private Sub SetBKNr(ByVal iNr As Integer)
        Dim item As galvolin.ui.XPComfoItem
        Dim i As Integer

        For i = 0 To ComboBox1.Items.Count - 1
            item = CType(ComboBox1.Items(i), galvolin.ui.XPComfoItem)
            If item.ItemData IsNot Nothing Then
                If CInt(Val(item.ItemData)) = iNr Then
                    ComboBox1.SelectedItem = item
                    Exit For
                End If
            End If
        Next
    End Sub

    Private Sub TextBox1_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.GotFocus
        ' Selecting all lets a scan or new typing replace the preset text instead of appending to
        ' it.
        Me.TextBox1.SelectAll()

    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        BarcodeTimer.Start()

        ' Blank or whitespace-only input keeps OK disabled. The OK handler relies on this, because
        ' it reads the text's last character.
        XpsAbschluss1.ButtonOKEnabled = Not String.IsNullOrWhiteSpace(TextBox1.Text)

    End Sub

    ''' <summary>
    ''' Input that is Nothing or not numeric is returned unchanged. Numeric input of 13 or more
    ''' digits becomes a file number, and numeric input under 13 digits yields an empty string,
    ''' because sValue is replaced by the empty sAktNr.
    ''' </summary>
    Private Function TranslateBarcode(ByVal sBarcode As String) As String
        Dim iBarcodeNummer As Integer
        Dim sValue As String
        Dim i As Integer
        Dim akt As stm.clsAkte

        Dim sAktNr As String
        Dim sSeriennummer As String
        Dim sFileiNr As String
        Dim sBeteiligentenart As String = String.Empty

        sValue = sBarcode
        sAktNr = String.Empty
        sSeriennummer = String.Empty
        sFileiNr = String.Empty

        If sBarcode Is Nothing Then Return sValue

        If IsNumeric(sBarcode) = False Then Return sValue

        If sBarcode.Length > 13 Then
            ' Longer barcodes are split by DecodeBarcode. The serial number part is then used as
            ' the address number to look for.
            galvolin.tvp.Barcode.clsBarcode.DecodeBarcode(sBarcode, sAktNr, sSeriennummer, sFileiNr)
            iBarcodeNummer = Val(sSeriennummer)
        ElseIf sBarcode.Length = 13 Then
            ' Example: "0012324000457" gives Val("00123") = 123, so the file number is "123/24".
            ' Characters 8 to 12, "00045", give address number 45, and the last digit is not used.
            sAktNr = CInt(Val(sBarcode.Substring(0, 5))).ToString & "/" & sBarcode.Substring(5, 2)
            iBarcodeNummer = Val(sBarcode.Substring(7, 5))
        End If
        sValue = sAktNr
        If Not (String.IsNullOrEmpty(sValue)) Then
            ' Parameter 20365 chooses how the file is read. The fallback reads all data without
            ' locking the record.
            If AufParameterAktiv(20365, 0) Then
                Dim aktClass As New AktenLesenMitVertrauensstellung
                akt = aktClass.GetAkte(sAktNr)
            Else
                akt = (New clsAktenroutinen With {.AktenDLL_KeinenDatensatzLock = True}).getakte_net(sAktNr, clsAktenroutinen.raEnumlleseart.RaAlleDatenLesen, True)
            End If
            If akt IsNot Nothing Then
                If akt.colAktenbeteiligte IsNot Nothing Then
                    Dim aktenbeteiligter As clsAktenbeteiligter
                    For Each aktenbeteiligter In akt.colAktenbeteiligte
                        ' Only the first participant whose address number matches is used.
                        If aktenbeteiligter.lAdressnummer = iBarcodeNummer Then
                            ' Opponents map to "G", clients to "M" and case handlers to "R". The
                            ' other listed roles leave the letter empty, so only the rank is
                            ' appended.
                            Select Case aktenbeteiligter.lBeteiligtenArt
                                Case stm.RABeteiligtenArt.raBeteiligteGegner, stm.RABeteiligtenArt.raBeteiligterGegner, RAKidGegnerKurz
                                    sBeteiligentenart = "G"
                                Case stm.RABeteiligtenArt.raBeteiligterMandant, stm.RABeteiligtenArt.raBeteiligterMandantKurz, RAKidMandantKurz
                                    sBeteiligentenart = "M"
                                Case stm.RABeteiligtenArt.raBeteiligterSachbearbeiter, stm.RABeteiligtenArt.raSachbearbeiter
                                    sBeteiligentenart = "R"
                                Case stm.RABeteiligtenArt.raBeteiligteSonstige
                                Case stm.RABeteiligtenArt.raBeteiligterUnterbevollmaechtigterAnwalt
                                Case stm.RABeteiligtenArt.raBeteiligterGegenanwaltKurz
                                Case stm.RABeteiligtenArt.raBeteiligtePartner
                                Case stm.RABeteiligtenArt.raBeteiligterGSBAnwalt
                            End Select
                            ' Example: file "123/24", a client with rank 1, gives "123/24M1". With
                            ' no matching participant, the result is just the file number.
                            sValue = sAktNr & sBeteiligentenart & aktenbeteiligter.lRangfolge.ToString
                            Exit For
                        End If
                    Next
                End If
            End If
        End If
        Return sValue

    End Function

    Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        ' The result is cleared, so a cancelled dialog never returns stale input.
        Me.sInputboxResultString = String.Empty

        Me.DialogResult = Windows.Forms.DialogResult.Abort
        Me.Close()
    End Sub

    ''' <summary>
    ''' Does not close the form itself; setting DialogResult to OK ends the modal dialog, and
    ''' FormClosing keeps OK.
    ''' </summary>
    Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
        Dim trenner As String = String.Empty
        Me.sInputboxResultString = TextBox1.Text

        If iModus = E_MODUS.E_MODUS_KOMPLETT Or iModus = E_MODUS.E_MODUS_AKTENNR Then
            ' Input that already contains "#" is left alone. A final ",", ";" or ":" also prevents
            ' a suffix.
            If Not sInputboxResultString.Contains("#") Then
                trenner = sInputboxResultString.Substring(sInputboxResultString.Length - 1)
                If trenner <> "," AndAlso trenner <> ";" AndAlso trenner <> ":" Then
                    ' The suffix goes before a final "+" or "i": "123/24+" with letterhead 5
                    ' becomes "123/24#5+".
                    If trenner = "+" OrElse trenner = "i" Then
                        Me.sInputboxResultString = Me.sInputboxResultString.Substring(0, sInputboxResultString.Length - 1) & GibGewaehltenBK() & trenner
                    Else
                        ' The suffix goes before a final "i~": "123/24i~" becomes "123/24#5i~".
                        If sInputboxResultString.EndsWith("i~") Then
                            Me.sInputboxResultString = Me.sInputboxResultString.Substring(0, sInputboxResultString.Length - 2) & GibGewaehltenBK() & "i~"
                        Else
                            ' Plain input gets the suffix only in RTF mode: "123/24" becomes
                            ' "123/24#5". In AKTENNR mode the combo is empty, so the suffix is
                            ' empty.
                            If _BKModus = E_BKMODE.E_BKMODE_RTF Then
                                Me.sInputboxResultString &= GibGewaehltenBK()
                            End If
                        End If
                    End If
                End If
            End If
        ElseIf iModus = E_MODUS.E_MODUS_ADRESSE_KURZ Then
            ' Short address input always ends with exactly one ",", and long address input below
            ' always ends with ";".
            If Not sInputboxResultString.EndsWith(",") Then Me.sInputboxResultString &= ","
        ElseIf iModus = E_MODUS.E_MODUS_ADRESSE_LANG Then
            If Not sInputboxResultString.EndsWith(";") Then Me.sInputboxResultString &= ";"
        End If
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    ''' <summary>
    ''' Returns "#n" only for a positive letterhead number. No selection, 0, a negative number or
    ''' non-numeric ItemData gives an empty string. A failed cast is shown as a message, and then an
    ''' empty string is returned.
    ''' </summary>
    Private Function GibGewaehltenBK() As String
        Dim iNr As Integer = -1
        Dim sReturn As String = String.Empty
        Try
            If Me.ComboBox1.SelectedItem IsNot Nothing Then iNr = Val(CType(ComboBox1.SelectedItem, galvolin.ui.XPComfoItem).ItemData)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "GibGewaehltenBK")
        End Try
        If iNr > 0 Then
            sReturn = "#" & iNr.ToString
        End If
        Return sReturn
    End Function

    Private Sub frmAnschreibenMitBriefkopf_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        If oXPTrace IsNot Nothing AndAlso oXPTrace.RADebugFlag() Then
            oXPTrace.Monitor("Shown", sAufrufInstanz)
        End If

        ' Brings the dialog in front and gives it focus once it first appears.
        Me.BringToFront()
        Me.Activate()
        Me.Focus()
    End Sub

    Private Sub XpToolBar1_ButtonInfoClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpToolBar1.ButtonInfoClick
        ' Works only when the main menu is running. It simulates Ctrl+Alt+F1 and sends it to
        ' RA_Keys with the "32word" topic and False as the first argument.
        If HauptmenueGestartet() Then
            Dim clsRAKeys As New galvolin.common.ramain.RAclsRAKeys
            Dim sHelpTopic As String = "32word"
            Dim key As KeyEventArgs = New KeyEventArgs(Keys.F1 Or Keys.Control Or Keys.Alt)
            clsRAKeys.RA_Keys(False, key, sHelpTopic)
        End If
    End Sub

    ''' <summary>
    ''' Example: a scanner types 13 digits. The first tick sees LastLen 0 against 13, so it restarts
    ''' the timer and stores 13. The next tick sees equal lengths and translates. Writing the
    ''' translation back fires TextChanged and starts the timer again, but TranslateBarcode leaves
    ''' non-numeric text unchanged.
    ''' </summary>
    Private Sub BarcodeTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BarcodeTimer.Tick
        Dim sTranslatedBarcode As String
        ' The timer is stopped first, so a tick never runs again unless the length was still
        ' changing or new text arrived.
        BarcodeTimer.Stop()
        If TextBox1.TextLength = LastLen Then
            If TextBox1.TextLength > 12 Then
                sTranslatedBarcode = TranslateBarcode(TextBox1.Text)
                If Not (String.IsNullOrEmpty(sTranslatedBarcode)) Then
                    TextBox1.Text = sTranslatedBarcode
                End If
            End If
        End If
        If LastLen <> TextBox1.TextLength Then
            BarcodeTimer.Start()
        End If
        LastLen = TextBox1.TextLength
    End Sub

    ''' <summary>
    ''' Show and Show(owner) are redeclared with empty bodies, so any call that binds to them
    ''' displays nothing. The DialogResult and InputboxResultString handling above works through
    ''' modal display.
    ''' </summary>
    Protected Overridable Overloads Sub Show(ByVal owner As System.Windows.Forms.IWin32Window)

    End Sub
    Protected Overridable Overloads Sub Show()

    End Sub
End Class
End Namespace
