' Handles the print dialog's events and keeps its options consistent. Menu toggles write
' drawing-object settings to the INI file, and checkbox handlers enforce options that depend on or
' exclude each other, with the shared bInit flag marking changes the code makes itself. For the
' mailing tab, LiesMandantenEMails loads a case file, GetEmailAdressen collects client addresses
' and their electronic channel through VersandFuerMandantenRead, and AdressenEinfügenInCombo fills
' cmbMandanten. Checking entries there preselects an option button through HakNenVersandwegAn.
' Printer refresh either runs a separate printer list dialog or rebuilds the cache and an XML
' printer list from the installed printers, and both paths end in InitDrucker.
Option Explicit On
Imports galvolin.common.contracts
Imports galvolin.tvp.Helper

Imports galvolin.common.ramain

Imports galvolin.common.out

Imports galvolin.common.out.Printer
Imports galvolin.ui
Imports System
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports LegacyScripting
Imports System.Drawing
Imports System.IO
Imports System.Linq

Imports System.Xml.Serialization
Imports System.Drawing.Printing
Imports Infragistics.Win
Imports Selvolio.Central.Documents.Interop
Imports TALREVIK.Business.Textverarbeitung.ui
Imports Selvolio.Central.Documents.Channels
Imports galvolin.tvp.MSWord


Imports TALREVIK.Business.Textverarbeitung

Namespace ui
Partial Public Class frmDrucken
    Inherits System.Windows.Forms.Form

#Region "Events"
#Region "Menübaum"
    Private Sub ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem.Click
        ' The menu item works as a toggle: its checked state is flipped first, and the new state
        ' is written to the INI file as "1" or "0".
        ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem.Checked = Not ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem.Checked
        ' IIf returns Object, so ToString turns the chosen "1" or "0" into the string the INI
        ' writer expects; this key applies to the original.
        SetIniEntryFromFile("Abschrift", "DoNotPrintDrawingObjects", IIf(ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem.Checked, "1", "0").ToString(), sIniFile)
    End Sub

    Private Sub ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem.Click
        ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem.Checked = Not ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem.Checked
        ' Same toggle as for the original, but stored under the separate key with the trailing A,
        ' which applies to copies.
        SetIniEntryFromFile("Abschrift", "DoNotPrintDrawingObjectsA", IIf(ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem.Checked, "1", "0").ToString(), sIniFile)
    End Sub
#End Region

#Region "Drucken Original / Abschrift"
    Private Sub radDruckenAlleSeiten_CheckedChanged(sender As Object, e As EventArgs) Handles radDruckenAlleSeiten.CheckedChanged
        ' Only the transition to "all pages" acts here; unchecking this button leaves the range
        ' fields as they are, so another handler must enable them.
        If radDruckenAlleSeiten.Checked Then
            ' bInit is raised while the range fields are cleared, so any handler that tests it
            ' treats these edits as made by the code rather than by the user.
            bInit = True
            txtDruckbereichVon.Text = String.Empty
            txtDruckbereichBis.Text = String.Empty
            txtDruckbereichVon.Enabled = False
            txtDruckbereichBis.Enabled = False
            bInit = False
        End If
    End Sub
#End Region

#Region "Rechtemodul"
    ''' <summary>
    ''' One handler serves all nine duplex checkboxes of original, copy and last copy, so a duplex
    ''' option that becomes disabled can never stay selected.
    ''' </summary>
    Private Sub chkCheckBox_EnabledChanged(sender As Object, e As EventArgs) Handles chkOriginalDuplex.EnabledChanged, chkOriginalDuplexF.EnabledChanged, chkOriginalDuplexS1.EnabledChanged,
                                                                                                                 chkAbschriftDuplex.EnabledChanged, chkAbschriftDuplexF.EnabledChanged, chkAbschriftDuplexS1.EnabledChanged,
                                                                                                                 chkLAbschriftDuplex.EnabledChanged, chkLAbschriftDuplexF.EnabledChanged, chkLAbschriftDuplexS1.EnabledChanged
        ' The implicit conversion needs sender to be an XPCheckButton; every control wired in the
        ' Handles clause must be one.
        Dim chkCheckBox As XPCheckButton = sender
        If Not chkCheckBox.Enabled Then chkCheckBox.Checked = False
    End Sub
#End Region

#Region "Button Scripting"
    Private Sub XpToolBar1_ButtonHilfeClick(sender As Object, e As EventArgs) Handles XpToolBar1.ButtonHilfeClick
        ' Sends F1 to the focused control so the help provider opens help for whatever keyword the
        ' tab handler set last.
        Call SendKeys.Send("{F1}")
    End Sub

