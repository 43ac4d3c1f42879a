' Shared helper routines for a case-file application. The main routine turns the parties and
' contact persons checked in a case file's party tree into an array of recipient records. Along
' the way it decides which parties act as representatives and gives each checked contact of a
' party its own record. Contact data pass from the tree into the records through a collection of
' CR-separated strings keyed by contact number, and a shared mapping supplies each record's
' abbreviation and party-kind code. Other routines read the default sender mail address from a
' per-user data file (starting an external program or the office helper to create it when
' missing), show a notice when an address is meant for electronic insurance communication, and
' block until web application processes in the current session have ended.
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Threading
Imports System.Security.Principal
Imports System.IO
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Microsoft.Win32
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word
Imports System.Runtime.InteropServices.Marshal
Imports TXTextControl
Imports talrevik.central.utility
Imports talrevik.business.stammdaten
Imports System.Data.SqlClient
Imports System.ServiceModel
Imports talrevik.business.windowsdatamanager
Imports talrevik.business.stammdaten.ui
Imports talrevik.business.documentmanager2
Imports galvolin.stm
Imports galvolin.common
Imports galvolin.stm.business
Imports galvolin.common.ramain
Imports galvolin.common.contracts
Imports galvolin.central.common
Imports galvolin.central.generic
Imports System.Runtime
Imports System.Runtime.Serialization.Formatters.Binary

