' Shows the records of a text file in a grid, one row per record: the file number, the address
' number and a description looked up from the file data. Records in the file end with Chr(254) and
' are read in Latin-1. Timer1 drives the startup. Its first tick sets up the letterhead and text
' combos and then either fills the grid through Briefe_fuellen or, for the programs "WV", "AB" and
' "GT", reads the records itself and returns. tmrAdresse refills the grid once ButtonsBereit
' reports true. Every fill leaves the delete button, the current row and aktBrief in a defined
' state.
#Region "Imports"

Imports System.IO

Imports Selvolio.Central.Documents.Channels
Imports Selvolio.Office.Druckdateien
Imports Selvolio.Web.Applications

Imports talrevik.business.datenexport.crypt
Imports talrevik.business.documentmanager
Imports talrevik.business.windowsdatamanager
Imports talrevik.central.compression
Imports talrevik.central.generic.output
Imports talrevik.central.global.definitions
Imports talrevik.central.generic.output.Interfaces
Imports talrevik.central.trace.utility

Imports galvolin.common.ramain
Imports galvolin.stm
Imports galvolin.tvp.ui
Imports galvolin.ui

#End Region

Namespace kurzbrief.ui
Partial Public Class frmKurzbriefMandant
    Inherits System.Windows.Forms.Form

#Region "Deklaration"
    Private AdrNr        As String
    Private aktBrief     As Integer
    Private sKorrBstben  As String
    Private iGridLeer    As Integer
    Private iDrückenZahl As Integer = 0

    ''' <summary>
    ''' Created in the constructor; used there to log the construction when the window-application
    ''' debug flag is set.
    ''' </summary>
    Private oXPTrace As galvolin.common.xptrace.XPTrace
    ''' <summary>
    ''' Name of the calling instance. It stays empty when the constructor gets Nothing, so the trace
    ''' call never receives Nothing.
    ''' </summary>
    Private sAufrufer As String = String.Empty

    ''' <summary>
    ''' Can be Nothing, so every use checks it first. After a fill, SetLoeschenEnabledByCircumstance
    ''' decides whether it is enabled.
    ''' </summary>
    Private WithEvents Löschen As ToolStripButton = Nothing

    Dim sAkteLast As String = Nothing
    Dim mbOKwaereMoeglich As Boolean = False

    Friend WithEvents XpToolBar1 As XPToolBar
    Friend WithEvents XpFrame0 As XPFrame
    Friend WithEvents chkEAkte As XPCheckButton
    Friend WithEvents BKWord As XPComfo
    Friend WithEvents xpBtnTexte As XPButton
    Friend WithEvents xpTexte As XPTextBox
    Friend WithEvents cmbOrg0 As XPComfo
    Friend WithEvents xpBtnRechnung As XPButton
    Friend WithEvents AdrControl1 As galvolin.stm.ui.XPAdressNr
    Friend WithEvents txtUser As XPRtf
    Friend WithEvents cmbOrg1 As XPComfo
    Friend WithEvents XpFrame1 As XPFrame
    Friend WithEvents briefe As XPGrid
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents tmrAdresse As System.Windows.Forms.Timer
    Friend WithEvents TextTKName As BKList
    Friend WithEvents AktenCtrl As galvolin.stm.ui.XPAktenNr
#End Region