#End Region
#Region "TabControl"
    Private Sub TabControl1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControl1.SelectedIndexChanged
        ' Each tab maps to its own help keyword; any other index keeps the previous keyword.
        Select Case TabControl1.SelectedIndex
            Case 0 'Drucken
                RaHelpProvider1.SetHelpKeyword(Me, "1800")
            Case 1 'Zusatzexemplare
                RaHelpProvider1.SetHelpKeyword(Me, "1820")
            Case 2 'Versenden
                RaHelpProvider1.SetHelpKeyword(Me, "1830")
        End Select
    End Sub
#End Region

#Region "Schema Druckerdefinition"

    Private Sub chkSaveDruckdatei_CheckedChanged(sender As Object, e As EventArgs) Handles chkSaveDruckdatei.CheckedChanged
        ' Keeps at least one save target checked while both boxes are enabled. For example, if
        ' only the print file box is checked and the user clears it, the e-file box is checked
        ' again automatically.
        If chkSaveDruckdatei.Enabled AndAlso chkSaveEAkte.Enabled AndAlso
                                        Not chkSaveDruckdatei.Checked AndAlso
            Not chkSaveEAkte.Checked Then
            ' Setting this box fires its own handler, which also calls ÄndereSchemaDefinition, so
            ' the schema update runs for both changes.
            chkSaveEAkte.Checked = True
        End If
        ÄndereSchemaDefinition(sender, e)
    End Sub

    Private Sub chkSaveEAkte_CheckedChanged(sender As Object, e As EventArgs) Handles chkSaveEAkte.CheckedChanged
        If chkSaveDruckdatei.Enabled AndAlso chkSaveEAkte.Enabled AndAlso
                                    Not chkSaveDruckdatei.Checked AndAlso
                                Not chkSaveEAkte.Checked Then
            ' Mirror of the rule in chkSaveDruckdatei_CheckedChanged: clearing the last checked
            ' target re-checks the print file box.
            chkSaveDruckdatei.Checked = True
        End If
        ÄndereSchemaDefinition(sender, e)
    End Sub

#End Region
#Region "Anlagen stempeln"
    Private Sub chkChngAttachToPDF_CheckedChanged(sender As Object, e As EventArgs) Handles chkChngAttachToPDF.CheckedChanged
        'Wenn Stempeln abgewählt wird, gibt es MEssages, dad das Stempeln der Anlagen sonst automatisch aktiviert wird
        'Wenn der Anwender das Speichen verweigert, schalten wir Anlagenstempeln ab.
        If Not bInit Then
            ' The prompt appears only when the user clears PDF conversion while stamping is still
            ' on and the ERV group is active.
            If GrpERV.Enabled AndAlso Not chkChngAttachToPDF.Checked AndAlso chkAnlagestempelBemerkung.Checked Then
                Dim meldung = MsgBox("Wenn Anlagen gestempelt werden sollen," & _
                                       vbCr & "werden sie automatisch ins PDF-Format konvertiert!" & _
                                                  vbCr & "Soll die Stempelung ebenfalls deaktiviert werden?", MsgBoxStyle.YesNo)
                ' bInit is set before either box is changed so that re-checking chkChngAttachToPDF
                ' in the No branch does not reach this prompt again.
                bInit = True

                If meldung = MsgBoxResult.Yes Then
                    ' Yes clears stamping. The stamping handler only acts on a checked box, so
                    ' this change causes no further change.
                    chkAnlagestempelBemerkung.Checked = False
                Else
                    ' No restores PDF conversion, because stamped attachments always need it.
                    chkChngAttachToPDF.Checked = True
                End If
                bInit = False
            End If
        End If
    End Sub

    Private Sub chkAnlagestempelBemerkung_CheckedChanged(sender As Object, e As EventArgs) Handles chkAnlagestempelBemerkung.CheckedChanged
        'Wenn das Stempeln der Anlagen aktiviert wird, Anlagenumwandlung in PDF forcieren
        If GrpERV.Enabled AndAlso chkAnlagestempelBemerkung.Checked Then
            bInit = True
            chkChngAttachToPDF.Checked = True
            bInit = False
        End If
    End Sub

#End Region
#Region "Buttonclicks"
    Private Sub XpToolBar1_ButtonInfoClick(sender As Object, e As EventArgs) Handles XpToolBar1.ButtonInfoClick
        If HauptmenueGestartet() Then
            Dim oKeys As New RAclsRAKeys
            ' Keys.Control + Keys.Alt + Keys.F1 combines the modifier flags with the key code into
            ' one KeyData value, which is passed as a Ctrl+Alt+F1 keystroke to the key dispatcher.
            oKeys.RA_Keys(False, New System.Windows.Forms.KeyEventArgs(Keys.Control + Keys.Alt + Keys.F1), "32word")
        End If
    End Sub