Partial Public Class Helper


    ''' <summary>
    ''' Walks the selected tree items and builds one record per selected party, or one per checked
    ''' contact when a party has several. A party whose child is a representative is skipped,
    ''' because the representative's own item yields the record and points back to the represented
    ''' party. Records are filled from index 1 upward, and index 0 keeps its default value.
    ''' </summary>
    Public Shared Function LiesBeteiligte(ByRef oXPABTree As galvolin.stm.ui.XPABTree, ByRef oXPTrace As galvolin.common.xptrace.XPTrace) As TVBeteiligten.BeteiligtenStrukturen.BeteiligtenRSdata()
        ' Stays Nothing when no party is selected or when an exception occurs before the array is
        ' dimensioned.
        Dim BeteiligtenRS() As TVBeteiligten.BeteiligtenStrukturen.BeteiligtenRSdata = Nothing

        Try
            ' The number of selected parties sets the initial upper bound of the result array.
            ' Multi-contact expansion can raise it later and skipped items can lower it.
            Dim BeteiligtenAuswahlt As Integer = oXPABTree.GetAusgewaehlteBeteiligte().Count

            ' The Integer is used as a condition, so any nonzero count enters the block and zero
            ' returns Nothing.
            If BeteiligtenAuswahlt Then
                ' Upper bound N gives slots 0..N. Because ii is incremented before each use, slot
                ' 0 is never written.
                ReDim BeteiligtenRS(BeteiligtenAuswahlt)

                Dim Akte As stm.clsAkte = oXPABTree.Akte

                Dim ii As Integer = 0
                If oXPTrace.RADebugFlag Then
                    oXPTrace.Monitor("LiesBeteiligte", "Anz Bet = " + BeteiligtenAuswahlt.ToString)
                End If
                ' Contact items may also be selected, but only party items create records.
                ' Top-level contact items are only traced.
                For Each item In oXPABTree.GetAusgewaehlteABTreeItems
                    If item.ItemType = galvolin.stm.ui.XPABTree.ABTreeItem.eABTreeItemType.Aktenbeteiligter Then
                        ' ii is the index of the record being filled and ends as the record count.
                        ii += 1
                        If oXPTrace.RADebugFlag Then
                            oXPTrace.Monitor("LiesBeteiligte", ii.ToString + ".TYPE: " + item.ItemType.ToString)
                        End If
                        Dim bet As clsAktenbeteiligter = item.ToAktenbeteiligter()
                        ' Collects ";nr" for each checked contact, for example ";12;15". It is
                        ' overwritten with "V" when a representative child is found.
                        Dim APs As String = String.Empty

                        'Nur für den Vertreter-Fall
                        Dim AP As clsAnsprechpartner = Nothing
                        ' Declared with an initializer inside the loop, so it starts as Nothing
                        ' for every party item. Keys are contact numbers as strings, and values
                        ' are name CR mail CR fax, which UebernimmDataAP splits again.
                        Dim colAPData As Microsoft.VisualBasic.Collection = Nothing

                        ' A party without child items has no contacts and no representative, so
                        ' APs stays empty.
                        If item.ChildItems IsNot Nothing Then

                            If oXPTrace.RADebugFlag Then
                                oXPTrace.Monitor("LiesBeteiligte", "Children = " + item.ChildItems.Count.ToString)
                            End If

                            For Each treeitem In item.ChildItems
                                If treeitem.ItemType = galvolin.stm.ui.XPABTree.ABTreeItem.eABTreeItemType.Ansprechpartner Then
                                    ' Unchecked contacts are ignored entirely and get neither an
                                    ' index nor data.
                                    If treeitem.Checked() Then
                                        AP = treeitem.ToAnsprechpartner()
                                        APs += ";" + AP.lAnsprechpartnerNr.ToString
                                        ' A nonzero address number means the contact's data come
                                        ' from a full address record. That routine also sets the
                                        ' number back to 0.
                                        If AP.lAdressnummer() Then
                                            LiesAnsprechpartnerDatenAusAdresse(AP)
                                        End If
                                        If colAPData Is Nothing Then
                                            colAPData = New Microsoft.VisualBasic.Collection
                                        End If
                                        ' A VB Collection rejects a duplicate key with an
                                        ' exception. Here that would be caught by the outer Catch
                                        ' and end the whole read.
                                        colAPData.Add(AP.sAnsprechpartner + Chr(13) + AP.E_Mail + Chr(13) + AP.sFax, AP.lAnsprechpartnerNr.ToString)
                                    End If
                                ElseIf treeitem.ItemType = galvolin.stm.ui.XPABTree.ABTreeItem.eABTreeItemType.Aktenbeteiligter Then
                                    ' Vertreter ist nur unter Beteiligten zu finden
                                    Dim VertreterKandidat As clsAktenbeteiligter = treeitem.ToAktenbeteiligter()
                                    ' A representative child marks this party as represented. "V"
                                    ' discards any contacts collected so far, and Exit For stops
                                    ' looking at further children.
                                    If VertreterKandidat.lBeteiligtenArt = RABeteiligtenArt.Vertreter Then
                                        APs = "V"
                                        Exit For
                                    Else
                                        If oXPTrace.RADebugFlag Then
                                            oXPTrace.Monitor("LiesBeteiligte", "kein Vertreter? " + VertreterKandidat.lBeteiligtenArt.ToString)
                                        End If
                                        ' A child party of the same kind as its parent is treated
                                        ' as a representative as well.
                                        If VertreterKandidat.lBeteiligtenArt = bet.lBeteiligtenArt Then
                                            APs = "V"
                                            If oXPTrace.RADebugFlag Then
                                                oXPTrace.Monitor("LiesBeteiligte", "doch Vertreter!!")
                                            End If
                                            Exit For
                                        End If
                                    End If
                                Else
                                    If oXPTrace.RADebugFlag Then
                                        oXPTrace.Monitor("LiesBeteiligte", "unknown ItemType!")
                                    End If
                                End If
                            Next

                            If oXPTrace.RADebugFlag Then
                                oXPTrace.Monitor("LiesBeteiligte", "APs = " + APs)
                            End If

                        Else
                            If oXPTrace.RADebugFlag Then
                                oXPTrace.Monitor("LiesBeteiligte", "Children = keine")
                            End If
                        End If

                        ' The represented party gets no record. Decrementing ii lets the next
                        ' record reuse this slot.
                        If APs = "V" Then
                            If oXPTrace.RADebugFlag Then
                                oXPTrace.Monitor("LiesBeteiligte", "skip for Vertreter")
                            End If
                            ii -= 1 ' skip this
                            bet = Nothing
                        Else
                            ' Several checked contacts can produce more records than parties were
                            ' selected, so the array grows one slot at a time.
                            If ii > BeteiligtenAuswahlt Then
                                ReDim Preserve BeteiligtenRS(ii)
                            End If

                            With BeteiligtenRS(ii)
                                .iAdressNr = bet.lAdressnummer
                                'Ist hier nur ein einziger Ansprechpartner, da sich mehrere an unterschiedliche Adressen wenden müssten
                                If APs.Length Then
                                    ' APs always starts with ";", so a later ";" means several
                                    ' contacts. For example ";12;15" gives 3 here, which is > 0,
                                    ' while ";12" gives 0.
                                    If APs.LastIndexOf(";") > 0 Then
                                        .iAnsprechpartnerIndex = gkiAnsprechpartnerMehrfachAuswahl
                                        .sAnsprechpartnerIndexe = APs
                                        ' Wenn mehrere hier möglich: zusätzlich die Index(e) mit Semikolon getrennt
                                    Else
                                        ' For ";12" this takes "12", and Val turns it into 12.
                                        .iAnsprechpartnerIndex = Val(APs.Substring(1))
                                    End If
                                Else
                                    ' -1 marks a record without a contact person.
                                    .iAnsprechpartnerIndex = -1
                                    .sAnsprechpartnerIndexe = Nothing
                                End If
                            End With

                            'Den Vertreter als Betreff eintragen
                            If bet.lBeteiligtenArt = RABeteiligtenArt.Vertreter Then
                                If oXPTrace.RADebugFlag Then
                                    oXPTrace.Monitor("LiesBeteiligte", "Vertreter = Data from Parent")
                                End If
                                ' Dann brauche ich den Betreff (= Beteiligter!)
                                Dim itemBeteiligter As galvolin.stm.ui.XPABTree.ABTreeItem = item
                                ' Climbs to the topmost party ancestor, which is the represented
                                ' party. Replacing bet makes the subject lines and abbreviation
                                ' below come from that party, not from the representative.
                                Do While Not itemBeteiligter.Parent Is Nothing AndAlso itemBeteiligter.Parent.ItemType = galvolin.stm.ui.XPABTree.ABTreeItem.eABTreeItemType.Aktenbeteiligter
                                    If oXPTrace.RADebugFlag Then
                                        oXPTrace.Monitor("LiesBeteiligte", "Vertreter = Data from next Parent!")
                                    End If
                                    itemBeteiligter = itemBeteiligter.Parent
                                Loop
                                bet = itemBeteiligter.ToAktenbeteiligter()
                                BeteiligtenRS(ii).iAdressNrBetWennVertreter = bet.lAdressnummer
                            Else
                                ' Vertreter ist nur unter Beteiligten zu finden
                                Dim itemVertreter As galvolin.stm.ui.XPABTree.ABTreeItem = item
                                ' Performs the same climb for a party that is not itself of the
                                ' representative kind. Without a party parent, itemVertreter stays
                                ' the item itself.
                                Do While Not itemVertreter.Parent Is Nothing AndAlso itemVertreter.Parent.ItemType = galvolin.stm.ui.XPABTree.ABTreeItem.eABTreeItemType.Aktenbeteiligter
                                    ' Vertreter-Data are below Beteiligten
                                    If oXPTrace.RADebugFlag Then
                                        oXPTrace.Monitor("LiesBeteiligte", "Parent ist Beteiligter")
                                    End If
                                    itemVertreter = itemVertreter.Parent
                                Loop
                                Dim betChild As clsAktenbeteiligter = itemVertreter.ToAktenbeteiligter()
                                ' Different address numbers with the same party kind identify this
                                ' item as a representative nested under another party. For an item
                                ' without a party parent the address numbers match, so the field
                                ' gets 0.
                                If BeteiligtenRS(ii).iAdressNr <> betChild.lAdressnummer() AndAlso bet.lBeteiligtenArt = betChild.lBeteiligtenArt Then
                                    If oXPTrace.RADebugFlag Then
                                        oXPTrace.Monitor("LiesBeteiligte", "ALSO DOCH VERTRETER!!")
                                    End If
                                    BeteiligtenRS(ii).iAdressNrBetWennVertreter = betChild.lAdressnummer()
                                    bet = betChild
                                Else
                                    BeteiligtenRS(ii).iAdressNrBetWennVertreter = 0
                                End If
                            End If

                            With BeteiligtenRS(ii)
                                .sBetreff1 = bet.sBetreffzeile1
                                .sBetreff2 = bet.sBetreffzeile2
                                .sBetreff3 = bet.sBetreffzeile3
                                ' ChangeProperties also writes the party-kind code into .iBetArt
                                ' through its ByRef parameter.
                                .sKuerzel = ChangeProperties(bet, .iBetArt)
                            End With

                            ' Bei mehreren Ansprechpartnern erhält jeder einen eigenen Eintrag
                            If Not String.IsNullOrEmpty(BeteiligtenRS(ii).sAnsprechpartnerIndexe) Then
                                ' Split of ";12;15" gives "", "12" and "15". Index 0 is always the
                                ' empty piece before the leading ";", so the first contact is at
                                ' index 1.
                                Dim APIndexe() As String = Split(BeteiligtenRS(ii).sAnsprechpartnerIndexe, ";")
                                Dim iErster As Integer
                                Dim sAPIndex As String = APIndexe(1)
                                BeteiligtenRS(ii).sAnsprechpartnerIndexe = Nothing
                                BeteiligtenRS(ii).iAnsprechpartnerIndex = Val(sAPIndex)
                                ' The first contact stays in the current record, which already
                                ' holds the party data.
                                UebernimmDataAP(BeteiligtenRS(ii), colAPData(sAPIndex).ToString)
                                iErster = ii
                                ' Every further non-empty contact number gets its own record, with
                                ' party, subject and abbreviation data copied from the first
                                ' record.
                                For jj As Integer = 2 To UBound(APIndexe)
                                    sAPIndex = APIndexe(jj)
                                    If Not String.IsNullOrEmpty(sAPIndex) Then
                                        ii += 1
                                        If ii > BeteiligtenAuswahlt Then
                                            ReDim Preserve BeteiligtenRS(ii)
                                        End If
                                        With BeteiligtenRS(ii)
                                            .sAnsprechpartnerIndexe = Nothing
                                            .iAnsprechpartnerIndex = Val(sAPIndex)
                                            UebernimmDataAP(BeteiligtenRS(ii), colAPData(sAPIndex).ToString)
                                            .iAdressNr = BeteiligtenRS(iErster).iAdressNr
                                            .iAdressNrBetWennVertreter = BeteiligtenRS(iErster).iAdressNrBetWennVertreter
                                            .sBetreff1 = BeteiligtenRS(iErster).sBetreff1
                                            .sBetreff2 = BeteiligtenRS(iErster).sBetreff2
                                            .sBetreff3 = BeteiligtenRS(iErster).sBetreff3
                                            .sKuerzel = BeteiligtenRS(iErster).sKuerzel
                                            .iBetArt = BeteiligtenRS(iErster).iBetArt
                                        End With
                                    End If
                                Next
                                If colAPData IsNot Nothing Then
                                    ' Removes this party's contact data once all of its records
                                    ' are filled.
                                    colAPData.Clear()
                                End If
                            ElseIf BeteiligtenRS(ii).iAnsprechpartnerIndex > 0 Then
                                ' For a single contact the key is the index converted back to a
                                ' string, for example 12 gives "12", so it matches the key used in
                                ' colAPData.Add.
                                UebernimmDataAP(BeteiligtenRS(ii), colAPData(BeteiligtenRS(ii).iAnsprechpartnerIndex.ToString).ToString)
                            End If
                        End If 'If APs = "V" Then

                    ElseIf item.ItemType = galvolin.stm.ui.XPABTree.ABTreeItem.eABTreeItemType.Ansprechpartner Then
                        If oXPTrace.RADebugFlag Then
                            oXPTrace.Monitor("LiesBeteiligte", "skip Ansprechpartner")
                        End If
                    Else
                        If oXPTrace.RADebugFlag Then
                            oXPTrace.Monitor("LiesBeteiligte", "MY NAME IS NOBODY")
                        End If
                    End If
                Next

                ' Skipped represented parties can leave fewer records than selected parties. The
                ' array is cut so that its upper bound equals the record count.
                If ii < BeteiligtenAuswahlt Then
                    If oXPTrace.RADebugFlag Then
                        oXPTrace.Monitor("LiesBeteiligte", "korrigiere Anzahl!")
                    End If
                    BeteiligtenAuswahlt = ii
                    ReDim Preserve BeteiligtenRS(ii)
                End If
            End If 'BeteiligtenAuswahlt > 0
        Catch ex As Exception
            ' Errors are only traced and not rethrown. The caller receives whatever records were
            ' filled before the failure.
            If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.ERROR) Then
                oXPTrace.Monitor("LiesBeteiligte", "Helper", ex.Message)
            End If
        End Try
        Return BeteiligtenRS
    End Function

    ''' <summary>
    ''' Splits the name CR mail CR fax string built in LiesBeteiligte into the record's contact
    ''' fields. A string with fewer than three pieces throws, which the Catch shows in a message
    ''' box, and fields set before the failure keep their values.
    ''' </summary>
    Private Shared Sub UebernimmDataAP(ByRef BeteiligtenRS As TVBeteiligten.BeteiligtenStrukturen.BeteiligtenRSdata, ByVal sData As String)
        Try
            Dim field() As String = Split(sData, Chr(13))
            BeteiligtenRS.sAnzeigeNameAP = field(0)
            BeteiligtenRS.sMail = field(1)
            BeteiligtenRS.sFax = field(2)
        Catch ex As Exception
            MsgBox(ex.Message, , "Helper:UebernimmDataAP")
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the contact's name, address line, salutation, mail and fax with the values of its
    ''' linked address record. Only addresses with a positive number are looked up.
    ''' </summary>
    Private Shared Sub LiesAnsprechpartnerDatenAusAdresse(ByRef clsAnsp As clsAnsprechpartner)
        Dim objAdr As galvolin.stm.Adresse = Nothing
        If clsAnsp.lAdressnummer > 0 Then
            Dim adrcls As New galvolin.stm.AdressenClass
            adrcls.GetAdresse(clsAnsp.lAdressnummer.ToString, objAdr, "", "", True, False)
            ' The copy happens only when the loaded address carries a positive numeric number.
            ' Otherwise the contact keeps its own data.
            If Val(objAdr.Nr) > 0 Then
                With clsAnsp
                    .E_Mail = objAdr.MAIL
                    .sAbteilung = String.Empty
                    .sAdelspraedikat = String.Empty
                    .sAnrede = objAdr.Adr1
                    If String.IsNullOrEmpty(.sAnrede) Then
                        ' When the address has no salutation, a setting whose value contains "P"
                        ' selects the address code. Any other value selects the first address
                        ' line.
                        If RARuntime.Instance.RADat(642).Contains("P") Then
                            .sAnrede = objAdr.Code
                        Else
                            .sAnrede = objAdr.sErsteAdressZeile
                        End If
                    End If
                    .sBriefanrede = objAdr.IAnr
                    .sFax = objAdr.fax
                    .sNachname = objAdr.Nam
                    .sTitel = String.Empty
                    .sVorname = objAdr.Vor
                    ' Setting the number to 0 records that the data have already been copied from
                    ' the address.
                    .lAdressnummer = 0
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Maps the party kind to a numeric code returned through iBetArt: client 1, opponent or end
    ''' debtor 2, connection 3, everything else 0. It also returns a short abbreviation, for example
    ''' an opponent with rank 2 gives iBetArt 2 and "G2".
    ''' </summary>
    Private Shared Function ChangeProperties(ByVal oBet As clsAktenbeteiligter, ByRef iBetArt As Integer) As String
        Select Case oBet.lBeteiligtenArt
            Case RABeteiligtenArt.Mandant
                iBetArt = 1
            Case RABeteiligtenArt.Gegner, RABeteiligtenArt.EndSchuldner
                iBetArt = 2
            Case RABeteiligtenArt.Verbindung
                iBetArt = 3
            Case Else
                iBetArt = 0
        End Select

        ' Only opponent and client get a letter plus rank. Representatives get an empty
        ' abbreviation, and all other kinds, including end debtors, use their trimmed marker.
        Select Case oBet.lBeteiligtenArt
            Case RABeteiligtenArt.Gegner
                Return "G" + oBet.lRangfolge.ToString
            Case RABeteiligtenArt.Mandant
                Return "M" + oBet.lRangfolge.ToString
            Case RABeteiligtenArt.Vertreter
                Return String.Empty
            Case Else
                Return Trim(oBet.sKennzeichen)
        End Select
    End Function


    ''' <summary>
    ''' Prüft den Drucker aufgrund seines Namens, ob es sich um einen Drucker mit speziellen PDF-Eigenschaften o.ä. handelt
    ''' </summary>
    ''' <param name="sPrinterName"></param>
    ''' <returns></returns>
    Public Shared Function IsMsPdfPrinterWithExtraLogic(ByVal sPrinterName As String) As Boolean
        ' The prefix test is case-sensitive, so a differently cased printer name does not match.
        Return sPrinterName.StartsWith("Microsoft Print to PDF")
    End Function

    ''' <summary>
    ''' The parameter has no effect, and the same resource icon is returned in every case.
    ''' </summary>
    Public Shared Function GetActualIconWord(Optional ByVal GanzAlt As Boolean = False) As System.Drawing.Icon
        Return My.Resources.Word_Fenster_6_21
    End Function

    ''' <summary>
    ''' Always sets Anpassen to True for the caller.
    ''' </summary>
    Public Shared Function GetActualImageWord(ByRef Anpassen As Boolean) As System.Drawing.Image
        Dim oImage = My.Resources.Word_6_21
        Anpassen = True
        Return oImage
    End Function

    Public Enum RALizenzModell
        lizStandard = 0
        lizStart = 2
        lizEFESohneF = 16
    End Enum

    Public Enum WDM_Art
        eWDM_kurz = 1
        eWDM_lang = 2
        eWDM_var = 3
    End Enum


    ''' <summary>
    ''' Returns the default sender mail address read from the first line of a per-user data file.
    ''' When the file is missing, it first tries to have the file created, and it returns an empty
    ''' string if no usable address results.
    ''' </summary>
    Public Shared Function LiesAbsenderKonto() As String
        Dim EMailAdresse As String = String.Empty
        Dim FS As System.IO.FileStream = Nothing
        Dim SR As System.IO.StreamReader = Nothing
        Dim sExe As String
        Dim prozess As System.Diagnostics.Process = Nothing
        Dim iVersuche As Integer = 0

        ' The file lies in the user subfolder of the configured data path, and RAAddBackSlash
        ' keeps the joined path well-formed.
        Dim sPath As String = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath) + "Benutzer\MADefault.dat"

        Select Case RARuntime.Instance.RAFileExist(sPath)
            Case False
                ' The accounts program is started only under these two conditions. Otherwise the
                ' office helper is used.
                If TestRMXRunning("") OrElse RAisRunningAsDirectVersion() Then
                    sExe = GetRANETProgramDir() + "talrevik.central.Mail.Accounts.exe"
                    If RARuntime.Instance.RAFileExist(sExe) Then
                        prozess = System.Diagnostics.Process.Start(sExe, "/writedefaultaccount")
                        If Not prozess Is Nothing Then
                            ' Waits at most five seconds and does not check whether the file was
                            ' actually written.
                            prozess.WaitForExit(5000)
                        End If
                    End If
                End If

                ' The office helper is asked only when no process was started. A started program
                ' that fails to write the file gets no second attempt.
                If prozess Is Nothing Then
                    Dim bVorhanden As Boolean
                    Dim hOfficeHelper As IntPtr = GetHandleOfficeHelper(Nothing, False)
                    If hOfficeHelper = IntPtr.Zero Then
                        hOfficeHelper = StarteOfficeHelper(Nothing, "LiesAbsenderKonto", False)
                    End If
                    If hOfficeHelper <> IntPtr.Zero Then
                        SendMessageOfficeHelper(hOfficeHelper, "start:writedefaultaccount")
                        ' Polls once per second and gives up after seven attempts, so this waits
                        ' roughly seven seconds at most.
                        Do
                            iVersuche += 1
                            RARuntime.Instance.RABSleep(1000)
                            bVorhanden = RARuntime.Instance.RAFileExist(sPath)
                        Loop Until bVorhanden Or iVersuche >= 7
                    End If
                End If
        End Select


        If RARuntime.Instance.RAFileExist(sPath) Then
            Try
                FS = New System.IO.FileStream(sPath, System.IO.FileMode.Open)
                ' The file is decoded with code page 1252, not the default UTF-8.
                SR = New System.IO.StreamReader(FS, System.Text.Encoding.GetEncoding(1252))
                Dim sLine As String = SR.ReadLine()
                ' Turning LF into CR and cutting at the first CR keeps only the text before any
                ' line break.
                sLine = sLine.Replace(vbLf, vbCr)
                Dim i As Integer = sLine.IndexOf(vbCr)
                If i > -1 Then sLine = sLine.Substring(0, i)
                ' A line without "@" is not accepted as a mail address, so the result stays empty.
                If sLine.Contains("@") Then
                    EMailAdresse = sLine
                End If
            Catch ex As Exception
            Finally
                ' Reader and stream are closed in Finally, so the file handle is released even
                ' after a read error. An empty file makes ReadLine return Nothing, and the
                ' resulting exception is swallowed.
                If Not SR Is Nothing Then
                    SR.Close()
                    SR.Dispose()
                End If
                If Not FS Is Nothing Then
                    FS.Close()
                    FS.Dispose()
                End If
            End Try
        End If

        Return EMailAdresse
    End Function

    Private Shared Function SindAdressenAufSQL() As Boolean
        ' Addresses count as stored in SQL when the conversion state has been reached or the
        ' numbered parameter is active.
        Return (RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.AdressenAufSQL) OrElse AufParameterAktiv(69, 0))
    End Function

    ''' <summary>
    ''' Returns the Sel marker of the address, or Nothing when the address is not found or loading
    ''' throws.
    ''' </summary>
    Private Shared Function GetAdressKennzeichen(ByVal iAdressNr As Integer) As String
        Dim Kennzeichen As String = Nothing
        Try
            Dim clsAdr As New galvolin.stm.AdressenClass
            Dim objADR As galvolin.stm.Adresse = Nothing
            clsAdr.GetAdresse(iAdressNr.ToString, objADR, "", "", True, True)
            If Not objADR Is Nothing AndAlso Not String.IsNullOrEmpty(objADR.Nr) Then Kennzeichen = objADR.Sel
        Catch
        End Try
        Return Kennzeichen
    End Function

    ''' <summary>
    ''' Decides whether an address is meant for electronic insurance communication and, if so, shows
    ''' a notice. Two flags are derived from party kind and abbreviation. The address's own marker
    ''' then selects the flag that counts: "R" uses the internal flag and "H" the external one.
    ''' </summary>
    Public Shared Function PruefeAufEVSundBringeGgfMeldung(ByVal AdressNummer As Integer, ByVal Kuerzel As String, Optional ByVal BetArt As RABeteiligtenArt = 0) As Boolean
        Dim bInterneEVS As Boolean = False
        Dim bExterneEVS As Boolean = False
        Dim bMeldung As Boolean = False

        ' Nothing is checked for address number 0 or less, or while addresses are not stored in
        ' SQL. In those cases the result is False.
        If AdressNummer > 0 AndAlso SindAdressenAufSQL() Then
            If BetArt = RABeteiligtenArt.Rechtsschutzversicherung Then
                bInterneEVS = True
            Else
                ' An abbreviation, when given, decides the internal flag on its own. Without one,
                ' the unknown and insurance kinds set it.
                If Not String.IsNullOrEmpty(Kuerzel) Then
                    If Kuerzel = "RSV" OrElse Kuerzel = "R" Then
                        bInterneEVS = True
                    End If
                ElseIf BetArt = RABeteiligtenArt.Unbekannt Or BetArt = RABeteiligtenArt.Versicherung Then
                    bInterneEVS = True
                End If
            End If
            ' For example, kind unknown with an empty abbreviation sets both flags. An address
            ' marked "H" then shows the notice because of the external flag.
            If BetArt = RABeteiligtenArt.Unbekannt Then
                If String.IsNullOrEmpty(Kuerzel) OrElse Kuerzel <> "UBM" Then
                    bExterneEVS = True
                End If
            ElseIf BetArt = RABeteiligtenArt.Haftpflichtversicherung Then
                If String.IsNullOrEmpty(Kuerzel) OrElse Kuerzel <> "UBG" Then
                    bExterneEVS = True
                End If
            End If
        End If
        ' The address is loaded only when one of the flags is set.
        If bInterneEVS Or bExterneEVS Then
            Dim sKennzeichen As String = GetAdressKennzeichen(AdressNummer)
            If Not String.IsNullOrEmpty(sKennzeichen) Then
                If sKennzeichen = "R" Then
                    bMeldung = bInterneEVS
                ElseIf sKennzeichen = "H" Then
                    bMeldung = bExterneEVS
                End If
            End If
        End If
        If bMeldung Then
            Dim sEVS As String = ""
            ' sEVS is empty, so the text contains no interface name.
            ZeigeRAMsgBox("Die Adresse " + AdressNummer.ToString + " ist für die Elektronische Versicherungskommunikation (EVS) vorgesehen. Die Einrichtung der Schnittstelle " + sEVS + "und der elektronische Versand werden von SELVOLIO empfohlen, um die Abwicklung zu vereinfachen und zu beschleunigen.", True, "E-Versicherung")
        End If
        ' True means the notice was shown.
        Return bMeldung
    End Function


    Public Shared Function RAisRunningAsDirectVersion() As Boolean
        ' The direct version is detected purely by whether a fixed flag file exists.
        Return RARuntime.Instance.RAFileExist("C:\ra\direkt.flg")
    End Function

    ''' <summary>
    ''' Starts the web application call and then blocks until no process with the matching name
    ''' prefix is left in this session. As an Async Sub it cannot be awaited, and its exceptions do
    ''' not reach the caller.
    ''' </summary>
    Public Shared Async Sub StartTaskAsync()
        Dim bLaeuft As Boolean = False
        Await Selvolio.Web.Applications.Run.VOfficeOneCall(Nothing, Nothing)
        Dim iSession As Integer = Process.GetCurrentProcess().SessionId
        ' The name is lower-cased before the prefix test, and only processes in the current
        ' session count, so other users' sessions are ignored.
        For Each oProzess In Process.GetProcesses().Where(Function(x) x.ProcessName.ToLower().StartsWith("selvolio.web"))
            If oProzess.SessionId = iSession Then
                bLaeuft = True
                Exit For
            End If
        Next
        If bLaeuft Then
            ' Checks again every two seconds with Thread.Sleep, which blocks the thread running
            ' the continuation until the processes are gone.
            Do
                Thread.Sleep(2000)
                bLaeuft = False
                For Each oProzess In Process.GetProcesses().Where(Function(x) x.ProcessName.ToLower().StartsWith("selvolio.web"))
                    If oProzess.SessionId = iSession Then
                        bLaeuft = True
                        Exit For
                    End If
                Next
            Loop While bLaeuft
        End If
    End Sub


    ''' <summary>
    ''' Holds a key string, its assigned value and two integers. All four can be set through the
    ''' optional constructor arguments.
    ''' </summary>
    Public Class WerteListe
        Private strWert As String = Nothing
        Public Property sWert() As String
            Get
                Return strWert
            End Get
            Set(ByVal Value As String)
                strWert = Value
            End Set
        End Property

        Private strWertZugeordnet As String = Nothing
        Public Property sWertZugeordnet() As String
            Get
                Return strWertZugeordnet
            End Get
            Set(ByVal Value As String)
                strWertZugeordnet = Value
            End Set
        End Property


        Private miWert2 As Integer = 0
        Public Property iWert2() As Integer
            Get
                Return miWert2
            End Get
            Set(ByVal Value As Integer)
                miWert2 = Value
            End Set
        End Property
        Private miWert3 As Integer = 0
        Public Property iWert3() As Integer
            Get
                Return miWert3
            End Get
            Set(ByVal Value As Integer)
                miWert3 = Value
            End Set
        End Property

        Public Sub New(Optional ByVal sKey As String = Nothing, Optional ByVal sValue As String = Nothing, Optional ByVal iValue2 As Integer = 0, Optional ByVal iValue3 As Integer = 0)
            strWert = sKey
            strWertZugeordnet = sValue
            miWert2 = iValue2
            miWert3 = iValue3
        End Sub

    End Class

    ''' <summary>
    ''' Capsules all stamping data in a container
    ''' </summary>
    ''' <remarks></remarks>
    Private Structure StampData
        Public SourceFile As String
        Public DestinationFile As String
        Public Stempeltext As String
        ''' <summary>
        ''' Being a structure, AddData changes only the instance it is called on. A copy taken from
        ''' a property or collection leaves the stored value unchanged.
        ''' </summary>
        Public Sub AddData(ByVal sSource As String, sDestination As String, sText As String)
            SourceFile = sSource
            DestinationFile = sDestination
            Stempeltext = sText
        End Sub
    End Structure

End Class
