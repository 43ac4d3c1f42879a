' Collects recipients, subject, body text and attachments for an e-mail and shows a modal dialog
' in which the user chooses how the main document is sent: as body text, as HTML, or attached as
' PDF, original or ODT. It then hands everything to one of several mail routes. Callers set the
' public properties, SetAnlage and Receipient, then call EmailVersand, which shows the dialog and,
' on OK, runs ConvertAttachments, CheckMailFormats and SendMail in that order, then deletes the
' temporary files gathered in one shared list. Conversions of the main document are requested
' through DocTypeEvent, whose handler must supply the produced file. The format actually sent is
' written to the INI file, and CheckModus reads it back the next time the dialog loads.
Imports System.IO
Imports galvolin.common.contracts
Imports galvolin.common.out
Imports galvolin.common.ramain
Imports galvolin.ui

Namespace ui
Partial Public Class frmEmail


#Region "Declaration"

    ''' <summary>
    ''' Prefix that marks Document as a file path rather than literal text: where SendMail finds it,
    ''' the prefix is cut off and the remainder is used as the body file.
    ''' </summary>
    Public Const KENNUNG_sDocumentIsFile As String = "Schnickebuckehuckenwuschwusch:"

    ''' <summary>
    ''' Result of SetAnlage; the description is checked before the path, so a call with both empty
    ''' returns NO_DESCRIPTION.
    ''' </summary>
    Public Enum EMAIL_ANLAGENERROR As Short
        NONE = 0
        NO_DESCRIPTION = -1
        NO_FILE = -2
    End Enum

    ''' <summary>
    ''' Values follow declaration order: NONE 0, PDF 1, TIF 2, HTML 3, TEXT 4, DOC 5, DOCX 6, RTF 7,
    ''' DOKUMENT 8, AUSWAHL 9, ATTACHMENTS 10, ODT 11. EmailVersand stores these numbers in the INI
    ''' and CheckModus tests them with a bitwise And, so reordering or inserting members changes how
    ''' stored settings are read back.
    ''' </summary>
    Public Enum EMAIL_VERSANDFORMAT As Short
        NONE = 0            ' unbekannt; Vorbelegung Format beim Einlesen
        PDF
        TIF
        HTML
        TEXT
        DOC
        DOCX
        RTF
        DOKUMENT            ' DOC oder DOCX oder RTF
        AUSWAHL             ' Text oder Original oder PDF
        ATTACHMENTS         '  Voreinstellung; angehangene Dateien/ Anlagendateien
        ODT
    End Enum

    Public Delegate Sub DocTypeEvent_Handler(ByVal sender As Object, ByVal e As frmEmail.DocumentEventTypeEvntArgs)

    ''' <summary>
    ''' Raised by CheckMailFormat once per requested conversion. A subscriber is expected to produce
    ''' the file and set File, and optionally AutoDeleteFile, on the args; if it sets nothing, no
    ''' document attachment is added.
    ''' </summary>
    Public Event DocTypeEvent As DocTypeEvent_Handler

    ''' <summary>
    ''' Carries a conversion request out to the DocTypeEvent handler and brings the produced file
    ''' back. DocType and DocumentName are fixed by the constructor; the handler writes File and
    ''' AutoDeleteFile, and CheckMailFormat reads them after RaiseEvent returns.
    ''' </summary>
    Public Class DocumentEventTypeEvntArgs
        Inherits System.EventArgs
        Private iType As EMAIL_VERSANDFORMAT = EMAIL_VERSANDFORMAT.NONE
        Private sFile As String = Nothing
        Private sDocName As String = Nothing
        Private bDeleteFile As Boolean = False

        Public ReadOnly Property DocType() As EMAIL_VERSANDFORMAT
            Get
                Return iType
            End Get
        End Property

        Public Property AutoDeleteFile() As Boolean
            Get
                Return bDeleteFile
            End Get
            Set
                bDeleteFile = Value
            End Set
        End Property

        Public Property File() As String
            Get
                Return sFile
            End Get
            Set
                sFile = Value
            End Set
        End Property

        Public ReadOnly Property DocumentName() As String
            Get
                Return sDocName
            End Get
        End Property

        Public Sub New(ByVal DocType As EMAIL_VERSANDFORMAT, ByVal DocName As String)
            sDocName = DocName
            iType = DocType
        End Sub
    End Class

    ''' <summary>
    ''' One attachment entry. SetAnlage sets iNummer to the entry's 1-based position right after
    ''' adding it, and ConvertAttachments later uses that number as the insertion index so a
    ''' converted PDF lands just after its source. Entries built in CheckMailFormat keep iNummer at
    ''' 0.
    ''' </summary>
    Private Class AnlagenItem
        Public sBezeichnung As String = Nothing
        Friend iNummer As Int32 = Nothing
        Public sPfad As String = Nothing
        ''' <summary>
        ''' True marks the file as temporary. CheckMailFormats, CheckMailFormat and
        ''' ConvertAttachments turn such entries into paths on the deletion list, with exceptions
        ''' for the Outlook component.
        ''' </summary>
        Public bAutoDelete As Boolean = Nothing

        Public ReadOnly Property Nummer() As Int32
            Get
                Return iNummer
            End Get
        End Property

    End Class


    Private oXPTrace As galvolin.common.xptrace.XPTrace
    Private sAufrufer As String = String.Empty
    Private sIniFile As String = String.Empty

    ''' <summary>
    ''' Format the dialog starts from and, after CheckMailFormats, the format actually sent;
    ''' EmailVersand persists its numeric value.
    ''' </summary>
    Private iVersandformat As EMAIL_VERSANDFORMAT = EMAIL_VERSANDFORMAT.NONE
    Private sDocumentName As String = String.Empty
    ''' <summary>
    ''' Body content: either plain text or KENNUNG_sDocumentIsFile followed by a path. SendMail sets
    ''' it to Nothing when the attachment or HTML box is checked, and may cut off the prefix in
    ''' place.
    ''' </summary>
    Private sDocument As String
    Private sBemerkung As String = String.Empty
    ''' <summary>
    ''' Recipients, with the address in sWertZugeordnet and the display text in sWert.
    ''' cboAdressen_Validated rebuilds the list from the combo, and SendMail joins the addresses
    ''' with "; ".
    ''' </summary>
    Private oEmpfänger As New List(Of WerteListe)
    Private sCC As String = String.Empty
    Private sBCC As String = String.Empty
    ''' <summary>
    ''' Set by the constructor. It decides in CheckMailFormats whether a DOCX original may go out as
    ''' DOCX, and it is passed to GetDruckdateiformat in CheckStdFormat.
    ''' </summary>
    Private bDOCX As Boolean = False
    Private sStdDocFormat As String = String.Empty
    Private sAdrNr As String = String.Empty
    ''' <summary>
    ''' Set while the form itself fills the file number or the address combo. XpAktenNr1_Validated
    ''' and cboAdressen_SelectedIndexChanged return at once while it is set, so they do not react to
    ''' programmatic changes.
    ''' </summary>
    Private bInit As Boolean = False
    Private bModusLibre As Boolean = False
    Private _From As String = Nothing
    Private _APNr As Int32
    ''' <summary>
    ''' Mail component chosen in the constructor. It stays Nothing when neither constructor branch
    ''' creates it; Mailkomponente then reports NONE, and the last route in SendMail creates a MAPI
    ''' instance on demand.
    ''' </summary>
    Private oEmail As EMail
    ''' <summary>
    ''' Attachments in send order. CheckMailFormat inserts converted main documents at index 0, and
    ''' ConvertAttachments filters the list, inserts PDFs and renames files.
    ''' </summary>
    Private oAnlage As New List(Of AnlagenItem)
    Private bSilentModus As Boolean = False
    Private msAktennummer As String = Nothing
    ''' <summary>
    ''' Set by InitialisiereAnlageName to "DOC", "DOCX", "RTF" or Nothing. The value "RTF" makes
    ''' CheckMailFormats request an RTF conversion whenever the original box is checked.
    ''' </summary>
    Private sOriginalFormat As String = Nothing
    ''' <summary>
    ''' Together with sTextBeforeEdit, keeps the combo text while XpComboPH is edited so that
    ''' XpComboPH_Loaded can restore it.
    ''' </summary>
    Private bEditMode As Boolean = False
    Private sTextBeforeEdit As String = Nothing


    ''' <summary>
    ''' Short body text. When set it takes precedence over Document in the external and OutlookNET
    ''' routes, and it fills in for an empty Document in the EMail route.
    ''' </summary>
    Private sKurzbriefBody As String = Nothing


#End Region


    Public Sub New(ByVal sIniDatei As String, ByVal sHilfedatei As String, ByVal bDocxOK As Boolean,
                   Optional ByVal sAufrufInstanz As String = Nothing,
                   Optional ByVal iTechnik As EMail.MAIL_KOMPONENTE = EMail.MAIL_KOMPONENTE.MAPI)

        Dim bOutlookRunning As Boolean = False

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungscode nach dem InitializeComponent()-Aufruf hinzu.
        If sAufrufInstanz IsNot Nothing Then
            sAufrufer = sAufrufInstanz
        End If
        ' A Nothing argument leaves the String.Empty default in place, so sAufrufer and sIniFile
        ' are never Nothing.
        If sIniDatei IsNot Nothing Then
            sIniFile = sIniDatei
        End If

        bDOCX = bDocxOK

        oXPTrace = New galvolin.common.xptrace.XPTrace(Name, XPtraceAssemblyDebug.Textverarbeitung)

        If oXPTrace IsNot Nothing AndAlso oXPTrace.RADebugFlag() Then
            oXPTrace.Monitor("New", sAufrufer)
            oXPTrace.Monitor(iTechnik.ToString)
        End If

        ' The help file opens on topic id "2700" for this form.
        Dim oHelp = RaHelpProvider1
        With oHelp
            .HelpNamespace = sHilfedatei
            .SetHelpKeyword(Me, "2700")
            .SetHelpNavigator(Me, HelpNavigator.TopicId)
            .SetShowHelp(Me, True)
        End With

        ' An explicit OUTLOOK request is used directly. Otherwise a component is created only when
        ' TestRMXRunning("") is true. If EMail then settles on TOBIT and no Outlook process was
        ' found at the first check, any Outlook processes present now are killed, with failures
        ' ignored, and the component is replaced by an OUTLOOK one.
        If Not iTechnik = EMail.MAIL_KOMPONENTE.OUTLOOK Then
            If TestRMXRunning("") Then
                bOutlookRunning = Process.GetProcessesByName("Outlook").Count > 0
                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("New", "Outlook läuft: " & bOutlookRunning.ToString)
                oEmail = New EMail(iTechnik)
                If oEmail.MailModus = EMail.MAIL_KOMPONENTE.TOBIT Then
                    If Not bOutlookRunning Then
                        Dim akt_process As Process
                        Dim liste_process() As Process = Process.GetProcessesByName("Outlook")
                        For Each akt_process In liste_process
                            Try
                                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("New", "beende Outlook!")
                                akt_process.Kill()
                            Catch
                            End Try
                        Next
                        oEmail = New EMail(EMail.MAIL_KOMPONENTE.OUTLOOK)
                    End If

                End If
                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("akt.Mailkomponente:", oEmail.MailModus.ToString)
            End If
        Else
            oEmail = New EMail(iTechnik)
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("akt.Mailkomponente:", oEmail.MailModus.ToString)
        End If

        ' The name combo gets its mask only when masken.dat carries the expected entry; otherwise
        ' the missing entry is just traced.
        If Me.IsMaskeDefined Then
            Me.XpComboPH.Maske = XPMasken.PlatzhaltervorbelegungAnlagename
        ElseIf oXPTrace.RADebugFlag(XPtraceSysDebug.Test2) Then
            oXPTrace.Monitor("New", "In der Masken.dat fehlt Eintrag AnlName oder Eintrag nicht erkannt")
        End If

        ' The same white backgrounds are set again in frmEmail_Load.
        Me.BackColor = Color.White
        Me.XpFrame1.BackColor = Color.White
        Me.XpFrame2.BackColor = Color.White
        Me.XpFrame3.BackColor = Color.White


        ' IsRMMobilBox true hides the toolbar help button; frmEmail_Load repeats this.
        If IsRMMobilBox() Then
            Me.XpToolBar1.Button(BtnIds.idHilfe).Visible = False
        End If

    End Sub


    ''' <summary>
    ''' Reads masken.dat from the "mas" folder under the data path and searches the lower-cased text
    ''' for "anlname=118" followed by a tab. A missing file or a read error gives False; the error
    ''' is only traced.
    ''' </summary>
    Private Function IsMaskeDefined() As Boolean
        Dim bReturn As Boolean = False

        Dim sPfad As String = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath) & "mas\masken.dat"
        If File.Exists(sPfad) Then
            Try

                bReturn = File.ReadAllText(sPfad).ToLower.Contains("anlname=118" & vbTab)
            Catch ex As Exception
                If Me.oXPTrace IsNot Nothing AndAlso oXPTrace.RADebugFlag(XPtraceSysDebug.Test2) Then
                    oXPTrace.Monitor("frmEmail", "lesen masken.dat", ex.Message)
                End If
            End Try

        End If

        Return bReturn

    End Function


    Public Property Kurzbrieftext As String
        Set(value As String)
            sKurzbriefBody = value
        End Set
        Get
            Return sKurzbriefBody
        End Get
    End Property


    Public ReadOnly Property Anlagenanzahl() As Integer
        Get
            Return oAnlage.Count
        End Get
    End Property

    Public Property SilentMode() As Boolean
        Get
            Return bSilentModus
        End Get
        Set
            bSilentModus = Value
        End Set
    End Property

    Public Property Ansprechpartner() As Integer
        Get
            Return _APNr
        End Get
        Set
            _APNr = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting Nothing stores String.Empty. frmEmail_Load shows this name in XpComboPH, and
    ''' InitialisiereAnlageName and CheckModus take its extension from it.
    ''' </summary>
    Public Property DocumentName() As String
        Get
            Return sDocumentName
        End Get
        Set(ByVal Value As String)
            If Value IsNot Nothing Then
                sDocumentName = Value
            Else
                sDocumentName = String.Empty
            End If
        End Set
    End Property

    ''' <summary>
    ''' NONE when the constructor created no component; CheckMailFormats and SendMail compare this
    ''' value against OUTLOOK.
    ''' </summary>
    Public ReadOnly Property Mailkomponente() As EMail.MAIL_KOMPONENTE
        Get
            If oEmail Is Nothing Then
                Return EMail.MAIL_KOMPONENTE.NONE
            Else
                Return oEmail.MailModus
            End If
        End Get
    End Property

    Public Property Absender() As String
        Get
            Absender = _From
        End Get
        Set(ByVal Value As String)
            _From = Value
        End Set
    End Property

    Public Property Document() As String
        Get
            Return sDocument
        End Get
        Set(ByVal Value As String)
            sDocument = Value
        End Set
    End Property


    Public Property Versandformat() As EMAIL_VERSANDFORMAT
        Get
            Return iVersandformat
        End Get
        Set(ByVal Value As EMAIL_VERSANDFORMAT)
            iVersandformat = Value
        End Set
    End Property

    Public Property Bemerkung() As String
        Get
            Return sBemerkung
        End Get
        Set(ByVal Value As String)
            If Value IsNot Nothing Then
                sBemerkung = Value
            Else
                sBemerkung = String.Empty
            End If
        End Set
    End Property

    Public ReadOnly Property Empfänger() As List(Of WerteListe)
        Get
            Return oEmpfänger
        End Get
    End Property


    Public Property CC() As String
        Get
            Return sCC
        End Get
        Set(ByVal Value As String)
            If Value IsNot Nothing Then
                sCC = Value
            Else
                sCC = String.Empty
            End If
        End Set
    End Property

    Public Property BCC() As String
        Get
            Return sBCC
        End Get
        Set(ByVal Value As String)
            If Value IsNot Nothing Then
                sBCC = Value
            Else
                sBCC = String.Empty
            End If
        End Set
    End Property

    ''' <summary>
    ''' Keeps the value only when Val reads it as a positive number: "12" is kept, while "0", "-3"
    ''' or "abc" become String.Empty.
    ''' </summary>
    Public Property AdressNummer() As String
        Get
            Return sAdrNr
        End Get
        Set(ByVal Value As String)
            If Val(Value) > 0 Then
                sAdrNr = Value
            Else
                sAdrNr = String.Empty
            End If
        End Set
    End Property


    Public Property AktenNummer As String
        Get
            Return msAktennummer
        End Get
        Set(value As String)
            msAktennummer = value
        End Set
    End Property


    ''' <summary>
    ''' Protected Overloads that only forward to the base ShowDialog; EmailVersand shows the form
    ''' through the parameterless one.
    ''' </summary>
    Protected Overloads Overridable Function ShowDialog() As DialogResult
        ' Zero parameters
        Return MyBase.ShowDialog()
    End Function


    Protected Overloads Overridable Function ShowDialog(ByVal owner As IWin32Window) As DialogResult
        ' One parameter
        Return MyBase.ShowDialog(owner)
    End Function


    ''' <summary>
    ''' These Show overloads have empty bodies, so calls that resolve to them display nothing;
    ''' EmailVersand displays the form with ShowDialog instead.
    ''' </summary>
    Protected Overloads Overridable Sub Show(ByVal owner As System.Windows.Forms.IWin32Window)
        ' One parameter
    End Sub


    Protected Overloads Overridable Sub Show()
        ' Zero parameters
    End Sub


    ''' <summary>
    ''' Checks chkText only when there is body content; chkText_CheckedChanged then enables chkHTML.
    ''' </summary>
    Public Sub EnableBodyDocument()
        If Not String.IsNullOrEmpty(sDocument) Then chkText.Checked = True

    End Sub


    ' Anlagedatei liefern
    '
    Public Function GetAnlagefile(ByVal iIdx As Integer) As String
        ' An index at or beyond Count returns Nothing. After EmailVersand the order and the paths
        ' reflect conversion and renaming.
        Dim sReturn As String = Nothing
        If iIdx < oAnlage.Count Then
            sReturn = oAnlage(iIdx).sPfad
        End If
        Return sReturn
    End Function


    ' Anlagen-Löschflag liefern
    '
    Public Function GetAnlagenLöschflag(ByVal iIdx As Integer) As Boolean
        ' An index at or beyond Count returns False.
        Dim bReturn As Boolean = False
        If iIdx < oAnlage.Count Then
            bReturn = oAnlage(iIdx).bAutoDelete
        End If
        Return bReturn
    End Function

    ' Anlagedatei löschen
    '
    Public Function DeleteAnlagefile(ByVal idx As Integer) As Boolean
        ' Removes only the list entry, not the file on disk. Later entries move down one index, so
        ' several removals by index should go from the highest index down.
        Dim bReturn As Boolean = False
        If idx >= 0 AndAlso idx < oAnlage.Count Then
            Try
                oAnlage.RemoveAt(idx)

                If oXPTrace.RADebugFlag() Then
                    oXPTrace.Monitor("DelAnlagefile", "Anlage Nr. " & idx.ToString & " gelöscht!")
                End If

                bReturn = True

            Catch
                If oXPTrace.RADebugFlag(XPtraceSysDebug.Test2) Then
                    Me.oXPTrace.Monitor("DelAnlagefile", "Kann Anlage nicht entfernen: ", oAnlage(idx).sPfad)
                End If
            End Try
        Else
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Test2) Then
                oXPTrace.Monitor("DelAnlagefile", "Index nicht korrekt: " & idx.ToString)
            End If
        End If
        Return bReturn
    End Function


    ' MAPI des STAMM_PC_Vars.MailType anmelden
    '
    Public Function MAPILogon() As Boolean
        ' Returns False when there is no component or when Logon throws; the exception is only
        ' traced.
        Dim bReturn As Boolean = False
        If oEmail IsNot Nothing Then
            Try
                If oXPTrace.RADebugFlag() Then
                    oXPTrace.Monitor("MAPILogon", "Logon")
                End If
                bReturn = oEmail.Logon(IntPtr.Zero, Nothing, Nothing)
            Catch ex As Exception
                If oXPTrace.RADebugFlag(XPtraceSysDebug.Test2) Then
                    oXPTrace.Monitor("MAPILogon", "Fehler", ex.Message)
                End If
            End Try

        End If
        Return bReturn
    End Function


    ' MAPI des STAMM_PC_Vars.MailType abmelden
    '
    Public Sub MAPILogoff()
        ' Does nothing without a component; an exception from Logoff is only traced.
        If oEmail IsNot Nothing Then
            Try
                If oXPTrace.RADebugFlag() Then
                    oXPTrace.Monitor("MAPILogoff", "Logoff")
                End If
                oEmail.Logoff()
            Catch ex As Exception
                If oXPTrace.RADebugFlag(XPtraceSysDebug.Test2) Then
                    oXPTrace.Monitor("MAPILogoff", "Fehler", ex.Message)
                End If
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Clears recipients, attachments, CC, BCC, subject, body, document name, file number and short
    ''' text so the form can be reused. The format, sender, silent mode, contact number and address
    ''' number are kept.
    ''' </summary>
    Public Sub Reset()
        ' Empfänger löschen
        oEmpfänger.Clear()
        ' Anlagen löschen
        '
        oAnlage.Clear()
        sCC = String.Empty
        sBCC = String.Empty
        sBemerkung = String.Empty
        sDocument = String.Empty
        sDocumentName = String.Empty
        msAktennummer = String.Empty
        sKurzbriefBody = Nothing

    End Sub


    ''' <summary>
    ''' Adds an address with an empty display text and ignores Nothing or empty input.
    ''' AdressatenAuswahl later ticks the combo item whose ItemData equals this address.
    ''' </summary>
    Public Sub Receipient(ByVal sAdresse As String)
        Dim oItem As WerteListe

        If Not String.IsNullOrEmpty(sAdresse) Then
            oItem = New WerteListe(Nothing, Nothing, Nothing, Nothing)
            oItem.sWert = String.Empty
            oItem.sWertZugeordnet = sAdresse
            oEmpfänger.Add(oItem)
        End If
    End Sub

    ''' <summary>
    ''' The setter applies the mode immediately through SetModusLibreOffice.
    ''' </summary>
    <Obsolete("veraltet! Soll nicht mehr verwendet werden")>
    Public Property LibreOffice() As Boolean
        Get
            Return bModusLibre
        End Get
        Set(value As Boolean)
            bModusLibre = value
            SetModusLibreOffice()
        End Set
    End Property

    ''' <summary>
    ''' Called from the LibreOffice setter and again at the end of frmEmail_Load, so it overrides
    ''' the boxes set by CheckModus. With the mode on, ODT becomes visible, the text and HTML boxes
    ''' are hidden, text mode is disabled, Original is cleared and PDF is forced. With the mode off
    ''' it only hides ODT and enables chkText.
    ''' </summary>
    Private Sub SetModusLibreOffice()
        chkODT.Visible = bModusLibre
        chkText.Enabled = Not bModusLibre
        If bModusLibre Then
            If chkOriginal.Checked Then chkOriginal.Checked = False
            chkPDF.Checked = True
            chkHTML.Visible = Not bModusLibre
            chkText.Visible = Not bModusLibre
        End If
    End Sub

    ''' <summary>
    ''' The entry number is the 1-based position at the moment of adding, so the third successful
    ''' call gets 3. Paths are not checked for duplicates; the same file added twice gives two
    ''' entries.
    ''' </summary>
    Public Function SetAnlage(ByVal sBezeichnung As String, ByVal sDateiPfad As String, Optional bDelete As Boolean = False) As EMAIL_ANLAGENERROR
        Dim oItem As AnlagenItem
        Dim enReturn As EMAIL_ANLAGENERROR = EMAIL_ANLAGENERROR.NONE

        If Not String.IsNullOrEmpty(sBezeichnung) Then
            If Not String.IsNullOrEmpty(sDateiPfad) Then
                oItem = New AnlagenItem()
                oItem.sBezeichnung = sBezeichnung
                oItem.sPfad = sDateiPfad
                oItem.bAutoDelete = bDelete
                oAnlage.Add(oItem)
                oItem.iNummer = oAnlage.Count
            Else
                enReturn = EMAIL_ANLAGENERROR.NO_FILE
            End If
        Else
            enReturn = EMAIL_ANLAGENERROR.NO_DESCRIPTION
        End If
        Return enReturn
    End Function

    ' Mailkonstrukt:
    ' Anlagen:
    '   Original:   False --> Anlagen löschen
    '   True:       Format checken Originalformat!!! 
    '   PDF:        PDF konvertieren
    ' Text:
    '   HTML:   ?
    '   Text:    ?

    Public Function EmailVersand(ByVal vfVersandart As EMAIL_VERSANDFORMAT) As DialogResult
        ' Ignore is returned when ShowDialog throws, Cancel comes straight from the dialog, and
        ' Abort means SendMail returned non-zero. Files on sFilesToDelete are deleted only after
        ' sending, because the mail routes receive their paths.
        Dim enReturn As DialogResult = DialogResult.Ignore
        Dim bOK As Boolean
        Dim sFilesToDelete As New List(Of String)

        ' NONE keeps whatever format was set earlier through Versandformat.
        If Not vfVersandart = EMAIL_VERSANDFORMAT.NONE Then
            iVersandformat = vfVersandart
        End If

        Try
            enReturn = Me.ShowDialog()
            If enReturn = DialogResult.OK Then
                ' 2. evtl. Datei konvertieren, kopieren, hinzufügen
                If Not iVersandformat = EMAIL_VERSANDFORMAT.ATTACHMENTS Then
                    ' Filtering and PDF conversion run before the format check, so the
                    ' main-document file that CheckMailFormat inserts at index 0 is neither
                    ' filtered nor renamed. In ATTACHMENTS mode the list is sent as given.
                    ConvertAttachments(sFilesToDelete)
                End If
                ' 1. Format prüfen und mailen
                bOK = CheckMailFormats(sFilesToDelete)
                ' Only a successful format check leads to SendMail.
                If bOK Then
                    If SendMail() <> 0 Then
                        enReturn = DialogResult.Abort
                    End If
                End If
                ' Example: with PDF and Original both checked, CheckMailFormats leaves AUSWAHL, so
                ' "9" is stored, and CheckModus ticks both boxes on the next load.
                If Not iVersandformat = EMAIL_VERSANDFORMAT.ATTACHMENTS Then
                    RARuntime.Instance.RAPutProfile("EMail", "Format", CStr(CInt(iVersandformat)), sIniFile)
                End If

                ' Deletion errors are shown to the user except when Err.Number is 57; the loop
                ' goes on with the next file.
                For Each sFile As String In sFilesToDelete
                    Try
                        File.Delete(sFile)
                    Catch ex As Exception
                        If Err.Number <> 57 Then
                            MsgBox(ex.Message & vbCr & "Datei: " & sFile, MsgBoxStyle.Information)
                        End If
                    End Try
                Next

            End If
        Catch
            GenerateError("frmEmail.EmailVersand")
        End Try

        Return enReturn
    End Function

    ''' <summary>
    ''' Turns the checkbox state into conversion requests and the final iVersandformat. There are
    ''' three modes. ATTACHMENTS sends oAnlage as given and succeeds only with at least one entry. A
    ''' checked and enabled chkText sends the body as text or HTML. Otherwise the main document is
    ''' requested as PDF, original and/or ODT; here the result is that of the last request made, and
    ''' it stays False when no request runs.
    ''' </summary>
    Private Function CheckMailFormats(ByVal sDeleteFilesList As List(Of String)) As Boolean
        Dim bOK As Boolean = False

        If iVersandformat = EMAIL_VERSANDFORMAT.ATTACHMENTS Then
            Try
                For Each oItem In oAnlage
                    ' The files of auto-delete entries join the deletion list once each, but not
                    ' when the Outlook component is active.
                    If oItem.bAutoDelete AndAlso Mailkomponente <> EMail.MAIL_KOMPONENTE.OUTLOOK Then
                        If Not sDeleteFilesList.Contains(oItem.sPfad) Then
                            sDeleteFilesList.Add(oItem.sPfad)
                        End If
                    End If
                Next

                bOK = (oAnlage.Count > 0)
            Catch ex As Exception
                bOK = True
            End Try
        ElseIf chkText.Enabled AndAlso chkText.Checked Then
            ' Textmail; kein Anlagenverzeichnis
            If chkHTML.Checked Then
                ' Umwandlung notwendig
                bOK = CheckMailFormat(sDeleteFilesList, EMAIL_VERSANDFORMAT.HTML)
                ' HTML is recorded only after a successful conversion; plain text needs no
                ' conversion, so that branch succeeds.
                If Not bOK Then
                    MsgBox("Fehler beim Erstellen der Nachricht im HTML-Format")
                Else
                    iVersandformat = EMAIL_VERSANDFORMAT.HTML
                End If
            Else
                iVersandformat = EMAIL_VERSANDFORMAT.TEXT
                bOK = True
            End If

        Else
            ' 1. Anlagen prüfen...
            If chkPDF.Checked Then
                ' Umwandlung notwendig
                bOK = CheckMailFormat(sDeleteFilesList, EMAIL_VERSANDFORMAT.PDF)
                ' With Original also checked, the final format is decided in the block below.
                If Not bOK Then
                    MsgBox("Fehler beim Erstellen der Nachricht im PDF-Format")
                ElseIf Not chkOriginal.Checked Then
                    iVersandformat = EMAIL_VERSANDFORMAT.PDF
                End If
            End If
            If chkOriginal.Checked Then
                ' Umwandlung notwendig
                If iVersandformat = EMAIL_VERSANDFORMAT.DOC Or iVersandformat = EMAIL_VERSANDFORMAT.DOCX Then
                    ' With bDOCX a DOC original is requested as DOC and a DOCX original as DOCX;
                    ' without it both are requested as DOC.
                    If bDOCX Then
                        If iVersandformat = EMAIL_VERSANDFORMAT.DOC Then
                            bOK = CheckMailFormat(sDeleteFilesList, EMAIL_VERSANDFORMAT.DOC)
                        Else
                            bOK = CheckMailFormat(sDeleteFilesList, EMAIL_VERSANDFORMAT.DOCX)
                        End If
                        If Not bOK Then
                            MsgBox("Fehler beim Erstellen der Nachricht im DOCX-Format")
                        Else
                            iVersandformat = EMAIL_VERSANDFORMAT.DOKUMENT
                        End If
                    Else
                        bOK = CheckMailFormat(sDeleteFilesList, EMAIL_VERSANDFORMAT.DOC)
                        If Not bOK Then
                            MsgBox("Fehler beim Erstellen der Nachricht im DOC-Format")
                        Else
                            iVersandformat = EMAIL_VERSANDFORMAT.DOKUMENT
                        End If
                    End If
                End If
                ' RTF is also requested when InitialisiereAnlageName found no extension and fell
                ' back to "RTF", whatever iVersandformat says.
                If iVersandformat = EMAIL_VERSANDFORMAT.RTF Or sOriginalFormat = "RTF" Then
                    bOK = CheckMailFormat(sDeleteFilesList, EMAIL_VERSANDFORMAT.RTF)
                    If Not bOK Then
                        MsgBox("Fehler beim Erstellen der Nachricht im RTF-Format")
                    Else
                        iVersandformat = EMAIL_VERSANDFORMAT.DOKUMENT
                    End If
                End If

                ' Example: PDF and Original checked with a DOCX source gives DOKUMENT after the
                ' conversion and then AUSWAHL here.
                If chkPDF.Checked Then iVersandformat = EMAIL_VERSANDFORMAT.AUSWAHL     ' beide wurden angehakt
            End If

            ' 2. Text müssen nicht geprüft werden, da nur HTML (später?) als Konstrukt neu erstellt wird...
            If chkODT.Enabled AndAlso chkODT.Checked Then
                ' Umwandlung notwendig
                bOK = CheckMailFormat(sDeleteFilesList, EMAIL_VERSANDFORMAT.ODT)
                ' An ODT request runs only while chkODT is enabled, and its result replaces bOK
                ' and iVersandformat from the blocks above.
                If Not bOK Then
                    MsgBox("Fehler beim Erstellen der Nachricht im ODT-Format")
                Else
                    iVersandformat = EMAIL_VERSANDFORMAT.ODT
                End If
            End If

        End If

        Return bOK
    End Function


    ''' <summary>
    ''' Requests one conversion of the main document through DocTypeEvent, naming it with
    ''' GetAnlageName(1). HTML is requested only while chkHTML is enabled, and formats outside the
    ''' listed ones request nothing and return True. If the handler leaves File as Nothing, the
    ''' result is also True and no attachment is added. A File that does not exist returns False. An
    ''' existing file goes in at index 0, titled with the document name, or "Anlage" when that is
    ''' empty.
    ''' </summary>
    Private Function CheckMailFormat(ByVal sDelFileList As List(Of String), ByVal iFormat As EMAIL_VERSANDFORMAT) As Boolean
        Dim oArgs As DocumentEventTypeEvntArgs = Nothing
        Dim oItem As AnlagenItem
        Dim bOK As Boolean = True


        Dim sAnlagenName As String = GetAnlageName(1)
        Select Case iFormat
            Case EMAIL_VERSANDFORMAT.HTML
                If chkHTML.Enabled Then
                    oArgs = New DocumentEventTypeEvntArgs(EMAIL_VERSANDFORMAT.HTML, sAnlagenName)
                End If
            Case EMAIL_VERSANDFORMAT.PDF, EMAIL_VERSANDFORMAT.DOC, EMAIL_VERSANDFORMAT.DOCX, EMAIL_VERSANDFORMAT.RTF, EMAIL_VERSANDFORMAT.ODT
                oArgs = New DocumentEventTypeEvntArgs(iFormat, sAnlagenName)
            Case Else
        End Select

        If oArgs IsNot Nothing Then
            RaiseEvent DocTypeEvent(Me, oArgs)

            If oArgs.File IsNot Nothing Then
                ' 2. Check Datei vorhanden; Aufruf entsprechende Konversion
                If File.Exists(oArgs.File) Then
                    ' 3. Anlagenitem einfügen
                    oItem = New AnlagenItem
                    oItem.sBezeichnung = IIf(oArgs.DocumentName = String.Empty, "Anlage", oArgs.DocumentName).ToString
                    oItem.sPfad = oArgs.File
                    oAnlage.Insert(0, oItem)
                    ' Auto-delete files go on the caller's deletion list unless the component is
                    ' Outlook; with no component at all they are listed too.
                    If oArgs.AutoDeleteFile Then
                        If oEmail Is Nothing Then
                            ' Pfade an calling deligate übergeben
                            sDelFileList.Add(oArgs.File)
                        Else
                            If oEmail.MailModus <> EMail.MAIL_KOMPONENTE.OUTLOOK Then
                                ' Pfade an calling deligate übergeben - nicht löschen bei Outlook
                                sDelFileList.Add(oArgs.File)
                            End If
                        End If

                    End If
                Else
                    bOK = False
                End If
            End If
        End If

        Return bOK
    End Function


    ''' <summary>
    ''' Returns 0 for success and -1 for failure. When the component is not Outlook,
    ''' TestRMXRunning(sAufrufer) is false and RAisRunningAsDirectVersion is false, the mail leaves
    ''' through an external process (OutlookNET data or an OfficeHelper message) and the method
    ''' returns there. Otherwise the routes are tried in order: interactive Outlook through
    ''' RAEBriefNeu.OpenEBrief; silent sends through RAEBriefNeu.CreateEBrief; OutlookNET when
    ''' available; and finally the EMail component.
    ''' </summary>
    Public Overridable Function SendMail() As Integer
        Dim iReturn As Integer = 0
        Dim sTo As String = String.Empty

        Try
            ' Blank addresses are skipped and the rest are joined with "; ". Two recipients give
            ' "a; b; ", which is trimmed to "a; b".
            For Each oItem In oEmpfänger
                If Not String.IsNullOrWhiteSpace(oItem.sWertZugeordnet) Then
                    sTo = sTo & oItem.sWertZugeordnet & "; "
                End If
            Next
            If sTo.EndsWith("; ") Then
                sTo = sTo.Substring(0, sTo.Length - 2)
            End If
        Catch ex As Exception
            MsgBox("Fehler beim Einlesen der Empfänger:" & vbCr & ex.Message, MsgBoxStyle.OkOnly, "SendMail")
        End Try
        ' A trailing ";" inside the last address is dropped as well.
        If Not String.IsNullOrEmpty(sTo) AndAlso sTo.EndsWith(";") Then
            sTo = sTo.Substring(0, sTo.Length - 1)
        End If


        ' With the attachment or HTML box checked, the body text is discarded and the document is
        ' not sent as body text.
        If sDocument IsNot Nothing Then
            If Me.chkAttachment.Checked Then
                sDocument = Nothing ' Dateinamen als Hinweis für SC?
            ElseIf Me.chkHTML.Checked Then
                sDocument = Nothing
            End If
        End If

        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("SendMail", Mailkomponente.ToString)
        If Not Mailkomponente = EMail.MAIL_KOMPONENTE.OUTLOOK AndAlso Not TestRMXRunning(sAufrufer) AndAlso Not RAisRunningAsDirectVersion() Then
            ' nicht im DebugModus mode und RM steht (nicht) auf extern
            ' oder eben extern
            ' außer bei Outlook im REST - dann intern mit DIr Dir
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("SendMail", "extern: nutze Outlook")
            ' Subject, addresses, sender and body are set on the OutlookNET data only when
            ' non-empty, and attachments are copied in oAnlage order.
            If (PruefeAufOutlookNETundStarteGgf(False, oXPTrace)) Then
                'nutze OutlookNET
                Dim oData As New clsOutlookEMailData
                Try
                    With oData
                        .bDeleteAtts = False
                        .bDirekt = bSilentModus
                        .iHandle = Nothing
                        If Not String.IsNullOrEmpty(sBCC) Then .sBCC = sBCC
                        If Not String.IsNullOrEmpty(sBemerkung) Then .sBetreff = sBemerkung
                        If Not String.IsNullOrEmpty(sCC) Then .sCC = sCC
                        If Not String.IsNullOrEmpty(_From) Then .sFrom = _From
                        If Not String.IsNullOrEmpty(sTo) Then .sTo = sTo
                        If Not String.IsNullOrEmpty(sKurzbriefBody) Then
                            ' The short text wins over Document. Either way the body reaches the
                            ' external process as a file path, not as text.
                            Dim sDatei As String = GetTempFile(".txt")
                            CWriteFileString(sDatei, sKurzbriefBody)
                            .sBodyFile = sDatei
                        ElseIf Not String.IsNullOrEmpty(sDocument) Then
                            Dim sDatei As String
                            If sDocument.StartsWith(KENNUNG_sDocumentIsFile) Then
                                sDatei = sDocument.Substring(KENNUNG_sDocumentIsFile.Length)
                            Else
                                sDatei = GetTempFile(".txt")
                                CWriteFileString(sDatei, sDocument)
                            End If
                            .sBodyFile = sDatei
                        End If


                        If oAnlage.Count > 0 Then
                            ReDim .arrAtt(oAnlage.Count - 1)
                            For i = 0 To oAnlage.Count - 1
                                .arrAtt(i) = oAnlage.Item(i).sPfad
                            Next
                        End If
                    End With

                    ' Any exception while filling or writing the data gives -1.
                    Dim hupl As New clsEMailExtern
                    hupl.WriteData(oData)
                Catch ex As Exception
                    iReturn = -1
                End Try

            Else
                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("SendMail", "use OfficeHelper")
                'nutze OfficeHelper
                Dim hDaten As IntPtr
                Dim sDaten As String
                Dim sDatei As String
                ' The message is "EB3" followed by "KEY=value" fields, each preceded by Chr(255),
                ' for example EB3·DEL=False·SIL=True·TO=a; b·BTR=subject·ATT=path1·ATT=path2. Each
                ' attachment adds its own ATT field.
                Dim cSep As String = Chr(255)

                ' A running OfficeHelper is looked up first and started only when none is found;
                ' if both give IntPtr.Zero, nothing is sent.
                hDaten = GetHandleOfficeHelper(Nothing, False)
                If hDaten = IntPtr.Zero Then
                    hDaten = StarteOfficeHelper(oXPTrace, "SendMail", False)
                End If
                If Not hDaten = IntPtr.Zero Then
                    'OK, also leg' los!
                    sDaten = "EB3"
                    sDaten = sDaten & cSep & "DEL=False"
                    sDaten = sDaten & cSep & "SIL=" & bSilentModus.ToString

                    If Not String.IsNullOrEmpty(sTo) Then
                        sDaten = sDaten & cSep & "TO=" & sTo
                    End If

                    If Not String.IsNullOrEmpty(sCC) Then
                        sDaten = sDaten & cSep & "CC=" & sCC
                    End If

                    If Not String.IsNullOrEmpty(sBCC) Then
                        sDaten = sDaten & cSep & "BCC=" & sBCC
                    End If

                    If Not String.IsNullOrEmpty(_From) Then
                        sDaten = sDaten & cSep & "FR=" & _From
                    End If

                    If Not String.IsNullOrEmpty(sBemerkung) Then
                        sDaten = sDaten & cSep & "BTR=" & sBemerkung
                    End If

                    If Not String.IsNullOrEmpty(sKurzbriefBody) Then
                        sDatei = GetTempFile(".txt")
                        CWriteFileString(sDatei, sKurzbriefBody)
                        sDaten = sDaten & cSep & "DOC=" & sDatei
                    ElseIf Not String.IsNullOrEmpty(sDocument) Then
                        If sDocument.StartsWith(KENNUNG_sDocumentIsFile) Then
                            sDatei = sDocument.Substring(KENNUNG_sDocumentIsFile.Length)
                        Else
                            sDatei = GetTempFile(".txt")
                            CWriteFileString(sDatei, sDocument)
                        End If

                        sDaten = sDaten & cSep & "DOC=" & sDatei
                    End If

                    For Each oItem In oAnlage
                        sDaten = sDaten & cSep & "ATT=" & oItem.sPfad
                    Next

                    SendMessageOfficeHelper(hDaten, sDaten)
                End If
            End If
            ' The external routes end here.
            Return iReturn
        End If

        ' s marks an HTML body: a Document ending in ".html" in any case is passed as an HTML file
        ' rather than as text.
        Dim s As Boolean = False
        If sDocument IsNot Nothing Then s = Me.sDocument.ToLower.EndsWith(".html")
        ' Interactive Outlook sends go through RAEBriefNeu in a Using block, so it is disposed
        ' even if OpenEBrief throws; a non-zero OpenEBrief result becomes -1.
        If Mailkomponente = EMail.MAIL_KOMPONENTE.OUTLOOK And Not bSilentModus Then
            'outdatet
            ' soll noch aber im Transactional dokumentiert werden
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("SendMail", "alte Klasse RAEBriefNeu noch")
            Using oEBrief As New RAEBriefNeu("Abschrift")
                For Each oItem In oAnlage
                    oEBrief.AddAttachment = oItem.sPfad
                Next
                oEBrief.Betreff = sBemerkung
                oEBrief.To = sTo
                oEBrief.From = _From

                If Not String.IsNullOrEmpty(msAktennummer) Then oEBrief.AbsenderAktenNummer = msAktennummer

                If s Then
                    oEBrief.NachrichtHTMLFile = Me.sDocument
                Else
                    oEBrief.Nachrichtentext = sDocument
                End If
                If Not oEBrief.OpenEBrief() = 0 Then iReturn = -1
            End Using

        ElseIf Me.bSilentModus AndAlso (s Or Not TestRMXRunning("") Or Not String.IsNullOrEmpty(Me.msAktennummer)) Then
            ' Reached in silent mode when the body is HTML, TestRMXRunning("") is false or a file
            ' number is set. Unlike the branch above, the file prefix is cut off Document here,
            ' and the object is disposed explicitly after CreateEBrief.
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("SendMail", "alte Klasse RAEBriefNeu")
            Dim oEBrief As New RAEBriefNeu("Massensendung")
            For Each oItem In oAnlage
                oEBrief.AddAttachment = oItem.sPfad
            Next
            oEBrief.Betreff = sBemerkung
            oEBrief.To = sTo
            oEBrief.From = _From

            If Not String.IsNullOrEmpty(Me.msAktennummer) Then oEBrief.AbsenderAktenNummer = Me.msAktennummer

            If s Then
                oEBrief.NachrichtHTMLFile = Me.sDocument
            Else
                If sDocument IsNot Nothing AndAlso sDocument.StartsWith(KENNUNG_sDocumentIsFile) Then
                    sDocument = sDocument.Substring(KENNUNG_sDocumentIsFile.Length)
                End If
                oEBrief.Nachrichtentext = sDocument
            End If

            If Not oEBrief.CreateEBrief() = 0 Then iReturn = -1

            oEBrief.Dispose()
            oEBrief = Nothing

        ElseIf PruefeAufOutlookNETundStarteGgf(False, oXPTrace) Then
            ' The same OutlookNET hand-off as in the external route, used when the branches above
            ' do not apply and OutlookNET is available.
            Dim oData As New clsOutlookEMailData
            Try
                With oData
                    .bDeleteAtts = False
                    .bDirekt = bSilentModus
                    .iHandle = Nothing
                    If Not String.IsNullOrEmpty(sBCC) Then .sBCC = sBCC
                    If Not String.IsNullOrEmpty(sBemerkung) Then .sBetreff = sBemerkung
                    If Not String.IsNullOrEmpty(sCC) Then .sCC = sCC
                    If Not String.IsNullOrEmpty(_From) Then .sFrom = _From
                    If Not String.IsNullOrEmpty(sTo) Then .sTo = sTo
                    If Not String.IsNullOrEmpty(sKurzbriefBody) Then
                        Dim sDatei As String = GetTempFile(".txt")
                        CWriteFileString(sDatei, sKurzbriefBody)
                        .sBodyFile = sDatei
                    ElseIf Not String.IsNullOrEmpty(sDocument) Then
                        Dim sDatei As String
                        If sDocument.StartsWith(KENNUNG_sDocumentIsFile) Then
                            sDatei = sDocument.Substring(KENNUNG_sDocumentIsFile.Length)
                        Else
                            sDatei = GetTempFile(".txt")
                            CWriteFileString(sDatei, sDocument)
                        End If
                        .sBodyFile = sDatei
                    End If


                    If oAnlage.Count > 0 Then
                        ReDim .arrAtt(oAnlage.Count - 1)
                        For i = 0 To oAnlage.Count - 1
                            .arrAtt(i) = oAnlage.Item(i).sPfad
                        Next
                    End If
                End With

                Dim hupl As New clsEMailExtern
                hupl.WriteData(oData)
            Catch ex As Exception
                iReturn = -1
            End Try
        Else
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("SendMail", "out-Klasse EMail")

            ' Last fallback: a MAPI component is created when the constructor made none.
            If oEmail Is Nothing Then
                oEmail = New EMail(EMail.MAIL_KOMPONENTE.MAPI)
            End If

            With oEmail
                If Not String.IsNullOrEmpty(sTo) Then
                    .AddRecipientTo(sTo)
                End If


                If Not String.IsNullOrEmpty(sCC) Then
                    .AddRecipientCC(sCC)
                End If

                If Not String.IsNullOrEmpty(sBCC) Then
                    .AddRecipientBCC(sBCC)
                End If

                For Each oItem In oAnlage
                    .AddAttachment(oItem.sPfad)
                Next

                ' With the Outlook component, the component is told not to delete attachments and
                ' the sender is set explicitly.
                If oEmail.MailModus = EMail.MAIL_KOMPONENTE.OUTLOOK Then
                    .DeleteAttachments = False
                    .Absender = _From

                End If

                Try

                    ' Logoff in Finally runs after success, failure or an exception.
                    .Logon(IntPtr.Zero, Nothing, Nothing)
                    ' An empty Document becomes String.Empty, or the short text when that is set,
                    ' so the StartsWith test below does not run on Nothing.
                    If String.IsNullOrEmpty(sDocument) Then
                        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("SendMail", "sDocument leer")
                        sDocument = String.Empty
                        If Not String.IsNullOrEmpty(sKurzbriefBody) Then
                            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("SendMail", "nimm sKurzbriefBody")
                            sDocument = sKurzbriefBody
                        End If
                    End If

                    If sDocument.StartsWith(KENNUNG_sDocumentIsFile) Then
                        sDocument = sDocument.Substring(KENNUNG_sDocumentIsFile.Length)
                    End If

                    ' Silent mode sends directly; otherwise a compose window pops up. Any non-zero
                    ' result becomes -1, with a message only in interactive mode.
                    If bSilentModus Then
                        iReturn = .SendMailDirect(sBemerkung, sDocument)
                    Else
                        iReturn = .SendMailPopup(sBemerkung, sDocument)
                    End If

                    If iReturn <> 0 Then
                        If Not bSilentModus Then
                            MsgBox("Die Mail wurde nicht versendet", MsgBoxStyle.Information)
                        End If
                        iReturn = -1
                    End If
                Catch ex As Exception
                    iReturn = -1
                Finally
                    .Logoff()

                End Try
            End With
        End If

        Return iReturn
    End Function

    ''' <summary>
    ''' Builds the attachment title from XpComboPH. A "&lt;nr&gt;" placeholder in any case is
    ''' replaced by iIndex, so "Anlage &lt;Nr&gt;" with 1 gives "Anlage 1"; text without it is used
    ''' as typed. A disabled combo gives String.Empty, which CheckMailFormat turns into "Anlage".
    ''' </summary>
    Private Function GetAnlageName(ByVal iIndex As Integer) As String
        Dim sResult As String

        If Me.XpComboPH.Enabled Then
            Dim sText As String = XpComboPH.Text.ToLower
            ' The position is found in the lower-cased copy and applied to the original text, so
            ' the user's casing around the placeholder is kept.
            If sText.Contains("<nr>") = True Then
                ' Anlagename entspricht <nr>
                Dim iPos_Nr As Integer = sText.IndexOf("<nr>")
                If iPos_Nr >= 0 Then
                    sResult = XpComboPH.Text.Substring(0, iPos_Nr) _
                            & iIndex.ToString _
                            & XpComboPH.Text.Substring(iPos_Nr + 4)
                Else
                    sResult = oAnlage(iIndex).sBezeichnung
                End If

            Else
                sResult = XpComboPH.Text
            End If
        Else
            sResult = String.Empty
        End If

        Return sResult
    End Function


    ''' <summary>
    ''' Runs on each activation. With chkText checked it ticks chkAttachment, whose handler changes
    ''' the PDF and Original boxes, enables XpComboPH, and then restores chkText and the saved HTML
    ''' state. Focus goes to the combo, and a Tab moves it on.
    ''' </summary>
    Private Sub frmEmail_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        If chkText.Checked Then
            Dim HTML = chkHTML.Checked
            chkAttachment.Checked = True
            XpComboPH.Enabled = True
            XpComboPH.Focus()
            SendKeys.Send("{Tab}")
            chkText.Checked = True
            chkHTML.Checked = HTML
        ElseIf chkAttachment.Checked Then
            XpComboPH.Focus()
            SendKeys.Send("{Tab}")
        End If
        Return


    End Sub

    ''' <summary>
    ''' Enter is passed on to RAclsRAKeys.RA_Keys together with the key args.
    ''' </summary>
    Private Sub frmEmail_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            Dim oRAKeys As New galvolin.common.ramain.RAclsRAKeys()
            oRAKeys.RA_Keys(True, e)
        End If
    End Sub

    ''' <summary>
    ''' Fills the controls in a fixed order: attachment combo, file number and address list, hiding
    ''' the attachment frame when empty, checkboxes from CheckModus, name combo from
    ''' InitialisiereAnlageName and DocumentName, and finally SetModusLibreOffice, which may
    ''' override the checkboxes.
    ''' </summary>
    Private Sub frmEmail_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Icon = GetActualIconWord(False)

        BackColor = Color.White
        XpFrame1.BackColor = Color.White
        XpFrame2.BackColor = Color.White
        XpFrame3.BackColor = Color.White

        If IsRMMobilBox() Then
            Me.XpToolBar1.Button(BtnIds.idHilfe).Visible = False
        End If

        ' Places the short-title label 5 pixels to the right of the file number control.
        lblAktenkurzbez.Left = XpAktenNr1.Left + XpAktenNr1.Width + 5
        lblAktenkurzbez.UseMnemonic = False

        ' Anlage-Auswahl
        '
        If oAnlage.Count > 1 Then
            ' An all-entry is requested through ErsterEintragAlle only for more than one
            ' attachment; cboAnlage_SelectedIndexChanged and ConvertAttachments recognise it by
            ' its text.
            cboAnlage.ErsterEintragAlle = True
        End If
        If oAnlage.Count > 0 Then
            For Each oItem As AnlagenItem In oAnlage
                ' Each item keeps the file path as ItemData, which ConvertAttachments uses to find
                ' the entry again.
                Dim iPos As Integer = cboAnlage.Add(oItem.sBezeichnung)
                CType(cboAnlage.Items(iPos), XPComfoItem).ItemData = oItem.sPfad
            Next
        End If
        If ListCount(cboAnlage) > 0 Then
            cboAnlage.SelectedIndex = 0
            CboItem(cboAnlage, 0).Checked = True
        End If


        ' Akte, Aktennummer
        '
        bInit = True ' vorher gegen Validate !
        ' Without a given file number, the last one used is loaded.
        If String.IsNullOrEmpty(msAktennummer) Then
            XpAktenNr1.Aktennummer = RARuntime.Instance.RALetzte_Aktennummer_holen()
        Else
            XpAktenNr1.Aktennummer = msAktennummer
        End If


        ' Versandart
        '
        bInit = False
        ' With bInit cleared, validation and both handlers are invoked directly, so the short
        ' title and the address list are filled before the user ever leaves the control.
        XpAktenNr1.Validate()
        XpAktenNr1_Validating(sender, New System.ComponentModel.CancelEventArgs())
        XpAktenNr1_Validated(sender, e)

        ' With no attachments the frame is hidden and the form shrinks by the frame's height minus
        ' 4 pixels.
        If Me.oAnlage.Count = 0 Then
            XpFrame3.Visible = False
            Me.Height = Me.Height - (XpFrame3.Height - 4)
        End If
        CheckModus()

        Me.InitialisiereAnlageName()


        ' TrageBenDefEin adds DocumentName to the combo when missing, and the text is then set
        ' again directly.
        Me.TrageBenDefEin(Me.sDocumentName)
        Me.XpComboPH.Text = sDocumentName
        SetModusLibreOffice()
    End Sub

    ''' <summary>
    ''' Maps iVersandformat to the checkboxes. AUSWAHL first derives a format from the document
    ''' extension or CheckStdFormat, then takes the one EmailVersand stored in the INI (default "1",
    ''' PDF). A value Val cannot read gives 0; one too large for Short gives PDF. Unless the stored
    ''' value is AUSWAHL, the method then calls itself once to apply that format's case.
    ''' </summary>
    Private Sub CheckModus()
        Select Case Versandformat
            Case EMAIL_VERSANDFORMAT.DOC, EMAIL_VERSANDFORMAT.DOCX, EMAIL_VERSANDFORMAT.RTF, EMAIL_VERSANDFORMAT.DOKUMENT     ' bisher DOC
                chkAttachment.Checked = True
                chkOriginal.Checked = True
            Case EMAIL_VERSANDFORMAT.HTML
                chkText.Checked = True
                chkHTML.Checked = True
            Case EMAIL_VERSANDFORMAT.PDF
                chkAttachment.Checked = True
                chkPDF.Checked = True
                chkOriginal.Checked = False
            ' TIF ticks the ODT box.
            Case EMAIL_VERSANDFORMAT.TIF
                chkAttachment.Checked = True
                chkODT.Checked = True
            Case EMAIL_VERSANDFORMAT.TEXT
                chkText.Checked = True
                chkHTML.Checked = False
            Case EMAIL_VERSANDFORMAT.AUSWAHL        ' aus Dialog manuell ein Format wählen 

                If Not sDocumentName = String.Empty Then
                    Dim EXTE As String = Path.GetExtension(Me.sDocumentName).ToLower
                    Select Case EXTE
                        Case ".rtf"
                            iVersandformat = EMAIL_VERSANDFORMAT.RTF
                        Case ".docx"
                            iVersandformat = EMAIL_VERSANDFORMAT.DOCX
                        Case ".doc"
                            iVersandformat = EMAIL_VERSANDFORMAT.DOC
                        Case ""
                            iVersandformat = EMAIL_VERSANDFORMAT.NONE
                    End Select
                Else
                    iVersandformat = EMAIL_VERSANDFORMAT.NONE
                End If
                If iVersandformat = EMAIL_VERSANDFORMAT.NONE Then
                    iVersandformat = CheckStdFormat()
                End If

                Dim sLetzter = RARuntime.Instance.RAGetProfile("EMail", "Format", "1", sIniFile)
                Try
                    iVersandformat = CType(CShort(Val(sLetzter)), EMAIL_VERSANDFORMAT)
                Catch
                    iVersandformat = EMAIL_VERSANDFORMAT.PDF
                End Try

                ' Example: a stored 8 (DOKUMENT) gives 8 And 8 = 8, so Original is checked, and 8
                ' And 1 = 0, so PDF is unchecked. A stored 9 (AUSWAHL) ticks both, and a stored 1
                ' (PDF) ticks only PDF. HTML (3) and TEXT (4) select text mode instead.
                If (Not iVersandformat = EMAIL_VERSANDFORMAT.HTML) And (Not iVersandformat = EMAIL_VERSANDFORMAT.TEXT) Then
                    chkText.Checked = True
                    chkOriginal.Checked = (iVersandformat And EMAIL_VERSANDFORMAT.DOKUMENT) = EMAIL_VERSANDFORMAT.DOKUMENT
                    chkPDF.Checked = (iVersandformat And EMAIL_VERSANDFORMAT.PDF) = EMAIL_VERSANDFORMAT.PDF
                    chkAttachment.Checked = True
                    chkHTML.Checked = False
                Else
                    chkText.Checked = True
                    chkPDF.Checked = False
                    chkOriginal.Checked = False
                    chkODT.Checked = False
                    chkHTML.Checked = (iVersandformat = EMAIL_VERSANDFORMAT.HTML)
                End If

                If Not (iVersandformat = EMAIL_VERSANDFORMAT.AUSWAHL) Then
                    CheckModus()
                End If

        End Select
        Return

    End Sub

    ''' <summary>
    ''' Uses the INI given to the constructor or, without one, RAWORD.INI in the user's numbered
    ''' folder under "Benutzer" in the pool path. The extension from GetDruckdateiformat gets a
    ''' leading dot when missing, so "docx" becomes ".docx". Anything other than .rtf, .docx or .doc
    ''' leaves the result at NONE (0).
    ''' </summary>
    Private Function CheckStdFormat() As EMAIL_VERSANDFORMAT
        Dim enReturn As EMAIL_VERSANDFORMAT
        Dim sExt As String
        Dim sOfficeIni As String
        Dim iBenutzerNr As Integer

        If Len(sIniFile) > 0 Then
            sOfficeIni = sIniFile
        Else
            Dim sBenutzerPfad As String = Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "Benutzer")
            iBenutzerNr = RARuntime.Instance.RABenutzer.lNummer
            sOfficeIni = Path.Combine(Path.Combine(sBenutzerPfad, iBenutzerNr.ToString), "RAWORD.INI")
        End If
        sExt = GetDruckdateiformat(sOfficeIni, True, bDOCX)
        If Not sExt.StartsWith(".") Then
            sExt = "." & sExt
        End If

        Select Case sExt.ToLower
            Case ".rtf"
                enReturn = EMAIL_VERSANDFORMAT.RTF
            Case ".docx"
                enReturn = EMAIL_VERSANDFORMAT.DOCX
            Case ".doc"
                enReturn = EMAIL_VERSANDFORMAT.DOC
        End Select

        Return enReturn
    End Function

    ''' <summary>
    ''' Keeps an "Alle" entry consistent. Selecting it copies its checked state to every other item;
    ''' selecting another item checks "Alle" only when all the others are checked. Items(0) is read,
    ''' so the combo must hold at least one item.
    ''' </summary>
    Private Sub cboAnlage_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboAnlage.SelectedIndexChanged

        If cboAnlage.SelectedIndex = 0 AndAlso cboAnlage.Items(0).ToString = "Alle" Then
            ' Wenn die ersten sind Alle gewählt wurde, dann ... 
            Dim bChecked As Boolean = CType(cboAnlage.Items(0), XPComfoItem).Checked
            For i As Int32 = 1 To ListCount(cboAnlage) - 1
                CType(cboAnlage.Items(i), XPComfoItem).Checked = bChecked
            Next
        Else
            If cboAnlage.Items(0).ToString = "Alle" Then
                Dim bChecked As Boolean = True
                For i As Int32 = 1 To ListCount(cboAnlage) - 1
                    bChecked = bChecked And CType(cboAnlage.Items(i), XPComfoItem).Checked
                Next
                CType(cboAnlage.Items(0), XPComfoItem).Checked = bChecked
            End If
        End If

    End Sub

    Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        ' Setting DialogResult closes the modal dialog and becomes ShowDialog's return value in
        ' EmailVersand; the OK handler below does the same.
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
        Me.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Skipped while bInit is set or no file is loaded. Otherwise the address combo is rebuilt from
    ''' GetEmailAdressen for the file, and the current recipients are ticked again.
    ''' </summary>
    Private Sub XpAktenNr1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpAktenNr1.Validated
        Dim oMailAdressen As List(Of WerteListe)

        If bInit Then Exit Sub ' wird gerade initialisiert 
        If XpAktenNr1.Akte Is Nothing Then Exit Sub
        oMailAdressen = GetEmailAdressen(XpAktenNr1.Akte)
        cboAdressen.Items.Clear()
        AdressenEinfügenInCombo(oMailAdressen)
        AdressatenAuswahl()

    End Sub

    ''' <summary>
    ''' Ticks, for each recipient, the first combo item whose ItemData equals its address. bInit is
    ''' held throughout so cboAdressen_SelectedIndexChanged does not spread the changes. If every
    ''' item from index 1 on is ticked, item 0 is ticked and shown; otherwise the first ticked
    ''' item's text is shown, or the text is cleared when none is ticked.
    ''' </summary>
    Private Sub AdressatenAuswahl()
        bInit = True

        For i As Int32 = 0 To ListCount(cboAdressen) - 1
            CboItem(cboAdressen, i).Checked = False
        Next
        For Each oItem As WerteListe In oEmpfänger
            For i As Int32 = 0 To ListCount(cboAdressen) - 1
                If ItemData(cboAdressen, i) IsNot Nothing AndAlso ItemData(cboAdressen, i).ToString = oItem.sWertZugeordnet Then
                    CboItem(cboAdressen, i).Checked = True
                    Exit For
                End If
            Next

        Next
        If oEmpfänger.Count > 0 Then
            Dim bAllChecked As Boolean = True

            For i = 1 To ListCount(cboAdressen) - 1
                If Not CboItem(cboAdressen, i).Checked Then
                    bAllChecked = False
                    Exit For
                End If
            Next
            If bAllChecked Then
                If cboAdressen.Items.Count > 0 Then
                    CboItem(cboAdressen, 0).Checked = True
                    cboAdressen.Text = CboItem(cboAdressen, 0).Text
                Else
                    cboAdressen.SelectedIndex = -1
                    cboAdressen.Text = String.Empty
                End If
            Else
                Dim oListe = cboAdressen.GetCheckedItems()
                If oListe.Count > 0 Then

                    cboAdressen.Text = oListe(0).Text
                    oListe(0).Checked = True
                Else
                    cboAdressen.SelectedIndex = -1
                    cboAdressen.Text = String.Empty
                End If
            End If

        Else
            ' Without recipients, all items are unticked and the selection is cleared.
            For i As Int32 = 0 To ListCount(cboAdressen) - 1
                CboItem(cboAdressen, i).Checked = False
            Next
            cboAdressen.SelectedIndex = -1
            cboAdressen.Text = String.Empty

        End If

        bInit = False
    End Sub

    ''' <summary>
    ''' Adds each address with sWert as text and the address as ItemData, requesting an all-entry
    ''' only for more than one address. When the combo held items before, its previous text is
    ''' searched for and reselected, falling back to an "Alle" first item or to no selection.
    ''' </summary>
    Private Sub AdressenEinfügenInCombo(ByVal oMaxEmpfänger As List(Of WerteListe))
        Dim iPos As Int32
        Dim sSelectedMAil As String = Nothing

        ' merke alte versendende EMail
        If ListCount(cboAdressen) > 0 Then sSelectedMAil = Me.cboAdressen.ToString

        cboAdressen.ErsterEintragAlle = (oMaxEmpfänger.Count > 1)
        ' wieder reinsetzen
        For Each oItem In oMaxEmpfänger
            iPos = cboAdressen.Add(oItem.sWert)
            Dim o As XPComfoItem = CType(cboAdressen.Items(iPos), XPComfoItem)
            If o IsNot Nothing Then

                o.ItemData = oItem.sWertZugeordnet
            End If

        Next

        ' alte Email einsetzen
        If sSelectedMAil IsNot Nothing Then
            iPos = cboAdressen.FindString(-1, sSelectedMAil)
            If iPos < 0 Then
                If cboAdressen.Items(0).ToString = "Alle" Then
                    cboAdressen.SelectedIndex = 0
                    CboItem(cboAdressen, 0).Checked = True
                Else
                    cboAdressen.SelectedIndex = -1
                End If
            Else
                ' Adresse vorhanden
                cboAdressen.SelectedIndex = iPos
                CboItem(cboAdressen, iPos).Checked = True
            End If
        Else
            ' ListCount darf nicht 0 Einträge sein
            If ListCount(cboAdressen) > 0 Then
                If cboAdressen.Items(0).ToString = "Alle" Then
                    cboAdressen.SelectedIndex = 0
                    CboItem(cboAdressen, 0).Checked = True
                Else
                    cboAdressen.SelectedIndex = -1
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Shows the short title of the loaded file, or clears the label when there is none.
    ''' </summary>
    Private Sub XpAktenNr1_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles XpAktenNr1.Validating
        If XpAktenNr1.Akte IsNot Nothing Then
            lblAktenkurzbez.Text = XpAktenNr1.Akte.sAktenkurzbezeichnung

        Else
            lblAktenkurzbez.Text = String.Empty
        End If

    End Sub

    ''' <summary>
    ''' Same all-entry synchronisation as cboAnlage_SelectedIndexChanged, but suppressed while bInit
    ''' is set.
    ''' </summary>
    Private Sub cboAdressen_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboAdressen.SelectedIndexChanged
        If bInit Then Exit Sub


        If cboAdressen.SelectedIndex = 0 AndAlso cboAdressen.Items(0).ToString = "Alle" Then
            ' Wenn die ersten sind Alle gewählt wurde, dann ... 
            Dim bChecked As Boolean = CType(cboAdressen.Items(0), XPComfoItem).Checked
            For i As Int32 = 1 To ListCount(cboAdressen) - 1
                CType(cboAdressen.Items(i), XPComfoItem).Checked = bChecked
            Next

        Else
            If cboAdressen.Items(0).ToString = "Alle" Then
                Dim bChecked As Boolean = True
                For i As Int32 = 1 To ListCount(cboAdressen) - 1
                    bChecked = bChecked And CType(cboAdressen.Items(i), XPComfoItem).Checked
                Next
                CType(cboAdressen.Items(0), XPComfoItem).Checked = bChecked
            End If
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds oEmpfänger from the ticked items, cleaning each display text to a short name. For
    ''' example, "Firma (Vertreter: Name) &lt;addr&gt;" with ItemData "addr" loses "&lt;addr&gt;",
    ''' is cut to "(Vertreter: Name)", loses the brackets and everything up to ":", and ends as
    ''' "Name". Text without "(" is kept apart from the removed address tag.
    ''' </summary>
    Private Sub cboAdressen_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboAdressen.Validated

        ' mehrfach an mehrere Empfänger versenden
        ' jeweils an Bearbeiter oder Vertreter
        ' gesonderter Schutz, falls mehrfach der Bearbeiter ins Feld gesetzt oder beide Bearbeiter (gleiche Email-Adresse)

        oEmpfänger.Clear()
        For Each oCBItem As XPComfoItem In cboAdressen.Items
            If oCBItem.Checked Then
                Dim oItem As WerteListe = New WerteListe(Nothing, Nothing, Nothing, Nothing)
                oItem.sWert = oCBItem.ToString
                ' Items without ItemData get an empty address, which SendMail skips when it joins
                ' the recipients.
                If oCBItem.ItemData IsNot Nothing Then

                    Dim sKurzbezeichnung = oItem.sWert.Replace("<" & oCBItem.ItemData.ToString & ">", "").Trim
                    Dim iPos As Int32 = sKurzbezeichnung.IndexOf("(")
                    If iPos >= 0 Then
                        sKurzbezeichnung = sKurzbezeichnung.Substring(iPos).Trim
                        If sKurzbezeichnung.StartsWith("(") Then sKurzbezeichnung = sKurzbezeichnung.Substring(1, sKurzbezeichnung.Length - 1)
                        If sKurzbezeichnung.EndsWith(")") Then sKurzbezeichnung = sKurzbezeichnung.Substring(0, sKurzbezeichnung.Length - 1)
                        sKurzbezeichnung = sKurzbezeichnung.Trim
                        If sKurzbezeichnung.StartsWith("Ansprechpartner") OrElse sKurzbezeichnung.StartsWith("Vertreter") Then
                            iPos = sKurzbezeichnung.IndexOf(":")
                            If iPos > 0 Then
                                sKurzbezeichnung = sKurzbezeichnung.Substring(iPos + 1).Trim
                            End If
                        End If
                    End If
                    oItem.sWert = sKurzbezeichnung
                    oItem.sWertZugeordnet = oCBItem.ItemData.ToString
                Else
                    oItem.sWertZugeordnet = String.Empty
                End If

                ' Unterbeteiligte Akte: Eintrag "Alle" ohne Adresse nicht übernehmen
                If AufParameterAktiv(12019, 0) Then
                    If (Not oItem.sWert = "Alle" OrElse Not oItem.sWertZugeordnet.Length = 0) Then
                        oEmpfänger.Add(oItem)
                    End If
                Else
                    oEmpfänger.Add(oItem)
                End If

            End If
        Next

    End Sub

    ''' <summary>
    ''' chkText.Tag remembers whether HTML was on when text mode was switched off, so checking
    ''' chkText again restores it. The Tag is written before chkHTML is disabled, because
    ''' chkHTML_EnabledChanged clears the HTML tick on disabling.
    ''' </summary>
    Private Sub chkText_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkText.CheckedChanged
        If chkText.Checked Then
            If chkText.Tag IsNot Nothing Then
                chkHTML.Checked = True
            End If
        Else
            If chkHTML.Checked Then
                chkText.Tag = "HTML"
            Else
                chkText.Tag = Nothing
            End If
        End If
        chkHTML.Enabled = chkText.Checked
    End Sub

    ''' <summary>
    ''' The HTML box never stays ticked while disabled, so SendMail's chkHTML test reflects text
    ''' mode.
    ''' </summary>
    Private Sub chkHTML_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkHTML.EnabledChanged
        If Not chkHTML.Enabled Then
            chkHTML.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Switching attachments off saves the PDF and Original choice in Tag ("PDF", "ORG" or
    ''' "PDFORG") and clears both boxes. Switching on restores it, with Original as the default when
    ''' nothing was saved. Enabled changes before the ticks, so while disabling, the chkPDF and
    ''' chkOriginal handlers see disabled boxes and do not re-tick each other.
    ''' </summary>
    Private Sub chkAttachment_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAttachment.CheckedChanged
        Dim bEnabled As Boolean = chkAttachment.Checked
        chkPDF.Enabled = bEnabled
        chkOriginal.Enabled = bEnabled
        chkODT.Enabled = bEnabled
        XpComboPH.Enabled = bEnabled
        If bEnabled Then
            If chkAttachment.Tag Is Nothing Then
                chkOriginal.Checked = True
            Else
                If chkAttachment.Tag.ToString.Contains("PDF") Then
                    chkPDF.Checked = True
                End If
                If chkAttachment.Tag.ToString.Contains("ORG") Then
                    chkOriginal.Checked = True
                End If
            End If
            ' Once attachments are on, at least one of PDF and Original is ticked.
            If chkOriginal.Checked Or chkPDF.Checked Then
            Else
                chkOriginal.Checked = True
            End If

        Else

            ' Wenn nichts gewählt wäre, könnte nur noch die Kurzmeldung gesendet werden.
            ' Das wäre aber gleich Text, was wir hier wollen!
            If chkPDF.Checked Then
                chkAttachment.Tag = "PDF"
                chkPDF.Checked = False
            Else
                chkAttachment.Tag = Nothing
            End If
            If chkOriginal.Checked Then
                If chkAttachment.Tag Is Nothing Then
                    chkAttachment.Tag = "ORG"
                Else
                    chkAttachment.Tag = chkAttachment.Tag.ToString & "ORG"
                End If
                chkOriginal.Checked = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' While enabled, at least one of Original and PDF stays ticked: unticking Original while PDF
    ''' is off ticks PDF. chkPDF_CheckedChanged mirrors this the other way round.
    ''' </summary>
    Private Sub chkOriginal_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkOriginal.CheckedChanged
        If chkOriginal.Enabled Then
            ' back schön: PDF checken
            If Not (chkOriginal.Checked Or chkPDF.Checked) Then
                If chkPDF.Enabled Then
                    chkPDF.Checked = True   ' beide verboten
                End If
            End If

        End If
    End Sub
    Private Sub chkOriginal_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkOriginal.EnabledChanged
    End Sub

    Private Sub chkPDF_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkPDF.CheckedChanged
        If chkPDF.Enabled Then
            ' back schön: Original checken
            If Not (chkOriginal.Checked Or chkPDF.Checked) Then
                If chkOriginal.Enabled Then
                    chkOriginal.Checked = True   ' beide verboten
                End If
            End If
        End If
    End Sub

    Private Sub chkPDF_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkPDF.EnabledChanged
    End Sub

    ''' <summary>
    ''' ODT is unticked whenever its box is disabled, so no ODT conversion is requested while
    ''' attachments are off.
    ''' </summary>
    Private Sub chkTIF_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkODT.EnabledChanged
        If Not chkODT.Enabled Then chkODT.Checked = False
    End Sub


    ''' <summary>
    ''' Saves the combo text when the edit action starts; XpComboPH_Loaded restores it once the list
    ''' has been reloaded.
    ''' </summary>
    Private Sub XpComboPH_EditClick(ByVal sender As Object, ByVal e As galvolin.ui.EditClickEventArgs) Handles XpComboPH.EditClick
        bEditMode = True
        sTextBeforeEdit = XpComboPH.Text
    End Sub
    ''' <summary>
    ''' Suppresses typed characters with ASCII codes 33 to 47 (the punctuation from "!" to "/") and
    ''' 58, 59, 61 and 63 (":", ";", "=", "?"). Letters, digits and space pass.
    ''' </summary>
    Private Sub XpComboPH_KeyPress(sender As Object, e As KeyPressEventArgs) Handles XpComboPH.KeyPress
        Dim iChar As Integer = Asc(e.KeyChar)
        If (iChar >= 33 AndAlso iChar <= 47) OrElse (iChar = 58 OrElse iChar = 59 OrElse iChar = 61 OrElse iChar = 63) Then
            e.Handled = True
        End If
    End Sub



    ''' <summary>
    ''' Shows sEintrag in the combo, adding it first when no item has exactly that text; an empty or
    ''' Nothing entry clears the text.
    ''' </summary>
    Private Sub TrageBenDefEin(ByVal sEintrag As String)
        Dim bGefunden As Boolean = False
        If Not String.IsNullOrEmpty(sEintrag) Then
            For i As Int32 = 0 To ListCount(XpComboPH) - 1
                If Me.XpComboPH.Items(i).ToString = sEintrag Then
                    XpComboPH.Text = sEintrag
                    bGefunden = True
                    Exit For
                End If
            Next
            If Not bGefunden Then

                XpComboPH.Add(sEintrag)
                XpComboPH.Text = sEintrag
            End If
        Else
            XpComboPH.Text = String.Empty
        End If

    End Sub

    ''' <summary>
    ''' Fills the name combo from the INI keys "BezeichnungNeu" and "Anlagebezeichnung", labels
    ''' chkOriginal and adds the document's base name. sFileName is the extension, with its dot,
    ''' after the last "." in DocumentName. With no extension the label reads "Textformat" with the
    ''' format from iVersandformat, defaulting to RTF. With an extension that matches that format,
    ''' or with no format known, it reads "Originalformat" with the extension.
    ''' </summary>
    Private Sub InitialisiereAnlageName()
        Dim sFileName As String = String.Empty
        Dim sFormat As String = Nothing

        Try
            Dim sNam As String
            sNam = RARuntime.Instance.RAGetProfile("EMail", "BezeichnungNeu", "", sIniFile)
            ' Len gives an Integer and any non-zero value counts as True, so any non-empty name is
            ' added.
            If Len(sNam) Then
                XpComboPH.Add(sNam)

            End If

            Dim sLfName As String = sDocumentName
            Dim i As Int32
            i = InStrRev(sLfName, ".")
            If i Then sFileName = Mid(sLfName, i)

            Me.TrageBenDefEin(RARuntime.Instance.RAGetProfile("EMail", "Anlagebezeichnung", "", sIniFile))

            Select Case iVersandformat
                Case EMAIL_VERSANDFORMAT.DOC
                    sFormat = "DOC"
                Case EMAIL_VERSANDFORMAT.DOCX
                    sFormat = "DOCX"
                Case EMAIL_VERSANDFORMAT.RTF
                    sFormat = "RTF"
            End Select

            If Not sFileName.StartsWith(".") Then
                If sFormat Is Nothing Then
                    sFormat = "RTF"
                End If
                chkOriginal.Text = "Textf&ormat (" & sFormat & ")"
            Else
                If sFormat Is Nothing OrElse sFileName.ToUpper = "." & sFormat Then
                    chkOriginal.Text = "Originalf&ormat (" & sFileName.Substring(1) & ")"
                Else
                    chkOriginal.Text = "Textf&ormat (" & sFormat & ")"
                End If


                ' es wird immer der render name übergeben; getrennt durch slash
                '  "C:\Temp\pom22928\Temp\Anlage.doc" --> "Anlage"

                i = InStrRev(sLfName, "\")
                If i Then
                    XpComboPH.Add(Mid(sLfName, i + 1, Len(sLfName) - i - Len(sFileName)))
                    ' sicherheitshalber unmittelbar einstellen?
                    If Val(RARuntime.Instance.RAGetProfile("EMail", "Original", "1", sIniFile)) = 1 Then
                        ' With the INI key "Original" at its default 1, the base name just added
                        ' becomes the selected combo item.
                        XpComboPH.SelectedIndex = ListCount(XpComboPH) - 1
                    End If
                End If
            End If
            sOriginalFormat = sFormat

        Catch ex As Exception
            ' Errors are reported through GenerateError and traced; the form continues with the
            ' labels set so far.
            GenerateError("frmEmail.InitialisiereAnlageName")
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Test2) Then
                oXPTrace.Monitor("InitAnlageName", "Fehler", ex.Message)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Prepares oAnlage for sending. It drops attachments left unticked in cboAnlage, converts the
    ''' rest to PDF when XpAnlPDF is ticked, and without XpAnlOrig keeps only the PDFs, and those
    ''' only when PDF was wanted. Finally each entry's file is moved or copied to its title as the
    ''' file name. Temporary paths go on sFilesToDelete, which EmailVersand works through after
    ''' sending.
    ''' </summary>
    Private Sub ConvertAttachments(ByVal sFilesToDelete As List(Of String))
        Dim neueAnlagen As New List(Of AnlagenItem)
        Dim oDelAnlage As AnlagenItem
        Dim oNewAnlage As AnlagenItem
        Dim i As Int32

        ' 1. Check angewählte Anlagen (alle anderen rauswerfen)
        For Each oComfuItem As XPComfoItem In cboAnlage.Items
            ' The "Alle" entry has no file and is skipped by its text; an unticked item is matched
            ' to its entry through the path in ItemData.
            If Not oComfuItem.Text.ToLower = "alle" Then
                If Not oComfuItem.Checked Then
                    oDelAnlage = Me.GetAnlageItem(oComfuItem.ItemData.ToString)
                    If oDelAnlage IsNot Nothing Then
                        oAnlage.Remove(oDelAnlage)
                        If oDelAnlage.bAutoDelete Then
                            sFilesToDelete.Add(oDelAnlage.sPfad)
                        End If
                    End If
                End If
            End If
        Next

        ' 2. Check PDF-Konversion
        If XpAnlPDF.Checked Then
            Using oFileConvert As New galvolin.common.out.FileConversion()
                ' With AufParameterAktiv(20045, 0) true, the converter's PDF specification is set
                ' to None.
                If AufParameterAktiv(20045, 0) Then
                    oFileConvert.PDFSpecification = PDFSpecification.None
                End If

                For Each oAnl As AnlagenItem In oAnlage
                    ' Files already ending in .pdf are not converted, and a conversion that yields
                    ' no existing file adds nothing. New PDFs are auto-delete and keep the
                    ' source's number.
                    If Not EQ(Path.GetExtension(oAnl.sPfad), ".pdf") Then
                        Dim sPDFFile = oFileConvert.Convert(oAnl.sPfad, PreviewType.PDF)
                        If File.Exists(sPDFFile) Then
                            oNewAnlage = New AnlagenItem
                            oNewAnlage.sBezeichnung = oAnl.sBezeichnung
                            oNewAnlage.sPfad = sPDFFile
                            oNewAnlage.bAutoDelete = True
                            oNewAnlage.iNummer = oAnl.Nummer
                            neueAnlagen.Add(oNewAnlage)
                        End If
                    End If
                    oFileConvert.sDestinationFilename = Nothing
                Next
            End Using
        End If

        ' The loop runs backwards so removals do not skip entries. Non-PDFs are removed, and PDFs
        ' are removed too when PDF was not ticked.
        If Not XpAnlOrig.Checked Then
            For i = oAnlage.Count - 1 To 0 Step -1
                oDelAnlage = oAnlage(i)
                If Not EQ(Path.GetExtension(oDelAnlage.sPfad), ".pdf") Then
                    ' wenn Nicht-PDF --> Remove
                    oAnlage.Remove(oDelAnlage)
                ElseIf Not XpAnlPDF.Checked Then
                    ' Kombo OK, aber es wurde PDF nicht gewünscht --> Remove
                    oAnlage.Remove(oDelAnlage)
                End If
            Next
        End If

        ' Reverse order keeps the earlier positions valid. For originals A (1) and B (2) with PDFs
        ' A' and B', B' goes in at index 2 giving A, B, B', then A' at index 1 giving A, A', B,
        ' B'.
        If XpAnlOrig.Checked Then
            ' an vorherige Anlage einsetzen
            For i = neueAnlagen.Count - 1 To 0 Step -1
                oNewAnlage = neueAnlagen(i)
                oAnlage.Insert(oNewAnlage.Nummer, oNewAnlage)
            Next
        Else
            oAnlage.AddRange(neueAnlagen)
        End If

        Dim sNewFile As String
        Dim sCheckName As String

        For Each oAnl As AnlagenItem In oAnlage
            ' Example: the title "Vertrag" for dir\x1.pdf gives dir\Vertrag.pdf. If that exists,
            ' the names tried next are Vertrag(1).pdf, Vertrag(2).pdf and so on, each built from
            ' the unsuffixed name.
            sNewFile = Path.GetDirectoryName(oAnl.sPfad) & Path.DirectorySeparatorChar & oAnl.sBezeichnung & Path.GetExtension(oAnl.sPfad)
            sCheckName = sNewFile
            i = 1
            Try
                If Not EQ(sNewFile, oAnl.sPfad) Then
                    ' bereits vorhanden???
                    While File.Exists(sNewFile)
                        sNewFile = Path.GetDirectoryName(sCheckName) & Path.DirectorySeparatorChar & Path.GetFileNameWithoutExtension(sCheckName) & "(" & i.ToString & ")" & Path.GetExtension(sCheckName)
                        i += 1
                    End While
                    ' An auto-delete file is moved and its old path is taken off the deletion
                    ' list. A caller's file is copied so the original stays, and the copy becomes
                    ' auto-delete. Either way the new path is queued for deletion.
                    If oAnl.bAutoDelete Then
                        ' löschen soll rückgängig gemacht werden da Move
                        File.Move(oAnl.sPfad, sNewFile)
                        sFilesToDelete.Remove(oAnl.sPfad)
                    Else
                        File.Copy(oAnl.sPfad, sNewFile)
                        oAnl.bAutoDelete = True
                    End If
                    oAnl.sPfad = sNewFile
                    sFilesToDelete.Add(sNewFile)
                Else
                    ' When the file already carries its title, it is taken off the deletion list
                    ' and no longer counts as auto-delete.
                    If oAnl.bAutoDelete Then
                        sFilesToDelete.Remove(oAnl.sPfad)
                        oAnl.bAutoDelete = False
                    End If
                End If

                ' With the Outlook component, DeleteAttachments is set on the component and the
                ' path leaves the list, so EmailVersand does not delete it.
                If oEmail IsNot Nothing AndAlso oEmail.MailModus = EMail.MAIL_KOMPONENTE.OUTLOOK Then
                    ' Bei OutlookNet nicht löschen - also Dateipfad der Anlagen löschen
                    oEmail.DeleteAttachments = True
                    sFilesToDelete.Remove(sNewFile)
                End If

            Catch ex As Exception
                ' A failing move or copy is only traced; the entry keeps its old path and the loop
                ' goes on.
                If oXPTrace.RADebugFlag(XPtraceSysDebug.Test2) Then
                    oXPTrace.Monitor("ConvertAttachments", "Fehler", ex.Message)
                End If

            End Try

        Next

    End Sub

    ''' <summary>
    ''' Returns the first entry whose path matches exactly, or Nothing.
    ''' </summary>
    Private Function GetAnlageItem(ByVal sPath As String) As AnlagenItem
        Dim oItem As AnlagenItem = Nothing
        For Each oItem In oAnlage
            If oItem.sPfad = sPath Then
                Return oItem
            End If
        Next

        Return Nothing
    End Function
    ''' <summary>
    ''' After a reload during editing, DocumentName is added again and the text saved by
    ''' XpComboPH_EditClick is restored. bEditMode is cleared first, so this happens once per edit.
    ''' </summary>
    Private Sub XpComboPH_Loaded(sender As Object, e As EventArgs) Handles XpComboPH.Loaded
        If Me.bEditMode Then
            bEditMode = False
            Me.TrageBenDefEin(sDocumentName)
            XpComboPH.Text = sTextBeforeEdit
            sTextBeforeEdit = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Brings the dialog to the front and gives it focus as soon as it is shown.
    ''' </summary>
    Private Sub frmEmail_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Me.BringToFront()
        Me.Activate()
        Me.Focus()
    End Sub

    ''' <summary>
    ''' Acts only when HauptmenueGestartet is true, forwarding Ctrl+Alt+F1 to RA_Keys with the
    ''' caller "32word".
    ''' </summary>
    Private Sub XpToolBar1_ButtonInfoClick(sender As Object, e As EventArgs) Handles XpToolBar1.ButtonInfoClick
        If HauptmenueGestartet() Then

            Dim oRAKeys As New galvolin.common.ramain.RAclsRAKeys()

            Dim sAufrufer As String = "32word"
            oRAKeys.RA_Keys(False, New KeyEventArgs(Keys.F1 Or Keys.Alt Or Keys.Control), sAufrufer)
        End If
    End Sub

    Private Sub chkHTML_CheckedChanged(sender As Object, e As EventArgs) Handles chkHTML.CheckedChanged

    End Sub

End Class
End Namespace