#Region "Timer"

    ''' <summary>
    ''' Runs startup work keyed on the interval. Interval 1 means first setup; interval 50 means the
    ''' file number is pushed into the file control.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim A1       As String ' übergebener Text
        Dim A2       As String
        Dim i        As Integer
        Dim Anfang   As Integer
        Dim AktenNr  As String
        Dim AktenIndex As String
        Dim aAkte As clsAkte = Nothing
        Dim akt_rou As clsAktenroutinen = Nothing
        Dim oger5 As AktenLesenMitVertrauensstellung = Nothing

        ' Any other interval leaves the tick without doing anything, so the same handler can serve
        ' both modes.
        If Timer1.Interval <> 1 And Timer1.Interval <> 50 Then Exit Sub

        Select Case Timer1.Interval

            ' Anfangseinstellungen
            ' ----------------------
            Case 1
                ' Stopping first makes the setup run once per start, even if the work below takes
                ' longer than the interval.
                Timer1.Stop()
                iGridLeer = 1

                ' Liste aktualisieren
                briefe.Rows.Clear()
                ' Lets the cleared grid repaint before the slower combo and file work below.
                System.Windows.Forms.Application.DoEvents()
                If Löschen IsNot Nothing Then Löschen.Enabled = False

                ' A letterhead number of 0 is treated as letterhead 1.
                If kbBriefKopf = 0 Then kbBriefKopf = 1

                ' For "32TV", the letterhead list runs in mode 1 and the first short text is
                ' chosen when none is selected yet.
                If StartProg = "32TV" Then
                    TextTKName.AnzeigeModus = BKList.ENUM_ANZEIGEMODUS.ENUM_ANZEIGEMODUS_BRIEFKÖPFE
                    TextTKName.Prg = 1
                    TextTKName.BeiAnzeigeBriefkoepfe = BKList.ENUM_BKMODUS.ENUM_BKMODUS_1
                    TextTKName.BriefKopfNummer = kbBriefKopf
                    If Me.cmbOrg0.Text = String.Empty Then Me.cmbOrg0.SelectedIndex = 0
                Else
                    Select Case StartProg
                        Case "WV", "AB", "GT"
                            TextTKName.AnzeigeModus = BKList.ENUM_ANZEIGEMODUS.ENUM_ANZEIGEMODUS_BRIEFKÖPFE
                            TextTKName.Prg = 1
                            ' "WV" uses mode 1 here, while "AB" and "GT" use mode 0.
                            If StartProg <> "WV" Then
                                TextTKName.BeiAnzeigeBriefkoepfe = BKList.ENUM_BKMODUS.ENUM_BKMODUS_0
                            Else
                                TextTKName.BeiAnzeigeBriefkoepfe = BKList.ENUM_BKMODUS.ENUM_BKMODUS_1
                            End If
                            TextTKName.BriefKopfNummer = kbBriefKopf
                        ' Every other program hides the letterhead list and uses the Word
                        ' letterhead combo instead. The current number is added only when the
                        ' loader returned entries and the number is positive.
                        Case Else
                            TextTKName.Visible = False
                            TextTKName.Enabled = False
                            BKWord.Visible = True
                            BKWord.Enabled = True

                            If LoadBriefKopfNr(BKWord) > 0 Then
                                If kbBriefKopf > 0 Then
                                    BKWord.Add(CStr(kbBriefKopf))
                                End If
                            End If
                            SetIndexBkWW(kbBriefKopf)
                    End Select

                    ' This runs after the Select for the same three programs, so the values that
                    ' stay in effect for them are Prg 0 and mode 1.
                    If StartProg = "WV" Or StartProg = "AB" Or StartProg = "GT" Then
                        TextTKName.AnzeigeModus = BKList.ENUM_ANZEIGEMODUS.ENUM_ANZEIGEMODUS_BRIEFKÖPFE
                        TextTKName.Prg = 0
                        TextTKName.BeiAnzeigeBriefkoepfe = BKList.ENUM_BKMODUS.ENUM_BKMODUS_1
                        TextTKName.BriefKopfNummer = kbBriefKopf
                    End If
                End If

                ' The lookup key is the lowercased short-text name or, when that is empty, "textl"
                ' followed by the text number.
                If Len(xKurzText) > 0 Then
                    A1 = LCase(xKurzText)
                Else
                    A1 = "textl" & xKurzTxtNr
                End If

                If Me.cmbOrg0.Text = String.Empty Then
                    For i = 0 To cmbOrg0.Items.Count - 1
                        ' Compares the key with the part of the item after its last tab. For an
                        ' item "Gruss A" & vbTab & "textl3", this gives "textl3". With no tab,
                        ' InStrRev returns 0 and the whole item is compared.
                        If A1 = Mid(cmbOrg0.Items(i).ToString, InStrRev(cmbOrg0.Items(i).ToString, vbTab) + 1) Then
                            cmbOrg0.SelectedIndex = i
                            Exit For
                        End If
                    Next i
                End If
                If Me.cmbOrg1.Text = String.Empty Then
                    If Len(xGrusText) > 0 Then
                        A1 = LCase(xGrusText)
                    Else
                        A1 = "texts" & xGrusTxtNr
                    End If
                    ' Index 0 is the fallback when no item matches the greeting key below.
                    cmbOrg1.SelectedIndex = 0
                    For i = 0 To ListCount(cmbOrg1) - 1
                        If A1 = Mid(cmbOrg1.Items(i).ToString, InStrRev(cmbOrg1.Items(i).ToString, vbTab) + 1) Then
                            cmbOrg1.SelectedIndex = i
                            Exit For
                        End If
                    Next i
                End If
                aktBrief = -1

                ' Liste aufrufender Programme übernehmen
                If StartProg = "WV" Or StartProg = "AB" Or StartProg = "GT" Then
                    ' Without the file, the grid stays empty and Briefe_fuellen is not called.
                    If RARuntime.Instance.RAFileExist(ttKB_name) = False Then Exit Sub

                    Dim fst As FileStream = Nothing
                    Dim sr As StreamReader = Nothing

                    Try
                        fst = New FileStream(ttKB_name, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                        sr = New StreamReader(fst)
                        A2 = sr.ReadToEnd
                    Catch ex As Exception
                    Finally
                        If sr IsNot Nothing Then
                            sr.Close()
                            sr.Dispose()
                        End If

                        If fst IsNot Nothing Then
                            fst.Close()
                            fst.Dispose()
                        End If
                    End Try

                    ' The parameter picks the reader. The first reads file data only; the second
                    ' reads with no record lock.
                    If AufParameterAktiv(20365, 0) Then
                        oger5 = New AktenLesenMitVertrauensstellung()

                        oger5.AktenLesArt = clsAktenroutinen.raEnumlleseart.keine
                        oger5.MitMeldung = True
                        oger5.NurAktendatenLesen = True
                    Else
                        akt_rou = New clsAktenroutinen
                        akt_rou.AktenDLL_KeinenDatensatzLock = True
                    End If

                    Anfang = 0
                    ' Walks the records. Only text followed by a Chr(254) counts as a record, so
                    ' anything after the last separator is ignored.
                    While True
                        i = Anfang
                        Anfang = InStr(Anfang + 1, A2, Chr(254))
                        If Anfang > Len(A2) Or Anfang <= 0 Then Exit While
                        A1 = Mid(A2, i + 1)
                        AktenNr = SepariereAktennummer(Microsoft.VisualBasic.Left(A1, InStr(A1, vbTab) - 1))

                        If Not oger5 Is Nothing Then
                            aAkte = oger5.GetAkte(AktenNr)
                        ElseIf Not akt_rou Is Nothing Then
                            aAkte = akt_rou.getakte_net(AktenNr, clsAktenroutinen.raEnumlleseart.keine, True)
                        End If

                        If InStr(A1, "*A") > 0 Then
                            AktenIndex = Microsoft.VisualBasic.Left(A1, InStr(A1, "*A") - 1)
                            AdrNr = Mid(A1, InStr(A1, "*A") + 2)
                            If InStr(AdrNr, vbTab) > 0 Then
                                AdrNr = Microsoft.VisualBasic.Left(AdrNr, InStr(AdrNr, vbTab))
                            End If
                        Else
                            AktenCtrl.Aktennummer = A1
                            AdrNr = String.Empty
                        End If

                        If Not aAkte Is Nothing Then
                            A1 = aAkte.sAktenkurzbezeichnung
                        Else
                            A1 = String.Empty
                        End If
                    End While
                    akt_rou = Nothing

                    ' For these three programs, this branch ends the tick without calling
                    ' Briefe_fuellen.
                    Exit Sub
                End If

                ' All other programs fill the grid from the file.
                Briefe_fuellen()
                Exit Sub

            Case 50
                Timer1.Interval = 0
                ' Puts the current file number into the file control and sends Enter, so the
                ' control handles it as if the user had typed it.
                FokusSetzen(AktenCtrl)
                AktenCtrl.Aktennummer = AktAktennr
                SendKeys.Send("{enter}")

            Case Else
                Exit Sub
        End Select

    End Sub

    ''' <summary>
    ''' Rebuilds the grid from the file and then runs the same follow-up steps whether or not the
    ''' file exists: the delete state, the first row, the click handler and the cleared selection.
    ''' </summary>
    Private Sub Briefe_fuellen()
        Dim A1        As String ' übergebener Text
        Dim A2        As String
        Dim i         As Integer
        Dim Anfang    As Integer
        Dim AktenNr   As String

        Dim aAkte As clsAkte = Nothing
        Dim akt_rou As clsAktenroutinen = Nothing
        Dim oger5 As AktenLesenMitVertrauensstellung = Nothing

        ' Test, ob Textdatei überhaupt existiert
        If RARuntime.Instance.RAFileExist(ttKB_name) Then

            briefe.Rows.Clear()

            If Löschen IsNot Nothing Then Löschen.Enabled = False

            ' Liste aufrufender Programme übernehmen
            Dim fst As FileStream = Nothing
            Dim sr As StreamReader = Nothing

            Try
                fst = New FileStream(ttKB_name, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                ' Code page 28591 maps each byte to the character of the same code, so the
                ' separator byte 254 reads as Chr(254).
                sr = New StreamReader(fst, System.Text.Encoding.GetEncoding(28591))
                A2 = sr.ReadToEnd
            Catch ex As Exception
                ' A read error is handled like an empty file, and the method returns right below.
                A2 = String.Empty
            Finally
                If sr IsNot Nothing Then
                    sr.Close()
                    sr.Dispose()

                End If

                If fst IsNot Nothing Then
                    fst.Close()
                    fst.Dispose()
                End If
            End Try

            If Len(A2) = 0 Then
                Exit Sub
            Else
                Anfang = 0
            End If

            ' Same choice of file reader as in the timer setup. Only one of the two objects is
            ' created.
            If AufParameterAktiv(20365, 0) Then
                oger5 = New AktenLesenMitVertrauensstellung()

                oger5.AktenLesArt = clsAktenroutinen.raEnumlleseart.keine
                oger5.MitMeldung = True
                oger5.NurAktendatenLesen = True
            Else
                akt_rou = New clsAktenroutinen
                akt_rou.AktenDLL_KeinenDatensatzLock = True
            End If

            While True
                i = Anfang
                ' i keeps the position of the previous separator and Anfang moves to the next one.
                ' The loop ends when no further Chr(254) is found.
                Anfang = InStr(Anfang + 1, A2, Chr(254))
                If Anfang <= 0 OrElse Anfang > Len(A2) Then Exit While
                ' A1 holds the text from the start of the current record to the end of the
                ' content, and the fields are read from its front.
                A1 = Mid(A2, i + 1)

                AktenNr = Microsoft.VisualBasic.Left(A1, InStr(A1, vbTab) - 1)

                If InStr(A1, "*A") > 0 Then
                    ' For "123/24*A456-2" & vbTab & "x", the file number is "123/24" and the
                    ' address part is "456-2" once it is cut at the tab.
                    AktenNr = Microsoft.VisualBasic.Left(A1, InStr(A1, "*A") - 1)
                    AdrNr = Mid(A1, InStr(A1, "*A") + 2)

                    Dim AktIndex As String = SepariereAktennummer(AktenNr)

                    If Not oger5 Is Nothing Then
                        aAkte = oger5.GetAkte(AktIndex)

                    ElseIf Not akt_rou Is Nothing Then
                        aAkte = akt_rou.getakte_net(AktIndex, clsAktenroutinen.raEnumlleseart.keine, True)

                    End If

                    If InStr(AdrNr, vbTab) > 0 Then
                        AdrNr = Microsoft.VisualBasic.Left(AdrNr, InStr(AdrNr, vbTab) - 1)
                    End If

                    If Not aAkte Is Nothing Then
                        ' The description joins the case officer, the department as two digits (5
                        ' becomes "05") and the file type, then adds a space and the short name.
                        A1 = aAkte.sAktensachbearbeiter & aAkte.lReferat.ToString("00") & aAkte.sAktenArt & " " & aAkte.sAktenkurzbezeichnung
                    Else
                        A1 = ""
                    End If
                Else
                    ' A record without "*A" is taken as a bare file number. It is set on the file
                    ' control and written as the last used file number, and its address and
                    ' description cells stay empty.
                    AktenCtrl.Aktennummer = A1
                    RARuntime.Instance.RALetzte_Aktennummer_schreiben(AktenCtrl.Aktennummer)
                    AdrNr = String.Empty
                    A1 = String.Empty
                End If

                ' Adresse füllen
                LeereAdressComfo()

                ' The correspondence letters are cleared for each record.
                sKorrBstben = String.Empty

                ' InStr returns a nonzero position that counts as True. "456-2" turns the file
                ' number into "123/24(2)" and the address into "456"; Val turns a non-numeric
                ' suffix into 0.
                If InStr(AdrNr, "-") Then
                    AktenNr = AktenNr & "(" & Val(Mid(AdrNr, InStr(AdrNr, "-") + 1)) & ")"
                    AdrNr = Microsoft.VisualBasic.Left(AdrNr, InStr(AdrNr, "-") - 1)
                End If

                ' Ergebnisse füllen
                With briefe
                    ' Adds one row per record. Column 0 gets the file number, column 1 the address
                    ' and column 2 the description.
                    .RowCount = .RowCount + 1
                    .Rows(.RowCount - 1).Cells(0).Value = Trim(AktenNr)
                    BreiteAnpassenAkte()
                    .Rows(.RowCount - 1).Cells(1).Value = Trim(AdrNr)
                    .Rows(.RowCount - 1).Cells(2).Value = A1

                End With
            End While

            ' The whole file content, not only the parsed records, goes to the check-print list.
            Me.BriefMitscheckDruckFuellen(A2)
        End If

        Me.SetLoeschenEnabledByCircumstance()

        ' Makes the first row current so the click handler below has a row to read.
        If Me.briefe.RowCount > 0 Then
            Me.briefe.CurrentCell = Me.briefe.Rows(0).Cells(0)
        End If
        If Me.briefe.CurrentRow IsNot Nothing Then Me.briefe.CurrentRow.Selected = True

        ' Runs the click handler to update the dependent controls, then clears the visible
        ' selection. aktBrief is reset to -1, as in the timer setup.
        Me.briefe_Click(briefe, EventArgs.Empty)
        Me.briefe.ClearSelection()

        aktBrief = -1
    End Sub

    ''' <summary>
    ''' Delete is enabled only when the grid has rows and IsRMMobilBox returns false.
    ''' </summary>
    Private Sub SetLoeschenEnabledByCircumstance()
        If Me.Löschen IsNot Nothing Then
            Me.Löschen.Enabled = Me.briefe.RowCount > 0 AndAlso Not IsRMMobilBox()
        End If
    End Sub

