' Builds a selectable recipient list for electronic dispatch from one text field. The field holds
' semicolon-separated address numbers, address ranges such as 100-105, file numbers such as 12/23
' and file ranges such as 5/22-3/24. The constructor writes the text into txtAdresseAkte and calls
' ReadData, which runs three steps in order. DevideData validates and sorts the entries,
' TranslateToAdressNumber expands file ranges and turns each file into the address numbers of its
' active Mandant participants, and InsertAdressesToGrid fills GridAdressen. Addresses pass between
' the steps as strings, either a plain number or "address|file number". Each step reuses
' ProgressBar1 with its own range, and each grid row takes its channel label from
' VersandFuerMandantenRead.
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports galvolin.stm
Imports galvolin.ui
Imports galvolin.common.contracts
Imports galvolin.common.xptrace
Imports galvolin.common.ramain
Imports galvolin.common.tvp4
Imports galvolin.common.util
Imports Selvolio.Central.Documents.Channels


Public Class frmEVersand


    ''' <summary>
    ''' Tracer for every diagnostic message in the form; each Monitor call is guarded by an
    ''' RADebugFlag check, so output depends on the active debug flags.
    ''' </summary>
    Private mXPTrace As XPTrace


    ''' <summary>
    ''' sAktenNr is the raw input text, not a single file number. The grid is loaded inside the
    ''' constructor, so the form is already filled before it is shown.
    ''' </summary>
    Sub New(ByVal sAktenNr As String, ByVal oXPTrace As XPTrace)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        oXPTrace = New XPTrace("EVersand", XPtraceAssemblyDebug.Textverarbeitung)
        ' The stored tracer is the one built on the line above under the name "EVersand".
        Me.mXPTrace = oXPTrace
        ' The text must be in the box before ReadData runs, because ReadData reads the input from
        ' txtAdresseAkte.Text rather than from the parameter.
        Me.txtAdresseAkte.Text = sAktenNr
        Me.ReadData()

    End Sub

    ''' <summary>
    ''' Drives the whole load. DevideData fills the two lists, TranslateToAdressNumber appends
    ''' "address|file" entries for the files, and InsertAdressesToGrid turns the collected addresses
    ''' into rows.
    ''' </summary>
    Private Sub ReadData()

        ' Collects file numbers and file ranges; TranslateToAdressNumber later extends this list
        ' with single numbers expanded from the ranges.
        Dim allAkten As New List(Of String)
        ' Collects address strings; duplicates are kept out by the Contains checks wherever
        ' entries are added.
        Dim allAdressen As New List(Of String)

        Me.Cursor = Cursors.WaitCursor

        ' Only an initial range; each later step sets Maximum to the size of its own loop.
        With Me.ProgressBar1
            .Minimum = 0
            .Value = 0
            .Maximum = 100
        End With

        Me.ProgressBar1.Visible = True
        Me.DevideData(Me.txtAdresseAkte.Text, allAkten, allAdressen)

        ' File translation is skipped when the input held only address numbers.
        If allAkten.Count > 0 Then
            Me.TranslateToAdressNumber(allAkten, allAdressen)
        End If

        ' Lets pending paint and input messages run before the potentially long grid fill.
        Application.DoEvents()
        Me.InsertAdressesToGrid(allAdressen)
        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Splits the input on ";" and sorts each entry that IsInputOK accepts. Entries containing "/"
    ''' go to Akten unchanged, including file ranges. Number ranges are expanded into single
    ''' addresses, and any other entry is added as one address. Nothing happens unless the text and
    ''' both lists are present.
    ''' </summary>
    Private Sub DevideData(ByVal Daten As String, ByVal Akten As List(Of String), ByVal Adressen As List(Of String))

        Dim sTemp As String
        Dim allEingabe() As String
        Dim iTemp1 As Integer

        If Not String.IsNullOrEmpty(Daten) AndAlso Akten IsNot Nothing AndAlso Adressen IsNot Nothing Then

            ' RemoveEmptyEntries drops empty pieces, so "100;;200" yields two entries.
            allEingabe = Daten.Split(New String() {";"}, StringSplitOptions.RemoveEmptyEntries)

            With Me.ProgressBar1
                .Value = 0
                .Maximum = allEingabe.Length
            End With
            Me.ProgressBar1.Refresh()

            ' Reassigning allEingabe inside the loop does not change the iteration, because For
            ' Each evaluated the original array once at the start.
            For Each sTemp In allEingabe
                Me.ProgressBar1.Value += 1
                Me.ProgressBar1.Refresh()
                ' IsInputOK returns an empty string for a valid entry and a message text
                ' otherwise.
                If String.IsNullOrEmpty(Me.IsInputOK(sTemp)) Then
                    ' Checked before "-", so a file range such as "12/23-15/23" is kept whole for
                    ' TranslateToAdressNumber.
                    If sTemp.Contains("/") Then
                        Akten.Add(sTemp)
                    ElseIf sTemp.Contains("-") Then
                        allEingabe = sTemp.Split(New String() {"-"}, StringSplitOptions.RemoveEmptyEntries)
                        If allEingabe.Length = 2 Then
                            ' Example: "100-103" adds "100", "101", "102" and "103". IsInputOK has
                            ' already ensured the lower bound is the smaller one.
                            For iTemp1 = CInt(allEingabe(0)) To CInt(allEingabe(1))
                                ' Keeps the window responsive on every tenth number of a large
                                ' range.
                                If iTemp1 Mod 10 = 0 Then
                                    Application.DoEvents()
                                End If
                                ' Address numbers are stored as strings, so duplicates are
                                ' detected by exact text.
                                If Not Adressen.Contains(iTemp1.ToString) Then
                                    Adressen.Add(iTemp1.ToString)
                                End If
                            Next iTemp1
                        ElseIf mXPTrace.RADebugFlag(XPtraceSysDebug.Fehlermeldungen) Then
                            mXPTrace.Monitor("DevideData", "Eingabe " & sTemp & " nicht erkannt.")
                        End If
                    ElseIf Not Adressen.Contains(sTemp) Then
                        Adressen.Add(sTemp)
                    End If
                ElseIf mXPTrace.RADebugFlag(XPtraceSysDebug.Fehlermeldungen) Then
                    mXPTrace.Monitor("DevideData", "Eingabe " & sTemp & " nicht erkannt.")
                End If
            Next sTemp
        End If

    End Sub

    ''' <summary>
    ''' Adds grid rows for every address string, "4711" or "4711|12/23". The one EAdr object is
    ''' reused: AdressID is set per entry and its properties are read afterwards. The contact
    ''' checkboxes decide the rows. With chkAP1 there is one row for the address plus one per
    ''' contact. With only chkAP0 there are rows just for contacts whose APEchterIndex is 1. With
    ''' neither there is one row per address.
    ''' </summary>
    Private Sub InsertAdressesToGrid(ByVal Adressen As List(Of String))
        Dim sAdress As String = vbNullString
        Dim iIndex As Integer
        Dim row As DataGridViewRow
        Dim row2 As DataGridViewRow
        Dim EAdr = New yADRESSE
        Dim iTemp As Integer
        Dim sTemp() As String
        Dim sAktennummer As String = vbNullString

        Me.GridAdressen.Rows.Clear()
        Me.GridAdressen.Refresh()
        ' Contact handling is active when either checkbox is set; the later branches tell the two
        ' apart.
        If Me.chkAP0.Checked = True Or Me.chkAP1.Checked = True Then EAdr.UseAnsprechpartner = True Else EAdr.UseAnsprechpartner = False
        If Adressen IsNot Nothing Then
            Me.ProgressBar1.Value = 0
            Me.ProgressBar1.Maximum = Adressen.Count
            Me.ProgressBar1.Refresh()
            For Each Eingabe In Adressen

                Me.ProgressBar1.Value += 1
                Me.ProgressBar1.Refresh()
                ' Uses the progress value as the counter to yield to the UI on every tenth entry.
                If Me.ProgressBar1.Value Mod 10 = 0 Then Application.DoEvents()

                ' Reset per entry so a plain address number does not inherit the previous entry's
                ' file number.
                sAktennummer = String.Empty
                ' Example: "4711|12/23" gives sAdress "4711" and sAktennummer "12/23"; "4711"
                ' alone leaves the file number empty.
                sTemp = Eingabe.Split(New String() {"|"}, StringSplitOptions.RemoveEmptyEntries)
                If sTemp.Length = 2 Then sAktennummer = sTemp(1)
                sAdress = sTemp(0)
                EAdr.AdressID = sAdress
                ' Entries whose AdressID reads back empty produce no row.
                If Not (String.IsNullOrEmpty(EAdr.AdressID)) Then
                    If EAdr.UseAnsprechpartner Then
                        If EAdr.AnzahlAnsprechpartner > 0 Then
                            ' Contact rows repeat this address name in VorNachName, while the
                            ' contact's own name goes into Bemerkung.
                            Dim aktname As String = EAdr.VorNachName
                            If Me.chkAP1.Checked Then
                                iIndex = Me.GridAdressen.Rows.Add
                                row = Me.GridAdressen.Rows(iIndex)
                                With row
                                    ' The channel is looked up for every row with the same address
                                    ' and file number. Only a value equal to one single channel
                                    ' gets a label; any other value, including 0 for no setting or
                                    ' an error, leaves the row in the grid but hidden.
                                    Select Case VersandFuerMandantenRead(Convert.ToInt32(sAdress), sAktennummer, True)
                                        Case DocumentChannel.eMail : .Cells("Versandweg").Value = "EMail"
                                        Case DocumentChannel.ELetter : .Cells("Versandweg").Value = "EBrief"
                                        Case DocumentChannel.ELetterDecrypted : .Cells("Versandweg").Value = "EBrief"
                                        Case DocumentChannel.WebFile : .Cells("Versandweg").Value = "Webakte"
                                        Case DocumentChannel.GoApp : .Cells("Versandweg").Value = "Go App"
                                        Case Else : .Visible = False
                                    End Select
                                    .Cells("Adresse").Value = sAdress
                                    .Cells("Postleitzahl").Value = EAdr.PLZ
                                    .Cells("VorNachName").Value = EAdr.VorNachName
                                    .Cells("Zuname").Value = EAdr.Name
                                    .Cells("Vorname").Value = EAdr.Vorname
                                    .Cells("Bemerkung").Value = String.Empty
                                    ' "0" marks the row of the address itself; contact rows store
                                    ' their APEchterIndex here.
                                    .Cells("AP").Value = "0"
                                    .Cells("AktenNummer").Value = sAktennummer
                                    .Cells("Auswahl").Value = True
                                    .Cells("Ort").Value = EAdr.OrtName
                                    .Cells("Strasse").Value = EAdr.Straße
                                    .Cells("Telefax").Value = EAdr.Fax
                                    .Cells("EMail").Value = EAdr.Mail

                                End With
                                FormatLinkContent(row)
                            End If
                            ' Contacts are indexed from 1 to AnzahlAnsprechpartner.
                            For iTemp = 1 To EAdr.AnzahlAnsprechpartner
                                ' With chkAP1 every contact gets a row; with only chkAP0 the row
                                ' is limited to contacts whose APEchterIndex is 1.
                                If (Me.chkAP0.Checked AndAlso EAdr.APEchterIndex(iTemp) = 1) Or Me.chkAP1.Checked Then
                                    iIndex = Me.GridAdressen.Rows.Add()
                                    row2 = Me.GridAdressen.Rows(iIndex)
                                    With row2
                                        Select Case VersandFuerMandantenRead(Convert.ToInt32(sAdress), sAktennummer, True)
                                            Case DocumentChannel.eMail : .Cells("Versandweg").Value = "EMail"
                                            Case DocumentChannel.ELetter : .Cells("Versandweg").Value = "EBrief"
                                            Case DocumentChannel.ELetterDecrypted : .Cells("Versandweg").Value = "EBrief"
                                            Case DocumentChannel.WebFile : .Cells("Versandweg").Value = "Webakte"
                                            Case DocumentChannel.GoApp : .Cells("Versandweg").Value = "Go App"
                                            Case Else : .Visible = False
                                        End Select
                                        .Cells("Adresse").Value = sAdress
                                        .Cells("Postleitzahl").Value = EAdr.PLZ
                                        .Cells("VorNachName").Value = aktname
                                        .Cells("Zuname").Value = EAdr.Name
                                        .Cells("Vorname").Value = EAdr.Vorname
                                        ' "Herrnn" is replaced first so both spellings end as
                                        ' "Herr". In the reverse order, "Herrnn" would become
                                        ' "Herrn" and stay unchanged.
                                        .Cells("Bemerkung").Value = EAdr.Ansprechpartner(iTemp).Replace("Herrnn", "Herr").Replace("Herrn", "Herr")
                                        .Cells("AP").Value = EAdr.APEchterIndex(iTemp).ToString
                                        .Cells("AktenNummer").Value = sAktennummer
                                        .Cells("Auswahl").Value = True
                                        .Cells("Ort").Value = EAdr.OrtName
                                        .Cells("Strasse").Value = EAdr.Straße
                                        ' Contact rows show the contact's own fax and mail instead
                                        ' of the address's.
                                        .Cells("Telefax").Value = EAdr.APFax(iTemp)
                                        .Cells("EMail").Value = EAdr.APEmail(iTemp)
                                    End With
                                    FormatLinkContent(row2)
                                End If
                            Next
                        ElseIf Me.chkAP1.Checked Then
                            iIndex = Me.GridAdressen.Rows.Add
                            row = Me.GridAdressen.Rows(iIndex)
                            With row
                                Select Case VersandFuerMandantenRead(Convert.ToInt32(sAdress), sAktennummer, True)
                                    Case DocumentChannel.eMail : .Cells("Versandweg").Value = "EMail"
                                    Case DocumentChannel.ELetter : .Cells("Versandweg").Value = "EBrief"
                                    Case DocumentChannel.ELetterDecrypted : .Cells("Versandweg").Value = "EBrief"
                                    Case DocumentChannel.WebFile : .Cells("Versandweg").Value = "Webakte"
                                    Case DocumentChannel.GoApp : .Cells("Versandweg").Value = "Go App"
                                    Case Else : .Visible = False
                                End Select
                                .Cells("Adresse").Value = sAdress
                                .Cells("Postleitzahl").Value = EAdr.PLZ
                                .Cells("VorNachName").Value = EAdr.VorNachName
                                .Cells("Zuname").Value = EAdr.Name
                                .Cells("Vorname").Value = EAdr.Vorname
                                .Cells("Bemerkung").Value = String.Empty
                                .Cells("AP").Value = "0"
                                .Cells("AktenNummer").Value = sAktennummer
                                .Cells("Auswahl").Value = True
                                .Cells("Ort").Value = EAdr.OrtName
                                .Cells("Strasse").Value = EAdr.Straße
                                .Cells("Telefax").Value = EAdr.Fax
                                .Cells("EMail").Value = EAdr.Mail

                            End With
                            FormatLinkContent(row)
                        End If
                    Else
                        iIndex = Me.GridAdressen.Rows.Add
                        row = Me.GridAdressen.Rows(iIndex)
                        With row
                            Select Case VersandFuerMandantenRead(Convert.ToInt32(sAdress), sAktennummer, True)
                                Case DocumentChannel.eMail : .Cells("Versandweg").Value = "EMail"
                                Case DocumentChannel.ELetter : .Cells("Versandweg").Value = "EBrief"
                                Case DocumentChannel.ELetterDecrypted : .Cells("Versandweg").Value = "EBrief"
                                Case DocumentChannel.WebFile : .Cells("Versandweg").Value = "Webakte"
                                Case DocumentChannel.GoApp : .Cells("Versandweg").Value = "Go App"
                                Case Else : .Visible = False
                            End Select
                            .Cells("Adresse").Value = sAdress
                            .Cells("Postleitzahl").Value = EAdr.PLZ
                            .Cells("VorNachName").Value = EAdr.VorNachName
                            .Cells("Zuname").Value = EAdr.Name
                            .Cells("Vorname").Value = EAdr.Vorname
                            .Cells("Bemerkung").Value = String.Empty
                            .Cells("AP").Value = "0"
                            .Cells("AktenNummer").Value = sAktennummer
                            .Cells("Auswahl").Value = True
                            .Cells("Ort").Value = EAdr.OrtName
                            .Cells("Strasse").Value = EAdr.Straße
                            .Cells("Telefax").Value = EAdr.Fax
                            .Cells("EMail").Value = EAdr.Mail

                        End With
                        FormatLinkContent(row)
                    End If
                End If
            Next
        End If
        ' Sized after all rows exist, so the widths fit the full content.
        Me.GridAdressen.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
        RARuntime.Instance.RABSleep(20)
        Me.ProgressBar1.Visible = False
        RARuntime.Instance.RABSleep(20)
        Me.GridAdressen.Refresh()
        Me.GridAdressen.RefreshEdit()
    End Sub

    ''' <summary>
    ''' Works in two passes over Akten. The first expands each "from-to" file range into single file
    ''' numbers and appends them to Akten. The second loads every non-range file and adds
    ''' "address|file" for each active Mandant participant, both of the file and of its sub-files.
    ''' Results go into Adressen, which the caller passes on to the grid.
    ''' </summary>
    Private Sub TranslateToAdressNumber(ByVal Akten As List(Of String), ByVal Adressen As List(Of String))

        Dim sTemp As String
        Dim sTemp2 As String
        Dim sTemp3 As String
        Dim sWorkStr() As String
        Dim sUnterakte As clsUnterakte
        Dim RAAkten As New clsAktenroutinen
        Dim Akte As clsAkte
        Dim UnterAkte As clsAkte
        Dim beteiligter As clsAktenbeteiligter
        Dim iTemp As Integer
        Dim allAkten As New List(Of String)
        Dim aVertrStellung2 As AktenLesenMitVertrauensstellung = Nothing

        ' Set once before any file is read by RAAkten.
        RAAkten.AktenDLL_KeinenDatensatzLock = True
        Me.ProgressBar1.Value = 0
        Me.ProgressBar1.Maximum = Akten.Count
        For Each aktennummer As String In Akten
            Me.ProgressBar1.Value += 1
            Me.ProgressBar1.Refresh()
            If Me.ProgressBar1.Value Mod 10 = 0 Then Application.DoEvents()
            ' Only ranges are handled in this pass; single file numbers wait for the second loop.
            If aktennummer.Contains("-") Then
                sWorkStr = aktennummer.Split(New String() {"-"}, StringSplitOptions.RemoveEmptyEntries)
                If sWorkStr.Length = 2 Then
                    sTemp = sWorkStr(0)
                    sTemp2 = sWorkStr(1)
                    sWorkStr = sTemp.Split(New String() {"/"}, StringSplitOptions.RemoveEmptyEntries)
                    Dim iTemp3 As Integer
                    Dim iJahr2 As Integer
                    Dim jahr As Integer
                    Dim iTemp4 As Integer
                    Dim nummer As Integer
                    Dim iTemp5 As Integer

                    ' The start and end parts are each split on "/" into number and two-digit
                    ' year.
                    iTemp3 = RAAkten.AktenDLL_LieferLetzteAktenNr(CInt(sWorkStr(1)))
                    iJahr2 = CInt(sWorkStr(1))
                    nummer = CInt(sWorkStr(0))
                    sWorkStr = sTemp2.Split(New String() {"/"}, StringSplitOptions.RemoveEmptyEntries)
                    sTemp3 = sWorkStr(0)
                    jahr = CInt(sWorkStr(1))
                    ' Example "5/22-3/24": 5/22 up to the last number of 22, then 1/23 up to the
                    ' last number of 23, then 1/24 to 3/24. AktenDLL_LieferLetzteAktenNr gives the
                    ' upper end of each full year.
                    If iJahr2 <> jahr Then
                        iTemp4 = RAAkten.AktenDLL_LieferLetzteAktenNr(iJahr2)
                        GenerateSingleFileFromIntervall(allAkten, nummer.ToString & "/" & iJahr2.ToString("00"), iTemp4.ToString & "/" & iJahr2.ToString("00"))
                        ' The intermediate years are walked as four-digit years, so a range
                        ' crossing the century still counts upward, e.g. 99 to 01 runs through
                        ' 2000.
                        For iTemp5 = ErgaenzeJahrhundert(iJahr2) + 1 To ErgaenzeJahrhundert(jahr) - 1
                            ' Converts back to two digits: 1999 gives 99 and 2003 gives 3, which
                            ' is formatted as "03" below.
                            If iTemp5 - 2000 < 0 Then nummer = iTemp5 - 1900 Else nummer = iTemp5 - 2000
                            iTemp4 = RAAkten.AktenDLL_LieferLetzteAktenNr(nummer)
                            GenerateSingleFileFromIntervall(allAkten, "1/" & nummer.ToString("00"), iTemp4.ToString & "/" & nummer.ToString("00"))
                        Next
                        GenerateSingleFileFromIntervall(allAkten, "1/" & jahr.ToString("00"), sTemp3.ToString & "/" & jahr.ToString("00"))
                    Else
                        ' A range within one year goes directly to the expansion.
                        GenerateSingleFileFromIntervall(allAkten, sTemp, sTemp2)
                    End If
                ElseIf mXPTrace.RADebugFlag(XPtraceSysDebug.Fehlermeldungen) Then
                    Me.mXPTrace.Monitor("TranslateToAdressNumber", "Bereichsangabe falsch: " & aktennummer)
                End If
            End If
        Next
        If allAkten.Count > 0 Then
            ' Expanded numbers are appended after the originals. The second loop therefore sees
            ' them, while the range entries themselves are skipped there by the "-" check.
            Akten.AddRange(allAkten.ToList)
        End If

        ' When this parameter check reports true, files are read through
        ' AktenLesenMitVertrauensstellung instead of getakte_net.
        If Helper.AufParameterAktiv(20365, 0) Then
            aVertrStellung2 = New AktenLesenMitVertrauensstellung
        End If

        Me.ProgressBar1.Value = 0
        Me.ProgressBar1.Maximum = Akten.Count
        Me.ProgressBar1.Refresh()

        For Each aktennummer As String In Akten
            Me.ProgressBar1.Value += 1
            Me.ProgressBar1.Refresh()
            If Me.ProgressBar1.Value Mod 10 = 0 Then Application.DoEvents()

            ' Range entries were handled in the first pass and are not loaded as files.
            If Not aktennummer.Contains("-") Then

                If mXPTrace.RADebugFlag Then Me.mXPTrace.Monitor("TranslateToAdressNumber", "Akte: " & aktennummer)
                If aVertrStellung2 IsNot Nothing Then
                    Akte = aVertrStellung2.GetAkte(aktennummer)
                Else
                    Akte = RAAkten.getakte_net(aktennummer, 127, False)
                End If
                If Akte IsNot Nothing Then
                    'Bei Alt und Neu
                    If Akte.colUnterAkteAlteStruktur IsNot Nothing AndAlso Akte.colUnterAkteAlteStruktur.Count > 0 Then
                        iTemp = 0
                        For Each sUnterakte In Akte.colUnterAkteAlteStruktur
                            ' The counter advances for every sub-file, even one with an empty
                            ' number, so the suffix follows the position: the third entry is read
                            ' as "12/23-3".
                            iTemp += 1
                            If Not String.IsNullOrEmpty(sUnterakte.sAktenNr) Then
                                sTemp = Akte.sAktennummer + "-" + iTemp.ToString
                                If aVertrStellung2 IsNot Nothing Then
                                    UnterAkte = aVertrStellung2.GetAkte(sTemp)
                                Else
                                    UnterAkte = RAAkten.getakte_net(sTemp, 127, False)
                                End If
                                If UnterAkte IsNot Nothing Then
                                    If Not String.IsNullOrEmpty(UnterAkte.sAktennummer) Then
                                        If mXPTrace.RADebugFlag Then Me.mXPTrace.Monitor("TranslateToAdressNumber", "Anzahl Beteiligter in Akte: " & UnterAkte.colAktenbeteiligte.Count.ToString)
                                        For Each beteiligter In UnterAkte.colAktenbeteiligte
                                            ' Only participants of kind Mandant that are not
                                            ' deactivated become recipients.
                                            If beteiligter.lBeteiligtenArt = RABeteiligtenArt.Mandant AndAlso Not beteiligter.bDeaktiviert Then
                                                ' The entry carries the sub-file number, so the grid
                                                ' row shows which sub-file the address came from.
                                                sTemp = beteiligter.lAdressnummer.ToString + "|" + Akte.sAktennummer + "-" + iTemp.ToString
                                                ' Duplicates are detected on the whole string, so
                                                ' one address linked to two files yields two entries
                                                ' and two rows.
                                                If Not Adressen.Contains(sTemp) Then
                                                    Adressen.Add(sTemp)
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        Next
                    End If

                    'Bei Neu
                    If mXPTrace.RADebugFlag Then Me.mXPTrace.Monitor("TranslateToAdressNumber", "Anzahl Beteiligter in Akte: " & Akte.colAktenbeteiligte.Count.ToString)
                    ' Participants of the main file are added with the plain file number.
                    For Each beteiligter In Akte.colAktenbeteiligte
                        If beteiligter.lBeteiligtenArt = RABeteiligtenArt.Mandant AndAlso Not beteiligter.bDeaktiviert Then
                            sTemp = beteiligter.lAdressnummer.ToString + "|" + Akte.sAktennummer
                            If Not Adressen.Contains(sTemp) Then
                                Adressen.Add(sTemp)
                            End If
                        End If
                    Next

                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Validates one ";" entry and returns an empty string when it is valid, otherwise a German
    ''' message. The entry is split on "-" and each trimmed part is classed as a file number or an
    ''' address number. Mixing the two kinds is rejected. Examples: "12/23-100" and "100-12/23"
    ''' fail, and a range must ascend with two distinct bounds, so "105-100" and "100-100" are
    ''' rejected.
    ''' </summary>
    Private Function IsInputOK(ByVal Eingabe As String) As String
        Dim sRetValue As String = vbNullString
        Dim sTemp() As String
        Dim sTemp2 As String
        ' A file number is 1 to 5 digits, "/", then exactly two year digits, e.g. "12345/23".
        Dim pattern As String = "^(\d{1,5})(\/)(\d{2})((-\d{1,2})?)(($)?)$"
        Dim reg As New Regex(pattern)
        Dim bIsAkte As Boolean = False
        Dim bIsAdresse As Boolean = False
        Dim iTemp1 As Integer
        Dim iTemp2 As Integer

        sTemp = Nothing
        If Not String.IsNullOrEmpty(Eingabe) Then
            ' StringSplitOptions.None keeps empty parts, so "100-" yields an empty second part,
            ' which is not numeric and is rejected.
            sTemp = Eingabe.Split(New String() {"-"}, StringSplitOptions.None)
            For Each sTemp2 In sTemp
                sTemp2 = sTemp2.Trim
                If Not (reg.Match(sTemp2).Success) Then
                    ' A part that is not a file number is accepted as an address only while no
                    ' file number has been seen.
                    If Not bIsAkte Then
                        If Not (IsNumeric(sTemp2)) Then
                            sRetValue = "Die Eingabe " + sTemp2 + " wurde nicht als Adressnummer erkannt!"
                        Else
                            bIsAdresse = True
                        End If
                    Else
                        If bIsAdresse Then
                            sRetValue = "Die Eingabe " + sTemp2 + " wurde nicht als Adressnummer erkannt!"
                        ElseIf bIsAkte Then
                            sRetValue = "Die Eingabe " + sTemp2 + " wurde nicht als Aktennummer erkannt!"
                        Else
                            sRetValue = "Die Eingabe " + sTemp2 + " wurde weder als Aktennummer noch als Adressnummer erkannt!"
                        End If
                    End If
                ElseIf bIsAdresse Then
                    sRetValue = "Die Eingabe " + sTemp2 + " wurde nicht als Adressnummer erkannt!"
                Else
                    bIsAkte = True
                End If
                If Not String.IsNullOrEmpty(sRetValue) Then Exit For
            Next
        End If
        If String.IsNullOrEmpty(sRetValue) Then
            If bIsAkte Then
                ' sTemp is set here, because a file number can only be seen when Eingabe was not
                ' empty.
                If sTemp.Length > 1 Then
                    ' Only the first two parts are compared as range bounds.
                    If Not AktenNrBereichOK(sTemp(0), sTemp(1)) Then
                        sRetValue = "Der Bereich " + Eingabe + " ist nicht aufsteigend angeordnet!"
                    End If
                End If
            End If
        End If
        If String.IsNullOrEmpty(sRetValue) Then
            If bIsAdresse Then
                ' A single address number skips the range checks.
                If Not (sTemp.Length < 2) Then
                    ' Val reads the leading digits, so the parts were already confirmed numeric
                    ' above.
                    iTemp1 = CInt(Val(sTemp(0)))
                    iTemp2 = CInt(Val(sTemp(1)))
                    If iTemp1 > iTemp2 Then
                        sRetValue = "Der Adressbereich " + Eingabe + " ist nicht aufsteigend angeordnet!"
                    ElseIf iTemp1 = iTemp2 Then
                        sRetValue = "Bei der Eingabe " + Eingabe + " handelt es sich nicht um einen Adressbereich!"
                    End If
                End If
            End If
        End If
        Return sRetValue
    End Function

    ''' <summary>
    ''' Cells entsprechend formatieren, damit es aussieht wie ein Link.
    ''' </summary>
    ''' <param name="Row"></param>
    ''' <remarks></remarks>
    Private Sub FormatLinkContent(ByVal Row As DataGridViewRow)
        Dim row1 As DataGridViewRow = Nothing

        ' Link styling is applied only when Helper.TestRMXRunning("") reports true; otherwise the
        ' cells keep the default style.
        If Helper.TestRMXRunning("") Then
            If Row IsNot Nothing Then
                row1 = Row
                With row1
                    .Cells("Adresse").Style.ForeColor = Color.Blue
                    ' Each cell gets a new underlined font derived from the form's font.
                    .Cells("Adresse").Style.Font = New Drawing.Font(Me.Font, FontStyle.Underline)

                    .Cells("Aktennummer").Style.ForeColor = Color.Blue
                    .Cells("Aktennummer").Style.Font = New Drawing.Font(Me.Font, FontStyle.Underline)
                End With
            End If
        End If
    End Sub


    ''' <summary>
    ''' Adds every file number from Beginning to Ending, both "number/yy" in the same year, to
    ''' Akten, skipping numbers already present. Example: "5/23" and "8/23" add 5/23, 6/23, 7/23 and
    ''' 8/23. Ranges across years are left to the caller, which splits them by year first.
    ''' </summary>
    Private Sub GenerateSingleFileFromIntervall(ByVal Akten As List(Of String), ByVal Beginning As String,
                                                ByVal Ending As String)

        Dim iTemp As Integer
        Dim allorte As String()
        Dim desAnfangs As Integer
        Dim desEndes As Integer
        Dim desJahrs As Integer
        Dim sTemp As String
        Dim lMin As Integer
        Dim lMax As Integer
        Dim lPos As Integer

        ' The progress bar belongs to the caller's loop, so its range and position are saved here
        ' and restored at the end.
        lMin = Me.ProgressBar1.Minimum
        lMax = Me.ProgressBar1.Maximum
        lPos = Me.ProgressBar1.Value

        allorte = Beginning.Split(New String() {"/"}, StringSplitOptions.RemoveEmptyEntries)
        desAnfangs = CInt(allorte(0))
        desJahrs = CInt(allorte(1))
        allorte = Ending.Split(New String() {"/"}, StringSplitOptions.RemoveEmptyEntries)
        desEndes = CInt(allorte(0))
        ' Only a range within one year is expanded; otherwise the call adds nothing and only
        ' traces.
        If desJahrs = CInt(allorte(1)) Then
            With Me.ProgressBar1
                ' Minimum is set before Value and Maximum so the bar follows the file numbers
                ' themselves.
                .Minimum = desAnfangs
                .Value = desAnfangs
                .Maximum = desEndes
            End With
            For iTemp = desAnfangs To desEndes
                If iTemp Mod 10 = 0 Then Application.DoEvents()
                ' The year is written with two digits, so year 3 gives "7/03", matching the stored
                ' format.
                sTemp = iTemp.ToString.Trim + "/" + desJahrs.ToString("00")
                Me.ProgressBar1.Value = iTemp
                If Not Akten.Contains(sTemp) Then
                    Akten.Add(sTemp)
                End If
            Next
        ElseIf mXPTrace.RADebugFlag(XPtraceSysDebug.Fehlermeldungen) Then
            Me.mXPTrace.Monitor("GenerateSingleFileFromIntervall", "Bereich geht über verschiedene Jahre")
        End If

        ' Value is first set to lMin, which lies inside the range at every step. Assigning the
        ' saved position lPos only after Maximum is restored keeps each assignment inside the
        ' bar's current range.
        Me.ProgressBar1.Minimum = lMin
        Me.ProgressBar1.Value = lMin
        Me.ProgressBar1.Maximum = lMax
        Me.ProgressBar1.Value = lPos

    End Sub

    ''' <summary>
    ''' Expands a two-digit year: 71 to 99 map to 1971 to 1999, and 0 to 70 map to 2000 to 2070.
    ''' Values of 100 or more are returned unchanged.
    ''' </summary>
    Private Function ErgaenzeJahrhundert(ByVal iJahr As Integer) As Integer
        Dim ret As Integer
        If iJahr < 100 Then
            If iJahr > 70 Then
                ret = iJahr + 1900
            Else
                ret = iJahr + 2000
            End If
        Else
            ret = iJahr
        End If
        Return ret
    End Function

    ''' <summary>
    ''' True only when Von lies strictly before bis, comparing the century-expanded year first and
    ''' then the number. Examples: "12/23" to "15/23" is True, "12/99" to "3/01" is True (1999
    ''' before 2001), and "12/23" to "12/23" is False. A side that does not match the pattern leaves
    ''' its number and year at 0.
    ''' </summary>
    Private Function AktenNrBereichOK(ByVal Von As String, ByVal bis As String) As Boolean
        Dim bRet As Boolean = False
        ' The optional "-nn" suffix is allowed by the pattern, but IsInputOK passes parts already
        ' split on "-".
        Dim pattern As String = "^(?<Nummer>\d{1,5})/(?<Jahr>\d{2})((-\d{1,2})?)$"
        Dim reg As New Regex(pattern)
        Dim matchVon As Match
        Dim matchBis As Match
        Dim iNrVon As Integer
        Dim iNrBis As Integer
        Dim iJahrVon As Integer
        Dim iJahrBis As Integer

        If Not String.IsNullOrEmpty(Von) AndAlso Not String.IsNullOrEmpty(bis) Then
            Von = Von.Trim
            bis = bis.Trim

            matchVon = reg.Match(Von)
            If matchVon.Success Then
                iNrVon = CInt(Val(matchVon.Groups("Nummer").Value))
                iJahrVon = ErgaenzeJahrhundert(CInt(Val(matchVon.Groups("Jahr").Value)))
            End If
            matchBis = reg.Match(bis)
            If matchBis.Success Then
                iNrBis = CInt(Val(matchBis.Groups("Nummer").Value))
                iJahrBis = ErgaenzeJahrhundert(CInt(Val(matchBis.Groups("Jahr").Value)))
            End If
            If iJahrVon < iJahrBis Then
                bRet = True
            ElseIf iJahrVon = iJahrBis Then
                If iNrVon < iNrBis Then
                    bRet = True
                End If
            End If
        End If

        Return bRet
    End Function

    ''' <summary>
    ''' Builds a display label from a channel flag set. ELetterDecrypted is tested first, then
    ''' ELetter, eMail and WebFile. GoApp only changes the label when combined with ELetterDecrypted
    ''' or eMail. A value matching none of these gives an empty string.
    ''' </summary>
    Private Function GetVersandweg(ByVal iChannel As DocumentChannel) As String
        Dim result As String = String.Empty
        If (iChannel And DocumentChannel.ELetterDecrypted) = DocumentChannel.ELetterDecrypted Then
            If (iChannel And DocumentChannel.GoApp) = DocumentChannel.GoApp Then
                result = "Go Mandant App (E-Brief)"
            Else
                result = "E-Brief"
            End If
        ElseIf (iChannel And DocumentChannel.ELetter) = DocumentChannel.ELetter Then
            result = "E-Brief verschlüsselt"
        ElseIf (iChannel And DocumentChannel.eMail) = DocumentChannel.eMail Then
            If (iChannel And DocumentChannel.GoApp) = DocumentChannel.GoApp Then
                result = "Go Mandant App (E-Mail)"
            Else
                result = "E-Mail"
            End If
        ElseIf (iChannel And DocumentChannel.WebFile) = DocumentChannel.WebFile Then
            result = "WebAkte"
        End If
        Return result
    End Function


    ''' <summary>
    ''' Returns the preselected channel for an address within a file, reduced to one main channel.
    ''' The Printer bit is removed first. Then GoApp wins over WebFile, WebFile over
    ''' ELetterDecrypted, and ELetterDecrypted over ELetter. A value with only eMail passes through
    ''' unchanged. Without a channel setting the result is 0. On an exception the message is shown
    ''' in a message box and the value reached so far is returned.
    ''' </summary>
    Private Function VersandFuerMandantenRead(ByVal iAdressNr As Integer, ByVal sAktenNr As String, ByVal bWebAkte As Boolean) As DocumentChannel
        Dim retch As DocumentChannel = 0

        Try
            If mXPTrace.RADebugFlag(XPtraceSysDebug.Monitormeldungen) Then Me.mXPTrace.Monitor("EVersMandtn")

            'Vorauswahl laden
            Dim channelFn As New Selvolio.Central.Documents.Channels.Functions
            channelFn.CaseFileNumber = sAktenNr
            ' Web file checking is turned off when the RMX test reports false, matching the link
            ' styling condition in FormatLinkContent.
            If Not Helper.TestRMXRunning("") Then channelFn.SetProperty("CheckWebakte", False)
            If channelFn.HasChannelSetting(iAdressNr) Then
                ' Example: Printer plus eMail loses the Printer bit below and is returned as eMail
                ' alone.
                retch = channelFn.SelectedChannels

                If mXPTrace.RADebugFlag Then Me.mXPTrace.Monitor("EVersMandtn", "Vorauswahl = " & retch)

                channelFn.SetProperty("NoPrintSlider", Nothing)
                If channelFn.IsPrintingRequired Then

                End If
                ' Xor only runs when the bit is set, so it clears Printer and never adds it.
                If (retch And DocumentChannel.Printer) = DocumentChannel.Printer Then retch = retch Xor DocumentChannel.Printer
                If (retch And DocumentChannel.GoApp) = DocumentChannel.GoApp Then
                    'Mandantenapp
                    If mXPTrace.RADebugFlag Then Me.mXPTrace.Monitor("EVersMandtn", "Go Mandant App")
                    ' GoApp replaces the whole value, dropping any other channel bits.
                    retch = DocumentChannel.GoApp
                ElseIf (retch And DocumentChannel.WebFile) = DocumentChannel.WebFile Then
                    'eVersand nicht via WebAkte
                    If Not bWebAkte Then retch = 0
                ElseIf (retch And DocumentChannel.ELetterDecrypted) = DocumentChannel.ELetterDecrypted Then
                    ' eEB
                    retch = DocumentChannel.ELetterDecrypted
                ElseIf (retch And DocumentChannel.ELetter) = DocumentChannel.ELetter Then
                    ' Verschlüsselte eMail
                    retch = DocumentChannel.ELetter
                End If
            Else
                retch = 0
            End If
            channelFn = Nothing
        Catch ex As Exception
            If mXPTrace.RADebugFlag(XPtraceSysDebug.Fehlermeldungen) Then Me.mXPTrace.Monitor("EVersMandtn", ex.Message)
            MsgBox(ex.Message, , Helper.GetNameElektonischePost() & " - Fehler")
        End Try
        If Me.mXPTrace.RADebugFlag(XPtraceSysDebug.XPtrace_Kritische_Debugzustaende) Then Me.mXPTrace.Monitor("EVersMandtn", retch.ToString)
        Return retch
    End Function

    ''' <summary>
    ''' Reports Cancel to a caller that opened the form with ShowDialog.
    ''' </summary>
    Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
        MessageBox.Show("Ab geht die Post...")
        Me.Close()
    End Sub

    Private Sub txtAdresseAkte_TextChanged(sender As Object, e As EventArgs) Handles txtAdresseAkte.TextChanged

    End Sub
End Class
