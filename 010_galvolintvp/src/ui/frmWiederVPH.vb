' Collects the parts of an automatic WV placeholder and shows the assembled string in lblVorschau,
' which callers read through Platzhalter after OK. sKopf holds the head "<WVauto-<rhythm>-",
' txtZeitraum the period count, and sRest the unit letter, reason number, optional clerk code and
' closing ">". GetPreviewText joins them in that order. Load fills the rhythm, unit and clerk
' lists, and WVGründeEinlesen fills the reasons and enables OK. The combo SelectedIndexChanged
' handlers added in New and the checkbox rebuild sRest through XPCombo_Click. In touch mode, New,
' Layout and SizeChanged keep the form maximised and re-space its controls.
Imports System.Windows.Forms
Imports galvolin.common.xptrace
Imports galvolin.common.ramain
Imports galvolin.common.contracts

Namespace ui
Public Class frmWiederVPH
    'wv(rhythmus[0]?zeitraum[1,2]?grund[30,60,90 Tg.]-9[S]-101[WVnr]>)
    Private bUnloadMe As Boolean = False
    ''' <summary>
    ''' sKopf is the head built by GetHead; sRest starts as "t-1-&gt;" and XPCombo_Click rewrites it
    ''' piece by piece, e.g. to "t-30-AB&gt;".
    ''' </summary>
    Private sKopf, sRest As String
    Private sAufrufer As String = String.Empty
    Private sRemWLL As String = String.Empty
    Private sAktNr As String = String.Empty
    Private oXPTrace As XPTrace
    ''' <summary>
    ''' Touch layout state: -1 means no touch handling, 0 means the first maximised layout (with
    ''' font enlargement) is still due, a positive value is the form height after that layout, and
    ''' -2 (set by SizeChanged) makes Layout exit on every later call.
    ''' </summary>
    Private miLayoutChanged As Integer = -1
    ''' <summary>
    ''' The assembled placeholder, e.g. "&lt;WVauto-e-1t-30-AB&gt;" for a one-off entry, period 1,
    ''' reason 30 and clerk AB.
    ''' </summary>
    Public ReadOnly Property Platzhalter() As String
        Get
            Return lblVorschau.Text
        End Get
    End Property

    ''' <summary>
    ''' Detaches the handlers attached in New; delegates made from the same method and instance
    ''' compare equal, so these new EventHandler objects match the attached ones.
    ''' </summary>
    Private Sub frmWiederVPH_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing


        RemoveHandler XpCombo0.SelectedIndexChanged, New EventHandler(AddressOf XPCombo_Click)
        RemoveHandler XpCombo1.SelectedIndexChanged, New EventHandler(AddressOf XPCombo_Click)
        RemoveHandler XpCombo2.SelectedIndexChanged, New EventHandler(AddressOf XPCombo_Click)
        RemoveHandler XpCombo3.SelectedIndexChanged, New EventHandler(AddressOf XPCombo_Click)
    End Sub


    ''' <summary>
    ''' Enter acts as OK only while the OK button is enabled, i.e. after WVGründeEinlesen has loaded
    ''' the reasons; all other keys go to RAclsRAKeys.
    ''' </summary>
    Private Sub frmWiederVPH_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown


        If e.KeyCode = Keys.Return Or e.KeyCode = Keys.Enter Then
            If XpsAbschluss1.Button(galvolin.ui.XPSAbschluss.btnIds.idOK).Enabled Then
                XpsAbschluss1.Button(galvolin.ui.XPSAbschluss.btnIds.idOK).Focus()
                Call XpsAbschluss1_ButtonOKClick(sender, New EventArgs)
                e.Handled = True
                Exit Sub
            End If
        Else
            Dim oKey As New RAclsRAKeys

            Call oKey.RA_Keys(True, e, "32WORD")
        End If


    End Sub
    ''' <summary>
    ''' Normalises the period: non-numeric input or zero ("0", "00") becomes "1", and one leading
    ''' zero is dropped ("05" becomes "5"). With KeyPress limiting input to two digits, the period
    ''' ends up in 1..99 before the preview is rebuilt.
    ''' </summary>
    Private Sub txtZeitraum_LostFocus() Handles txtZeitraum.LostFocus
        If Not IsNumeric(txtZeitraum.Text) OrElse Val(txtZeitraum.Text) = 0 Then
            txtZeitraum.Text = "1"
        ElseIf txtZeitraum.Text.StartsWith("0") Then
            txtZeitraum.Text = Mid(txtZeitraum.Text, 2)
        End If
        lblVorschau.Text = Me.GetPreviewText


        ' Switches the unit names between singular and plural so they read correctly after the
        ' count; only the first letter feeds sRest, and it is the same in both forms.
        Dim i As Integer
        If Val(txtZeitraum.Text) > 1 Then
            ' Already plural, so appending again would produce "Tagee"; index 1 gets "n" (Woche ->
            ' Wochen), every other entry gets "e" (Tag -> Tage, Jahr -> Jahre).
            If CType(XpCombo1.Items(0), galvolin.ui.XPComfoItem).Text = "Tage" Then Exit Sub
            For i = 0 To XpCombo1.ListCount - 1
                If i <> 1 Then
                    CType(XpCombo1.Items(i), galvolin.ui.XPComfoItem).Text = XpCombo1.List(i).ToString & "e"
                Else
                    CType(XpCombo1.Items(i), galvolin.ui.XPComfoItem).Text = XpCombo1.List(i).ToString & "n"
                End If
            Next
        Else
            ' Plural names are turned back by dropping their last character, which undoes exactly
            ' the one suffix added above.
            If XpCombo1.List(0).ToString <> "Tag" Then
                For i = 0 To XpCombo1.ListCount - 1
                    XpCombo1.Items(i) = Strings.Left(XpCombo1.List(i).ToString, Len(XpCombo1.List(i)) - 1)
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Filters the period field: Enter is swallowed here because the form's KeyDown handles it,
    ''' Escape and Backspace pass, and otherwise only digits are accepted.
    ''' </summary>
    Private Sub txtZeitraum_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtZeitraum.KeyPress
        Dim zeich As Char
        zeich = e.KeyChar

        If (zeich = Convert.ToChar(13)) Or (zeich = Convert.ToChar(Keys.Return)) Then 'RETURN =ENTER
            e.Handled = True
            Exit Sub
        End If
        If (zeich = Convert.ToChar(27)) Or (zeich = Convert.ToChar(Keys.Back)) Then 'ESC und Backspace
        ElseIf (zeich = Convert.ToChar(Keys.Left)) Or (zeich = Convert.ToChar(Keys.Right)) Or (zeich = Convert.ToChar(Keys.End)) Then
        Else

            If (zeich < Convert.ToChar("0")) Or (zeich > Convert.ToChar("9")) Then ' Ziffern
                e.Handled = True
                Exit Sub
            End If
            ' A third digit is refused unless some text is selected and will be replaced, which
            ' caps the period at two digits.
            If Len(txtZeitraum.Text) = 2 And txtZeitraum.SelectionLength = 0 Then
                e.Handled = True

            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs only in touch mode and only while maximised. The first pass enlarges fonts, narrows the
    ''' combos by 43 and lifts the preview by 15. Every pass then puts the inputs at x = 130 and
    ''' spaces them vertically in halves.
    ''' </summary>
    Private Sub frmWiederVPH_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        If miLayoutChanged < 0 Then Exit Sub

        Try
            If Me.WindowState = FormWindowState.Maximized Then

                Dim grenze As Integer = 130
                Dim verkleinerung As Integer = 43
                If miLayoutChanged = 0 Then
                    SchriftGroesser(Label1)
                    SchriftGroesser(Label2)
                    SchriftGroesser(Label3)
                    SchriftGroesser(Label4)
                    SchriftGroesser(Label5)
                    SchriftGroesser(lblVorschau)

                    SchriftGroesser(chkAktensachbearbeiter)
                    XpCombo0.Width -= verkleinerung
                    XpCombo1.Width -= verkleinerung
                    XpCombo2.Width -= verkleinerung
                    XpCombo3.Width -= verkleinerung
                    SchriftGroesser(XpCombo0)
                    SchriftGroesser(XpCombo1)
                    SchriftGroesser(XpCombo2)
                    SchriftGroesser(XpCombo3)
                    SchriftGroesser(txtZeitraum)
                    txtZeitraum.Height = XpCombo0.Height

                    lblVorschau.Location = New Point(lblVorschau.Location.X, lblVorschau.Location.Y - 15)
                    Label5.Location = New Point(Label5.Location.X, lblVorschau.Location.Y)
                End If

                ' The gaps are measured before anything moves, so the checkbox keeps its offset
                ' below XpCombo3 and XpCombo1 its horizontal offset from txtZeitraum.
                Dim ursprungsX As Integer = Label3.Location.X
                Dim gap As Integer = chkAktensachbearbeiter.Location.Y - XpCombo3.Location.Y
                Dim gapX As Integer = XpCombo1.Location.X - txtZeitraum.Location.X
                Dim gapY As Integer = lblVorschau.Location.Y - XpCombo0.Location.Y

                XpCombo0.Location = New Point(grenze, XpCombo0.Location.Y)
                If gapY > 0 Then
                    ' Example: XpCombo0 at Y 40 and preview at Y 200 give gapY 160, so XpCombo2
                    ' goes to 120, XpCombo3 below to 160, and txtZeitraum/XpCombo1 to 80. XpCombo2
                    ' must be placed first because both later steps measure from it.
                    XpCombo2.Location = New Point(grenze, CInt(gapY / 2) + XpCombo0.Location.Y)
                    Label3.Location = New Point(ursprungsX, XpCombo2.Location.Y + 3)
                End If
                gapY = lblVorschau.Location.Y - XpCombo2.Location.Y
                If gapY > 0 Then
                    XpCombo3.Location = New Point(grenze, CInt(gapY / 2) + XpCombo2.Location.Y)
                    Label4.Location = New Point(ursprungsX, XpCombo3.Location.Y + 3)
                    chkAktensachbearbeiter.Location = New Point(grenze, XpCombo3.Location.Y + gap + 3)
                End If
                gapY = XpCombo2.Location.Y - XpCombo0.Location.Y
                If gapY > 0 Then
                    txtZeitraum.Location = New Point(grenze, CInt(gapY / 2) + XpCombo0.Location.Y)
                    XpCombo1.Location = New Point(grenze + gapX, txtZeitraum.Location.Y)
                    Label2.Location = New Point(ursprungsX, XpCombo1.Location.Y + 3)
                End If
                lblVorschau.Location = New Point(grenze, lblVorschau.Location.Y)

                ' A positive value records that the font step is done, so later Layout events only
                ' reposition.
                miLayoutChanged = Me.Height
            End If

        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Fehler) Then
                oXPTrace.Monitor("frmWiederVPH", "Layout", ex.Message)
            End If
            MsgBox("frmWiederVPH_Layout ERROR:" & vbCr & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the initial state. The preview, OK button and reasons combo stay off until
    ''' WVGründeEinlesen succeeds. SuspendLayout/ResumeLayout bracket the work only in touch mode.
    ''' </summary>
    Private Sub frmWiederVPH_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If miLayoutChanged <> -1 Then
            Me.SuspendLayout()
        End If
        ' The icon choice depends on parameter 60023 together with a 144 DPI screen, the same test
        ' New uses for scaling.
        Me.Icon = Helper.GetActualIconWord(Not (Helper.AufParameterAktiv(60023, 0) AndAlso Me.CreateGraphics().DpiX = 144.0F))

        lblVorschau.Visible = False
        lblVorschau.Text = String.Empty
        XpsAbschluss1.ButtonOKEnabled = False
        XpCombo2.Visible = False
        LeseRhythmus()

        LeseZeitraum()
        ' Initial rest: unit letter "t" for the first unit, placeholder reason "1" and the closing
        ' ">"; XPCombo_Click overwrites each part later.
        sRest = "t-1->"

        ' "e" is the first letter of the first rhythm entry, matching the code XPCombo_Click
        ' derives from the rhythm text.
        sKopf = GetHead("e")

        Dim iRet As Integer
        Dim sSBzuDokument As String = GetSBzumDokument()
        ' sSBzuDokument goes in as the document's clerk code and comes back as that clerk's list
        ' index in text form, or empty when none matched.
        iRet = SachbearbeiterEinlesen(XpCombo3, sSBzuDokument)
        If iRet <> 0 Then
            MsgBox("Fehler (Nr." & iRet.ToString & ") beim Einlesen der " & "WV-Sachbearbeiter!", MsgBoxStyle.Exclamation, "SELVOLIO Datenschnittstelle")
            bUnloadMe = True
        Else
            ' Val of an empty string is 0, so an unmatched clerk selects the first entry.
            If XpCombo3.ListCount <> 0 Then XpCombo3.SelectedIndex = CInt(Val(sSBzuDokument))

            If XpCombo0.ListCount <> 0 Then XpCombo0.SelectedIndex = 0
            If XpCombo1.ListCount <> 0 Then XpCombo1.SelectedIndex = 0
            txtZeitraum.Text = "1"
        End If
        XpsAbschluss1.BackColor = Color.White
        XpToolBar1.BackColor = Color.White
        Me.BackColor = Color.White

        ' Without parameter 60023 the frame is placed at y 26 and shortened by 3; with it at 144
        ' DPI, New has already moved it to y 40.
        If Not Helper.AufParameterAktiv(60023, 0) Then
            XpFrame1.Location = New Point(0, 26)
            XpFrame1.Height -= 3
        End If
        XpFrame1.Style = galvolin.ui.XPFameStyle.Abgerundet

        txtZeitraum.BorderStyle = Windows.Forms.BorderStyle.FixedSingle
        XpCombo0.FilterType = galvolin.ui.ComfoBoxFilterType.FirstColumn
        XpCombo1.FilterType = galvolin.ui.ComfoBoxFilterType.FirstColumn
        XpCombo2.FilterType = galvolin.ui.ComfoBoxFilterType.FirstColumn
        XpCombo3.FilterType = galvolin.ui.ComfoBoxFilterType.FirstColumn
        ' Normalises the rhythm combo the same way as when it loses focus.
        Call XPCombo_LostFocus(XpCombo0, System.EventArgs.Empty)

        Me.WVGründeEinlesen()

        If miLayoutChanged <> -1 Then
            Me.ResumeLayout()
        End If
    End Sub

    ''' <summary>
    ''' Brings the dialog forward and reruns the clerk step now that all lists are filled. Repeating
    ''' it is harmless because XPCombo_Click strips any earlier clerk suffix before appending a new
    ''' one.
    ''' </summary>
    Private Sub frmWiederVPH_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        Try
            Me.BringToFront()
            Me.Activate()
            Me.Focus()

            XPCombo_Click(XpCombo3, EventArgs.Empty)
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Fehler) Then
                oXPTrace.Monitor("frmWiederVPH", "Shown", ex.Message)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' In touch mode any restore or resize is reverted by maximising again. Once the touch layout
    ''' has run, -2 stops Layout from moving the controls a second time.
    ''' </summary>
    Private Sub frmWiederVPH_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        If miLayoutChanged <> -1 Then
            If WindowState <> FormWindowState.Maximized Then
                If miLayoutChanged > 0 Then miLayoutChanged = -2
                MaximiereForm()
            End If
        End If

    End Sub
    ''' <summary>
    ''' Maximises to the working area of the form's current screen. MinimumSize takes the maximised
    ''' size, so the window cannot be dragged smaller.
    ''' </summary>
    Private Sub MaximiereForm()
        Me.MaximizedBounds = System.Windows.Forms.Screen.GetWorkingArea(Me)
        Me.WindowState = FormWindowState.Maximized
        Me.MinimumSize = Me.Size
    End Sub
    ''' <summary>
    ''' Seven entries (VB bounds are inclusive, 0..6); XPCombo_Click uses the first letter of the
    ''' chosen one (e, t, w, m, v, h, j) as the rhythm code.
    ''' </summary>
    Protected Overridable Sub LeseRhythmus()
        Const RHYTHMEN As Integer = 6
        Dim Rhythmus(RHYTHMEN) As String
        Rhythmus(0) = "einmalig"
        Rhythmus(1) = "täglich"
        Rhythmus(2) = "wöchentlich"
        Rhythmus(3) = "monatlich"
        Rhythmus(4) = "vierteljährlich"
        Rhythmus(5) = "halbjährlich"
        Rhythmus(6) = "jährlich"
        XpCombo0.Add(Rhythmus)
    End Sub

    ''' <summary>
    ''' The lower-cased first letter of the chosen unit (t, w, m, v, j) becomes the first character
    ''' of sRest.
    ''' </summary>
    Protected Overridable Sub LeseZeitraum()
        Dim Zeitraum(4) As String
        Zeitraum(0) = "Tag"
        Zeitraum(1) = "Woche"
        Zeitraum(2) = "Monat"
        Zeitraum(3) = "Vierteljahr"
        Zeitraum(4) = "Jahr"
        XpCombo1.Add(Zeitraum)
    End Sub

    ''' <summary>
    ''' Finds the clerk code for the document. If the remark contains "#W#", the text after the
    ''' first marker is used, e.g. "abc#W#12" gives "12". RTF escapes are converted first if a
    ''' backslash is present. Otherwise the clerk is looked up on the file numbered sAktNr, but only
    ''' if that file's number is non-zero. Errors are traced and yield an empty string.
    ''' </summary>
    Protected Overridable Function GetSBzumDokument() As String
        GetSBzumDokument = String.Empty
        Dim temp As String
        Try
            temp = sRemWLL
            If InStr(temp, "#W#") > 0 Then
                If InStr(temp, "\") > 0 Then
                    temp = RTFcodeWandeln(temp) ' ":\'e4
                End If
                GetSBzumDokument = Split(temp, "#W#")(1)
                Exit Function
            Else
                Dim aktennr As String = sAktNr
                If Len(aktennr) <> 0 Then
                    Dim AKInstance As New yAKTE
                    AKInstance.AktenID = aktennr
                    If Val(AKInstance.AktenNummer) <> 0 Then
                        GetSBzumDokument = AKInstance.Sachbearbeiter2stell
                    End If
                    AKInstance = Nothing
                End If
            End If

        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Fehler) Then
                oXPTrace.Monitor("GetSBzumDokument", "Fehler", ex.Message)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Always strips braces. If "\'" escapes remain, the listed umlaut and ß escapes are replaced.
    ''' An early exit returns the brace-free text via the function-name variable, while an exception
    ''' returns the unchanged input held in sText.
    ''' </summary>
    Private Function RTFcodeWandeln(ByVal vsRTFtext As String) As String
        Dim sText As String = vsRTFtext
        Try
            RTFcodeWandeln = vsRTFtext
            RTFcodeWandeln = Replace(RTFcodeWandeln, "{", "")
            RTFcodeWandeln = Replace(RTFcodeWandeln, "}", "")
            If InStr(RTFcodeWandeln, "\'") = 0 Then Exit Function
            RTFcodeWandeln = Replace(RTFcodeWandeln, "\'e4", "ä")
            RTFcodeWandeln = Replace(RTFcodeWandeln, "\'f6", "ö")
            RTFcodeWandeln = Replace(RTFcodeWandeln, "\'fc", "ü")

            RTFcodeWandeln = Replace(RTFcodeWandeln, "\'c4", "Ä")
            RTFcodeWandeln = Replace(RTFcodeWandeln, "\'d6", "Ö")
            RTFcodeWandeln = Replace(RTFcodeWandeln, "\'dc", "Ü")
            RTFcodeWandeln = Replace(RTFcodeWandeln, "\'df", "ß")
            sText = RTFcodeWandeln
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Fehler) Then
                oXPTrace.Monitor("RTFcodeWandeln", "Fehler", ex.Message)
            End If
        End Try
        Return sText
    End Function

    ''' <summary>
    ''' Reads the fixed-width file sbtermin.txt from the data path's "standard" folder. Every line
    ''' with a non-blank two-character code at positions 39-40 becomes the entry "code name phone"
    ''' (name from the first 12 characters, phone 24 characters from position 13). Returns 0, or
    ''' Err.Number when anything throws, e.g. when a coded line is shorter than 12 characters.
    ''' </summary>
    Protected Overridable Function SachbearbeiterEinlesen(ByVal Combo1 As galvolin.ui.XPComfo, ByRef sSBzuDokument As String) As Integer
        Const POS_SB As Integer = 38
        Const LEN_NACHNAME As Integer = 12
        Const POS_TELEFON As Integer = 12
        Const LEN_TELEFON As Integer = 24
        Dim iRetrc As Integer = 0
        Dim sSBcode As String
        Dim sDateiname As String
        Dim i_termin As Integer = 0

        Dim fs As IO.FileStream = Nothing
        Dim sr As IO.StreamReader = Nothing
        Dim sLine As String
        Dim bSBgefunden As Boolean
        Try
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Ablauf) Then
                oXPTrace.Monitor("SbEinlesen", sSBzuDokument)
            End If
            ' An empty code counts as already found, so no matching is done and the empty value is
            ' kept.
            bSBgefunden = sSBzuDokument.Length = 0
            ' The document code is compared with one character at position 38, or with two
            ' characters from position 37 when RADat(134) contains "S".
            If RARuntime.Instance.RADat(134).Contains("S") Then i_termin = 1

            sDateiname = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath) _
                & "standard" & System.IO.Path.DirectorySeparatorChar & "sbtermin.txt"

            fs = New System.IO.FileStream(sDateiname, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            sr = New System.IO.StreamReader(fs)
            While Not sr.EndOfStream
                sLine = sr.ReadLine
                sLine = RARuntime.Instance.RAToAnsi(sLine)
                sSBcode = Mid(sLine, POS_SB + 1, 2)


                If sSBcode.Trim.Length > 0 Then
                    Combo1.Add(sSBcode & Space(1) & sLine.Substring(0, LEN_NACHNAME) & Space(1) & Mid(sLine, POS_TELEFON + 1, LEN_TELEFON))
                    If Not bSBgefunden Then
                        ' Im Dokument gespeicherter Sachbearbeiter
                        Dim sDocSB As String = Trim(Mid(sLine, POS_SB - i_termin, i_termin + 1))
                        If sSBzuDokument = sDocSB Then
                            ' The entry just added is the last one, so its index is ListCount - 1;
                            ' this replaces the code in the ByRef argument.
                            sSBzuDokument = (ListCount(Combo1) - 1).ToString
                            bSBgefunden = True
                        End If
                    End If
                End If
            End While

            If Not bSBgefunden Then
                sSBzuDokument = String.Empty
            End If

        Catch
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Fehler) Then
                oXPTrace.Monitor("SB_Einlesen", "Fehler #" & Err.Number.ToString)
            End If
            iRetrc = Err.Number
        Finally
            If Not sr Is Nothing Then
                sr.Close()
                sr.Dispose()
            End If
            If Not fs Is Nothing Then
                fs.Close()
                fs.Dispose()
            End If
        End Try

        If oXPTrace.RADebugFlag(XPtraceSysDebug.Detail) Then
            oXPTrace.Monitor("SbEinlesen", "index = " & sSBzuDokument)
        End If
        Return iRetrc
    End Function

    ''' <summary>
    ''' Stores the document remark and file number used by GetSBzumDokument. At 144 DPI with
    ''' parameter 60023 it scales the form by 1.35 and adds 3 points to the listed controls' fonts.
    ''' It also wires the combo handlers and help, and enters touch mode when parameter 20770 and
    ''' touch are both active.
    ''' </summary>
    Public Sub New(ByVal sDokVarAnmerkungWLL As String, ByVal sDokVarAktennummer As String, Optional ByVal sAufrufInstanz As String = Nothing)

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()
        If Helper.AufParameterAktiv(60023, 0) Then

            If Me.CreateGraphics().DpiX = 144.0F Then
                Dim factor As New SizeF(1.35F, 1.35F)
                Me.Scale(factor)
                Dim cscales() As Control = New Control() {XpCombo0, XpCombo1, XpCombo2, XpCombo3, txtZeitraum, Label1,
                                                          Label2, Label3, Label4, Label5, chkAktensachbearbeiter, lblVorschau}
                For Each c As Control In cscales
                    c.Font = New Font(c.Font.Name, c.Font.Size + 3.0F, c.Font.Style)
                Next
                XpFrame1.Location = New Point(0, 40)
            End If
        End If
        ' Fügen Sie Initialisierungen nach dem Aufruf InitializeComponent() hinzu.

        'xptrace lt. Global Definitions
        If sAufrufInstanz IsNot Nothing Then sAufrufer = sAufrufInstanz
        sAktNr = sDokVarAktennummer
        sRemWLL = sDokVarAnmerkungWLL
        oXPTrace = New XPTrace(Me.Name, XPtraceAssemblyDebug.Textverarbeitung)
        If oXPTrace IsNot Nothing Then
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Ablauf) Then
                oXPTrace.Monitor("New", sAufrufer, sDokVarAnmerkungWLL, sDokVarAktennummer)
            End If
        End If

        AddHandler Me.XpCombo0.SelectedIndexChanged, New EventHandler(AddressOf XPCombo_Click)
        AddHandler Me.XpCombo1.SelectedIndexChanged, New EventHandler(AddressOf XPCombo_Click)
        AddHandler Me.XpCombo2.SelectedIndexChanged, New EventHandler(AddressOf XPCombo_Click)
        AddHandler Me.XpCombo3.SelectedIndexChanged, New EventHandler(AddressOf XPCombo_Click)

        With RaHelpProvider1
            .HelpNamespace = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sHelpPath) & "hd-wnprn.chm"
            .SetHelpNavigator(Me, HelpNavigator.TopicId)
            .SetHelpKeyword(Me, "4000")
            .SetShowHelp(Me, True)
            If Helper.AufParameterAktiv(20770, 0) AndAlso Helper.IsTouchWanted() Then
                miLayoutChanged = 0
                ' Maximising here happens before Load; with miLayoutChanged at 0, the first
                ' maximised Layout performs the font enlargement.
                MaximiereForm()
            Else
                miLayoutChanged = -1
            End If
        End With
    End Sub
    ''' <summary>
    ''' Rebuilds the part of the placeholder tied to the combo that changed, then always re-applies
    ''' the reason from XpCombo2 and refreshes the preview. Only senders whose exact type is XPComfo
    ''' are handled.
    ''' </summary>
    Private Sub XPCombo_Click(sender As Object, e As EventArgs)
        If sender.GetType Is GetType(galvolin.ui.XPComfo) Then
            Select Case CType(sender, galvolin.ui.XPComfo).Name.ToLower
                Case "xpcombo0"
                    sKopf = GetHead(XpCombo0.Text.Substring(0, 1))
                Case "xpcombo1"
                    ' Replaces just the first character of sRest with the unit letter, e.g.
                    ' "Monat" turns "t-30->" into "m-30->".
                    sRest = XpCombo1.Text.Substring(0, 1).ToLower & Mid(sRest, 2)
                Case "xpcombo3"
                    ' Drops any clerk part: "t-30-AB>" splits into three pieces and is cut back to
                    ' "t-30". With the checkbox set, ">" is appended without a code; otherwise any
                    ' trailing ">" is removed and "-<first two chars of clerk>>" is appended.
                    Dim sa() As String = Split(sRest, "-")
                    If sa.Length = 3 Then ReDim Preserve sa(1)
                    sRest = Join(sa, "-")
                    If chkAktensachbearbeiter.Checked Then
                        sRest += ">"
                    Else
                        If sRest.EndsWith(">") Then sRest = sRest.Substring(0, sRest.Length - 1)

                        sRest += "-" & XpCombo3.Text.Substring(0, 2).Trim & ">"
                    End If
            End Select
            ' A reason like "30. Text" contributes only the number before the first dot. sRest
            ' keeps its first two characters (unit letter and "-") and, without the checkbox,
            ' everything from the last "-", so "t-1->" becomes "t-30->".
            If InStr(XpCombo2.Text, ".") <> 0 Then
                If Not chkAktensachbearbeiter.Checked Then
                    sRest = sRest.Substring(0, 2) & Strings.Left(XpCombo2.Text, InStr(XpCombo2.Text, ".") - 1) & Mid(sRest, InStrRev(sRest, "-"))
                Else
                    sRest = sRest.Substring(0, 2) & Strings.Left(XpCombo2.Text, InStr(XpCombo2.Text, ".") - 1) & ">"

                End If
            ElseIf Not sRest Is Nothing AndAlso sRest.Length > 1 Then
                ' Reason text without a dot is inserted as typed.
                sRest = sRest.Substring(0, 2) & XpCombo2.Text & Mid(sRest, InStrRev(sRest, "-"))
            End If

            lblVorschau.Text = GetPreviewText()

        End If
    End Sub
    ''' <summary>
    ''' Lets the user type a rhythm number instead of picking an entry: a value from 1 to 99 (e.g.
    ''' "14") becomes the rhythm code, giving "&lt;WVauto-14-". Anything else resets the combo to
    ''' its first entry.
    ''' </summary>
    Private Sub XPCombo_LostFocus(sender As Object, e As EventArgs) Handles XpCombo0.LostFocus
        If XpCombo0.SelectedIndex = -1 Then
            If Val(XpCombo0.Text) > 0 And Val(XpCombo0.Text) < 100 Then
                sKopf = GetHead(Val(XpCombo0.Text).ToString.Trim)
                lblVorschau.Text = GetPreviewText()
            Else
                XpCombo0.SelectedIndex = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Must run on the UI thread, so calls from elsewhere are re-invoked through the oSub delegate.
    ''' It closes the form if the clerk list failed, or if the reason reader returns 0 (error or
    ''' empty source). Otherwise it unlocks the inputs and selects the first reason.
    ''' </summary>
    Protected Overridable Sub WVGründeEinlesen()
        If Me.InvokeRequired Then
            Dim d As New oSub(AddressOf WVGründeEinlesen)
            Me.Invoke(d, Nothing)

        Else
            If bUnloadMe Then
                Me.Close()
                Exit Sub
            End If
            XpsAbschluss1.StatusText = "Lese WV-Gründe..."
            Dim iRet As Integer = WVgruendeEinlesenNEU(XpCombo2)
            XpsAbschluss1.StatusText = String.Empty
            If iRet = 0 Then
                Call Helper.ZeigeRAMsgBox("Einlesen der WV-Gründe fehlgeschlagen!", True, "SELVOLIO Datenschnittstelle")
                Me.Close()
                Return
            End If
            Me.Enabled = True
            lblVorschau.Visible = True
            XpCombo2.Visible = True
            XpsAbschluss1.ButtonOKEnabled = True
            If XpCombo2.Items.Count <> 0 Then XpCombo2.SelectedIndex = 0
            lblVorschau.Text = Me.GetPreviewText
            XpCombo0.Focus()
        End If
    End Sub


    Private Function GetHead(ByVal sRhythm As String) As String
        GetHead = "<WVauto-" & sRhythm & "-"
    End Function

    Private Function GetPreviewText() As String
        GetPreviewText = sKopf & txtZeitraum.Text & sRest
    End Function

    ''' <summary>
    ''' Loads the reasons into Combo1 as "number. text". Entries with empty text and the
    ''' single-character markers "+", "╚" and "È" are skipped. Numbers above 99 are counted and left
    ''' out. The return value is the total number of reasons read, not the number added, and 0 on
    ''' any exception.
    ''' </summary>
    Protected Overridable Function WVgruendeEinlesenNEU(ByRef Combo1 As galvolin.ui.XPComfo) As Integer
        Dim iRetRc As Integer = 0
        Dim coll As galvolin.stm.colwvgruende = Nothing
        Try
            coll = New galvolin.stm.colwvgruende()
            Dim sgrund As String
            Dim bApplyFilter As Boolean = True
            ' With bApplyFilter True the collection's read flag is set to False before
            ' DatenEinlesen.
            coll.bWVGrundEinlesen = Not bApplyFilter
            coll.DatenEinlesen()

            Dim filtered As Integer = 0
            If coll.Count > 0 Then
                For Each voWVGrund As galvolin.stm.clsWVGrund In coll

                    ' Chr(0) padding is removed before testing for empty text.
                    sgrund = Replace(voWVGrund.sWVGrundText, Chr(0), String.Empty)
                    If Len(sgrund) = 0 Then
                        Continue For
                    End If
                    If Len(sgrund) > 1 OrElse (sgrund <> "+" And sgrund <> "╚" And sgrund <> "È") Then 'RA-diply ist 'El  Leerzeichen
                        If bApplyFilter AndAlso voWVGrund.lWVNummer > 99 Then
                            filtered += 1
                        Else
                            Combo1.Items.Add(voWVGrund.lWVNummer.ToString & ". " & voWVGrund.sWVGrundText)
                        End If


                    End If
                Next
                If filtered > 0 AndAlso oXPTrace.RADebugFlag(XPtraceSysDebug.Fehler) Then
                    oXPTrace.Monitor("WVgruendeReadNEU", filtered.ToString & " filtered")
                End If
                iRetRc = coll.Count
            End If 'coll.Count
        Catch ex As Exception
            iRetRc = 0
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Fehler) Then
                oXPTrace.Monitor("WVgruende", "EinlesenNEU", ex.Message)
            End If
        End Try
        coll = Nothing
        Return iRetRc
    End Function

    ''' <summary>
    ''' Setting DialogResult ends a modal ShowDialog; on OK the caller reads Platzhalter.
    ''' </summary>
    Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
        Me.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' When checked, the file's clerk replaces an explicit one, so the clerk combo is disabled and
    ''' the clerk step reruns to write "&gt;" without a code.
    ''' </summary>
    Private Sub chkAktensachbearbeiter_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAktensachbearbeiter.CheckedChanged
        XpCombo3.Enabled = Not chkAktensachbearbeiter.Checked
        Call XPCombo_Click(XpCombo3, EventArgs.Empty)
    End Sub


    ''' <summary>
    ''' Both Show overloads are replaced by protected ones that only forward to the base form.
    ''' </summary>
    Protected Overridable Shadows Sub Show(ByVal owner As System.Windows.Forms.IWin32Window)

        MyBase.Show(owner)

    End Sub


    Protected Overridable Shadows Sub Show()

        MyBase.Show()

    End Sub

    ''' <summary>
    ''' Sends F1 so the help provider set up in New opens topic 4000 of its help file.
    ''' </summary>
    Private Sub XpToolBar1_ButtonHilfeClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XpToolBar1.ButtonHilfeClick
        'Hilfefunktion ansprechen
        SendKeys.Send("{F1}")
    End Sub

    ''' <summary>
    ''' Forwards Ctrl+Alt+F1 to RAclsRAKeys, but only when Helper.HauptmenueGestartet is true.
    ''' </summary>
    Private Sub XpToolBar1_ButtonInfoClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XpToolBar1.ButtonInfoClick
        If Helper.HauptmenueGestartet Then
            Dim oRAkeys As New RAclsRAKeys
            Call oRAkeys.RA_Keys(False, New KeyEventArgs(Keys.F1 Or Keys.Control Or Keys.Alt), "32word")
        End If
    End Sub

    ''' <summary>
    ''' A combo left with no selected entry after validation falls back to its first entry.
    ''' </summary>
    Private Sub XpCombo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpCombo0.Validated, XpCombo1.Validated, XpCombo2.Validated, XpCombo3.Validated
        Dim vText As galvolin.ui.XPComfo = CType(sender, galvolin.ui.XPComfo)
        If vText.SelectedIndex = -1 Then vText.SelectedIndex = 0
    End Sub
    ''' <summary>
    ''' Sets size 14 in the control's current font family; the Font constructor used gives regular
    ''' style, so bold or italic is dropped.
    ''' </summary>
    Private Sub SchriftGroesser(oCtrl As Control)
        Try
            Dim myFont As Font = oCtrl.Font
            oCtrl.Font = New Font(myFont.FontFamily, 14)
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Fehler) Then
                oXPTrace.Monitor("SchriftGroesser", oCtrl.Name, ex.Message)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Parameterless delegate used by WVGründeEinlesen to re-invoke itself on the UI thread.
    ''' </summary>
    Private Delegate Sub oSub()
End Class
End Namespace