#End Region

    Private Sub chkSignetLAbschrift_CheckedChanged(sender As Object, e As EventArgs) Handles chkSignetLAbschrift.CheckedChanged
        ' Signet and marking for the last copy exclude each other. When the other box is
        ' unchecked, its own handler sees its box cleared and stops, so the two handlers do not
        ' loop.
        If chkSignetLAbschrift.Checked AndAlso
            chkMarkLAbschrift.Checked Then
            chkMarkLAbschrift.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Counterpart of chkSignetLAbschrift_CheckedChanged: checking the marking clears the signet.
    ''' </summary>
    Private Sub chkMarkLAbschrift_CheckedChanged(sender As Object, e As EventArgs) Handles chkMarkLAbschrift.CheckedChanged
        If chkMarkLAbschrift.Checked AndAlso
            chkSignetLAbschrift.Checked Then
            chkSignetLAbschrift.Checked = False
        End If
    End Sub
    Private Sub chkFaxZusätzlich_CheckedChanged(sender As Object, e As EventArgs) Handles chkFaxZusätzlich.CheckedChanged
        ' This runs on both checking and unchecking. Val turns empty or non-numeric text into 0,
        ' so "" or "abc" both become "1", while "3" stays as it is.
        If CInt(Val(txtAnzahlOriginal.Text)) = 0 Then
            txtAnzahlOriginal.Text = "1"
        End If
    End Sub
#End Region

    Private Sub WordSchnittstelleToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles WordSchnittstelleToolStripMenuItem.Click
        ' The settings object is built with this form's Name and opens with register 3
        ' preselected.
        Dim Opt As New clsWordGEs(Name) With {
            .sAufrufer = "2007",
            .EinstellungenRegister = 3
        }

        ' The centering handler is attached only for the duration of the Show call and is removed
        ' once Show returns.
        AddHandler Opt.OnCenterDialog, AddressOf CenterDialog
        Opt.Show(True, True, False, oStampitParams)
        RemoveHandler Opt.OnCenterDialog, AddressOf CenterDialog

    End Sub

    Private Sub CenterDialog(sender As Object, e As clsWordGEs.CenterDialogEventArgs)
        ' Passes the settings dialog's centering request on as this form's OnCenterDialog event,
        ' wrapping the dialog form in CenterFormEventArgs.
        RaiseEvent OnCenterDialog(sender, New CenterFormEventArgs(e.Form))
    End Sub

    Private Function HatErDasVerwalterRecht(sAufrufer As String) As Boolean
        Dim bRet As Boolean
        ' A rights bundle passed to the form takes precedence; without one, the runtime is asked
        ' directly for the rav_9R5 right.
        If Not (mRechtebuendel Is Nothing) Then
            bRet = mRechtebuendel.GetRecht_VW
        Else
            bRet = RARuntime.Instance.RAIsRecht(Rechtvariable.rav_9R5)
        End If

        HatErDasVerwalterRecht = bRet

    End Function

    Private Sub Label8_MouseHover(sender As Object, e As EventArgs) Handles Label8.MouseHover
        ' The tooltip is only registered when mbGEohneAktenretent is set; once set, it stays for
        ' later hovers.
        If mbGEohneAktenretent Then
            ToolTip1.SetToolTip(sender, "Papierloses Büro = keine letzte Abschrift notwendig")
        End If
    End Sub

    Private Sub XpsAbschluss1_MouseClick(sender As Object, e As MouseEventArgs)

    End Sub

    Private Sub EBriefRightClickHandler(sender As Object, e As MouseEventArgs)

        Try
            ' Zero means there is no E-Brief button, so right-clicks are ignored.
            If e.Button = MouseButtons.Right AndAlso
                miID_Button_EBrief <> 0 Then
                Dim oButton As XPButton
                ' The sign of miID_Button_EBrief holds the mode and its absolute value holds the
                ' button ID. For example, with 5 a right-click switches button 5 to encrypted and
                ' stores -5; the next right-click restores 5 and switches back to unencrypted.
                If miID_Button_EBrief > 0 Then
                    oButton = XpsAbschluss1.Button(miID_Button_EBrief)
                    ' Buttons without text show only an icon, so the icon is swapped; buttons with
                    ' text get new text instead.
                    If String.IsNullOrEmpty(oButton.Text) Then
                        oButton.SetImage(My.Resources.EMP_ebv)
                    Else
                        oButton.Text = "E-Brief (v)"
                    End If
                    oButton.SetToolTip("Senden an E-Brief verschlüsselt")
                    miID_Button_EBrief *= -1
                Else
                    miID_Button_EBrief = Math.Abs(miID_Button_EBrief)
                    oButton = XpsAbschluss1.Button(miID_Button_EBrief)
                    If String.IsNullOrEmpty(oButton.Text) Then
                        oButton.SetImage(My.Resources.EMP_ebu)
                    Else
                        oButton.Text = "E-Brief"
                    End If
                    oButton.SetToolTip("Senden an E-Brief unverschlüsselt")
                End If
            End If
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Returns the e-letter password stored on the address. "0" is treated as no password, and any
    ''' failure, such as an address that cannot be loaded, shows a message and returns "??".
    ''' </summary>
    Private Function LiesPasswortAusAdresse(sAdrNr As String) As String
        Dim sRet As String = Nothing
        Dim oAdr As galvolin.stm.Adresse = Nothing
        Dim sPasswort As String
        Try
            Dim oDBAdr As galvolin.stm.AdressenClass
            oDBAdr = New galvolin.stm.AdressenClass
            Call oDBAdr.GetAdresse(sAdrNr, oAdr, "", "", False, True)
            sPasswort = oAdr.GetProperty("sEBriefPasswort")
            'TG#4169
            If sPasswort = "0" Then sPasswort = String.Empty
            sRet = sPasswort
        Catch ex As Exception
            MsgBox(ex.Message, , "Fehler beim Lesen der Adresse")
            sRet = "??"
        End Try
        Return sRet
    End Function
    ''' <summary>
    ''' Accepts a file number. An empty number returns 0 and leaves cmbMandanten untouched;
    ''' otherwise the file is loaded and the overload that takes a file object does the work.
    ''' </summary>
    Private Function LiesMandantenEMails(sAktenNr As String,
                                  iAdressNr As Integer) As Integer
        Dim iRet As Integer = Nothing

        ' Len gives a number, which VB converts to Boolean, so any non-empty number counts as
        ' present.
        If Len(sAktenNr) Then 'AZ 000802-271-018

            Dim oAkte As galvolin.stm.clsAkte
            oAkte = GetAkte(sAktenNr, False)

            iRet = LiesMandantenEMails(oAkte, iAdressNr)

        End If

        LiesMandantenEMails = iRet

    End Function

    ''' <summary>
    ''' The combo is always cleared first, so a missing file or one without client e-mails leaves it
    ''' empty and returns 0.
    ''' </summary>
    Private Function LiesMandantenEMails(myAkte As galvolin.stm.clsAkte, iAdressNr As Integer) As Integer
        LiesMandantenEMails = 0

        Me.cmbMandanten.Items.Clear()

        If myAkte IsNot Nothing Then

            Dim oListe As List(Of Helper.WerteListe)

            oListe = GetEmailAdressen(myAkte)

            If oListe.Count > 0 Then
                LiesMandantenEMails = AdressenEinfügenInCombo(oListe, iAdressNr)
            End If
        End If


    End Function

    ''' <summary>
    ''' Adds one item per address except the one whose iWert2 equals iAdressNr, and returns the
    ''' resulting item count.
    ''' </summary>
    Private Function AdressenEinfügenInCombo(ByVal oEmpfaenger As List(Of Helper.WerteListe), iAdressNr As Integer) As Integer
        Dim oCI As XPComfoItem
        Dim idx As Integer
        Dim liste As Helper.WerteListe
        For Each liste In oEmpfaenger
            ' iAdressNr names the address to leave out of the list. An entry is skipped when its
            ' iWert2 (its address number) matches it.
            If iAdressNr <> liste.iWert2 Then 'iWert2 = iIDAdresse@iIDNummer
                idx = Me.cmbMandanten.Add(liste.sWert)
                ' The WerteListe object is stored on the item, because
                ' cmbMandanten_ItemCheckedChanged later reads the channel from its iWert3.
                oCI = Me.cmbMandanten.Items.Item(idx)
                If Not oCI Is Nothing Then
                    'Setzen der Adressnummer
                    oCI.ItemData = liste
                End If
            End If
        Next
        If ListCount(Me.cmbMandanten) > 0 Then
            ' With more than one item, ErsterEintragAlle is turned on.
            ' cmbMandanten_ItemCheckedChanged treats index 0 as the entry covering all the rest.
            If ListCount(Me.cmbMandanten) > 1 Then
                Me.cmbMandanten.ErsterEintragAlle = True
            Else
                Me.cmbMandanten.ErsterEintragAlle = False

            End If
        End If

        AdressenEinfügenInCombo = ListCount(Me.cmbMandanten)

    End Function
    ''' <summary>
    ''' Builds one entry per client participant of the file that has an e-mail, or a WebFile
    ''' channel. The final address after redirections supplies both the mail and the channel.
    ''' </summary>
    Private Function GetEmailAdressen(ByVal oAkte As galvolin.stm.clsAkte) As List(Of Helper.WerteListe)

        Dim oList As New List(Of Helper.WerteListe)
        Dim oListenwert As Helper.WerteListe
        Dim oAktenbeteiligter As galvolin.stm.clsAktenbeteiligter
        Dim oDBAdresse As galvolin.stm.AdressenClass
        Dim oAdresse As galvolin.stm.Adresse = Nothing
        Dim iSucheAdresse As Integer
        Dim oHelpCollection As New Dictionary(Of Integer, Integer)
        Dim sEmail As String
        Dim sName As String
        Dim iRecipient As DocumentChannel
        Dim sTextChannel As String

        If oAkte IsNot Nothing Then
            ' Val of a non-numeric or zero file number is 0, so such files yield an empty list.
            If (Val(oAkte.sAktennummer) > 0) Then

                oDBAdresse = New galvolin.stm.AdressenClass
                For Each oAktenbeteiligter In oAkte.colAktenbeteiligte
                    If oAktenbeteiligter IsNot Nothing Then


                        ' Only participants of type client (Mandant) with a positive address
                        ' number are used; the And here evaluates both sides.
                        If oAktenbeteiligter.lBeteiligtenArt = galvolin.stm.RABeteiligtenArt.Mandant And
                            oAktenbeteiligter.lAdressnummer > 0 Then
                            iSucheAdresse = oAktenbeteiligter.lAdressnummer
                            'get go Adresse
                            oDBAdresse.GetAdresse(iSucheAdresse.ToString, oAdresse, "", "", False, True)

                            ' Follows the address's Ver redirection, which may be plain numeric or
                            ' prefixed with "A". The prefix check is needed because Val("A12") is
                            ' 0. For example, "A123" leads to address 123.
                            Do While Val(oAdresse.Ver) > 0 Or oAdresse.Ver.StartsWith("A")
                                'Warnung! no go Adressen?
                                'anstelle go-Adresse die Meldeadresse lesen, wenn diese EBrief-fähig ist.
                                iSucheAdresse = Val(oAdresse.Ver.Replace("A", String.Empty))
                                ' oHelpCollection remembers addresses already visited, so a chain
                                ' that leads back to one of them ends instead of looping forever.
                                If oHelpCollection.ContainsKey(iSucheAdresse) Then
                                    Exit Do
                                Else
                                    oHelpCollection.Add(iSucheAdresse, iSucheAdresse)
                                    oDBAdresse.GetAdresse(iSucheAdresse.ToString, oAdresse, "", "", True, False)

                                End If
                            Loop
                            ' Cleared for each participant so that two participants may share
                            ' redirect targets.
                            oHelpCollection.Clear()

                            ' Channels are read for the address where the chain ends, not for the
                            ' participant's own address number.
                            iRecipient = VersandFuerMandantenRead(iSucheAdresse, oAkte.sAktennummer, True)


                            ' Comparing with Nothing compares with 0, meaning no channel; then no
                            ' channel suffix is added to the label.
                            If Not iRecipient = Nothing Then
                                sTextChannel = GetVersandweg(iRecipient)
                                If sTextChannel.Length > 0 Then
                                    sTextChannel = " - " & GetNameElektonischePost() & ": " & sTextChannel
                                End If
                            Else
                                sTextChannel = String.Empty
                            End If


                            sEmail = oAdresse.MAIL
                            ' Only a channel equal to WebFile alone, not one combined with other
                            ' flags, gets the "WebAkte" placeholder in place of a missing mail.
                            If iRecipient = DocumentChannel.WebFile AndAlso String.IsNullOrEmpty(sEmail) Then
                                sEmail = "WebAkte"
                            End If

                            If Not String.IsNullOrEmpty(sEmail) Then
                                sName = GetNameGekuerzt(oAdresse.Vor, oAdresse.Nam, oAdresse.sAkademischerTitel)

                                ' When the shortened name comes out empty, the full first-and-last
                                ' name is used.
                                If sName.Length = 0 Then sName = oAdresse.Vor_Nachname

                                ' Label format: "Name <mail> - channel text". The entry also keeps
                                ' the mail, the final address number (iWert2) and the channel
                                ' flags (iWert3).
                                oListenwert = New WerteListe(sName & Space(1) &
                                    "<" & sEmail & ">" & sTextChannel, sEmail, iSucheAdresse, iRecipient)
                                oList.Add(oListenwert)


                            End If


                        End If
                    End If


                Next
            End If


        End If
        GetEmailAdressen = oList

    End Function

    ''' <summary>
    ''' Checks the flags in a fixed order: ELetter, then ELetterDecrypted, then Email, then WebFile.
    ''' GoApp only changes the label of ELetter and Email; for example, ELetter plus GoApp gives "Go
    ''' Mandant App (E-Brief)". With no matching flag the result is empty.
    ''' </summary>
    Private Function GetVersandweg(iChannel As DocumentChannel) As String
        GetVersandweg = String.Empty
        If (iChannel And DocumentChannel.ELetter) = DocumentChannel.ELetter Then
            If (iChannel And DocumentChannel.GoApp) = DocumentChannel.GoApp Then
                GetVersandweg = "Go Mandant App (E-Brief)"
            Else
                GetVersandweg = "E-Brief"
            End If

        ElseIf (iChannel And DocumentChannel.ELetterDecrypted) = DocumentChannel.ELetterDecrypted Then

            GetVersandweg = "E-Brief verschlüsselt"
        ElseIf (iChannel And DocumentChannel.Email) = DocumentChannel.Email Then
            If (iChannel And DocumentChannel.GoApp) = DocumentChannel.GoApp Then
                GetVersandweg = "Go Mandant App (E-Mail)"
            Else
                GetVersandweg = "E-Mail"


            End If
        ElseIf (iChannel And DocumentChannel.WebFile) = DocumentChannel.WebFile Then
            GetVersandweg = "WebAkte"
        End If
    End Function
    ''' <summary>
    ''' Returns the preselected channels stored for the address, or 0 when there is no setting or
    ''' WebFile is not allowed.
    ''' </summary>
    Private Function VersandFuerMandantenRead(iAdressNr As Integer, sAktenNr As String, bWebAkte As Boolean) As DocumentChannel
        Dim oDocChn As Functions = Nothing
        Dim iSettings As DocumentChannel = Nothing
        Try
            If oXPTrace.RADebugFlag(XPtraceSysDebug.TRC_PRDL) Then : oXPTrace.Monitor("EVersMandtn") : End If
            oDocChn = New Functions
            oDocChn.CaseFileNumber = sAktenNr
            ' When the RMX process is not running, the web file check is turned off on the channel
            ' object.
            If TestRMXRunning("") = False Then
                oDocChn.SetProperty("CheckWebakte", False)
            End If

            If oDocChn.HasChannelSetting(iAdressNr) Then
                'Unterdrückung? entfernt
                iSettings = oDocChn.SelectedChannels
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("EVersMandtn", "Vorauswahl = " & iSettings)

                oDocChn.SetProperty("NoPrintSlider", Nothing)
                Dim bPrintRequired = oDocChn.IsPrintingRequired

                ' Xor is applied only when the bit is set, so it always clears Printer. For
                ' example, Printer plus Email becomes Email.
                If (iSettings And DocumentChannel.Printer) = DocumentChannel.Printer Then
                    'Drucken nicht an
                    iSettings = iSettings Xor DocumentChannel.Printer
                End If
                ' GoApp takes precedence, so a GoApp setting keeps a WebFile flag even when
                ' bWebAkte is False.
                If (iSettings And DocumentChannel.GoApp) = DocumentChannel.GoApp Then
                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("EVersMandtn", "Go Mandant App")


                ElseIf (iSettings And DocumentChannel.WebFile) = DocumentChannel.WebFile Then
                    ' Without WebAkte permission the whole setting is dropped, including any other
                    ' flags combined with WebFile.
                    If Not (bWebAkte) Then
                        iSettings = 0

                    End If

                End If
            Else
                iSettings = 0

            End If
            oDocChn = Nothing
        Catch e As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.TRC_ERRS) Then : oXPTrace.Monitor("EVersMandtn", e.Message) : End If
            ' On an exception the caller still gets iSettings as it stood when the error occurred,
            ' which is 0 if the failure came before the channels were read.
            MsgBox(e.Message, , GetNameElektonischePost() & " - Fehler")
        End Try
        If oXPTrace.RADebugFlag(XPtraceSysDebug.TRC_RETVAL) Then
            oXPTrace.Monitor("EVersMandtn", iSettings.ToString())
        End If
        VersandFuerMandantenRead = iSettings
    End Function
    ''' <summary>
    ''' Selects the option button for the first matching channel, checking Email, then
    ''' ELetterDecrypted, then ELetter. It returns False when none matches so callers can try
    ''' another entry. The order differs from GetVersandweg, so Email wins here over E-Brief flags.
    ''' </summary>
    Private Function HakNenVersandwegAn(iChannels As DocumentChannel) As Boolean

        HakNenVersandwegAn = True


        If (iChannels And DocumentChannel.Email) = DocumentChannel.Email Then
            optEBrief3.Checked = True


        ElseIf (iChannels And DocumentChannel.ELetterDecrypted) = DocumentChannel.ELetterDecrypted Then
            optEBrief2.Checked = True

        ElseIf (iChannels And DocumentChannel.ELetter) = DocumentChannel.ELetter Then
            optEBrief1.Checked = True

        Else
            HakNenVersandwegAn = False
        End If
    End Function
    Private Sub cmbMandanten_ItemCheckedChanged(sender As Object, eventArgs As XPComfo.ItemChangedEventArgs) Handles cmbMandanten.ItemCheckedChanged
        Try
            ' With only one item there is no "all" entry, and nothing is preselected here.
            If cmbMandanten.Items.Count > 1 Then
                Dim iChannels As DocumentChannel
                Dim Index As Integer = cmbMandanten.SelectedIndex
                If CboItem(cmbMandanten, Index).Checked Then
                    ' Checking a single item applies only that item's channel.
                    If Index > 0 Then
                        'ein Eintrag, nur dies verarbeiten
                        If CboItem(cmbMandanten, Index).Checked Then
                            iChannels = CType(CType(CboItem(cmbMandanten, Index).ItemData, Helper.WerteListe).iWert3, DocumentChannel)
                            Call HakNenVersandwegAn(iChannels)
                        End If
                    Else
                        ' Checking index 0 (all) walks the real items from index 1 and stops at
                        ' the first checked item whose channel selects an option button.
                        For i = 1 To cmbMandanten.Items.Count - 1
                            If CboItem(cmbMandanten, i).Checked Then
                                iChannels = CType(CType(CboItem(cmbMandanten, i).ItemData, Helper.WerteListe).iWert3, DocumentChannel)

                                If HakNenVersandwegAn(iChannels) Then
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            'Kein Fehlerhandler. sonst Endlosschleife
        End Try
    End Sub

    Private Sub btnRefreshPrinterList_Click(sender As Object, e As EventArgs) Handles btnRefreshPrinterList.Click
        ' RefreshPrinterListNew catches its own errors, so the cursor is always reset afterwards.
        Cursor = Cursors.WaitCursor
        RefreshPrinterListNew()
        Cursor = Cursors.Default
    End Sub

    Private Sub RefreshPrinterList()
        ' Dialog-based refresh: only OK replaces PrinterCache with the dialog's new cache and
        ' reinitializes the printer controls.
        Dim oForm As New galvolin.tvp.frmDruckerliste(PrinterCache, sIniFile)
        If (oForm.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            'neue Cache und Init
            PrinterCache = oForm.PrinterCacheNew
            InitDrucker()
        End If

    End Sub

    Private Sub RefreshPrinterListNew()
        Dim oPrinterCache As New Dictionary(Of String, PrinterInfo)
        Dim oPrinterList As New PrinterList
        ' The XML printer list goes to the user's roaming application data folder.
        Dim fn As String = Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "SELVOLIO\Word\PrinterSettings.xml")
        Dim s As New XmlSerializer(GetType(PrinterList))

        Try

            oPrinterList.Items.Clear()
            Dim Duplex As Boolean
            ' When DruckersteuerungVoreinstellung returns True, duplex is off. Otherwise it
            ' follows the INI value Abschrift/Komplett, which defaults to "1", and only the value
            ' 2 turns duplex off.
            If DruckersteuerungVoreinstellung() Then
                Duplex = False
            Else
                Duplex = CInt(Val(RARuntime.Instance.RAGetProfile("Abschrift", "Komplett", "1", sIniFile))) <> 2
            End If
            For Each sPrinterName As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
                ' Cache aufbauen


                Dim OutputPrinterName As String = sPrinterName
                ' PrinterInfo reads the printer's trays, which are then copied into the
                ' serializable PrinterWord entry.
                Dim oPrinterInfo = New PrinterInfo(OutputPrinterName, oXPTrace, Duplex)

                Dim oPrinterInfo2 As New PrinterWord(OutputPrinterName)


                Dim oPrinter As New Drawing.Printing.PrinterSettings
                oPrinter.PrinterName = OutputPrinterName

                For Each oSchacht As galvolin.common.out.Printer.Printer.P_Schacht In oPrinterInfo.Trays
                    oPrinterInfo2.PrinterTrays.Add(New PrinterTray(oSchacht.Schachtname, oSchacht.SchachtID))
                Next

                oPrinterList.Items.Add(oPrinterInfo2)


            Next
            ' The old file is deleted before writing. A missing folder makes this or the write
            ' throw, and the catch block then reports failure and leaves PrinterCache unchanged.
            File.Delete(fn)

            Using writer As TextWriter = New StreamWriter(fn, False, System.Text.Encoding.UTF8)
                Dim ns As New XmlSerializerNamespaces()
                ' Adding an empty prefix and namespace stops XmlSerializer from writing the
                ' default xsi and xsd namespace declarations.
                ns.Add([String].Empty, [String].Empty)
                s.Serialize(writer, oPrinterList, ns)
            End Using

            For Each p As PrinterWord In oPrinterList.Items
                ' Cache aufbauen
                If Not oPrinterCache.ContainsKey(p.PrinterName) Then

                    ' A new PrinterInfo is created for each cached printer, so the printer is
                    ' queried again rather than reusing the one from the first loop.
                    Dim oPrinterInfo = New PrinterInfo(p.PrinterName, oXPTrace, Duplex)
                    oPrinterCache.Add(p.PrinterName, oPrinterInfo)
                End If

            Next


            ' The cache is replaced only after the list has been written and rebuilt, so any
            ' earlier error keeps the old cache.
            PrinterCache = oPrinterCache
            InitDrucker()
            galvolin.common.ramain.RARuntime.Instance.RAMsgBoxEx("Die Drucker wurden aktualisiert!", "Hinweis", Windows.Forms.MessageBoxButtons.OK)
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.TRC_ERRS) Then
                oXPTrace.Monitor("RefreshPrinterList", "Fehler", ex.Message)
            End If
            galvolin.common.ramain.RARuntime.Instance.RAMsgBoxEx("Die Drucker konnten nicht aktualisiert werden", "Hinweis", Windows.Forms.MessageBoxButtons.OK)
        End Try

    End Sub

    Private Sub DruckerlisteaktualisierenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DruckerlisteaktualisierenToolStripMenuItem.Click
        ' The menu uses the dialog-based refresh, while btnRefreshPrinterList uses the direct
        ' rebuild.
        RefreshPrinterList()
    End Sub


    Private Sub chkVersandText2_CheckedChanged(sender As Object, e As EventArgs) Handles chkVersandText2.CheckedChanged
        ' Copies the state in one direction only: the second-tab box drives the primary one.
        chkVersandText.Checked = chkVersandText2.Checked
    End Sub

    Private Sub chkVersandPDF2_CheckedChanged(sender As Object, e As EventArgs) Handles chkVersandPDF2.CheckedChanged
        chkVersandPDF.Checked = chkVersandPDF2.Checked
    End Sub
    Private Sub chkSendEAkte_CheckedChanged(sender As Object, e As EventArgs) Handles chkSendEAkte.CheckedChanged
        Dim b As Boolean = False
        ' The e-file and DD send options exclude each other. When this change clears the other
        ' box, that box's handler already calls ÄndereSchemaDefinition, so it is skipped here to
        ' avoid a second call.
        If chkSendEAkte.Checked AndAlso
            chkSendDD.Checked Then
            chkSendDD.Checked = False
            b = True
        End If
        If Not b Then
            ÄndereSchemaDefinition(sender, e)
        End If

    End Sub

    Private Sub chkSendDD_CheckedChanged(sender As Object, e As EventArgs) Handles chkSendDD.CheckedChanged
        Dim b As Boolean = False
        ' Counterpart of chkSendEAkte_CheckedChanged: clearing the e-file box lets its handler
        ' update the schema once.
        If chkSendDD.Checked AndAlso
            chkSendEAkte.Checked Then
            chkSendEAkte.Checked = False
            b = True
        End If
        If Not b Then
            ÄndereSchemaDefinition(sender, e)
        End If
    End Sub

    Private Sub chkBEA_CheckedChanged(sender As Object, e As EventArgs) Handles chkBEA.CheckedChanged
        ' Versandweg umsetzen, erfolgt in Lesen der Variablen
    End Sub

    Private Function CheckForVerteiler(bExemplare As Boolean) As Boolean
        ' Does nothing unless a distribution list is possible. When bExemplare is False,
        ' WillThereBeAnyPrinting decides whether the warning is needed.
        If mbVerteilerMoeglich Then
            If Not bExemplare Then
                bExemplare = WillThereBeAnyPrinting()
            End If
            If bExemplare Then
                Dim sText As String = "Kein Verteilerverzeichnis eingefügt,"
                ' Text and layout are set only when the message changes; visibility is set on
                ' every call.
                If lblStatus1.Text <> sText Then
                    lblStatus1.Text = sText
                    lblStatus2.Text = "Dokument wird mit Platzhaltern gedruckt"
                    MachIrgendwieMittigOderZentriert()
                End If
                lblStatus1.Visible = True
                lblStatus2.Visible = True
            Else
                lblStatus1.Visible = False
                lblStatus2.Visible = False
            End If
        End If
    End Function

    Private Sub MachIrgendwieMittigOderZentriert()
        ' Pins the first label 4 pixels from the top and sets the second label's Top so its bottom
        ' edge sits at XpsAbschluss1's height.
        Dim iTop As Integer = 4
        lblStatus1.Top = iTop
        lblStatus2.Top = XpsAbschluss1.Height - lblStatus2.Height
    End Sub

End Class
End Namespace
