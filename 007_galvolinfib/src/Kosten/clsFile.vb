' Reads and writes cost records kept in plain text files, where each record is a block of ten
' lines and each file holds one group of case numbers, and exposes them through IKostenDaten to a
' parent list. Fill picks file names from the filter and may trim each file by date. It then walks
' the lines ten at a time: a chain of *OK checks parses the lines into a base item and throws to
' reject it, after which a type-specific subclass is built, VAT is settled and the item is added
' to the parent. Save writes back only changed items, either replacing their ten lines at the
' offset held in the item ID or appending new blocks, and logs the old and new lines. The filter
' stored by Fill is later read by isLocked and FastReader.
Option Explicit On
Option Strict On
Imports galvolin
Imports galvolin.common.ramain
Imports galvolin.common.logging
Imports System.Globalization
Imports System.Windows.Forms
Imports System.Collections.Generic

Namespace Kosten

    ''' <summary>
    ''' Holds no item list of its own: every record it reads or creates goes into the parent
    ''' clsKostenDaten given to the constructor. Sorting, listing and the case-detail check are also
    ''' delegated back to that parent.
    ''' </summary>
    <Serializable()> _
    Friend Class clsFile
        Implements IKostenDaten

        ''' <summary>
        ''' Filter of the last Fill, or a default one created by FastReader. isLocked and FastReader
        ''' read it, and it stays Nothing until one of those two has run.
        ''' </summary>
        Private m_CFilter As clsKostenFilter

        Private m_lstKostenarten As List(Of clsKostenArt)
        ''' <summary>
        ''' Cache of hourly-rate keys and amounts. GetHonorarBetrag loads it on first use and it is
        ''' kept for the object's lifetime, so later edits to the rate file are not seen by this
        ''' instance.
        ''' </summary>
        Private m_lstZeithonorare As List(Of strucStundensatz)

        ''' <summary>
        ''' Target collection for everything Fill reads and source of everything Save writes; it is
        ''' taken ByRef but only stored.
        ''' </summary>
        Private m_Parent As clsKostenDaten

        Private m_bReadOnly As Boolean
        Private m_barchiviert As Boolean

        ''' <summary>
        ''' When set, Fill keeps telephone amounts as read instead of converting them from gross to
        ''' net.
        ''' </summary>
        Private m_Konvertierung As Boolean

        ''' <summary>
        ''' Creates a blank item bound to this reader and appends it to the parent. If the parent's
        ''' Add throws, the half-added entry is cancelled by its index, and the new item is still
        ''' returned to the caller.
        ''' </summary>
        Protected Function AddNewCore() As Object Implements IKostenDaten.AddNewCore

            Dim Added As New clsKostenItem(Me)

            Try
                m_Parent.Add(Added)
            Catch ex As Exception
                m_Parent.CancelNew(m_Parent.IndexOf(Added))
            End Try
            Return Added
        End Function

        ''' <summary>
        ''' Progress carries a percentage and Status a text line; in the shown code only Fill raises
        ''' them.
        ''' </summary>
        Public Event Progress(ByVal lProgress As Integer) Implements IKostenDaten.Progress
        Public Event Status(ByVal sMessage As String) Implements IKostenDaten.Status

        ''' <summary>
        ''' Nearly every member (Fill, Save, Sort, ListItems, AktenDetailsOK) goes through the
        ''' parent, so an instance built with Nothing fails on first use.
        ''' </summary>
        Public Sub New(ByRef Parent As clsKostenDaten)
            m_Parent = Parent
        End Sub

        Private Property [ReadOnly]() As Boolean Implements IKostenDaten.bReadOnly
            Get
                Return m_bReadOnly
            End Get
            Set(ByVal value As Boolean)
                m_bReadOnly = value
            End Set
        End Property

        Public WriteOnly Property archiviert() As Boolean Implements IKostenDaten.archiviert
            Set(ByVal value As Boolean)
                m_barchiviert = value
            End Set
        End Property

        Public WriteOnly Property konvertierung() As Boolean Implements IKostenDaten.konvertierung
            Set(ByVal value As Boolean)
                m_Konvertierung = value
            End Set
        End Property

        ''' <summary>
        ''' Anzeigeliste anhand der übergebenen Filterkriterien Füllen
        ''' </summary>
        Private Function Fill(ByRef CFilter As clsKostenFilter) As Integer Implements IKostenDaten.Fill
            Dim sLine As String = String.Empty
            Try
                ' Kept so that isLocked and FastReader can use it after this call returns.
                m_CFilter = CFilter
                Dim sFiles As List(Of String) = GetFileNames(CFilter)
                For Each sFile As String In sFiles
                    Dim iLastID As Integer = 0
                    ' iLastID receives the line index at which FastPreFilter cut the file. Adding
                    ' the loop index to it turns each record's position back into its line offset
                    ' in the whole file, and Save uses that offset, stored as the item ID, to find
                    ' the record again.
                    Dim sLines() As String = FastPreFilter(ReadFile(sFile), CFilter, iLastID)
                    RaiseEvent Status(sFile & " wird gelesen ...")
                    Try
                        'Abbruch, wenn nach Akte gefiltert wird, aber nach Pre-Filter nicht vorhanden
                        Dim sAkteVon As String = CFilter.sAkteNr.von
                        ' Cheap whole-file rejection: if no line contains the requested case
                        ' number as a substring, the file cannot yield a match and its record loop
                        ' is skipped. Any exception raised here is ignored and the file is read
                        ' normally.
                        If sAkteVon.Length > 0 Then
                            If (sLines.Where(Function(sl) sl.Contains(sAkteVon)).FirstOrDefault Is Nothing) Then
                                Continue For
                            End If
                        End If
                    Catch ex As Exception

                    End Try

                    RaiseEvent Progress(0)

                    ' A record spans lines i to i+9: case number, date with optional invoice
                    ' number, cost-type key, remark, a type-specific value, SB|DZ, two more
                    ' type-specific values, the amount and a group or notary line. Accepted or
                    ' filtered records add 9 here and 1 from Step, so the next record starts at
                    ' i+10. A MatchFailed adds only the Step, which moves the window one line to
                    ' resynchronise on the next valid case-number line.
                    For i As Integer = 0 To sLines.Length - 1 Step 1
                        Try
                            ' sLine holds only the name of the current step, not file content. The
                            ' generic handler shows it and also uses it to detect a failure inside
                            ' BetragOK.
                            sLine = "New Item"
                            ' State starts as keStateSaved so the checks below can OR further
                            ' flags into it; the Saved flag itself is stripped again once parsing
                            ' has succeeded.
                            Dim Item As IKostenItem = New clsKostenItem(Me) With {.ID = (iLastID + i).ToString, .State = eKostenState.keStateSaved}
                            sLine = "New Item (2)"
                            'Akte und Abrechenbarkeit
                            sLine = "AkteOK"
                            ' Each check parses its line into Item and throws
                            ' ArgumentOutOfRangeException when the record fails the filter; the
                            ' handler below turns that into a skip of the whole record. The order
                            ' matters because StateOK reads the billable flag that AkteOK sets.
                            AkteOK(sLines(i + 0), Item, CFilter)
                            sLine = "DatumOK"
                            DatumOK(sLines(i + 1), Item, CFilter)
                            sLine = "KostenartOK"
                            KostenartOK(sLines(i + 2), Item, CFilter)
                            sLine = "BemerkungOK"
                            BemerkungOK(sLines(i + 3), Item, CFilter)
                            sLine = "SbDzOK"
                            SbDzOK(sLines(i + 5), Item, CFilter)
                            sLine = "BetragOK"
                            ' Nothing is passed because BetragOK does no filtering.
                            BetragOK(sLines(i + 8), Item, Nothing)
                            sLine = "AktenDetailsOK"
                            AktenDetailsOK(Item, CFilter)
                            sLine = "StateOK"
                            StateOK(Item, CFilter)

                            'statische Zustände entfernen
                            Item.State = CType(Item.State And Not (eKostenState.keStateSaved), eKostenState)

                            'Rechnungsnummer
                            If Not String.IsNullOrEmpty(CFilter.Rechnungsnummer) AndAlso Item.RgNr <> CFilter.Rechnungsnummer Then
                                ' A record that does not carry the requested invoice number is
                                ' rejected in the same way as a filter mismatch.
                                Throw New ArgumentOutOfRangeException("RgNr")
                            End If

                            ' Kinds that need extra fields are turned into a subclass. Field 4
                            ' means a rate key, a per-kilometre rate or a VAT rate depending on
                            ' the kind.
                            Select Case Item.Type
                                Case eKostenArt.dtZeithonorar
                                    sLine = "StundensatzOK"
                                    StundensatzOK(sLines(i + 4), Item, CFilter)

                                    sLine = "New Zeithonorar"
                                    Dim NewItem As New Zeithonorar(Me)
                                    Item.CopyTo(NewItem)
                                    NewItem.HonorarSchluessel = sLines(i + 4)
                                    ' When RADat(696) contains "R", keys of one character or more
                                    ' than two are translated through the Mapping section of
                                    ' ZHonorar.map, with the key itself as fallback; two-character
                                    ' keys are kept as read.
                                    If RAMain.RADat(696).Contains("R") Then
                                        If NewItem.HonorarSchluessel.Length = 1 OrElse NewItem.HonorarSchluessel.Length > 2 Then
                                            NewItem.HonorarSchluessel = RAMain.RAGetProfile("Mapping", NewItem.HonorarSchluessel, NewItem.HonorarSchluessel, RAMain.RAGetPoolOrDatFileName("ZHonorar.map", "Standard"))
                                        End If
                                    End If

                                    sLine = "GetHonorarBetrag"
                                    NewItem.HonorarBetrag = GetHonorarBetrag(NewItem.HonorarSchluessel)
                                    ' Minutes come from fields 6 and 7 through the item's own
                                    ' Parse.
                                    NewItem.Minuten = NewItem.Parse(sLines(i + 6), sLines(i + 7))
                                    ' Rounds up to the next multiple of iRundungsMinuten. With 15
                                    ' and 37 minutes, 37 Mod 15 = 7, so 8 is added and the item
                                    ' gets 45; an exact multiple or a rounding of 0 leaves the
                                    ' value unchanged.
                                    If CFilter.iRundungsMinuten > 0 AndAlso NewItem.Minuten Mod CFilter.iRundungsMinuten > 0 Then
                                        NewItem.Minuten += (CFilter.iRundungsMinuten - (NewItem.Minuten Mod CFilter.iRundungsMinuten))
                                    End If
                                    NewItem.Abrechenbar = CType(((Item.State And eKostenState.keStateBillable) = eKostenState.keStateBillable), Boolean)
                                    sLine = "Add(ZH)"
                                    m_Parent.Add(NewItem)
                                Case eKostenArt.dtReise
                                    sLine = "New Reisekosten"
                                    Dim NewItem As New Reisekosten(Me)
                                    Item.CopyTo(NewItem)
                                    ' The first CopyTo is needed so NewItem.SubType can be tested.
                                    ' For postage, field 4 is a VAT rate; the leading "0" turns an
                                    ' empty field into zero, and dots become commas so a dotted
                                    ' value parses under a comma-decimal culture.
                                    If NewItem.SubType = eKostenUnterart.dtsPorto Then
                                        Item.MwStSatz = Single.Parse(String.Concat("0", sLines(i + 4).Replace(".", ",")))
                                    End If

                                    ' Copies again so that a VAT rate just set on Item reaches
                                    ' NewItem. For subtypes other than postage, field 4 is the
                                    ' per-kilometre rate instead.
                                    Item.CopyTo(NewItem)
                                    If NewItem.SubType <> eKostenUnterart.dtsPorto Then
                                        NewItem.KMSatz = Decimal.Parse(String.Concat("0", sLines(i + 4).Replace(".", ",")))
                                    End If

                                    NewItem.Kilometer = Single.Parse(String.Concat("0", sLines(i + 6)))
                                    NewItem.Anteil = sLines(i + 7)
                                    sLine = "Add(RK)"
                                    m_Parent.Add(NewItem)
                                Case eKostenArt.dtKopie
                                    sLine = "New Kopien"
                                    Dim NewItem As New Kopien(Me)
                                    Item.CopyTo(NewItem)
                                    If ConvertTo850(sLines(i + 8)).EndsWith(Chr(238).ToString) Or sLines(i + 8).EndsWith(Chr(238).ToString) Then
                                        NewItem.KopieBetrag = Item.Betrag
                                    Else
                                        NewItem.Anzahl = Integer.Parse(sLines(i + 8))
                                        If sLines(i + 7).Contains("|") Then
                                            NewItem.AnzahlFarbe = Integer.Parse(sLines(i + 7).Split("|"c)(1))
                                        End If
                                    End If
                                    NewItem.GroupName = sLines(i + 9)
                                    sLine = "Add(FK)"
                                    m_Parent.Add(NewItem)

                                Case eKostenArt.dtHebegebuehr
                                    sLine = "New Hebegebuehr"
                                    Dim NewItem As New Hebegebuehr(Me)
                                    ' For this kind field 4 is the VAT rate, set before CopyTo so
                                    ' it is carried over, and field 3 holds the business value
                                    ' instead of a remark.
                                    Item.MwStSatz = Single.Parse(String.Concat("0", sLines(i + 4).Replace(".", ",")))
                                    Item.CopyTo(NewItem)
                                    NewItem.Geschaeftswert = Decimal.Parse(String.Concat("0", sLines(i + 3).Replace(".", ",")))
                                    NewItem.Notariat = sLines(i + 9)
                                    sLine = "Add(HG)"
                                    m_Parent.Add(NewItem)

                                Case eKostenArt.dtHonorarauslagen
                                    Item.MwStSatz = Single.Parse(String.Concat("0", sLines(i + 4).Replace(".", ",")))
                                    sLine = "Add(HA)"
                                    ' Stays a base item; only the VAT rate from field 4 is added.
                                    m_Parent.Add(Item)

                                Case Else
                                    sLine = "Add"
                                    m_Parent.Add(Item)
                            End Select

                            ' Works on the entry just added to the parent, which is the subclass
                            ' instance where one was built rather than Item.
                            With m_Parent.Item(m_Parent.Count - 1)
                                sLine = "MwStSatz"
                                ' A zero rate is filled from MwST_fuer_Datum for the item's date
                                ' and divided by 100, except for Honorarauslagen, which keeps
                                ' zero. A rate above 1 is read as a percentage, so 19 becomes
                                ' 0.19.
                                If .MwStSatz = 0 Then
                                    Select Case CType(Item, clsKostenItem).Type
                                        Case eKostenArt.dtHonorarauslagen

                                        Case Else
                                            .MwStSatz = MwST_fuer_Datum(Item.Datum) / 100
                                    End Select
                                ElseIf .MwStSatz > 1 Then
                                    .MwStSatz = .MwStSatz / 100
                                End If
                            End With
                            With CType(m_Parent.Item(m_Parent.Count - 1), clsKostenItem)
                                sLine = "Betrag"
                                ' VAT is computed through Single and rounded to cents with
                                ' banker's rounding: Betrag 10.00 at 0.19 gives 1.90 and a gross
                                ' amount of 11.90.
                                .MwStBetrag = CDec(Math.Round(System.Convert.ToSingle(.Betrag) * .MwStSatz, 2, MidpointRounding.ToEven))
                                .BruttoBetrag = Math.Round(.Betrag + .MwStBetrag, 2, MidpointRounding.ToEven)
                                ' Unless RADat(141) contains "L" or a conversion is running,
                                ' telephone amounts are read as gross and reduced to net, for
                                ' example 11.90 / 1.19 = 10.00. MwStBetrag and BruttoBetrag keep
                                ' the values computed above.
                                If Item.Type = eKostenArt.dtTelefon And RAMain.RADat(141).Contains("L") = False And m_Konvertierung = False Then
                                    .Betrag = CDec(Math.Round(System.Convert.ToSingle(.Betrag) / (1 + .MwStSatz), 2, MidpointRounding.ToEven))
                                End If
                            End With
                            i += 9
                        Catch ex As ArgumentOutOfRangeException
                            i += 9
                        Catch ex As Exception
                            ' MatchFailed is silent and advances by one line only, through the
                            ' loop's Step.
                            If Not ex.Message.Equals("MatchFailed") Then
                                ' Handles an amount line that also carries the next record's case
                                ' number after the Chr(238) marker, such as
                                ' "12.50<marker>[123/19]". The array grows by two and the rest
                                ' shifts down; line i+8 keeps the amount up to and including the
                                ' marker, i+9 becomes an empty group line, and i+10 gets the
                                ' split-off case number. i -= 1 cancels the Step so the same
                                ' record is parsed again.
                                If sLine.Equals("BetragOK") AndAlso ConvertTo850(sLines(i + 8)).Contains(String.Concat(Chr(238), "[")) Then
                                    Array.Resize(sLines, sLines.Length + 2)
                                    For j As Integer = sLines.Length - 1 To i + 10 Step -1
                                        sLines(j) = sLines(j - 2)
                                    Next
                                    sLines(i + 10) = sLines(i + 8).Substring(ConvertTo850(sLines(i + 8)).IndexOf(Chr(238)) + 1)
                                    sLines(i + 9) = ""
                                    sLines(i + 8) = sLines(i + 8).Substring(0, ConvertTo850(sLines(i + 8)).IndexOf(Chr(238)) + 1)

                                    i -= 1
                                Else
                                    ' Any other error is shown together with the name of the
                                    ' failed step, and the record is skipped.
                                    MessageBox.Show(String.Concat(ex.ToString, ControlChars.CrLf _
                                                                  , "Funktion: ", sLine), "Kosten einlesen", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    i += 9
                                End If

                            End If
                        End Try

                        ' Reports the share of lines consumed: i = 50 of 200 lines gives 25.
                        RaiseEvent Progress(CInt(((i * 100) / sLines.Length)))

                    Next
                    RaiseEvent Status(sFile & " wird gelesen ... - OK")

                Next

                ' Sorting happens once, after all files, using sort type 0 of the parent.
                Sort(0)

                RaiseEvent Progress(0)
                RaiseEvent Status("Daten wurden erfolgreich gelesen.")

            Catch ex As Exception
                ' A failure outside the per-record handler stops reading the remaining files.
                ' Items already added stay in the parent, and 0 is returned in every case.
                MessageBox.Show(ex.ToString, "Fill (2)", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
            Return 0
        End Function

        ''' <summary>
        ''' Writes every item flagged keStateChanged back to its file and returns how many were
        ''' written; items without that flag are left alone.
        ''' </summary>
        Private Function Save() As Integer Implements IKostenDaten.Save
            Dim sSatz(9) As String
            Dim sSatzLogOld(9) As String
            Dim sKosten As String = String.Empty
            Dim changeCounter As Integer = 0

            For Each KS As IKostenItem In m_Parent
                If (KS.State And eKostenState.keStateChanged) = eKostenState.keStateChanged Then
                    ' With bLizenzZHII set, hourly-fee items go to SaveToZHII instead of the text
                    ' files, and its return value is added to the count.
                    If bLizenzZHII AndAlso TypeOf KS Is Zeithonorar Then
                        changeCounter += SaveToZHII(CType(KS, Zeithonorar))
                    Else
                        Array.Clear(sSatz, 0, 9)
                        Array.Clear(sSatzLogOld, 0, 9)
                        ' Convert fills the ten lines of sSatz. A deleted item yields ten empty
                        ' lines, so the record's slot, and with it every later record's line
                        ' offset, stays in place.
                        If Convert(KS, sSatz) Then
                            'even if the item is not in the stream, the filename can be generated by akte
                            Dim sPool As String = CType(KS, clsKostenItem).Poolname
                            If Not String.IsNullOrEmpty(sPool) Then
                                sKosten = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath)
                                If sPool.ToLower.Equals("hauptpool") Then
                                    sKosten &= System.IO.Path.Combine("Zeit", getFilenameFromAkte(KS.Akte))
                                Else
                                    sKosten &= System.IO.Path.Combine(sPool & "\Zeit", getFilenameFromAkte(KS.Akte))
                                End If
                            Else
                                sKosten = System.IO.Path.Combine(RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) & "Zeit", getFilenameFromAkte(KS.Akte))
                            End If
                            If (KS.State And eKostenState.keStateSaved) = eKostenState.keStateSaved Then
                                Dim aContent As String() = ReadFile(sKosten)

                                For i = 0 To 9
                                    sSatzLogOld(i) = aContent(Integer.Parse("0" & KS.ID) + i)
                                    aContent(Integer.Parse("0" & KS.ID) + i) = sSatz(i)
                                Next
                                ' WriteFile appends, so the old file must be deleted first;
                                ' otherwise the whole content would be added after itself.
                                If IO.File.Exists(sKosten) Then
                                    IO.File.Delete(sKosten)                         ' altes File Löschen
                                End If

                                WriteFile(sKosten, aContent)                        ' neues mit geändertem Satz anlegen

                            Else
                                'Kostensatz als neu (an)sehen und an das bestehende Kostenfile anhängen
                                WriteFile(sKosten, sSatz)
                            End If
                            ' Logs old and new lines. For an appended record the old lines are the
                            ' cleared array.
                            Dim kil As New clsKostenItemLogger(sSatzLogOld, sSatz)
                            kil.writeLogEntry()
                            changeCounter += 1
                        End If
                    End If

                End If
            Next
            Return changeCounter
        End Function

        ''' <summary>
        ''' Liste der zu filternden Dateien
        ''' </summary>
        Private Function GetFileNames(ByRef CFilter As clsKostenFilter) As List(Of String)

            ' Only PoolPath\Zeit and its Archiv subfolder are searched, not the pool-specific
            ' DatPath folders that Save may also write to.
            Dim sPath As String = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) & "Zeit"
            Dim sKostenFiles As New List(Of String)
            If CFilter.bNurArchivierte = False Then
                ' The pattern selects names made of T and up to two more characters, which leaves
                ' out T100; that file is added separately below when non-case records are wanted.
                ' With bNurArchivierte the list starts empty, so only archive files can follow.
                sKostenFiles = IO.Directory.GetFiles(sPath, "T??").ToList
            End If
            If CFilter.bAbgelegteAkten = True Then
                If IO.Directory.Exists(sPath & "\Archiv") Then
                    sKostenFiles.AddRange(IO.Directory.GetFiles(sPath & "\Archiv", "T??").ToList)
                End If
            End If
            If CFilter.bNichtAktenBezogene = True Then
                If IO.File.Exists(sPath & "\T100") Then
                    sKostenFiles.Add(sPath & "\T100")
                End If
            End If
            ' When a single case number is requested, only its file is kept. The part before "/"
            ' modulo 100 gives the two-digit suffix, so "1234/19" keeps files ending in T34 and
            ' drops T100.
            If (CFilter.sAkteNr.von = CFilter.sAkteNr.bis Or CFilter.sAkteNr.bis.Length = 0) And CFilter.sAkteNr.von.Contains("/") Then
                Dim sAkte As String = CFilter.sAkteNr.von.Substring(0, CFilter.sAkteNr.von.IndexOf("/"))

                Dim filteredSFiles = New List(Of String)
                For Each sFile As String In sKostenFiles
                    If sFile.ToUpper.EndsWith("T" & Format(Integer.Parse(sAkte) Mod 100, "00")) Then
                        filteredSFiles.Add(sFile)
                    End If
                Next
                Return filteredSFiles

            End If

            Return sKostenFiles

        End Function

        ''' <summary>
        ''' Maps a case number to its file name by the same rule as GetFileNames: "507/20" gives
        ''' T07. An empty case number gives T100 only when RADat(52) contains "M"; otherwise the
        ''' missing "/" makes Substring throw.
        ''' </summary>
        Private Function getFilenameFromAkte(Akte As String) As String
            Dim filename As String = String.Empty
            If Akte.Length = 0 And RARuntime.Instance.RADat(52).Contains("M") Then
                filename = "T100"
            Else
                Dim sAkte As String = Akte.Substring(0, Akte.IndexOf("/"))
                filename = "T" & Format(Integer.Parse(sAkte) Mod 100, "00")
            End If

            Return filename
        End Function

        ''' <summary>
        ''' Prüfen nach Datum um Filelese möglichst klein zu halten, wenn von und bis gleich sind
        ''' </summary>
        Private Function FastPreFilter(sLines() As String, ByVal filter As clsKostenFilter, ByRef iStartIndex As Integer) As String()
            ' Acts only when the date range is a single day. It finds the first line equal to that
            ' date as dd.MM.yy and returns the lines from one line earlier (that record's
            ' case-number line) to the end, reporting the start through iStartIndex; later records
            ' are still checked by DatumOK. If no such line exists the result is empty, so the
            ' file yields nothing. A range of several days returns the input unchanged and leaves
            ' iStartIndex untouched.
            Dim lines As String() = sLines

            If filter.dtDatum.von.Equals(filter.dtDatum.bis) Then

                Dim filteredLines() As String = New String() {}
                Dim index As Integer = Array.IndexOf(lines, filter.dtDatum.von.ToString("dd.MM.yy"))
                If index > -1 Then
                    index -= 1
                    iStartIndex = index
                    Array.Resize(filteredLines, lines.Count - index)
                    For i = index To lines.Count - 1
                        filteredLines(i - index) = lines(i)
                    Next
                End If

                Return filteredLines
            End If
            Return sLines
        End Function

        Private Function ReadFile(ByVal sFile As String) As String()
            Dim sContent As String = String.Empty
            Dim strLine() As String = {vbCrLf}

            Try
                ' The files are read in code page 850 and split on CR LF only. On a read error the
                ' message is shown and the result is a single empty string, which yields no
                ' records in Fill.
                Dim strmReader As New System.IO.StreamReader(sFile, System.Text.Encoding.GetEncoding(850))
                sContent = strmReader.ReadToEnd
                strmReader.Close()
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try

            Return sContent.Split(strLine, StringSplitOptions.None)
        End Function

        ''' <summary>
        ''' Appends the given lines in code page 850, each ended with CR LF; FileMode.Append creates
        ''' the file when it does not exist. The result is always True.
        ''' </summary>
        Private Function WriteFile(ByVal sFile As String, ByVal sKostensatz() As String) As Boolean
            Dim fmFile As New System.IO.FileStream(sFile, IO.FileMode.Append, IO.FileAccess.Write)
            Using writer As New System.IO.StreamWriter(fmFile, System.Text.Encoding.GetEncoding(850))
                For Each sLine As String In sKostensatz
                    writer.WriteLine(sLine)
                Next
            End Using
            fmFile.Close()

            Return True
        End Function

        'Akte und Abrechenbarkeit
        Private Function AkteOK(ByVal sLine As String, ByRef Item As IKostenItem, ByRef Filter As clsKostenFilter) As Boolean
            'sLine = "[1234/19-1]*" -> abrechenbar
            'sLine = "[(1234/19-2)]" -> nicht abrechenbar
            sLine = sLine.Replace("*", "")
            ' The pattern is anchored only at the start, and Substring drops the first and last
            ' character, so the closing bracket must end the line once the billable asterisk is
            ' removed: "[1234/19-1]*" gives Akte "1234/19-1" and sets the billable flag.
            If Text.RegularExpressions.Regex.IsMatch(sLine, "^\[[0-9]+/[0-9]{2}(\-[0-9]{1,2})?\]") Then
                Item.Akte = sLine.Substring(1, sLine.Length - 2)
                Item.State = Item.State Or eKostenState.keStateBillable
            ElseIf Text.RegularExpressions.Regex.IsMatch(sLine, "^\[\([0-9]+/[0-9]{2}(\-[0-9]{1,2})?\)\]") Then
                ' Parenthesised form: two characters are dropped on each side and the billable
                ' flag is cleared.
                Item.Akte = sLine.Substring(2, sLine.Length - 4)
                Item.State = Item.State And Not eKostenState.keStateBillable
            ElseIf Filter.bNichtAktenBezogene = True And Text.RegularExpressions.Regex.IsMatch(sLine, "^\[\]") Then
                'Nicht Aktenbezogene Kostensätze
                Item.Akte = String.Empty
                ' An empty pair "[]" is accepted only when the filter asks for non-case records;
                ' it returns before any of the case-number filtering below.
                Item.State = Item.State Or eKostenState.keStateBillable
                Return True
            Else
                ' Any other first line means the window is not at a record start, and Fill answers
                ' this by moving one line on.
                Throw New Exception("MatchFailed")
            End If

            'via Aktennummer gefiltert
            If Filter IsNot Nothing AndAlso (Item.Akte <> Filter.sAkteNr.von) Then
                ' The case number must equal the filter's lower-bound string; otherwise
                ' MatchFailed is raised, which Fill handles like an unrecognised line rather than
                ' a filtered record.
                Throw New Exception("MatchFailed")
            End If
            ' Without a filter every recognised case number passes. With a filter, a record passes
            ' when no lower bound is set or when its AktenValue lies within iAktenValue von..bis
            ' inclusive; anything else is a filter rejection.
            If Filter Is Nothing Then
                Return True
            ElseIf Item.Akte.Length > 0 Then
                If Filter.sAkteNr.von.Length = 0 Then
                    Return True
                ElseIf (Item.AktenValue >= Filter.iAktenValue.von) And (Item.AktenValue <= Filter.iAktenValue.bis) Then
                    Return True
                End If
            End If
            Throw New ArgumentOutOfRangeException("Akte")
        End Function

        'Datum und nach Abrechnungsnummer
        Private Function DatumOK(ByVal sLine As String, ByRef Item As IKostenItem, ByRef Filter As clsKostenFilter) As Boolean
            Dim cSeperator As Char = "|"c

            Try
                ' The line is either "date" or "date|invoice". A non-blank invoice part is stored
                ' as RgNr and marks the item as billed.
                If sLine.Contains(cSeperator) Then
                    Dim sDat() As String = sLine.Split(cSeperator)
                    Item.Datum = Date.Parse(sDat(0))
                    If sDat(1).Trim.Length > 0 Then
                        Item.RgNr = sDat(1)
                        Item.State = Item.State Or eKostenState.keStateBilled
                    End If
                Else
                    Item.Datum = Date.Parse(sLine)
                End If
            Catch ex As Exception
                ' A bad date is rethrown as a plain Exception that includes the checked value. In
                ' Fill that is neither MatchFailed nor an ArgumentOutOfRangeException, so it shows
                ' a message box and the record is skipped.
                Throw New Exception("Datum fehlerhaft" & Environment.NewLine _
                    & ex.Message & Environment.NewLine _
                    & "geprüfter Wert: " & sLine)
            End Try

            If Filter Is Nothing Then
                Return True
            ElseIf Item.Datum >= Filter.dtDatum.von And Item.Datum <= Filter.dtDatum.bis Then
                Select Case Filter.eAbgerechnete
                    Case CheckState.Checked
                        If Not String.IsNullOrEmpty(Item.RgNr) Then Return True
                    Case CheckState.Indeterminate
                        Return True
                    Case CheckState.Unchecked
                        If String.IsNullOrEmpty(Item.RgNr) Then Return True
                End Select
            End If
            Throw New ArgumentOutOfRangeException("Datum")
        End Function

        'Kostenart und nach Kostenart
        Private Function KostenartOK(ByVal sLine As String, ByRef Item As IKostenItem, ByRef Filter As clsKostenFilter) As Boolean
            ' Setting TypeKey is what fills Type and SubType; a key that yields no positive Type
            ' is always rejected.
            Item.TypeKey = sLine
            If Item.Type > 0 Then
                If Filter Is Nothing Then
                    Return True
                ElseIf Filter.eKostenart = eKostenArt.dtAlle Then
                    Return True
                ElseIf (Filter.eKostenart And Item.Type) = Item.Type Then
                    If Filter.eKostenUnterart = 0 OrElse Item.SubType = 0 Then
                        Return True
                    ElseIf Filter.eKostenUnterart > 0 Then
                        If (Filter.eKostenUnterart And Item.SubType) = Item.SubType Then
                            Return True
                        End If
                    End If
                End If
            End If
            Throw New ArgumentOutOfRangeException("Kostenart")
        End Function

        'Bemerkung und nach Bemerkung
        Private Function BemerkungOK(ByVal sLine As String, ByRef Item As IKostenItem, ByRef Filter As clsKostenFilter) As Boolean
            ' An embedded <Berechnung>…</Berechnung> section is moved into Berechnung and cut from
            ' the text: "Fahrt<Berechnung>2*30</Berechnung>" gives Berechnung "2*30" and Text
            ' "Fahrt". Without both tags, IndexOf returns -1 for each and nothing is cut.
            If sLine.IndexOf("<Berechnung>") < sLine.IndexOf("</Berechnung>") Then
                Item.Berechnung = sLine.Substring(sLine.IndexOf("<Berechnung>") + ("<Berechnung>".Length), sLine.IndexOf("</Berechnung>") - (sLine.IndexOf("<Berechnung>") + ("<Berechnung>".Length)))
                sLine = sLine.Remove(sLine.IndexOf("<Berechnung>"), sLine.IndexOf("</Berechnung>") + ("</Berechnung>".Length) - sLine.IndexOf("<Berechnung>"))
            End If
            ' The file stores line breaks as "|"; Convert writes them back that way for remarks of
            ' the fee, outlay and telephone kinds.
            Item.Text = sLine.Replace("|", Environment.NewLine)
            If Filter Is Nothing Then Return True
            Dim sText As String = Item.Text
            ' A missing list means there is no remark filter; otherwise the text must equal one
            ' entry exactly.
            If Filter.lstBemerkung Is Nothing Then Return True
            If Filter.lstBemerkung.Exists(Function(x As String) x = sText) Then Return True
            Throw New ArgumentOutOfRangeException("Bemerkung")
        End Function

        Private Function SbDzOK(ByVal sLine As String, ByRef Item As IKostenItem, ByRef Filter As clsKostenFilter) As Boolean
            Dim cSeperator As Char = "|"c
            ' The line is "SB" or "SB|DZ"; without the separator DZ stays unset.
            If sLine.Contains(cSeperator) Then
                Dim sDat() As String = sLine.Split(cSeperator)
                Item.SB = sDat(0)
                Item.DZ = sDat(1)
            Else
                Item.SB = sLine
            End If

            ' Looks up the display name in colSachbearbeiter: the first entry whose
            ' AktenSachbearbeiter equals SB supplies its Key, and no match leaves the name unset.
            For Each sb As galvolin.stm.Sachbearbeiter.clsSachbearbeiter In colSachbearbeiter
                If sb.AktenSachbearbeiter = Item.SB Then
                    CType(Item, clsKostenItem).SachbearbeiterName = sb.Key
                    Exit For
                End If
            Next

            If Filter Is Nothing Then Return True
            Dim sSB As String = Item.SB
            ' Filters by exact SB match only; DZ is not compared.
            If Filter.lstSB Is Nothing Then Return True
            If Filter.lstSB.Exists(Function(x As String) x = sSB) Then Return True
            Throw New ArgumentOutOfRangeException("SBDZ")
        End Function

        'Betrag
        Private Function BetragOK(ByVal sLine As String, ByRef Item As IKostenItem, ByRef Filter As clsKostenFilter) As Boolean
            Dim sTeuerung As Char = Chr(238)

            If sLine.Length > 0 Then
                ' A trailing Chr(238) marker, as written by FormatValue, is removed and sets
                ' Waehrung to wgEUR. The rest is parsed with de-DE after turning dots into commas,
                ' so "12.50" becomes 12.5. An empty line leaves Betrag unchanged.
                If ConvertTo850(sLine).EndsWith(sTeuerung.ToString) Or sLine.EndsWith(sTeuerung.ToString) Then
                    sLine = sLine.Substring(0, sLine.Length - 1)
                    Item.Waehrung = eWaehrung.wgEUR
                End If
                Item.Betrag = Decimal.Parse(sLine.Replace(".", ","), CultureInfo.CreateSpecificCulture("de-DE"))
            End If
            Return True
        End Function

        'Status und nur noch zum Abrechnen
        Private Function StateOK(ByRef Item As IKostenItem, ByRef Filter As clsKostenFilter) As Boolean
            ' Only hourly-fee items are checked: with eAbrechenbare Checked they must be billable,
            ' with Unchecked they must not be, and Indeterminate accepts both. Filter must not be
            ' Nothing here.
            If Item.Type = eKostenArt.dtZeithonorar Then
                If (Item.State And eKostenState.keStateBillable) = 0 And Filter.eAbrechenbare = CheckState.Checked Then
                    Throw New ArgumentOutOfRangeException("Status")
                ElseIf (Item.State And eKostenState.keStateBillable) = eKostenState.keStateBillable _
                    And Filter.eAbrechenbare = CheckState.Unchecked Then
                    Throw New ArgumentOutOfRangeException("Status")
                End If
            End If
            Return True
        End Function

        Private Function AktenDetailsOK(ByVal Item As IKostenItem, ByVal Filter As clsKostenFilter) As Boolean
            ' Delegates the case-detail check to the parent and turns a False result into a filter
            ' rejection.
            If Not m_Parent.AktenDetailsOK(Item, Filter) Then
                Throw New ArgumentOutOfRangeException("AktenDetails")
            End If
            Return True
        End Function

        Private Function StundensatzOK(ByVal sLine As String, ByRef Item As IKostenItem, ByRef Filter As clsKostenFilter) As Boolean
            ' Called only for hourly-fee items. Field 4 must equal one allowed key exactly, and a
            ' missing list allows every key.
            If Filter.lstStdSatz Is Nothing Then Return True
            If Filter.lstStdSatz.Exists(Function(x) x = sLine) Then Return True
            Throw New ArgumentOutOfRangeException("Stundensatz")
        End Function

        Private Function GetHonorarBetrag(ByVal sKey As String) As Double
            ' Find on a list of structures returns the default value when no key matches, so an
            ' unknown key yields an amount of 0 rather than an error.
            If m_lstZeithonorare Is Nothing Then m_lstZeithonorare = ListOfStundensaetze()
            Return m_lstZeithonorare.Find(Function(x As strucStundensatz) x.sSchluessel = sKey).dBetrag
        End Function


        Private Function ConvertTo850(ByVal Value As String) As String
            ' Encodes the text to code page 850 bytes and decodes those bytes with
            ' Encoding.Default. The Chr(238) tests compare both this reinterpretation and the raw
            ' string, so the marker is found either way.
            Return System.Text.Encoding.Default.GetString(System.Text.Encoding.GetEncoding(850).GetBytes(Value))
        End Function

        Private Function ListOfStundensaetze() As List(Of strucStundensatz) Implements IKostenDaten.ListOfStundensaetze
            Dim aFileContent() As String = Nothing
            Dim pos As Integer
            Dim lstZeithonorare As New List(Of strucStundensatz)
            Try
                Dim swReader As IO.StreamReader
                ' The source file and separator follow the same RADat(696) "R" switch as the key
                ' mapping in Fill: tab-separated honorarschluessel.msk when it contains "R",
                ' otherwise "="-separated ZHonorar.txt.
                If RAMain.RADat(696).Contains("R") Then
                    swReader = New System.IO.StreamReader(RARuntime.Instance.RAGetPoolOrDatFileName("honorarschluessel.msk", "Mas").ToString)
                Else
                    swReader = New System.IO.StreamReader(RARuntime.Instance.RAGetPoolOrDatFileName("ZHonorar.txt", "STANDARD").ToString)
                End If

                aFileContent = Split(swReader.ReadToEnd, vbCrLf)
                swReader.Close()


            Catch ex As Exception
                ' A read failure is reported and leaves aFileContent as Nothing, which gives an
                ' empty list.
                MessageBox.Show("Honorarschlüssel können nicht gelesen werden.", _
                    Process.GetCurrentProcess.MainWindowTitle, _
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try

            If Not aFileContent Is Nothing Then
                For pos = 0 To aFileContent.Length - 1
                    Dim lines() As String
                    If RAMain.RADat(696).Contains("R") Then
                        lines = Split(aFileContent(pos), Chr(9))
                    Else
                        lines = Split(aFileContent(pos), "=")
                    End If
                    ' Lines without a separator are skipped. The first field is the key and the
                    ' last is the amount, so "A=150" gives key "A" and "150", and any middle
                    ' fields are ignored.
                    If lines.Length > 1 Then
                        lstZeithonorare.Add(New strucStundensatz(lines(0), lines(lines.Length - 1)))
                    End If
                Next
            End If
            Return lstZeithonorare
        End Function

        Private Function ListOfKostenarten() As List(Of clsKostenArt) Implements IKostenDaten.ListOfKostenarten
            Return clsKostenArten.SingletonInstance
        End Function

        ''' <summary>
        ''' Parses one ten-line record starting at offset j without any filter and returns the
        ''' type-specific item. Unlike Fill, it applies no key mapping, minute rounding or VAT
        ''' defaulting, and the caller supplies the ID and the state.
        ''' </summary>
        Friend Function ConvertToItem(ByVal sLines() As String, ByVal ID As String, ByVal j As Integer, ByVal state As Integer) As IKostenItem
            Dim Item As IKostenItem = New clsKostenItem(Me)
            Try
                ' A first line of "~XXX~" yields an empty item with no ID or fields set.
                If sLines(j + 0) = "~XXX~" Then Return Item

                Item.ID = ID

                AkteOK(sLines(j + 0), Item, Nothing)
                DatumOK(sLines(j + 1), Item, Nothing)

                KostenartOK(sLines(j + 2), Item, Nothing)
                BemerkungOK(sLines(j + 3), Item, Nothing)
                SbDzOK(sLines(j + 5), Item, Nothing)

                BetragOK(sLines(j + 8), Item, Nothing)

                ' The supplied state replaces the billable and billed flags that AkteOK and
                ' DatumOK set, so Abrechenbar below follows the caller's state.
                Item.State = CType(state, eKostenState)

                Select Case Item.Type
                    Case eKostenArt.dtZeithonorar
                        Dim NewItem As New Zeithonorar(Me)
                        Item.CopyTo(NewItem)
                        NewItem.HonorarSchluessel = sLines(j + 4)
                        NewItem.HonorarBetrag = GetHonorarBetrag(NewItem.HonorarSchluessel)
                        NewItem.Minuten = NewItem.Parse(sLines(j + 6), sLines(j + 7))
                        NewItem.Abrechenbar = CType(((Item.State And eKostenState.keStateBillable) = eKostenState.keStateBillable), Boolean)
                        Return NewItem
                    Case eKostenArt.dtReise
                        Dim NewItem As New Reisekosten(Me)
                        Item.CopyTo(NewItem)
                        If NewItem.SubType = eKostenUnterart.dtsPorto Then
                            Item.MwStSatz = Single.Parse("0" & sLines(j + 4).Replace(".", ","))
                        End If

                        Item.CopyTo(NewItem)
                        If NewItem.SubType <> eKostenUnterart.dtsPorto Then
                            NewItem.KMSatz = Decimal.Parse("0" & sLines(j + 4).Replace(".", ","))
                        End If
                        NewItem.Kilometer = Single.Parse("0" & sLines(j + 6))
                        NewItem.Anteil = sLines(j + 7)
                        Return NewItem
                    Case eKostenArt.dtKopie
                        Dim NewItem As New Kopien(Me)
                        Item.CopyTo(NewItem)
                        NewItem.Anzahl = Integer.Parse(sLines(j + 8))
                        If sLines(j + 7).Contains("|") Then NewItem.AnzahlFarbe = Integer.Parse(sLines(j + 7).Split("|"c)(1))
                        NewItem.GroupName = sLines(j + 9)
                        Return NewItem
                    Case eKostenArt.dtHebegebuehr
                        Dim NewItem As New Hebegebuehr(Me)
                        Item.MwStSatz = Single.Parse("0" & sLines(j + 4).Replace(".", ","))
                        Item.CopyTo(NewItem)
                        NewItem.Geschaeftswert = Decimal.Parse("0" & sLines(j + 3).Replace(".", ","))
                        NewItem.Notariat = sLines(j + 9)
                        Return NewItem
                    Case eKostenArt.dtHonorarauslagen
                        ' Honorarauslagen and all other kinds fall through and return the base
                        ' item.
                        Item.MwStSatz = Single.Parse("0" & sLines(j + 4).Replace(".", ","))
                End Select
            Catch ex As Exception
                ' Errors are shown with their stack and inner exception, and the partly filled
                ' base item is still returned.
                Dim sStack As String = ""
                Dim sInner As String = ""
                If ex.StackTrace IsNot Nothing Then
                    sStack = ex.StackTrace
                End If
                If ex.InnerException IsNot Nothing Then
                    sInner = ex.InnerException.ToString
                End If
                MsgBox(ex.Message & vbCrLf & sStack & vbCrLf & sInner)
            End Try
            Return Item
        End Function

        Private Function Convert(ByVal Item As IKostenItem, ByRef sKostenSatz() As String) As Boolean
            ' dMwSt is the percentage from RADat(2) divided by 100, with an empty value read as 0.
            Dim bPorto As Boolean = True, dMwSt As Decimal = CType((Single.Parse("0" & RARuntime.Instance.RADat(2)) / 100), Decimal)

            With Item
                ' A deleted item is written as ten empty lines. This keeps its slot, so the
                ' offsets stored as IDs of later records in the same file stay valid.
                If (.State And eKostenState.keStateDeleted) = eKostenState.keStateDeleted Then
                    For Each Value As String In sKostenSatz
                        sKostenSatz(Array.IndexOf(sKostenSatz, Value)) = String.Empty
                    Next
                    Return True
                End If

                If .Type > 0 Then
                    With CType(Item, clsKostenItem)
                        If .Akte.Length > 0 Then
                            ' Non-billable items without an invoice number get the parenthesised
                            ' form. An item with an invoice number is always written in the
                            ' billable form, so AkteOK reads it back with the billable flag set.
                            If (.State And eKostenState.keStateBillable) = 0 And .RgNr.Length = 0 Then
                                sKostenSatz(0) = ("[(" & .Akte & ")]")
                            Else
                                sKostenSatz(0) = ("[" & .Akte & "]")
                            End If

                            ' The "/" in the format string is replaced by the current culture's
                            ' date separator.
                            sKostenSatz(1) = Item.Datum.ToString("dd/MM/yy")
                            ' The invoice part after "|" is written as a date if RgNr parses as
                            ' one; otherwise it is written as a seven-digit number, so "42"
                            ' becomes "0000042". An RgNr that is neither makes Integer.Parse
                            ' throw.
                            If .RgNr.Length > 0 Then
                                Dim dtRgNr As DateTime
                                If DateTime.TryParse(.RgNr, dtRgNr) Then
                                    '.RgNr als Datum zu erkennen
                                    sKostenSatz(1) &= ("|" & dtRgNr.ToString("dd/MM/yy"))
                                Else
                                    'sonst einfach als Nummer betrachten
                                    sKostenSatz(1) &= ("|" & Integer.Parse(.RgNr).ToString("0000000"))
                                End If
                            End If

                            ' All fields are reset first, so each kind below fills only the lines
                            ' it uses and the rest are written as empty lines.
                            sKostenSatz(2) = .TypeKey
                            sKostenSatz(3) = String.Empty
                            sKostenSatz(4) = String.Empty
                            sKostenSatz(5) = String.Concat(.SB, If(.DZ <> String.Empty, "|" & .DZ, String.Empty))
                            sKostenSatz(6) = String.Empty
                            sKostenSatz(7) = String.Empty
                            sKostenSatz(8) = String.Empty
                            sKostenSatz(9) = String.Empty
                            Select Case .Type
                                Case eKostenArt.dtReise
                                    Dim Item_Reise As Reisekosten = CType(Item, Reisekosten)
                                    ' Postage keeps its VAT rate as a percentage in field 4, so
                                    ' 0.19 becomes "19". Other travel costs store the
                                    ' per-kilometre rate there, with 0.3 becoming "0.30", plus
                                    ' kilometres in field 6. Decimal commas are turned into dots.
                                    If .SubType = eKostenUnterart.dtsPorto Then
                                        sKostenSatz(3) = .Text
                                        sKostenSatz(4) = (Item.MwStSatz * 100).ToString("G").Replace(CType(",", Char), CType(".", Char))
                                    Else
                                        sKostenSatz(3) = .Text
                                        sKostenSatz(4) = (Item_Reise.KMSatz).ToString("0.00##").Replace(CType(",", Char), CType(".", Char))
                                        sKostenSatz(6) = (Item_Reise.Kilometer).ToString
                                    End If
                                    sKostenSatz(7) = ((Item_Reise.AnteilZaehler & "/" & Item_Reise.AnteilNenner))

                                Case eKostenArt.dtKopie
                                    Dim Item_Kopie As Kopien = CType(Item, Kopien)
                                    sKostenSatz(3) = .Text
                                    ' Colour copies are stored apart from the rest: 12 copies of
                                    ' which 3 are colour give "9|3", which Fill reads back through
                                    ' the part after "|". A money amount, when set, takes the
                                    ' place of the count in field 8.
                                    sKostenSatz(7) = (Item_Kopie.Anzahl - Item_Kopie.AnzahlFarbe) & "|" & Item_Kopie.AnzahlFarbe
                                    If Item_Kopie.KopieBetrag > 0 Then
                                        sKostenSatz(8) = FormatValue(Item_Kopie.KopieBetrag, .Datum)
                                    Else
                                        sKostenSatz(8) = (Item_Kopie.Anzahl).ToString
                                    End If
                                    sKostenSatz(9) = String.Concat("<Group>", Item_Kopie.GroupName, "</Group>")

                                Case eKostenArt.dtHebegebuehr
                                    ' Geschaeftswert and Notariat are read from a new Hebegebuehr
                                    ' filled by CopyTo rather than from a cast of Item.
                                    Dim Item_Hebegebuehr As New Hebegebuehr(Me)
                                    Item.CopyTo(Item_Hebegebuehr)

                                    sKostenSatz(3) = (Item_Hebegebuehr.Geschaeftswert).ToString("0.00##").Replace(CType(",", Char), CType(".", Char))
                                    sKostenSatz(4) = (Item.MwStSatz * 100).ToString("G").Replace(CType(",", Char), CType(".", Char))
                                    sKostenSatz(9) = Item_Hebegebuehr.Notariat

                                Case eKostenArt.dtHonorarauslagen, eKostenArt.dtTelefon
                                    sKostenSatz(3) = .Text.Replace(Environment.NewLine, "|")
                                    sKostenSatz(4) = (.MwStSatz * 100).ToString("G").Replace(CType(",", Char), CType(".", Char))

                                Case eKostenArt.dtZeithonorar
                                    Dim Item_Zeithonorar As Zeithonorar = CType(Item, Zeithonorar)
                                    sKostenSatz(3) = .Text.Replace(Environment.NewLine, "|")
                                    sKostenSatz(4) = Item_Zeithonorar.HonorarSchluessel
                                    ' Time is written in the first available of three forms:
                                    ' decimal time units; a duration taken as the five characters
                                    ' from position 11 of the general date/time text; or start and
                                    ' end times in fields 6 and 7. With none of them set, both
                                    ' fields stay empty.
                                    If Item_Zeithonorar.ZeitEinheit > 0 Then
                                        sKostenSatz(6) = Item_Zeithonorar.ZeitEinheit.ToString("0.00").Replace(CType(",", Char), CType(".", Char))
                                    ElseIf Item_Zeithonorar.ZeitDauer > Date.MinValue Then
                                        sKostenSatz(6) = Item_Zeithonorar.ZeitDauer.ToString("G").Substring(11, 5)
                                    ElseIf Item_Zeithonorar.ZeitVon > Date.MinValue Or Item_Zeithonorar.ZeitBis > Date.MinValue Then
                                        sKostenSatz(6) = Item_Zeithonorar.ZeitVon.ToString("HH:mm")
                                        sKostenSatz(7) = Item_Zeithonorar.ZeitBis.ToString("HH:mm")
                                    End If
                                Case Else
                                    sKostenSatz(3) = .Text
                            End Select
                            ' The calculation text goes back into field 3 inside the tags that
                            ' BemerkungOK strips, unless clsKostenArten treats the kind as a
                            ' calculated type or there is no text.
                            sKostenSatz(3) &= If(clsKostenArten.IsCalculationType(.Type, .SubType) Or .Berechnung.Length = 0, "", String.Concat("<Berechnung>", .Berechnung, "</Berechnung>"))

                            ' The amount goes to field 8 through FormatValue. Hourly fees write no
                            ' amount, and copies keep the value set above; with bPorto True,
                            ' telephone amounts are written as stored.
                            Select Case .Type
                                Case eKostenArt.dtTelefon
                                    If bPorto Then
                                        sKostenSatz(8) = FormatValue(.Betrag, .Datum)
                                    Else
                                        sKostenSatz(8) = FormatValue((.Betrag * (1 + dMwSt)), .Datum)
                                    End If
                                Case eKostenArt.dtZeithonorar

                                Case eKostenArt.dtKopie

                                Case Else
                                    sKostenSatz(8) = FormatValue(.Betrag, .Datum)
                            End Select
                        ' Records without a case number are written only when RADat(52) contains
                        ' "M", and only for postage, outlays and telephone. They are marked
                        ' keStateOhneAktenbezug and get "[]" when billable or "[()]" otherwise.
                        ElseIf .Akte = String.Empty And RARuntime.Instance.RADat(52).Contains("M") Then
                            Select Case .Type
                                Case eKostenArt.dtPorto, eKostenArt.dtAuslage, eKostenArt.dtTelefon

                                    Item.State = Item.State Or eKostenState.keStateOhneAktenbezug

                                    sKostenSatz(0) = "[" & (If((.State And eKostenState.keStateBillable) <> 0, "", "(")) & String.Empty & ((If((.State And eKostenState.keStateBillable) <> 0, "]", ")]")))
                                    sKostenSatz(1) = Item.Datum.ToString("dd/MM/yy")
                                    If .RgNr.Length > 0 Then
                                        Dim dtRgNr As DateTime
                                        If DateTime.TryParse(.RgNr, dtRgNr) Then
                                            sKostenSatz(1) &= ("|" & dtRgNr.ToString("dd/MM/yy"))
                                        Else
                                            sKostenSatz(1) &= ("|" & Integer.Parse(.RgNr).ToString("0000000"))
                                        End If
                                    End If
                                    sKostenSatz(2) = .TypeKey
                                    sKostenSatz(3) = .Text
                                    sKostenSatz(4) = String.Empty
                                    sKostenSatz(5) = String.Concat(.SB, If(.DZ <> String.Empty, "|" & .DZ, String.Empty))
                                    sKostenSatz(6) = String.Empty
                                    sKostenSatz(7) = String.Empty
                                    sKostenSatz(9) = String.Empty
                                    sKostenSatz(8) = FormatValue(.Betrag, .Datum)
                            End Select

                        End If
                    End With
                End If

            End With
            ' Returns True on every path, so Save writes sSatz for any item that reaches here.
            Return True
        End Function

        Private Function FormatValue(ByVal decValue As Decimal, ByVal dtValue As DateTime) As String
            ' Writes two decimals with a dot, so 12.5 gives "12.50". Items dated on or after the
            ' date literal also get the Chr(238) marker, converted by RAToAnsi, which BetragOK
            ' strips and reads as wgEUR.
            If (dtValue < #1/1/2002#) Then
                Return decValue.ToString("0.00").Replace(CType(",", Char), CType(".", Char))
            Else
                Return decValue.ToString("0.00").Replace(CType(",", Char), CType(".", Char)) & RARuntime.Instance.RAToAnsi(Chr(238))
            End If
        End Function

        ''' <summary>
        ''' The parent holds the items, so sorting and listing are done there.
        ''' </summary>
        Private Sub Sort(ByVal SortType As Integer) Implements IKostenDaten.Sort
            m_Parent.Sort(SortType)
        End Sub

        Private ReadOnly Property ListItems() As System.Collections.Generic.IList(Of IKostenItem) Implements IKostenDaten.ListItems
            Get
                Return CType(m_Parent, IKostenDaten).ListItems
            End Get
        End Property

        Public Sub Sort(ByVal Name As String, ByVal Direction As System.ComponentModel.ListSortDirection) Implements IKostenDaten.Sort
            m_Parent.Sort(Name, Direction)
        End Sub

        Public ReadOnly Property isLocked() As Boolean Implements IKostenDaten.isLocked
            Get
                ' True only when a filter has been set, that filter is not read-only, and
                ' LockWrite for its lower case number returns False. Without a filter the data
                ' counts as unlocked.
                Return If(m_CFilter IsNot Nothing AndAlso m_CFilter.bReadOnly = False AndAlso LockWrite(m_CFilter.sAkteNr.von, False, False) = False, True, False)
            End Get
        End Property

        ''' <summary>
        ''' Collects the distinct case numbers of records whose cost-type line equals
        ''' searchproperty, converted to T. Without a prior Fill a default filter is created and
        ''' kept, and isLocked then depends on it.
        ''' </summary>
        Public Function FastReader(Of T)(ByVal searchproperty As String, ByVal returnproperty As String) As T() Implements IKostenDaten.FastReader
            Dim retPropertie As T() = New T() {}
            If m_CFilter Is Nothing Then
                m_CFilter = New clsKostenFilter
            End If

            For Each sFile As String In GetFileNames(m_CFilter)
                Dim sLines() As String = ReadFile(sFile)
                Dim pos As Integer = 0
                Do
                    pos = Array.FindIndex(sLines, pos, Function(x) x.Equals(searchproperty)) + 1
                    If pos > 2 Then
                        ' Both the bracketed and the parenthesised form are accepted and stripped
                        ' as in AkteOK, with at most one digit allowed after "-".
                        If Text.RegularExpressions.Regex.IsMatch(sLines(pos - 3), "^\[[0-9]+/[0-9]{2}(\-[0-99])?\]") _
                        OrElse Text.RegularExpressions.Regex.IsMatch(sLines(pos - 3), "^\[\([0-9]+/[0-9]{2}(\-[0-99])?\)\]") Then
                            Dim hit As String = sLines(pos - 3)
                            If Text.RegularExpressions.Regex.IsMatch(hit, "^\[\([0-9]+/[0-9]{2}(\-[0-99])?\)\]") Then
                                hit = hit.Substring(2, hit.Length - 4)
                            Else
                                hit = hit.Substring(1, hit.Length - 2)
                            End If
                            Dim parseHit As T = CType(System.Convert.ChangeType(hit, GetType(T)), T)
                            ' Duplicates are skipped, so each case number appears once, in order
                            ' of first occurrence.
                            If Not retPropertie.Contains(parseHit) Then
                                Array.Resize(retPropertie, retPropertie.Length + 1)
                                retPropertie(retPropertie.Length - 1) = parseHit
                            End If
                        End If
                    End If
                Loop Until pos <= 0
            Next
            Return retPropertie
        End Function

    End Class
End Namespace
