' Provides shared helper routines for the Windows Forms client. They wrap text boxes and grids in
' a thin grey frame, encrypt strings with a key derived from the runtime, and read licence,
' registry and INI settings to decide about print files, the document workflow and video sessions.
' They also start a mail client, fetch an invite link from an external dialog and hand it back
' through a result file, and stamp a text comment onto PDF files, logging failures to a daily log.
' Most methods read their settings through the shared RARuntime.Instance, and most report errors
' through trace output or message boxes instead of throwing.
Imports System.Windows.Forms
Imports galvolin.common.contracts
Imports galvolin.common
Imports galvolin.common.ramain
Imports galvolin.common.xptrace
Imports galvolin.ui
Imports System.Text
Imports galvolin.common.types
Imports Selvolio.Web.Applications
Imports Selvolio.Legacy.Interface.Data
Imports Microsoft.Win32
Imports galvolin.bu.dms
Imports galvolin.bu.dms.Data
Imports galvolin.business

Partial Public Class Helper

    ''' <summary>
    ''' Builds a one-pixel grey border by stacking two panels. The outer panel takes the text box's
    ''' size and position, and the inner panel is 2 pixels smaller at offset (1,1) and has the box's
    ''' back colour. The borderless box is then moved into the inner panel. Example: a 100x20 box
    ''' gives an outer panel of 100x20, an inner panel of 98x18, and a new box width of 94.
    ''' </summary>
    Public Shared Sub SetzeRahmenGrau(ByRef txtBox As System.Windows.Forms.TextBox, ByRef panelFrame As System.Windows.Forms.Panel, ByRef panelColor As System.Windows.Forms.Panel)
        'Textbox in Panel einbetten
        'Farbe grau/bzw. passende Hintergrundfarbe
        panelFrame.Height = txtBox.Height
        panelFrame.Width = txtBox.Width
        panelFrame.BackColor = GetColorRAgrey()
        panelFrame.Location = txtBox.Location


        panelColor.Height = panelFrame.Height - 2
        panelColor.Width = panelFrame.Width - 2
        panelColor.BackColor = txtBox.BackColor
        panelColor.Parent = panelFrame
        panelColor.Location = New Point(1, 1)

        txtBox.BorderStyle = BorderStyle.None
        txtBox.Parent = panelColor
        Dim iValue As Double
        ' With an 18-pixel inner panel and a 13-pixel box this gives 9 - 6.5 = 2.5, which becomes
        ' 2 when the Double is converted for the Point. A box taller than the panel gets a
        ' negative top, for example -1 when the box is 20 pixels high.
        iValue = panelColor.Height / 2 - txtBox.Height / 2
        txtBox.Location = New Point(2, iValue)

        txtBox.Width = panelColor.Width - 4


        panelColor.Visible = True
        panelFrame.Visible = True
    End Sub

    ''' <summary>
    ''' Does the same framing as the TextBox overload, for the XPTextBox control type.
    ''' </summary>
    Public Shared Sub SetzeRahmenGrau(ByRef txtBox As XPTextBox, ByRef panelFrame As System.Windows.Forms.Panel, ByRef panelColor As System.Windows.Forms.Panel)
        'Textbox in Panel einbetten
        'Farbe grau/bzw. passende Hintergrundfarbe
        panelFrame.Height = txtBox.Height
        panelFrame.Width = txtBox.Width
        panelFrame.BackColor = GetColorRAgrey()
        panelFrame.Location = txtBox.Location


        panelColor.Height = panelFrame.Height - 2
        panelColor.Width = panelFrame.Width - 2
        panelColor.BackColor = txtBox.BackColor
        panelColor.Parent = panelFrame
        panelColor.Location = New Point(1, 1)

        txtBox.BorderStyle = BorderStyle.None
        txtBox.Parent = panelColor
        Dim iValue As Double
        iValue = panelColor.Height / 2 - txtBox.Height / 2
        txtBox.Location = New Point(2, iValue)

        txtBox.Width = panelColor.Width - 4


        panelColor.Visible = True
        panelFrame.Visible = True
    End Sub

    ''' <summary>
    ''' Frames a grid like the text-box overloads. The grid's own border and cell borders are
    ''' switched off so that only the grey outer panel draws a line. The grid fills the inner panel
    ''' from (0,0) at full width and keeps its own height.
    ''' </summary>
    Public Shared Sub SetzeRahmenGrau(ByRef grView As DataGridView, ByRef panelFrame As Panel, ByRef panelColor As Panel)
        'Grid in Panel einbetten
        'Farbe grau/bzw. passende Hintergrundfarbe
        panelFrame.Height = grView.Height
        panelFrame.Width = grView.Width
        panelFrame.BackColor = GetColorRAgrey()
        panelFrame.Location = grView.Location


        panelColor.Height = panelFrame.Height - 2
        panelColor.Width = panelFrame.Width - 2
        panelColor.BackColor = grView.BackColor
        panelColor.Parent = panelFrame
        panelColor.Location = New Point(1, 1)

        grView.BorderStyle = BorderStyle.None
        grView.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.None
        grView.RowHeadersBorderStyle = DataGridViewHeaderBorderStyle.None
        grView.CellBorderStyle = DataGridViewCellBorderStyle.None

        grView.Parent = panelColor
        grView.Location = New Point(0, 0)

        grView.Width = panelColor.Width


        panelColor.Visible = True
        panelFrame.Visible = True
    End Sub

    ''' <summary>
    ''' Encrypts sValue with a key built from the runtime key number. If no number can be produced,
    ''' or encryption fails, the input is returned unchanged.
    ''' </summary>
    Public Shared Function VerschluesselString(sValue As String) As String
        Dim ret As String = sValue
        Try
            Dim sNummer As String = String.Empty
            Dim sSchluessel As String = RARuntime.Instance.RADat(RADatIndex.BenaKeyNr)
            ' RAErzeuge_KdNr fills sNummer through its ByRef parameter. An empty result skips
            ' encryption altogether.
            RARuntime.Instance.RAErzeuge_KdNr(sSchluessel, sNummer, "", 0, 0)
            If Not String.IsNullOrEmpty(sNummer) Then
                ' The number is concatenated with itself before it is handed to GetNewKey to
                ' derive the actual key.
                sNummer = sNummer + sNummer
                sNummer = talrevik.business.datenexport.crypt.PasswordHelper.GetNewKey(sNummer)
                Dim ms As New IO.MemoryStream(System.Text.Encoding.Default.GetBytes(sValue))
                Dim msEnc As New IO.MemoryStream
                Dim ex As Exception = Nothing
                If (New talrevik.business.datenexport.crypt.Cryptor).EncryptUnclosedStream(ms, msEnc, sNummer, ex) Then
                    ' The encrypted bytes are turned back into a string with the same Default
                    ' encoding that was used to read the input.
                    ret = System.Text.Encoding.Default.GetString(msEnc.ToArray)
                Else
                    If ex IsNot Nothing Then
                        MsgBox(ex.Message, MsgBoxStyle.OkOnly, "clsHelper.VerschluesselString:EncryptUnclosedStream")
                    End If
                End If
                msEnc.Dispose()
                ms.Dispose()
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "clsHelper.VerschluesselString")
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Returns True only when the print parameter forbids saving the print file and the default
    ''' document save format is EAkteDisabled. Any exception leaves the result False.
    ''' </summary>
    Public Shared Function KeinDruckdateispeichern() As Boolean
        Dim bVal As Boolean = False
        Try

            If AufParameterAktiv(DRUCKPARAM.KeinDruckdateispeichern) Then
                'Speicherung der Druckdatei durch Parameter der 32DRUCK.ini untersagt
                Dim saveFormat As EAkteDocumentType = DMSDocument.SaveFormatEAkteDefault
                bVal = saveFormat = EAkteDocumentType.EAkteDisabled
            End If
        Catch
        End Try
        Return bVal
    End Function

    ''' <summary>
    ''' Returns True when the add-in is active in the registry and, unless bNichtStarten is set, the
    ''' mail client is running or could be started. Outcomes are reported to the trace, and
    ''' exceptions end in False.
    ''' </summary>
    Public Shared Function PruefeAufOutlookNETundStarteGgf(ByVal bNichtStarten As Boolean, ByVal oXPTrace As XPTrace) As Boolean
        Dim iVal As Integer
        Dim bRet As Boolean = False
        Try


            'pruefen, ob Outlook .NET in SELVOLIO-Registry aktiviert ist
            Dim objRaRegistry As New RAclsRegistry
            objRaRegistry.Company = "SELVOLIO"
            objRaRegistry.ProductName = "SELVOLIO\COMAddIns"
            objRaRegistry.QueryUserInformationLong("32ol2000", "Active", iVal)
            ' An "Active" value of 8 counts as enabled. Otherwise the OutlookDotNET flag is
            ' checked, and a value of 1 is mapped to 8 so that the single comparison below covers
            ' both sources.
            If iVal <> 8 Then
                iVal = 0
                'pruefen, ob OutlookDotNET aktiv ist
                objRaRegistry.ProductName = "SELVOLIO"
                objRaRegistry.QueryUserInformationLong("Outlook", "OutlookDotNET", iVal)
                If iVal = 1 Then
                    iVal = 8
                End If
            End If
            objRaRegistry = Nothing
            bRet = (iVal = 8)
            If bRet Then
                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("PruefeOutlook", "Outlook .NET aktiviert")
            Else
                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("PruefeOutlook", "Outlook .NET nicht aktiv")
            End If
            'Ist Outlook gestartet, wenn nicht wird es im versteckten Modus geöffnet
            If bRet And Not bNichtStarten Then
                ' The result is replaced by the start result, so an enabled add-in still yields
                ' False if the client cannot be launched.
                bRet = StarteOutlook(oXPTrace)
            End If
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Exception) Then oXPTrace.Monitor("PruefeOutlook", ex.Message)
        End Try
        Return bRet
    End Function


    ''' <summary>
    ''' Outlook starten
    ''' </summary>
    ''' <param name="oXPTrace">Haupt-Trace</param>
    Private Shared Function StarteOutlook(ByVal oXPTrace As XPTrace) As Boolean
        ' Succeeds at once if a process named OUTLOOK already runs. Otherwise it tries a helper
        ' starter when the NoRMX registry value is "1", then falls back to the executable path
        ' stored under PATH. The result is True once Process.Start has returned a process object.
        Dim bRet As Boolean = False
        Dim sPath As String = String.Empty
        Try
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ExecuteOutlook")
            Dim objs = Process.GetProcessesByName("OUTLOOK")
            If objs.Count > 0 Then
                bRet = True
            Else
                Dim objRaRegistry As New RAclsRegistry
                objRaRegistry.QueryUserInformationString("Outlook", "NoRMX", sPath)
                If String.IsNullOrEmpty(sPath) Then
                    ' A missing value is treated as "0", so the helper starter is only used when
                    ' it is explicitly set to "1".
                    sPath = "0"
                End If
                If sPath = "1" Then
                    Dim sProzess As String = Helper.GetPathExeRa(False) + "Winexe\exe\" + "rmx.officestarter.exe"
                    If RARuntime.Instance.RAFileExist(sProzess) Then
                        Dim sArgs As String = "/outlookstart"
                        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ExecuteOutlook", "runProcess officestarter")
                        If Process.Start(sProzess, sArgs) IsNot Nothing Then
                            bRet = True
                        End If
                    Else
                        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ExecuteOutlook", "officestarter fehlt")
                    End If
                End If
                ' This runs when the helper was not configured, is absent, or returned no process.
                If Not bRet Then
                    'Alternativ: Outlook.EXE starten
                    objRaRegistry.QueryUserInformationString("Outlook", "PATH", sPath)
                    If Not String.IsNullOrEmpty(sPath) Then
                        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ExecuteOutlook", "runProcess outlook.exe")
                        If Process.Start(sPath) IsNot Nothing Then
                            bRet = True
                        End If
                    End If
                End If

            End If
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Exception) Then oXPTrace.Monitor("ExecuteOutlook", ex.Message)
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "ExecuteOutlook")
        End Try
        If (oXPTrace.RADebugFlag) Then oXPTrace.Monitor("ExecuteOutlook", "Out: " & bRet.ToString)
        Return bRet
    End Function


    ''' <summary>
    ''' True when the parameter disables the data pool or the workstation cannot use the workflow.
    ''' The message is shown only if the caller asks for it.
    ''' </summary>
    Public Shared Function KeineEAkteImDatenpool(Optional bZeigeMeldung As Boolean = False) As Boolean
        Dim b As Boolean

        If AufParameterAktiv(EAKTEPARAM.EAkteDatenpoolNichtnutzen) Then
            'Parameter DZ=WorkflowOhneEAkte: KEINE Nutzung von eAkte Datenpool
            b = True

        Else
            b = Not RARuntime.Instance.RAPlatz.IsEWorkflowUseable
        End If
        If b And bZeigeMeldung Then
            ZeigeMeldungDatenpool(Nothing)
        End If
        Return b
    End Function


    ''' <summary>
    ''' Shows the message and returns True when the workflow is unusable. Otherwise the function
    ''' ends without a Return and yields the Boolean default, False.
    ''' </summary>
    Public Shared Function KeineEAkteImDatenpoolShowMessage() As Boolean
        If Not RARuntime.Instance.RAPlatz.IsEWorkflowUseable Then
            Helper.ZeigeMeldungDatenpool(String.Empty)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Checks whether the workflow moniker setting contains the W code.
    ''' </summary>
    Public Shared Function UsingEAkteZwei() As Boolean
        Dim strVariante As String = RARuntime.Instance.RADat(RADatIndex.MonikerRabWorkflow)
        Return strVariante.Contains(RADatRLC.W)
    End Function

    ''' <summary>
    ''' A licence module string containing K is enough. Without it, the per-user RAMAIN.INI under
    ''' the data path can still enable Essentials through ProgrammStart/Essentials.
    ''' </summary>
    Public Shared Function LizenzIsRAEssentials() As Boolean
        Dim b As Boolean
        Dim RAMAININI As String
        Dim oRt As RARuntime = RARuntime.Instance
        b = oRt.RADat(RADatIndex.LizenzModule).Contains(RADatRLC.K)
        If Not b Then
            'Rechte ohne "K"?
            RAMAININI = IO.Path.Combine(oRt.RAPlatz.sDatPath, "benutzer", oRt.RABenutzer.lNummer.ToString, "RAMAIN.INI")
            b = oRt.RAGetProfileBoolean("ProgrammStart", "Essentials", False, RAMAININI)
        End If
        oRt = Nothing
        Return b
    End Function


    ''' <summary>
    ''' Clears the salutation "Firma" when 32DRUCK.INI sets FirmaNicht, or when the address number
    ''' lies in 89000 to 99999 inclusive. For example, 89500 is cleared while 88999 keeps "Firma".
    ''' Any other salutation is left as it is.
    ''' </summary>
    Public Shared Sub GibFirmaOderNicht(ByRef sAnrede As String, iAdressnummer As Integer)
        If sAnrede = "Firma" Then
            If RARuntime.Instance.RAGetProfileBoolean("Allgemein", "FirmaNicht", False, "32DRUCK.INI") Then
                sAnrede = String.Empty
            Else
                If iAdressnummer >= 89000 And iAdressnummer <= 99999 Then
                    'Textbausteinnummernkreis für Personen
                    sAnrede = String.Empty
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Prefixes the role with "Vertreter " exactly once. "" gives "Vertreter", "Klaeger" gives
    ''' "Vertreter Klaeger", and "Vertreter Klaeger" is returned unchanged.
    ''' </summary>
    Public Shared Function VertrittEinmal(Beteiligung As String) As String
        If String.IsNullOrEmpty(Beteiligung) OrElse Beteiligung = "Vertreter" Then Return "Vertreter"
        If Not Beteiligung.StartsWith("Vertreter ") Then
            Return ("Vertreter " & Beteiligung).Trim()
        End If
        Return Beteiligung
    End Function

    ''' <summary>
    ''' The short form returns "Korb". Otherwise it returns "Postkorb", and with bWithShortcut this
    ''' becomes "&amp;Postkorb", where the ampersand marks P as the menu accelerator.
    ''' </summary>
    Public Shared Function GetCurrentNameForPostkorb(bAltKurzOhneEminus As Boolean, bNeuKurz As Boolean, bWithShortcut As Boolean) As String
        Dim sName As String
        If bNeuKurz Then
            sName = "Korb"
        Else
            sName = "Postkorb"
            If bWithShortcut Then
                sName = sName.Replace("P", "&P")
            End If
        End If
        Return sName
    End Function

    ''' <summary>
    ''' Reads stamp layout from the [Anlage] section of the given INI file. Margins default to 1.5,
    ''' font size to 11 and font to Arial. Each flag becomes True when its value is anything other
    ''' than "0".
    ''' </summary>
    Private Shared Function InitStampStyle(iniFileName As String) As PDFTronLib.StampStyle
        Dim localStyle As New PDFTronLib.StampStyle
        With localStyle
            .TopMargin = Convert.ToDouble(RARuntime.Instance.RAGetProfile("Anlage", "AbstandOben", "1.5", iniFileName))
            .BorderMargin = Convert.ToDouble(RARuntime.Instance.RAGetProfile("Anlage", "AbstandHor", "1.5", iniFileName))
            .RightMargin = RARuntime.Instance.RAGetProfile("Anlage", "Rechts", "0", iniFileName) <> "0"
            .FontName = RARuntime.Instance.RAGetProfile("Anlage", "Schriftart", "Arial", iniFileName)
            .FontSize = ParseInteger(RARuntime.Instance.RAGetProfile("Anlage", "Schriftgroesse", "11", iniFileName), 11)
            .FontStyle = Convert.ToInt32(RARuntime.Instance.RAGetProfile("Anlage", "Schriftschnitt", "0", iniFileName))
            .Background = RARuntime.Instance.RAGetProfile("Anlage", "Grau", "0", iniFileName) <> "0"
            .Border = RARuntime.Instance.RAGetProfile("Anlage", "Gerahmt", "0", iniFileName) <> "0"
            .OnFirstPageOnly = RARuntime.Instance.RAGetProfile("Anlage", "NurErsteSeite", "0", iniFileName) <> "0"
        End With
        Return localStyle
    End Function

    ''' <summary>
    ''' Removes one pair of surrounding double quotes, so "C:\a.ini" in quotes becomes C:\a.ini.
    ''' Unquoted text is left untouched.
    ''' </summary>
    Private Shared Sub StripAnfuehrungszeichen(ByRef sText As String)
        If sText.StartsWith("""") AndAlso sText.EndsWith("""") Then
            sText = sText.Substring(1, sText.Length - 2)
        End If
    End Sub

    ''' <summary>
    ''' The per-user VideoSystem entry under the pool path wins when present, and only 1 means
    ''' subscribed. When it is missing (-1), the Setup/Abonniert flag in settings.ini under the data
    ''' path decides.
    ''' </summary>
    Public Shared Function IsVOfficeSubscribed() As Boolean
        Dim bIsSubscribed As Boolean
        Dim RAMAININI As String
        Dim oRt As RARuntime = RARuntime.Instance
        Dim iVideoSystem As Integer
        RAMAININI = IO.Path.Combine(oRt.RAPlatz.sPoolPath, "benutzer", oRt.RABenutzer.lNummer.ToString, "RAMAIN.INI")
        iVideoSystem = oRt.RAGetProfileInteger("ProgrammWahl", "VideoSystem", -1, RAMAININI)
        If iVideoSystem = -1 Then
            RAMAININI = IO.Path.Combine(oRt.RAPlatz.sDatPath, "voffice", "settings.ini")
            bIsSubscribed = oRt.RAGetProfileBoolean("Setup", "Abonniert", False, RAMAININI)
        Else
            bIsSubscribed = Convert.ToBoolean(IIf(iVideoSystem = 1, True, False))
        End If
        Return bIsSubscribed
    End Function

    ''' <summary>
    ''' The print parameter selects the clipboard-based variant. Otherwise the dialog-result variant
    ''' is used.
    ''' </summary>
    Public Shared Function Show_vOfficeOneCall() As String
        If AufParameterAktiv(DRUCKPARAM.OfficeOnCallInternal) Then
            Return Show_vOfficeOneCall_FirstTry()
        Else
            Return Show_vOfficeOneCall_BetterWay()
        End If
    End Function

    ''' <summary>
    ''' Formats the dialog result as "link (Betreff: …, Termin: …, Link gültig bis: …)". Parts
    ''' without data are omitted, and the bare link is returned when none exist. No link, or no
    ''' subscription, yields an empty string.
    ''' </summary>
    Private Shared Function Show_vOfficeOneCall_BetterWay() As String
        Dim s As String = String.Empty
        Try
            If IsVOfficeSubscribed() Then
                Dim oResult As LegacyApplications.VOfficeOneCallOptions
                Try
                    oResult = Selvolio.Web.Applications.Run.VOfficeOneCallDialog(Nothing, Nothing)
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Show_vOfficeOneCall")
                    ' When the dialog throws, the message is shown and a fixed option set,
                    ' expiring seven days from now, is formatted instead.
                    oResult = New LegacyApplications.VOfficeOneCallOptions()
                    oResult.InviteLink = "https://meeting.example/api/acceptInvite/INVITE_TOKEN"
                    oResult.Subject = "Testdaten wegen Fehler"
                    oResult.DateTime = Now
                    oResult.ExpirationDate = Now.AddDays(7)
                End Try
                If oResult IsNot Nothing Then
                    Dim sLink As String = oResult.InviteLink
                    If Not String.IsNullOrEmpty(sLink) Then
                        Dim slist As New List(Of String)
                        If Not String.IsNullOrEmpty(oResult.Subject) Then
                            slist.Add("Betreff: " & oResult.Subject)
                        End If
                        If oResult.DateTime.HasValue Then
                            Dim sa As String = "Termin: " & Convert.ToDateTime(oResult.DateTime).ToShortDateString
                            ' A time is appended only when the hour is not zero. For example,
                            ' 14:30 shows "14:30 Uhr", but 00:30 shows the date alone.
                            If Convert.ToDateTime(oResult.DateTime).Hour > 0 Then
                                sa &= " " & Convert.ToDateTime(oResult.DateTime).ToShortTimeString & " Uhr"
                            End If
                            slist.Add(sa)
                        End If
                        If oResult.ExpirationDate.HasValue Then
                            slist.Add("Link gültig bis: " & Convert.ToDateTime(oResult.ExpirationDate).ToShortDateString)
                        End If
                        For Each sx As String In slist
                            If String.IsNullOrEmpty(s) Then
                                s = sx
                            Else
                                s &= ", " & sx
                            End If
                        Next
                        If String.IsNullOrEmpty(s) Then
                            s = sLink
                        Else
                            s = sLink & " (" & s & ")"
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Show_vOfficeOneCall")
        End Try
        Return s
    End Function

    ''' <summary>
    ''' Clears the clipboard, launches the external call and waits until its processes in this
    ''' session have ended, then returns whatever text they left on the clipboard. Clearing first
    ''' keeps older clipboard text from being returned. The result is Nothing if an exception
    ''' occurs.
    ''' </summary>
    Private Shared Function Show_vOfficeOneCall_FirstTry() As String
        Dim oTrace As New XPTrace("vOfficeOneCall", XPtraceAssemblyDebug.RARegister)
        Dim sClipboardString As String = Nothing
        Try
            If oTrace.RADebugFlag(XPtraceSysDebug.RAMain) Then
                oTrace.Monitor("Run.VOfficeOneCall")
            End If
            Clipboard.Clear()
            If oTrace.RADebugFlag Then
                oTrace.Monitor("Run.VOfficeOneCall", "run task")
            End If
            Selvolio.Web.Applications.Run.VOfficeOneCall(Nothing, Nothing)
            If oTrace.RADebugFlag Then
                oTrace.Monitor("Run.VOfficeOneCall", "done")
            End If

            Dim bShowCompleteV_One_dialog As Boolean = False
            Dim iSession As Integer = Process.GetCurrentProcess().SessionId
            If oTrace.RADebugFlag Then
                oTrace.Monitor("Run.VOfficeOneCall", "SessionId = " & iSession.ToString)
            End If
            ' Polls every 3 seconds until no selvolio.web process remains in this session.
            ' Processes in other Windows sessions are ignored so they cannot keep this loop
            ' waiting.
            Do
                ' The first sleep comes before the first check, so the method always waits at
                ' least 3 seconds, even if the process has already ended.
                Threading.Thread.Sleep(3000)
                bShowCompleteV_One_dialog = False
                Dim processlist = From p As Process In Process.GetProcesses()
                                  Where p.ProcessName.ToLower = "selvolio.web"
                For Each p As Process In processlist
                    If p.SessionId = iSession Then
                        If oTrace.RADebugFlag Then
                            oTrace.Monitor("Run.VOfficeOneCall", "process found")
                        End If
                        bShowCompleteV_One_dialog = True
                        Exit For
                    End If
                Next
            Loop While bShowCompleteV_One_dialog
            If oTrace.RADebugFlag Then
                oTrace.Monitor("Run.VOfficeOneCall", "processes finished")
            End If

            ' GetText returns an empty string when the clipboard holds no text, so Length is safe
            ' on the normal path.
            sClipboardString = Clipboard.GetText(TextDataFormat.Text)
            If oTrace.RADebugFlag Then
                oTrace.Monitor("Run.VOfficeOneCall", sClipboardString.Length.ToString)
            End If

        Catch ex As Exception
            If oTrace.RADebugFlag(XPtraceSysDebug.Exception) Then oTrace.Monitor("Run.VOfficeOneCall", "damned", ex.Message)
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Show_vOfficeOneCall")
        Finally
            If oTrace.RADebugFlag(XPtraceSysDebug.Outline) Then
                oTrace.Monitor("Run.VOfficeOneCall")
            End If
            oTrace.Dispose()
        End Try
        Return sClipboardString
    End Function

    ''' <summary>
    ''' Reads the result-file path from [Files]/Result in the given request file and deletes the
    ''' request file. It then writes the invite text to the result file, overwriting it, using the
    ''' Default encoding. Returns True once a result file was written, even if the text was empty.
    ''' </summary>
    Public Shared Function Extern_vOfficeOneCall(sFileName As String) As Boolean
        Dim bRet As Boolean = False
        Try
            If Not String.IsNullOrEmpty(sFileName) Then
                StripAnfuehrungszeichen(sFileName)
                If RARuntime.Instance.RAFileExist(sFileName) Then
                    Dim sBackFile As String = RARuntime.Instance.RAGetProfile("Files", "Result", "", sFileName)
                    clsPDF.LoescheDatei(sFileName)

                    If Not String.IsNullOrEmpty(sBackFile) Then
                        Dim sOneCallData As String = Helper.Show_vOfficeOneCall()
                        Using oBackFile As New System.IO.StreamWriter(sBackFile, False, Encoding.Default)
                            If Not String.IsNullOrEmpty(sOneCallData) Then
                                oBackFile.Write(sOneCallData)
                            End If
                            oBackFile.Close()
                        End Using
                        bRet = True
                    End If
                End If
            End If
        Catch ex As Exception
            ZeigeRAMsgBox(ex.Message, True, "vOffice OneCall - Fehler")
        End Try
        Return bRet
    End Function

#Region "WWDRCK_asPDF"


    ''' <summary>
    ''' Appends one line per failed attachment. For example, index 3 and "fehlt" add "Anlage 3:
    ''' fehlt" followed by a newline.
    ''' </summary>
    Private Shared Sub ErgaenzeFehler(ByRef sFehlerSammlung As String, iIndex As Integer, sFehlerText As String)
        sFehlerSammlung &= "Anlage " & iIndex.ToString & ": " & sFehlerText & vbNewLine
    End Sub

    ''' <summary>
    ''' Stempeln einer einzelnen Datei
    ''' </summary>
    ''' <param name="fileName">Datei</param>
    ''' <param name="iniFileName">Stempel-Definition</param>
    ''' <param name="comment">Kommentar zur Datei</param>
    ''' <returns>False, wenn Vorgang scheiterte</returns>
    Public Shared Function StampIt(fileName As String, iniFileName As String, comment As String) As Boolean
        ' CreateTextStamp returns the path of a stamped copy. That copy replaces the original and
        ' is then deleted. An empty return leaves the file untouched and the result False.
        Dim b As Boolean = False
        Dim sOut As String = String.Empty
        Try
            If RARuntime.Instance.RAFileExist(fileName) Then
                Dim stampStyle As PDFTronLib.StampStyle = InitStampStyle(iniFileName)
                stampStyle.Text = comment
                sOut = PDFTronLib.CreateTextStamp(fileName, stampStyle)
                If Not String.IsNullOrEmpty(sOut) Then
                    System.IO.File.Copy(sOut, fileName, True)
                    b = True
                    ' The delete comes after b is set, so a failing delete still reaches the log
                    ' with b already True.
                    System.IO.File.Delete(sOut)
                End If
            End If
        Catch ex As Exception
            Dim sLogFile As String = IO.Path.Combine(RARuntime.Instance.RAPlatz.LogfilePathCentral, "rm.tvp.anlagestempel.log")
            ' The log is written only if PrepareLogFile allows it. This keeps the log to the
            ' current day's entries.
            If PrepareLogFile(sLogFile) Then
                Using oLog As New IO.StreamWriter(sLogFile, True)
                    oLog.WriteLine("Datei: " & fileName)
                    oLog.WriteLine("Ini-Datei: " & iniFileName)
                    oLog.WriteLine("Kommentar: " & comment)
                    If Not String.IsNullOrEmpty(sOut) Then
                        oLog.WriteLine("RetVal: " & sOut)
                    End If
                    oLog.WriteLine(Now.ToString & "-" & ex.ToString)
                End Using
            End If
        End Try
        Return b
    End Function
    ''' <summary>
    ''' Deletes the log file when it was last written before today, comparing calendar days only. A
    ''' result of 0 from LoescheDatei counts as success. A missing file or a file from today returns
    ''' True, and any exception returns False.
    ''' </summary>
    Private Shared Function PrepareLogFile(sPath As String) As Boolean
        Dim bVal As Boolean = True
        Try

            If RARuntime.Instance.RAFileExist(sPath) Then
                Dim tFile As Date
                tFile = System.IO.File.GetLastWriteTime(sPath)
                tFile = New Date(tFile.Year, tFile.Month, tFile.Day)
                If Date.Today > tFile Then
                    'alte Datei, die nicht von heute ist
                    bVal = clsPDF.LoescheDatei(sPath) = 0
                End If
            End If
        Catch
            bVal = False
        End Try
        Return bVal
    End Function
    ''' <summary>
    ''' Takes the stamp INI path from the StampExtern preparation object. Any exception, including
    ''' one during that step, returns False.
    ''' </summary>
    Public Shared Function StampIt(fileName As String, comment As String) As Boolean
        Dim iniFileName As String = Nothing
        Try
            Using ini As New clsIniPrepare("StampExtern")
                iniFileName = ini.sWWDRCKiniPfad
            End Using
            Return StampIt(fileName, iniFileName, comment)
        Catch Err As Exception
            Return False
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Uses the window accent colour when ColorPrevalence is 1. Otherwise it returns white, or
    ''' ActiveCaption if the key is missing or reading fails. With bWhiteDefault False no default is
    ''' set, so Empty falls through to the opaque blue RGB(0,114,198) at the end.
    ''' </summary>
    Public Shared Function GetAccentColor(Optional bWhiteDefault As Boolean = True) As Drawing.Color
        Dim color As Drawing.Color = Drawing.Color.Empty
        Try
            Dim reg As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\DWM")

            If (reg IsNot Nothing) Then
                If CInt(reg.GetValue("ColorPrevalence")) = 1 Then
                    color = Drawing.ColorTranslator.FromHtml("#" + CInt(reg.GetValue("ColorizationColor")).ToString("X"))
                    Return color
                Else
                    If bWhiteDefault Then
                        color = Drawing.Color.White
                    End If
                End If
            Else
                If bWhiteDefault Then
                    color = SystemColors.ActiveCaption
                End If
            End If
        Catch ex As Exception
            If bWhiteDefault Then
                color = SystemColors.ActiveCaption
            End If
        End Try
        If color = Drawing.Color.Empty Then
            ' Standardfarbe blau
            color = Drawing.Color.FromArgb(0, 114, 198)
        End If
        Return color
    End Function

    ''' <summary>
    ''' Chooses black text on backgrounds brighter than 130 and white otherwise. For example, white
    ''' (255) gets black, while the blue RGB(0,114,198) at 104 gets white.
    ''' </summary>
    Public Shared Function GetForeColor(BackColor As Drawing.Color) As Drawing.Color
        If PerceivedBrightness(BackColor) > 130 Then
            GetForeColor = Drawing.Color.Black
        Else
            GetForeColor = Drawing.Color.White
        End If
    End Function

    ''' <summary>
    ''' Averages the three channels. Converting R to Integer first makes the whole sum Integer,
    ''' because adding Bytes alone could overflow. For example, (0+198+114)/3 = 104.
    ''' </summary>
    Public Shared Function PerceivedBrightness(c As Drawing.Color) As Integer
        Return CInt((CInt(c.R) + c.B + c.G) / 3)
    End Function

End Class
