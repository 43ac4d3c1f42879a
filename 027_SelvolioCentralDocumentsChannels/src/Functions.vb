' Decides which delivery channels a document should take to one address, and then sends a file or
' a '|'-separated file list over those channels, exposed to COM clients. GetChannelSetting loads
' the address once per address number and builds a DocumentChannel flag set from its delivery
' flags, its address kind, the case file and runtime settings. It stores the result in
' _selectedChannels, which SendFile, IsSendingRequired, IsPrintingRequired and the "showslider"
' messages all read. Callers set options through SetProperty and CaseFileNumber first, then call
' GetChannelSetting or set SelectedChannels, and only then call SendFile.
Imports System.Runtime.InteropServices
Imports galvolin.common.ramain

Imports galvolin.stm
Imports galvolin.fib.fibData
Imports galvolin.fib.ui.GoApp
Imports Selvolio.Central.Documents.Channels.GoApp
Imports Selvolio.Central.Ui.Dialogs
Imports Selvolio.Central.Global.FileTransforms


''' <summary>
''' The three GUID constants give the COM class, its interface and its event interface a fixed
''' identity, so registered clients keep binding to this class; changing them breaks those
''' registrations.
''' </summary>
<ComClass(Functions.ClassId, Functions.InterfaceId, Functions.EventsId)>
Public Class Functions

    ' Alle Variablen für die eigentliche Funktionalität.
    Private _addressobject As Adresse = Nothing
    ''' <summary>
    ''' Address number the cached _addressobject belongs to; GetChannelSetting drops the cached
    ''' object whenever a different number is passed.
    ''' </summary>
    Private _addressnumber As Integer = 0

    ''' <summary>
    ''' Channel result shared by the whole class: written by GetChannelSetting and the
    ''' SelectedChannels setter, read by SendFile and the reporting properties.
    ''' </summary>
    Private _selectedChannels As DocumentChannel = DocumentChannel.None
    Private _enabledChannels As DocumentChannel = CType(47, DocumentChannel)

    ' Variablen oder andere Inizialisierungen für Correspondenz-Handling.
    Private WithEvents Domain As AppDomain = AppDomain.CurrentDomain

    Private _Subject As String = String.Empty
    Private _Body As String = String.Empty
    Private _EmessageConfigs As String = String.Empty
    Private _Recipient As String = String.Empty
    ''' <summary>
    ''' Defaults to True, so a web-file channel is only offered after the case file has been checked
    ''' online, unless a caller turns this off.
    ''' </summary>
    Private _CheckWebAkte As Boolean = True
    Private _PrintSlider As Boolean = True
    Private _WaitUntilSend As Boolean = False
    Private _CheckAdrWndOnly As Boolean = False
    Private _DKSKey As String = String.Empty
    Private _RubrikKey As String = String.Empty
    ''' <summary>
    ''' One-shot switch: SendFile resets it to False after showing the recipient dialog once.
    ''' </summary>
    Private _ShowGoDialog As Boolean
    Private _CallingProgram As String = String.Empty
    Private _BKFile As String = String.Empty

#Region "COM-GUIDs"
    Public Const ClassId As String = "74ec3955-1762-4128-9e25-208f3233cd35"
    Public Const InterfaceId As String = "9ed3fd9e-2373-41be-a5a1-6cb7c848849a"
    Public Const EventsId As String = "4a79f9cf-9bf7-4496-856a-1344b588124d"
#End Region

    ' Für eine COM-Klasse ist ein parameterloser öffentlicher Konstruktor erforderlich.
    Public Sub New()
        MyBase.New()
        ' Starts as an empty string so the Contains("/") checks in GetChannelSetting and
        ' GetProperty work before a caller sets a case file.
        CaseFileNumber = String.Empty
    End Sub


