Option Strict Off
Option Explicit On

Namespace kurzbrief
''' <summary>
''' Prepares a short letter for the client variant and either shows the frmKurzbriefMandant window
''' or prints straight away. It mirrors Kurzbriefe_erstellen, except that it does not strip ProgName
''' at a comma.
''' </summary>
Public Class KurzbriefeMandant_erstellen
    Implements IDisposable

    Private sAufrufer As String = String.Empty
    Private oXPTrace As galvolin.common.xptrace.XPTrace

    Public AnzAusDr As Integer
    Public Briefkopf_nr As Integer
    Public FontName As String
    Public FontSize As Integer
    Public GrusText As String
    Public GrusTxtNr As Integer
    Public KB_Akte As String
    Public KurzText As String
    Public KurzTxtNr As Integer
    Public PageHeight As Integer
    Public PageWidth As Integer
    Public ProgName As String
    Public RueckGabe As String
    Public Sonderz As Integer
    Public gColBriefDaten As colKurzbriefe

    Public Enum FormShowConstants
        'Wenn vbModal als Argument verwendet wird, erscheint das Formular als modales Dialogfeld. Der Benutzer muss die Anwendung verlassen(z. B.durch Formularausblenden), bevor irgendwelche Befehle ausgeführt werden können.
        vbModal
        'Wenn vbModeless als Argument verwendet wird, ist das Formular nicht-modal. Dies bedeutet, dass der Benutzer sowohl Befehle ausführen als auch zum Formular wechseln kann, um Informationen einzugeben.
        vbModeless
    End Enum

    Public Sub New(Optional sAufrufInstanz As String = Nothing)
        If Not IsNothing(sAufrufInstanz) Then
            Me.sAufrufer = sAufrufInstanz
        End If
        Me.oXPTrace = New common.xptrace.XPTrace("Kurzbriefe_erstellen", common.contracts.XPtraceAssemblyDebug.KurzBrief)
        If Not Me.oXPTrace.RADebugFlag(common.contracts.XPtraceSysDebug.New_ObjForm) Then
            oXPTrace.Monitor("New", Me.sAufrufer)
        End If
    End Sub

    ''' <summary>
    ''' The letter's settings come from four places. Whether it shows a window, does nothing or
    ''' prints depends on bMitFenster, and otherwise on bSave.
    ''' </summary>
    Public Sub KurzBrief_Direkt(ByVal KBDaten As clsKBDaten)

        'Erweiterte Druckoptionen setzen

        Dim ErwDruckOptionen As modHauptprogramm.ErweiterteDruckOptionen = Nothing
        Dim oKBFrm As System.Windows.Forms.Form

        With galvolin.common.ramain.RARuntime.Instance

            .RAReadPlatz_Benutzerini()
            ' The path is upper-cased and built per user. For example, pool path "x" and user 7
            ' give "X\BENUTZER\7\32TEXT.INI". It is built after RAReadPlatz_Benutzerini, because
            ' it reads RAPlatz and RABenutzer.
            TextIniPfad = UCase(.RAAddBackSlash(.RAPlatz.sPoolPath) & "benutzer\" & .RABenutzer.lNummer & "\32text.ini")

            xKurzText = KurzText
            xKurzTxtNr = KurzTxtNr
            ' If both the number and the text are empty, the text comes from the ini, with
            ' "textl1" as the default. If only the text is empty, the key is built from the
            ' number, for example KurzTxtNr 3 gives "textl3". Show does not take the second step.
            If xKurzTxtNr = 0 And Len(xKurzText) = 0 Then
                xKurzText = .RAGetProfile("KB", "KurzTxt", "textl1", TextIniPfad)
            ElseIf Len(xKurzText) = 0 Then
                xKurzText = "textl" & xKurzTxtNr.ToString
            End If

            xGrusText = GrusText
            xGrusTxtNr = GrusTxtNr
            ' This follows the same rule as the short text, using "texts" and GrusTxt. For
            ' example, GrusTxtNr 2 gives "texts2".
            If xGrusTxtNr = 0 And Len(xGrusText) = 0 Then
                xGrusText = .RAGetProfile("KB", "GrusTxt", "texts1", TextIniPfad)
            ElseIf Len(xGrusText) = 0 Then
                xGrusText = "texts" & xGrusTxtNr.ToString
            End If
        End With

        xSchacht = KBDaten.sSchacht
        xSchachtNr = KBDaten.lSchacht
        xDrucker = KBDaten.sDrucker

        Dim tmp As Integer
        tmp = InStr(ProgName, ":")
        ' ProgName is forced to "AB", so a following Show always reads the letterhead number from
        ' the ini.
        ProgName = "AB"

        'wenn mit Fenster angezeigt werden soll
        If KBDaten.bMitFenster Then
            KBAkte = KBDaten.sAktennummer
            Me.Show(FormShowConstants.vbModal)
            ' The window path ends here and never prints directly. If bMitFenster is False and
            ' bSave is True, nothing happens at all.
            Exit Sub
        End If

        'direkt drucken, kein Mehrfachdruck, kein Speichern
        If Not KBDaten.bSave Then 'Nicht zur Serienbrieferstellung
            oKBFrm = New galvolin.tvp.kurzbrief.ui.frmKurzbriefMandant("KurzbriefeMandant_erstellen")
            ' The font is only overridden when it is set. A FontSize of 0 or an empty FontName
            ' keeps the print defaults.
            If Not (FontSize = 0) Then ErwDruckOptionen.lFontGroesse = FontSize
            If Len(FontName) Then ErwDruckOptionen.sFontName = FontName


            DirektDruck(KBDaten.lAdressnr.ToString, KBDaten.sAktennummer, Briefkopf_nr, xKurzText, KBDaten.sTextBS, KBDaten.sZuSatz, xGrusText, ErwDruckOptionen, oKBFrm)
        End If


    End Sub

    ''' <summary>Anzeigen des Formulars frmKurzbrief</summary>
    ''' <param name="xShowType"></param>
    ''' <remarks>Verfahren geändert auf .net                </remarks>
    Public Sub Show(ByVal xShowType As FormShowConstants)

        Dim oKBFrm As System.Windows.Forms.Form
        Dim oKBCrea As galvolin.tvp.kurzbrief.ui.frmKurzbriefMandant = Nothing
        oKBCrea = Nothing

        If Me.oXPTrace.RADebugFlag(common.contracts.XPtraceSysDebug.New_ObjForm) Then oXPTrace.Monitor("Show", Me.sAufrufer)

        Try

            With common.ramain.RARuntime.Instance
                If Me.oXPTrace.RADebugFlag Then oXPTrace.Monitor("RAReadPlatz_BenutzerINI", "vor Aufruf")
                .RAReadPlatz_Benutzerini()
                If Me.oXPTrace.RADebugFlag Then oXPTrace.Monitor("RAReadPlatz_BenutzerINI", "nach Aufruf")
                TextIniPfad = UCase(.RAAddBackSlash(.RAPlatz.sPoolPath) & "benutzer\" & .RABenutzer.lNummer & "\32text.ini")
            End With

            kbBriefKopf = Briefkopf_nr
            xSonderz = Sonderz
            KBAkte = KB_Akte
            xKurzText = KurzText
            xKurzTxtNr = KurzTxtNr
            ' Unlike KurzBrief_Direkt, a nonzero KurzTxtNr with empty text is left as it is.
            If xKurzTxtNr = 0 And Len(xKurzText) = 0 Then
                If Me.oXPTrace.RADebugFlag Then oXPTrace.Monitor("RAGetProfile", "vor Aufruf xKurztext")
                xKurzText = common.ramain.RARuntime.Instance.RAGetProfile("KB", "KurzTxt", "textl1", TextIniPfad)
                If Me.oXPTrace.RADebugFlag Then oXPTrace.Monitor("RAGetProfile", "nach Aufruf xKurztext")
            End If

            xGrusText = GrusText
            xGrusTxtNr = GrusTxtNr
            If xGrusTxtNr = 0 And Len(xGrusText) = 0 Then
                If Me.oXPTrace.RADebugFlag Then oXPTrace.Monitor("RAGetProfile", "vor Aufruf xGrusText")
                xGrusText = common.ramain.RARuntime.Instance.RAGetProfile("KB", "GrusTxt", "texts1", TextIniPfad)
                If Me.oXPTrace.RADebugFlag Then oXPTrace.Monitor("RAGetProfile", "nach Aufruf xGrusText")
            End If

            xFontName = FontName
            xFontSize = FontSize
            xSeitenBreite = PageWidth
            xSeitenHöhe = PageHeight
            StartProg = ProgName
            xAnzAusDr = AnzAusDr
            If Me.oXPTrace.RADebugFlag Then oXPTrace.Monitor("Show", "Startprog=" & StartProg)

            Select Case StartProg
                Case "AB", "GT", "WV"
                    If Me.oXPTrace.RADebugFlag Then oXPTrace.Monitor("RAGetProfile", "vor Aufruf kbBriefkopf")
                    ' The passed Briefkopf_nr serves as the ini default, so a missing entry keeps
                    ' it. Val turns the entry into a number: "12abc" gives 12, and non-numeric
                    ' text gives 0.
                    kbBriefKopf = CInt(Val(common.ramain.RARuntime.Instance.RAGetProfile("KB", "BK", Briefkopf_nr.ToString, TextIniPfad)))
                    If Me.oXPTrace.RADebugFlag Then oXPTrace.Monitor("RAGetProfile", "nach Aufruf kbBriefkopf:" & kbBriefKopf.ToString)
            End Select

            ' Revision 12.01.09
            ' Das Form wird nicht (mehr) aufgrund einshowtype modal geöffnet, sondern es wird geprüft, ob es bereits
            ' geöffnet ist. Grund: Modalesks Öffnen, gleichzeitig in einr anderen Instanz nicht modales Öffnen
            'sowie gleichzeitige Abfrage IsLoaded führt extrem häufig zu App-Abstürzen innerhalb der .net-Form
            'PaintEvent.

            If xShowType = FormShowConstants.vbModeless Then
                ' Only the modeless mode reuses an open window. Modal always creates a new
                ' instance.
                oKBFrm = FindWindow("frmKurzbrief", "SELVOLIO Kurzbrief")
            Else
                oKBFrm = Nothing
            End If
            If Not oKBFrm Is Nothing Then
                'Formular ist bereits offen, keine neue Instanz instanzieren, sondern das Form wieder anzeigen
                'falls es minimisiert ist.
                If oKBFrm.WindowState = FormWindowState.Minimized Then
                    oKBFrm.WindowState = FormWindowState.Normal
                    RaiseEvent CenterFormular(Me, New CenterFormEventArgs(oKBFrm))
                    oKBFrm.Activate()
                    oKBFrm.BringToFront()
                End If

            Else
                '
                ' Neue Instanz erstellen und anzeigen
                '

                If Me.oXPTrace.RADebugFlag Then oXPTrace.Monitor("Show", "Instanz Kurzbriefe")

                oKBCrea = New galvolin.tvp.kurzbrief.ui.frmKurzbriefMandant("clsKurzbriefeMandant_erstellen")

                AddHandler oKBCrea.CenterForm, AddressOf OnCenterForm
                ' This is raised before Show or ShowDialog, so handlers can position the form
                ' before it is visible.
                RaiseEvent CenterFormular(Me, New CenterFormEventArgs(oKBCrea))

                If Me.oXPTrace.RADebugFlag Then oXPTrace.Monitor("Show", "Instanz Kurzbriefe erstellt")
                StartProg = ProgName

                If xShowType = FormShowConstants.vbModeless Then
                    oKBCrea.MinimizeBox = True
                    If Me.oXPTrace.RADebugFlag Then oXPTrace.Monitor("Show", "Instanz Kurzbriefe Window")
                    ' Show returns at once, and the form is neither disposed nor unhooked here. It
                    ' keeps the handler, and therefore this object, alive while it is open.
                    oKBCrea.Show()
                Else
                    If Me.oXPTrace.RADebugFlag Then oXPTrace.Monitor("Show", "Instanz Kurzbriefe Dialog")
                    oKBCrea.ShowDialog()
                End If

            End If

            'Statt Wert von Rückgabe-Textfeld
            If ProgName = "32TV" Then
                ' The collection is handed over, and mColBriefe is cleared so a later call does
                ' not return these letters again. In modeless mode this runs before the user has
                ' worked with the window.
                gColBriefDaten = mColBriefe
                mColBriefe = Nothing
            End If


            ' ShowDialog does not dispose the form when it closes, so it is unhooked and disposed
            ' here after the dialog has ended.
            If xShowType = FormShowConstants.vbModal Then
                If Not oKBCrea Is Nothing Then
                    RemoveHandler oKBCrea.CenterForm, AddressOf OnCenterForm
                    oKBCrea.Dispose()
                End If
                oKBCrea = Nothing
            End If
            RueckGabe = sSystem

        Catch ex As Exception
            If Me.oXPTrace.RADebugFlag(common.contracts.XPtraceSysDebug.ExceptionListing) Then oXPTrace.Monitor("Show", "Fehler", ex.Message)
        End Try
        If Me.oXPTrace.RADebugFlag(common.contracts.XPtraceSysDebug.LeaveMeth_Ext1) Then oXPTrace.Monitor("Show", "Ergebnis: " & RueckGabe)
    End Sub

    ''' <summary>
    ''' Forwards the form's CenterForm event to subscribers of CenterFormular, keeping the form as
    ''' sender.
    ''' </summary>
    Private Sub OnCenterForm(ByVal sender As Object, ByVal e As CenterFormEventArgs)
        RaiseEvent CenterFormular(sender, e)
    End Sub

    ''' <summary>
    ''' Suche ein Formular in OpenForms
    ''' </summary>
    ''' <param name="sName">Referenz des Formulars </param>
    ''' <param name="sTitle">Hilfsname des Formulars (Kurzbezeichnung, falls zuerst nicht gefunden)</param>
    ''' <returns>Das Formular, falls gefunden, sonst Nothing</returns>
    Private Function FindWindow(ByVal sName As String, ByVal sTitle As String) As System.Windows.Forms.Form
        Dim xRet As System.Windows.Forms.Form = Nothing
        'Find title in active forms
        Dim curr As System.Windows.Forms.Form = System.Windows.Forms.Application.OpenForms(sName)
        If Not curr Is Nothing Then
            xRet = curr
        Else
            curr = System.Windows.Forms.Application.OpenForms(sTitle)
            If Not curr Is Nothing Then
                xRet = curr
            End If
        End If
        Return xRet

    End Function

#Region "IDisposable Support"

    Private disposedValue As Boolean ' So ermitteln Sie überflüssige Aufrufe

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' After this, oXPTrace is Nothing, and Show and KurzBrief_Direkt use it without a check.
        ' They must not be called after Dispose.
        If Not Me.disposedValue Then
            If disposing Then
                If Not Me.oXPTrace Is Nothing Then
                    If oXPTrace.RADebugFlag(common.contracts.XPtraceSysDebug.LeaveMeth_Ext1) Then oXPTrace.Monitor("Dispose", "Aufrufer: " & Me.sAufrufer)
                    Me.oXPTrace.Dispose()
                    Me.oXPTrace = Nothing
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


#End Region

    Public Event CenterFormular(ByVal sender As Object, ByVal e As CenterFormEventArgs)

End Class

''' <summary>
''' Prepares a short letter with frmKurzbrief and either shows the window or prints straight away.
''' It keeps the rules of KurzbriefeMandant_erstellen.
''' </summary>
Public Class Kurzbriefe_erstellen
    Implements IDisposable

    Private sAufrufer As String = String.Empty
    Private oXPTrace As galvolin.common.xptrace.XPTrace

    Public AnzAusDr As Integer
    Public Briefkopf_nr As Integer
    Public FontName As String
    Public FontSize As Integer
    Public GrusText As String
    Public GrusTxtNr As Integer
    Public KB_Akte As String
    Public KurzText As String
    Public KurzTxtNr As Integer
    Public PageHeight As Integer
    Public PageWidth As Integer
    Public ProgName As String
    Public RueckGabe As String
    Public Sonderz As Integer
    Public gColBriefDaten As colKurzbriefe

    ''' <summary>
    ''' The default values vbModal = 0 and vbModeless = 1 apply when a number is passed instead of
    ''' the name.
    ''' </summary>
    Public Enum FormShowConstants
        'Wenn vbModal als Argument verwendet wird, erscheint das Formular als modales Dialogfeld. Der Benutzer muss die Anwendung verlassen(z. B.durch Formularausblenden), bevor irgendwelche Befehle ausgeführt werden können.
        vbModal
        'Wenn vbModeless als Argument verwendet wird, ist das Formular nicht-modal. Dies bedeutet, dass der Benutzer sowohl Befehle ausführen als auch zum Formular wechseln kann, um Informationen einzugeben.
        vbModeless
    End Enum

    Public Sub New(Optional sAufrufInstanz As String = Nothing)
        If Not IsNothing(sAufrufInstanz) Then
            Me.sAufrufer = sAufrufInstanz
        End If
        Me.oXPTrace = New common.xptrace.XPTrace("Kurzbriefe_erstellen", common.contracts.XPtraceAssemblyDebug.KurzBrief)
        If Not Me.oXPTrace.RADebugFlag(common.contracts.XPtraceSysDebug.New_ObjForm) Then
            oXPTrace.Monitor("New", Me.sAufrufer)
        End If
    End Sub

    ''' <summary>
    ''' The fallbacks are the same as in the other class: text from the ini when both number and
    ''' text are empty, otherwise a key from the number, for example 3 gives "textl3".
    ''' </summary>
    Public Sub KurzBrief_Direkt(ByVal KBDaten As clsKBDaten)

        'Erweiterte Druckoptionen setzen

        Dim ErwDruckOptionen As modHauptprogramm.ErweiterteDruckOptionen = Nothing
        Dim oKBFrm As System.Windows.Forms.Form

        With galvolin.common.ramain.RARuntime.Instance

            .RAReadPlatz_Benutzerini()
            TextIniPfad = UCase(.RAAddBackSlash(.RAPlatz.sPoolPath) & "benutzer\" & .RABenutzer.lNummer & "\32text.ini")

            xKurzText = KurzText
            xKurzTxtNr = KurzTxtNr
            If xKurzTxtNr = 0 And Len(xKurzText) = 0 Then
                xKurzText = .RAGetProfile("KB", "KurzTxt", "textl1", TextIniPfad)
            ElseIf Len(xKurzText) = 0 Then
                xKurzText = "textl" & xKurzTxtNr.ToString
            End If

            xGrusText = GrusText
            xGrusTxtNr = GrusTxtNr
            If xGrusTxtNr = 0 And Len(xGrusText) = 0 Then
                xGrusText = .RAGetProfile("KB", "GrusTxt", "texts1", TextIniPfad)
            ElseIf Len(xGrusText) = 0 Then
                xGrusText = "texts" & xGrusTxtNr.ToString
            End If
        End With

        xSchacht = KBDaten.sSchacht
        xSchachtNr = KBDaten.lSchacht
        xDrucker = KBDaten.sDrucker

        Dim tmp As Integer
        tmp = InStr(ProgName, ":")
        ' ProgName is forced to "AB" before Show, so the letterhead number is read from the ini.
        ProgName = "AB"

        'wenn mit Fenster angezeigt werden soll
        If KBDaten.bMitFenster Then
            KBAkte = KBDaten.sAktennummer
            Me.Show(FormShowConstants.vbModal)
            ' The window path never prints. If bMitFenster is False and bSave is True, nothing is
            ' done.
            Exit Sub
        End If

        'direkt drucken, kein Mehrfachdruck, kein Speichern
        If Not KBDaten.bSave Then 'Nicht zur Serienbrieferstellung
            oKBFrm = New galvolin.tvp.kurzbrief.ui.frmKurzbrief("Kurzbriefe_erstellen")
            If Not (FontSize = 0) Then ErwDruckOptionen.lFontGroesse = FontSize
            If Len(FontName) Then ErwDruckOptionen.sFontName = FontName


            DirektDruck(KBDaten.lAdressnr.ToString, KBDaten.sAktennummer, Briefkopf_nr, xKurzText, KBDaten.sTextBS, KBDaten.sZuSatz, xGrusText, ErwDruckOptionen, oKBFrm)
        End If


    End Sub

    ''' <summary>Anzeigen des Formulars frmKurzbrief</summary>
    ''' <param name="xShowType"></param>
    ''' <remarks>Verfahren geändert auf .net                </remarks>
    Public Sub Show(ByVal xShowType As FormShowConstants)

        Dim oKBFrm As System.Windows.Forms.Form
        Dim oKBCrea As galvolin.tvp.kurzbrief.ui.frmKurzbrief = Nothing
        oKBCrea = Nothing

        If Me.oXPTrace.RADebugFlag(common.contracts.XPtraceSysDebug.New_ObjForm) Then oXPTrace.Monitor("Show", Me.sAufrufer)

        Try

            With common.ramain.RARuntime.Instance
                If Me.oXPTrace.RADebugFlag Then oXPTrace.Monitor("RAReadPlatz_BenutzerINI", "vor Aufruf")
                .RAReadPlatz_Benutzerini()
                If Me.oXPTrace.RADebugFlag Then oXPTrace.Monitor("RAReadPlatz_BenutzerINI", "nach Aufruf")
                ' This gives the same upper-cased per-user path as the other class, for example
                ' "X\BENUTZER\7\32TEXT.INI".
                TextIniPfad = (.RAAddBackSlash(.RAPlatz.sPoolPath) & "benutzer\" & .RABenutzer.lNummer.ToString & "\32text.ini").ToUpper
            End With

            kbBriefKopf = Briefkopf_nr
            xSonderz = Sonderz
            KBAkte = KB_Akte
            xKurzText = KurzText
            xKurzTxtNr = KurzTxtNr
            If xKurzTxtNr = 0 And Len(xKurzText) = 0 Then
                If Me.oXPTrace.RADebugFlag Then oXPTrace.Monitor("RAGetProfile", "vor Aufruf xKurztext")
                xKurzText = common.ramain.RARuntime.Instance.RAGetProfile("KB", "KurzTxt", "textl1", TextIniPfad)
                If Me.oXPTrace.RADebugFlag Then oXPTrace.Monitor("RAGetProfile", "nach Aufruf xKurztext")
            End If

            xGrusText = GrusText
            xGrusTxtNr = GrusTxtNr
            If xGrusTxtNr = 0 And Len(xGrusText) = 0 Then
                If Me.oXPTrace.RADebugFlag Then oXPTrace.Monitor("RAGetProfile", "vor Aufruf xGrusText")
                xGrusText = common.ramain.RARuntime.Instance.RAGetProfile("KB", "GrusTxt", "texts1", TextIniPfad)
                If Me.oXPTrace.RADebugFlag Then oXPTrace.Monitor("RAGetProfile", "nach Aufruf xGrusText")
            End If

            xFontName = FontName
            xFontSize = FontSize
            xSeitenBreite = PageWidth
            xSeitenHöhe = PageHeight
            ' Only the part before the first comma is kept, for example "AB,5" becomes "AB". The
            ' field itself is overwritten, so the tail is lost for later calls.
            If ProgName.Contains(",") Then
                Dim splitProgName = ProgName.Split(New [Char]() {","c})
                ProgName = splitProgName(0)

            End If
            StartProg = ProgName
            xAnzAusDr = AnzAusDr
            If Me.oXPTrace.RADebugFlag Then oXPTrace.Monitor("Show", "Startprog=" & StartProg)

            Select Case StartProg
                Case "AB", "GT", "WV"
                    If Me.oXPTrace.RADebugFlag Then oXPTrace.Monitor("RAGetProfile", "vor Aufruf kbBriefkopf")
                    ' The passed number is the ini default, and Val gives 0 for non-numeric text.
                    kbBriefKopf = CInt(Val(common.ramain.RARuntime.Instance.RAGetProfile("KB", "BK", Briefkopf_nr.ToString, TextIniPfad)))
                    If Me.oXPTrace.RADebugFlag Then oXPTrace.Monitor("RAGetProfile", "nach Aufruf kbBriefkopf:" & kbBriefKopf.ToString)
            End Select

            ' Revision 12.01.09
            ' Das Form wird nicht (mehr) aufgrund einshowtype modal geöffnet, sondern es wird geprüft, ob es bereits
            ' geöffnet ist. Grund: Modalesks Öffnen, gleichzeitig in einr anderen Instanz nicht modales Öffnen
            'sowie gleichzeitige Abfrage IsLoaded führt extrem häufig zu App-Abstürzen innerhalb der .net-Form
            'PaintEvent.

            If xShowType = FormShowConstants.vbModeless Then
                ' Only modeless mode looks for an open window. A window that is found but not
                ' minimized is not brought forward.
                oKBFrm = FindWindow("frmKurzbrief", "SELVOLIO Kurzbrief")
            Else
                oKBFrm = Nothing
            End If
            If Not oKBFrm Is Nothing Then
                'Formular ist bereits offen, keine neue Instanz instanzieren, sondern das Form wieder anzeigen
                'falls es minimisiert ist.
                If oKBFrm.WindowState = FormWindowState.Minimized Then
                    oKBFrm.WindowState = FormWindowState.Normal
                    RaiseEvent CenterFormular(Me, New CenterFormEventArgs(oKBFrm))
                    oKBFrm.Activate()
                    oKBFrm.BringToFront()
                End If

            Else
                '
                ' Neue Instanz erstellen und anzeigen
                '

                If Me.oXPTrace.RADebugFlag Then oXPTrace.Monitor("Show", "Instanz Kurzbriefe")

                oKBCrea = New galvolin.tvp.kurzbrief.ui.frmKurzbrief("clsKurzbriefe_erstellen")

                AddHandler oKBCrea.CenterForm, AddressOf OnCenterForm
                RaiseEvent CenterFormular(Me, New CenterFormEventArgs(oKBCrea))

                If Me.oXPTrace.RADebugFlag Then oXPTrace.Monitor("Show", "Instanz Kurzbriefe erstellt")
                StartProg = ProgName

                If xShowType = FormShowConstants.vbModeless Then
                    oKBCrea.MinimizeBox = True
                    If Me.oXPTrace.RADebugFlag Then oXPTrace.Monitor("Show", "Instanz Kurzbriefe Window")
                    oKBCrea.Show()
                Else
                    If Me.oXPTrace.RADebugFlag Then oXPTrace.Monitor("Show", "Instanz Kurzbriefe Dialog")
                    oKBCrea.ShowDialog()
                End If

            End If

            'Statt Wert von Rückgabe-Textfeld
            If ProgName = "32TV" Then
                ' The collection is handed over and mColBriefe cleared. In modeless mode, Show has
                ' already returned at this point.
                gColBriefDaten = mColBriefe
                mColBriefe = Nothing
            End If


            ' ShowDialog leaves the form undisposed, so it is unhooked and disposed after the
            ' dialog. A modeless form stays hooked to this object.
            If xShowType = FormShowConstants.vbModal Then
                If Not oKBCrea Is Nothing Then
                    RemoveHandler oKBCrea.CenterForm, AddressOf OnCenterForm
                    oKBCrea.Dispose()
                End If
                oKBCrea = Nothing
            End If
            ' This is reached only without an exception. Otherwise RueckGabe keeps its earlier
            ' value.
            RueckGabe = sSystem

        Catch ex As Exception
            If Me.oXPTrace.RADebugFlag(common.contracts.XPtraceSysDebug.ExceptionListing) Then oXPTrace.Monitor("Show", "Fehler", ex.Message)
        End Try
        If Me.oXPTrace.RADebugFlag(common.contracts.XPtraceSysDebug.LeaveMeth_Ext1) Then oXPTrace.Monitor("Show", "Ergebnis: " & RueckGabe)
    End Sub

    Private Sub OnCenterForm(ByVal sender As Object, ByVal e As CenterFormEventArgs)
        RaiseEvent CenterFormular(sender, e)
    End Sub

    ''' <summary>
    ''' Suche ein Formular in OpenForms
    ''' </summary>
    ''' <param name="sName">Referenz des Formulars </param>
    ''' <param name="sTitle">Hilfsname des Formulars (Kurzbezeichnung, falls zuerst nicht gefunden)</param>
    ''' <returns>Das Formular, falls gefunden, sonst Nothing</returns>
    Private Function FindWindow(ByVal sName As String, ByVal sTitle As String) As System.Windows.Forms.Form
        Dim xRet As System.Windows.Forms.Form = Nothing
        'Find title in active forms
        Dim curr As System.Windows.Forms.Form = System.Windows.Forms.Application.OpenForms(sName)
        If Not curr Is Nothing Then
            xRet = curr
        Else
            curr = System.Windows.Forms.Application.OpenForms(sTitle)
            If Not curr Is Nothing Then
                xRet = curr
            End If
        End If
        Return xRet

    End Function

#Region "IDisposable Support"

    Private disposedValue As Boolean ' So ermitteln Sie überflüssige Aufrufe

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' oXPTrace is Nothing afterwards, so this object must not be used for Show or printing
        ' again.
        If Not Me.disposedValue Then
            If disposing Then
                If Not Me.oXPTrace Is Nothing Then
                    If oXPTrace.RADebugFlag(common.contracts.XPtraceSysDebug.LeaveMeth_Ext1) Then oXPTrace.Monitor("Dispose", "Aufrufer: " & Me.sAufrufer)
                    Me.oXPTrace.Dispose()
                    Me.oXPTrace = Nothing
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


#End Region

    Public Event CenterFormular(ByVal sender As Object, ByVal e As CenterFormEventArgs)

End Class

End Namespace