#End Region

#Region "Konstruktor"

    ''' <summary>
    ''' InitializeComponent must run first, because everything below uses the designer controls.
    ''' </summary>
    Public Sub New(Optional sAufrufInstanz As String = Nothing)
        'call the designer constructor
        InitializeComponent()

        If Not sAufrufInstanz Is Nothing Then
            sAufrufer = sAufrufInstanz
        End If

        oXPTrace = New galvolin.common.xptrace.XPTrace(Me.Name, galvolin.common.contracts.XPtraceAssemblyDebug.trace_WindowsManager)
        If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.trace_WindowApplication) Then oXPTrace.Monitor("New", sAufrufer)

        Me.BackColor = Color.White
        Me.XpFrame0.BackColor = Color.Transparent
        Me.XpFrame1.Style = XPFameStyle.Rechteckig
        ' Hides the IdRueckg toolbar button when IsRMMobilBox returns true.
        If IsRMMobilBox() Then
            Me.XpToolBar1.Button(BtnIds.IdRueckg).Visible = False
        End If

        ' Systemdefault (kein: XPButton! - trotzdem eleganter als das vb6-Ding...)
        xpBtnTexte.FlatStyle = FlatStyle.System
        xpBtnRechnung.FlatStyle = FlatStyle.Flat

        'bug 24057 upscale components
        If Me.CreateGraphics.DpiX = 144 AndAlso AufParameterAktiv(60023, 0) Then
            ' Only at 144 DPI and with the parameter set, the whole form is scaled by 1.35. The
            ' frame fonts then grow by 3.25 points and the toolbar font shrinks by 1 point.
            Dim scale0 As New SizeF(1.35, 1.35)
            Me.Scale(scale0)
            For Each c As Control In {XpFrame0, XpFrame1}
                c.Font = New Font(c.Font.Name, c.Font.Size + 3.25F, c.Font.Style)
            Next
            For Each c As Control In {XpToolBar1}
                c.Font = New Font(c.Font.Name, c.Font.Size - 1, c.Font.Style)
            Next
            briefe.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            briefe.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells
            Me.AdrControl1.Anchor = AnchorStyles.None
            xpBtnTexte.Style = XPButton.BtnStyle.Standard
            ' After scaling, the text button is placed just right of the text box, the frames are
            ' matched in width and shifted, and the combos follow the address control's width.
            xpBtnTexte.Location = New Point(xpTexte.Width + 15, xpBtnTexte.Location.Y)
            XpFrame1.Width = XpFrame0.Width
            XpFrame0.Location = New Point(XpFrame0.Location.X + 7, XpFrame0.Location.Y)
            XpFrame1.Location = New Point(XpFrame1.Location.X + 7, XpFrame1.Location.Y)
            Me.cmbOrg0.Width = Me.AdrControl1.Width + 7
            Me.cmbOrg1.Width = Me.AdrControl1.Width + 7
            Me.xpTexte.Width = Me.AdrControl1.Width - 40
            Me.txtUser.Width = Me.txtUser.Width + 15
            Me.chkEAkte.Location = New Point(Me.chkEAkte.Location.X - 7, Me.chkEAkte.Location.Y)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Polls until ButtonsBereit returns true. The timer then disables itself, so the refill and
    ''' the focus on the address control happen once per enable.
    ''' </summary>
    Private Sub tmrAdresse_Tick(sender As System.Object, e As System.EventArgs) Handles tmrAdresse.Tick
        If ButtonsBereit() Then
            Me.tmrAdresse.Enabled = False
            Briefe_fuellen()
            FokusSetzen(Me.AdrControl1)
        End If
    End Sub

    ''' <summary>
    ''' Enter in an empty field moves focus to the next control, and Handled keeps the Enter out of
    ''' the text.
    ''' </summary>
    Private Sub txtUser_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtUser.KeyPress
        If e.KeyChar = vbCr AndAlso Len(txtUser.Text) = 0 Then
            API_SendKeysTab()
            e.Handled = True
        End If
    End Sub

End Class
End Namespace