#Region "IFunction Members"


    ' Prüft, ob entsprechend der Zustellung der Addresse Sende- oder Druckereiregeln bestehen.
    Public Function HasChannelSetting(addressnumber As Integer) As Boolean
        ' Beide Werte trennen, da es sonst im Aufruf zu GetChannelSetting zu unnötigen Methodenaufrufen kommen respektive zu nicht gehaltenen _addressobjekt-Instanzen.
        _addressnumber = addressnumber
        ' Clearing the cached address forces GetChannelSetting to reload it even when the same
        ' number is asked again, so changed delivery flags are seen. The call also overwrites
        ' _selectedChannels.
        _addressobject = Nothing

        ' True when at least one channel, the printer included, was found.
        Return GetChannelSetting(addressnumber).Equals(DocumentChannel.None) = False
    End Function

    ' Liefert zur Addresse entsprechend der Zustellung ein bestehende Sende- oder Druckereiregeln. 
    Public Function GetChannelSetting(addressnumber As Integer) As DocumentChannel
        ' Only read by the step-4 check and never changed here, so that check always takes its
        ' else branch.
        Dim domath As Boolean = False
        Dim ret As DocumentChannel = DocumentChannel.None

        ' Reloads only when the number changes, so repeated calls for one address reuse the loaded
        ' Adresse.
        If _addressnumber.Equals(addressnumber) = False Then
            _addressnumber = addressnumber
            _addressobject = Nothing
        End If

        ' Loads the address lazily. For number 0 with nothing cached, all address-based steps are
        ' skipped and only the printer and data-center steps apply.
        If IsValidAdress() = True Then

            ' 1. Prüfung auf verschiedene versand-kanäle nach entsprechender Eigenschaft [e-mail/e-brief].
            If CBool(_addressobject.Zustellung And AdressenClass.RMADRZUSTELLUNG.rZustellung_SendAnEMail) = True Then
                ret = ret Or DocumentChannel.EMail
            End If

            If CBool(_addressobject.Zustellung And AdressenClass.RMADRZUSTELLUNG.rZustellung_ElektronischerBrief) = True Then
                ret = ret Or DocumentChannel.ELetter
            End If

            ' Encrypted e-letter delivery becomes ELetterDecrypted when the encryption type is
            ' "keine". Any other encryption type maps to plain ELetter, so ELetter stands for the
            ' encrypted letter.
            If CBool(_addressobject.Zustellung And AdressenClass.RMADRZUSTELLUNG.rZustellung_ElektronischerBriefVerschluesseln) = True Then
                If _addressobject.Zustellungsverschluesselung = AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG.rZustellungsverschluesselung_keine Then
                    ret = ret Or DocumentChannel.ELetterDecrypted
                Else
                    ret = ret Or DocumentChannel.ELetter
                End If
            End If


            ' 2. Prüfung auf verschiedene versand-kanäle nach addressart [Mandant].
            If _addressobject.Sel.ToUpper.Equals("M") Then

                If CBool(_addressobject.Zustellung And AdressenClass.RMADRZUSTELLUNG.rZustellung_SendAnWebAkte) = True Then
                    ' With the web-file check on, and when not called from the address window
                    ' only, WebFile needs a case number containing "/" that IsWebAkteActive
                    ' confirms. Otherwise the flag alone is enough. Example: case "12/24" and an
                    ' active web file give WebFile, while case "1224" never does.
                    If _CheckWebAkte = True And _CheckAdrWndOnly = False Then
                        If _CaseFileNumber.Contains("/") AndAlso IsWebAkteActive(_CaseFileNumber) = True Then
                            ret = ret Or DocumentChannel.WebFile
                        End If
                    Else
                        ret = ret Or DocumentChannel.WebFile
                    End If

                End If

                If CBool(_addressobject.Zustellung And AdressenClass.RMADRZUSTELLUNG.rZustellung_SendAnGoApp) = True Then
                    ret = ret Or DocumentChannel.GoApp
                End If

            End If

            ' 3. Prüfung auf verschiedene versand-kanäle nach addressart [Gericht].
            If _addressobject.AnrSchl.Equals("5") = True OrElse
                   _addressobject.AnrSchl.Equals("6") = True OrElse
                   _addressobject.AnrSchl.Equals("7") = True Then

                If CBool(_addressobject.Zustellung And AdressenClass.RMADRZUSTELLUNG.rZustellung_SendAnGerichtsApp) = True Then
                    ret = ret Or DocumentChannel.GoApp
                End If
            End If
        End If

        ' The address-window-only mode leaves out the printer channel entirely.
        If _CheckAdrWndOnly = False Then
            ' 4. Prüfung ob der DRUMO -> Druckkanal vorhanden ist.
            If (RARuntime.Instance.RADat(670)).Contains("L") And domath = True Then
                ret = DocumentChannel.Other
            Else
                ' Printer is added whenever RADat(670) lacks "K", whatever the address allows.
                If (RARuntime.Instance.RADat(670)).Contains("K") = False Then
                    ret = ret Or DocumentChannel.Printer
                End If

            End If
        End If

        ' 5. Prüfung, ob beim Rechenzentrumsbetrieb GoApp-Kanal verfügbar ist.
        If String.Compare(RARuntime.Instance.RAPlatz.sPoolPath, RARuntime.Instance.RAPlatz.sDatPath, True) <> 0 Then
            If (ret And DocumentChannel.GoApp) = DocumentChannel.GoApp Then
                If RARuntime.Instance.RAPlatz.IsDataPoolPlus() = False Then
                    ' The reset discards every channel, Printer included, not only GoApp. Example:
                    ' EMail|GoApp|Printer for a client address without DataPoolPlus becomes None.
                    If _addressobject Is Nothing OrElse _addressobject.Sel.ToUpper.Equals("M") Then

                        ret = DocumentChannel.None

                    End If
                End If
            End If
        End If


        ' 6. Liefern...
        _selectedChannels = ret
        Return ret
    End Function

    ' Ruft den Dialog zur versand-einstellung auf und liefert zurück.
    Public Function ShowChannelSelectionDialog() As DocumentChannel
        ' No dialog is shown here. The channels are recomputed for the last used address number,
        ' which also refreshes subject and body defaults if the address gets reloaded.
        Dim ret As DocumentChannel = GetChannelSetting(_addressnumber)

        ' Kopie von ret, damit im Debug der aktuelle ret Wert in _selectedChannels abgeffragt werden kann.
        _selectedChannels = ret

        Return ret

    End Function

    ' Führt den versand aus.
    Public Function SendFile(file As String) As DocumentChannel
        ' SendFile uses whatever was last stored, so GetChannelSetting or the SelectedChannels
        ' setter must run first; with None nothing is sent.
        Dim ret As DocumentChannel = _selectedChannels
        Dim FileExists As Boolean = False

        ' file kann ein oder mehrere Dateien enthalten.
        If String.IsNullOrEmpty(file) Then
            file = ""
        End If

        ' For a list, one existing file is enough. Example: "a.pdf|missing.pdf" sends when a.pdf
        ' exists.
        If file.Contains("|") Then
            Dim files As String() = file.Split("|"c)
            For Each item As String In files
                FileExists = FileExists Or IO.File.Exists(item)
            Next
        Else
            If String.IsNullOrEmpty(file) = False Then
                FileExists = IO.File.Exists(file)
            End If
        End If

        ' Gesendet wird nur, wenn eine Übertragung erforderlich ist und keine oder vorhandene Dateien angegeben sind.
        If IsSendingRequired AndAlso (String.IsNullOrEmpty(file) = True Or FileExists = True) Then

            Try
                ' Füllen des Adressobjektes für Senddialog.
                If _addressobject Is Nothing Then
                    ' Guarantees an object for the member accesses below, even when no address was
                    ' loaded.
                    _addressobject = New Adresse
                End If

                ' Check, ob ein GoApp-versand erforderlich ist.
                If (ret And DocumentChannel.GoApp) = DocumentChannel.GoApp Then
                    Dim bea As GoAccount = Nothing

                    If _ShowGoDialog = True Then
                        ' Reset before the dialog, so a cancelled or failed selection still does
                        ' not show the dialog again on the next call.
                        _ShowGoDialog = False

                        ' Dialog zur auswahl des Empfängers wird aufgerufen.
                        If SelectGoAccountByUser(bea) Then

                            ' For web users the address is reloaded by the chosen Id, and its
                            ' password, mail and name replace the account's values; _addressnumber
                            ' follows the choice, which affects later e-mail sends in this call.
                            If bea.Account.Equals(GoAccount.AccountType.WebUser) = True Then
                                ' Bei einem Web-User werden die Adressdaten zur Id geladen und in den Account übernommen.
                                _addressnumber = bea.Id
                                _addressobject = GetAdresse(bea.Id)

                                If _addressobject Is Nothing = False Then
                                    bea.Password = _addressobject.GetProperty("sGMAPasswort").ToString
                                    bea.EMail = _addressobject.MAIL
                                    bea.Name = _addressobject.Vor_Nachname
                                End If
                            End If
                        End If

                    Else
                        bea = New GoAccount()
                        ' Integer.Parse throws for a non-numeric Nr; the Catch below then reports
                        ' it and no channel is sent.
                        bea.Id = Integer.Parse(_addressobject.Nr)

                        ' Client addresses become web users carrying their own credentials; every
                        ' other address is sent as an internal user account.
                        If _addressobject.Sel.ToUpper.Equals("M") = True Then
                            bea.Account = GoAccount.AccountType.WebUser

                            bea.Password = _addressobject.GetProperty("sGMAPasswort").ToString
                            bea.EMail = _addressobject.MAIL
                            bea.Name = _addressobject.Vor_Nachname
                        Else
                            bea.Account = GoAccount.AccountType.Ra7User
                        End If
                    End If

                    If Not bea Is Nothing Then
                        ' A recipient containing "@" always wins. Without one, a guest keeps the
                        ' mail from the dialog, while any other account falls back to the address
                        ' mail.
                        If bea.Account.Equals(GoAccount.AccountType.GuestUser) = True Then
                            If _Recipient.Contains("@") = True Then
                                bea.EMail = _Recipient
                            End If
                        Else
                            bea.EMail = If(_Recipient.Contains("@") = True, _Recipient, _addressobject.MAIL)
                        End If

                        Dim sender As String = getCaseFileShortDescription(_CaseFileNumber)
                        ' Both keys are assigned before SendToGO, which runs after them.
                        DKSKey = _DKSKey
                        RubrikKey = _RubrikKey
                        SendToGO(file, bea, _Subject, _CaseFileNumber, sender)
                    End If

                End If

                ' Prüfung ob ein Email-Versand erforderlich ist.
                If (ret And DocumentChannel.EMail) = DocumentChannel.EMail _
                     Or (ret And DocumentChannel.ELetter) = DocumentChannel.ELetter _
                      Or (ret And DocumentChannel.ELetterDecrypted) = DocumentChannel.ELetterDecrypted Then

                    ' These shared modCommon values must be filled before SendAsEMail, because the
                    ' send reads its configuration, encryption type and password from them rather
                    ' than from parameters.
                    modCommon.AddressNumber = _addressnumber
                    modCommon.EmessageConfigs = _EmessageConfigs
                    modCommon.WaitUntilSend = _WaitUntilSend
                    modCommon.CallingProgram = _CallingProgram
                    modCommon.BKFile = _BKFile
                    ' Setzen der verschlüsselungs-informationen für ELtter.
                    modCommon.EncryptionType = _addressobject.Zustellungsverschluesselung
                    modCommon.EncryptionPassword = _addressobject.sZustellungspasswort

                    ' Each e-channel is passed as its own Boolean, so one call can serve several
                    ' of e-mail, encrypted and unencrypted e-letter at once.
                    SendAsEMail(_CaseFileNumber, If(_Recipient.Contains("@") = True, _Recipient, _addressobject.MAIL),
                                              _Subject, _Body, file,
                                              (ret And DocumentChannel.EMail) = DocumentChannel.EMail,
                                              (ret And DocumentChannel.ELetter) = DocumentChannel.ELetter,
                                              (ret And DocumentChannel.ELetterDecrypted) = DocumentChannel.ELetterDecrypted)

                End If

                If (ret And DocumentChannel.WebFile) = DocumentChannel.WebFile Then
                    DKSKey = _DKSKey
                    ' Sender name is first initial plus surname: Vor "Anna", Nam "Berg" gives "A.
                    ' Berg"; an empty Vor gives just "Berg".
                    Save2WebAkte(_CaseFileNumber,
                                        If(_addressobject.Vor.Length > 0, _addressobject.Vor.Substring(0, 1) & ". ", String.Empty) & _addressobject.Nam,
                                        _Subject, _Body, file)
                End If

            Catch ex As Exception
                ' Channels run in the order GoApp, e-mail, web file; an exception in one skips the
                ' ones after it, but ret is still returned.
                ErrorDialog.Show("Dokumentenversand an Mandant", ex, "E-Versand Mandant")
            End Try
        End If

        ' Returns the selected channels whether or not anything was actually sent.
        Return ret
    End Function

    ' Liefert zurück, ob eine Übertragung erforderlich ist.
    Public ReadOnly Property IsSendingRequired As Boolean
        Get
            ' Every channel except Printer counts. Example: Printer alone gives False,
            ' Printer|EMail gives True.
            Return (_selectedChannels And DocumentChannel.EMail) = DocumentChannel.EMail _
                Or (_selectedChannels And DocumentChannel.ELetter) = DocumentChannel.ELetter _
                  Or (_selectedChannels And DocumentChannel.ELetterDecrypted) = DocumentChannel.ELetterDecrypted _
                    Or (_selectedChannels And DocumentChannel.WebFile) = DocumentChannel.WebFile _
                      Or (_selectedChannels And DocumentChannel.Other) = DocumentChannel.Other _
                        Or (_selectedChannels And DocumentChannel.GoApp) = DocumentChannel.GoApp
        End Get
    End Property

    ' Liefert zurück, ob eine Aktenretent gedruckt werden muss.
    Public ReadOnly Property IsPrintingRequired As Boolean
        Get

            ' The getter can show a message box: only when the selection is exactly Printer, the
            ' web-file check and print slider are on, and RADat(670) lacks "K".
            If _CheckWebAkte = True AndAlso _PrintSlider = True AndAlso (RARuntime.Instance.RADat(670)).Contains("K") = False Then
                If _selectedChannels.Equals(DocumentChannel.Printer) = True Then
                    RARuntime.Instance.RAMsgBoxEx("Aktenretent wird gedruckt", SliderTitle, MessageBoxButtons.OK)
                End If
            End If

            ' True whenever the Printer bit is set, combined with other channels or not.
            Return (_selectedChannels And DocumentChannel.Printer) = DocumentChannel.Printer
        End Get
    End Property

    ' Property für die Akte.
    Private _CaseFileNumber As String
    Public Property CaseFileNumber As String
        Get
            Return _CaseFileNumber
        End Get
        Set(value As String)
            _CaseFileNumber = value
        End Set
    End Property

    ' Setzen von Eigenschaften des Dokumenten-Versand-Manager.
    Public Sub SetProperty(key As String, value As Object)
        ' Keys are compared lower-cased, each known key is checked separately, and unknown keys
        ' are silently ignored. A Nothing key or value throws on ToLower or ToString.
        If key.ToLower.Equals("akte") OrElse key.ToLower.Equals("aktennr") OrElse key.ToLower.Equals("aktennummer") Then
            _CaseFileNumber = value.ToString()
        End If

        ' Eigenschaften für elektronische Korrespondenz.
        If key.ToLower.Equals("betreff") OrElse key.ToLower.Equals("subject") Then
            _Subject = value.ToString()
        End If

        If key.ToLower.Equals("text") OrElse key.ToLower.Equals("body") Then
            _Body = value.ToString()
        End If

        If key.ToLower.Equals("empfänger") OrElse key.ToLower.Equals("empfaenger") OrElse key.ToLower.Equals("recipient") Then
            _Recipient = value.ToString()
        End If

        If key.ToLower.Equals("checkwebakte") Then
            _CheckWebAkte = Convert.ToBoolean(value)
        End If

        If key.ToLower.Equals("emessageconfigs") Then
            _EmessageConfigs = value.ToString()
        End If

        If key.ToLower.Equals("noprintslider") Then
            ' The value is ignored; only the presence of this key switches the print slider off.
            _PrintSlider = False
        End If

        If key.ToLower.Equals("showslider") Then
            ' "showslider" also ignores its value and reports the current selection. The print
            ' line is appended only when RADat(670) lacks "K".
            If (_selectedChannels And DocumentChannel.EMail) = DocumentChannel.EMail Then
                If (RARuntime.Instance.RADat(670)).Contains("K") = False Then
                    RARuntime.Instance.RAMsgBoxEx("Dokument wurde an das Mailsystem überstellt!" & vbNewLine & "Aktenretent wird gedruckt!", SliderTitle, MessageBoxButtons.OK)
                Else
                    RARuntime.Instance.RAMsgBoxEx("Dokument wurde an das Mailsystem überstellt!", SliderTitle, MessageBoxButtons.OK)
                End If
            End If

            If (_selectedChannels And DocumentChannel.ELetter) = DocumentChannel.ELetter _
                     Or (_selectedChannels And DocumentChannel.ELetterDecrypted) = DocumentChannel.ELetterDecrypted Then
                If (RARuntime.Instance.RADat(670)).Contains("K") = False Then
                    ' The "(verschlüsselt)" label is added only when the ELetter bit is set,
                    ' matching the encrypted/unencrypted mapping in GetChannelSetting.
                    RARuntime.Instance.RAMsgBoxEx("Dokument wurde an den E-Brief " &
                                                  If((_selectedChannels And DocumentChannel.ELetter) = DocumentChannel.ELetter, "(verschlüsselt) ", "") &
                                                  "überstellt!" & vbNewLine & "Aktenretent wird gedruckt!", SliderTitle, MessageBoxButtons.OK)
                Else
                    RARuntime.Instance.RAMsgBoxEx("Dokument wurde an den E-Brief " &
                                                  If((_selectedChannels And DocumentChannel.ELetter) = DocumentChannel.ELetter, "(verschlüsselt) ", "") &
                                                  "überstellt!", SliderTitle, MessageBoxButtons.OK)
                End If
            End If

            If (_selectedChannels And DocumentChannel.WebFile) = DocumentChannel.WebFile Then

                If (RARuntime.Instance.RADat(670)).Contains("K") = False Then
                    RARuntime.Instance.RAMsgBoxEx("Speichern in WebAkte erfolgt!" & vbNewLine & "Aktenretent wird gedruckt!", SliderTitle, MessageBoxButtons.OK)
                Else
                    RARuntime.Instance.RAMsgBoxEx("Speichern in WebAkte erfolgt!", SliderTitle, MessageBoxButtons.OK)
                End If
            End If
        End If

        ' Eigenschaften für Addressauswahldialog.
        If key.ToLower.Equals("waituntilsend") Then
            ' Convert.ToBoolean accepts Booleans, numbers (non-zero is True) and the strings
            ' "True"/"False".
            _WaitUntilSend = Convert.ToBoolean(value)
        End If

        ' Eigenschaften für den Aufruf aus der Adressauswahl.
        If key.ToLower.Equals("checkadrwndonly") Then
            ' Must be set before GetChannelSetting: it skips the web-file check and the printer
            ' step there.
            _CheckAdrWndOnly = Convert.ToBoolean(value)
        End If

        ' Eigenschaft für die DKS-Buchung.
        If key.ToLower.Equals("dkskey") Then
            _DKSKey = value.ToString()
        End If

        ' Eigenschaft für die Rubriken-Buchung.
        If key.ToLower.Equals("rubrikkey") Then
            _RubrikKey = value.ToString()
        End If

        If key.ToLower.Equals("showgodialog") Then
            _ShowGoDialog = Convert.ToBoolean(value)
        End If

        If key.ToLower.Equals("callingprogram") Then
            _CallingProgram = value.ToString()
        End If

        If key.ToLower.Equals("bkfile") Then
            _BKFile = value.ToString()
        End If
    End Sub

    ' Liefern von Eigenschaften des Dokumenten-Versand-Manager.
    Public Function GetProperty(key As String) As Object
        If key.ToLower.Equals("iswebakteactive") Then
            ' Returns a Boolean only for case numbers containing "/"; any other case falls through
            ' to String.Empty, so callers get mixed result types.
            If (_CaseFileNumber.Contains("/")) Then
                Return IsWebAkteActive(_CaseFileNumber)
            End If
        ElseIf key.ToLower.Equals("goapppasswordra") Then
            ' Reads two properties from the cached address, so a prior GetChannelSetting or
            ' HasChannelSetting call must have loaded one.
            Return CreateGoAppPasswordRA(_addressobject.GetProperty("sRMOBenutzerNummer").ToString, _addressobject.GetProperty("sRMOKundenNummer").ToString)
        End If

        ' Unknown keys yield String.Empty.
        Return String.Empty
    End Function

    ' Property für gesetzte Versand-Kanäle, der vor dem aufruf des SendFiles gesetzt werden kann.
    Public Property SelectedChannels As DocumentChannel
        Get
            Return _selectedChannels
        End Get
        Set(value As DocumentChannel)

            ' SliderTitle is set only on the change from no electronic channel to at least one; a
            ' title set earlier stays as it is.
            If (_selectedChannels And DocumentChannel.EMail) = DocumentChannel.None And
               (_selectedChannels And DocumentChannel.ELetter) = DocumentChannel.None And
               (_selectedChannels And DocumentChannel.ELetterDecrypted) = DocumentChannel.None And
               (_selectedChannels And DocumentChannel.WebFile) = DocumentChannel.None Then

                If (value And DocumentChannel.EMail) = DocumentChannel.EMail _
                     Or (value And DocumentChannel.ELetter) = DocumentChannel.ELetter _
                      Or (value And DocumentChannel.ELetterDecrypted) = DocumentChannel.ELetterDecrypted _
                       Or (value And DocumentChannel.WebFile) = DocumentChannel.WebFile Then

                    SliderTitle = "E-Postausgang"
                End If

            End If

            ' Overwrites the stored selection; no check against EnabledChannels is made.
            _selectedChannels = value
        End Set
    End Property

    ' Property für verfügbare Versand-Kanäle, der vor dem aufruf des SendFiles gesetzt werden kann.
    Public Property EnabledChannels As DocumentChannel
        Get
            Return _enabledChannels
        End Get
        Set(value As DocumentChannel)
            ' Stored only; GetChannelSetting does not consult it.
            _enabledChannels = value
        End Set
    End Property

#End Region

    ' Øffnet einen Dialog, in dem ein Go-App-Empfänger ausgewählt werden kann.
    ' Der GoApp-Account ist anschliessend in/über ga verfügbar.
    Private Function SelectGoAccountByUser(ByRef ga As GoAccount) As Boolean
        ' Cleared first so a cancelled dialog leaves the caller with Nothing.
        ga = Nothing

        Dim gsm As New GoAppManager

        ' A known address is preselected in the dialog as a web-user account.
        If _addressnumber > 0 Then
            gsm.DefaultAccount = New GoAccount With {
                .Account = GoAccount.AccountType.WebUser,
                .Id = _addressnumber
                    }
        End If

        Using dlg As New RecipientSelectionWindow(gsm)

            ' Only OK takes the account; any other result returns False.
            If dlg.ShowDialog() = DialogResult.OK Then
                ga = dlg.GetAccount()
            End If
        End Using

        Return Not (ga Is Nothing)
    End Function

    ' Lädt für die gesetzte Adressnummer die Adressdaten und prüft, ob eine gültige Adresse vorliegt.
    Private Function IsValidAdress() As Boolean
        ' Loads only once per cached object. Subject and body defaults are filled from that
        ' address only when the caller left them empty.
        If _addressobject Is Nothing AndAlso _addressnumber > 0 Then
            Dim adrcls As New AdressenClass

            ' Laden der Adressdaten
            _addressobject = New Adresse

            adrcls.GetAdresse(_addressnumber.ToString, _addressobject, "", "", False, True)

            If _Subject.Length = 0 Then _Subject = "Elektronischer Dokumentenversand an " & _addressobject.Vor_Nachname
            If _Body.Length = 0 Then _Body = _addressobject.IAnr

        End If
        ' Valid means an object exists and its Nr is non-empty, so a lookup that fills nothing
        ' counts as invalid.
        Return Not (_addressobject Is Nothing) AndAlso _addressobject.Nr.Length > 0
    End Function

    ' Liefert die Addressdaten für NUMMER zurück.
    Private Function GetAdresse(number As Integer) As Adresse
        ' Always returns a new instance, never Nothing, even when the lookup fills nothing.
        Dim res As New Adresse
        Dim adrcls As New Adressenclass

        adrcls.GetAdresse(number.ToString, res, "", "", False, True)

        Return res
    End Function

    ' Erzeugt Text aus einer DocumentChannels Flag-Kombination.
    Private Function ChannelsToText(dc As DocumentChannel) As String

        ' Starts as an empty array so String.Join gives "" when no flag is set. Example:
        ' EMail|Printer gives "E-Mail" and "Drucker" on two lines. GoApp and Other are never
        ' listed.
        Dim res(-1) As String

        ChannelNameToArray((dc And DocumentChannel.EMail) = DocumentChannel.EMail, res, "E-Mail")
        ChannelNameToArray((dc And DocumentChannel.ELetter) = DocumentChannel.ELetter, res, "E-Brief verschlüsselt")
        ChannelNameToArray((dc And DocumentChannel.ELetterDecrypted) = DocumentChannel.ELetterDecrypted, res, "E-Brief unverschlüsselt")
        ChannelNameToArray((dc And DocumentChannel.WebFile) = DocumentChannel.WebFile, res, "Web-Akte")
        ChannelNameToArray((dc And DocumentChannel.Printer) = DocumentChannel.Printer, res, "Drucker")

        Return String.Join(vbNewLine, res)
    End Function

    ' Hilfsfunktion zur Umsetzung von Kanal-Flags nach Text für das Dialogfeld Kanalauswahl.
    Private Sub ChannelNameToArray(add As Boolean, ByRef arr() As String, name As String)
        If add = True Then
            ' ReDim to upper bound arr.Length grows the array by exactly one slot, and Preserve
            ' keeps the names already added.
            ReDim Preserve arr(arr.Length)
            arr(arr.Length - 1) = name
        End If

    End Sub

    ' Hilfsfunktion zum Auflösen von Assemblies.
    Private Function Domain_AssemblyResolve(ByVal sender As Object, ByVal args As System.ResolveEventArgs) As System.Reflection.Assembly Handles Domain.AssemblyResolve
        Dim result As System.Reflection.Assembly = Nothing

        ' Assemblies are looked up under Program Files in SELVOLIO\SELVOLIONET.
        Dim pfad = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)

        ' If the folder returned by a 32-bit process does not exist, the " (x86)" part is removed
        ' to reach the other Program Files folder.
        If System.IO.Directory.Exists(pfad) = False AndAlso pfad.Contains(" (x86)") Then
            pfad = pfad.Replace(" (x86)", String.Empty)
        End If

        Dim daten As String = IO.Path.Combine(IO.Path.Combine(pfad, "SELVOLIO\SELVOLIONET"), args.Name.Split(","c)(0) & ".dll")

        If IO.File.Exists(daten) Then
            result = System.Reflection.Assembly.Load(New System.Reflection.AssemblyName() With {.CodeBase = daten})
        End If

        ' Nothing tells the runtime this handler could not resolve the assembly, so the load keeps
        ' failing as before.
        Return result
    End Function

    ' Rekursives Suchen von Dateien in Ordnern
    Private Function SearchFile(sDir As String, sSearch As String) As String
        ' Depth-first search returning the first path ending in sSearch, or "" when none matches.
        Dim res As String = String.Empty
        Dim fnd As Boolean = False
        Dim sr As String

        ' Files directly in sDir are not checked; only files inside its subdirectories are, each
        ' level before descending further.
        For Each d In IO.Directory.GetDirectories(sDir)
            For Each f In IO.Directory.GetFiles(d)
                ' EndsWith is a case-sensitive suffix match, so "report.pdf" also matches
                ' "oldreport.pdf".
                If f.EndsWith(sSearch) Then
                    res = f
                    fnd = True
                    Exit For
                End If
            Next

            If fnd = False Then
                ' Recursion into d happens only when none of d's own files matched, and the first
                ' hit from any depth ends the loop.
                sr = SearchFile(d, sSearch)

                If sr.Length > 0 Then
                    res = sr
                    fnd = True
                    Exit For
                End If
            End If

        Next

        Return res
    End Function

End Class
