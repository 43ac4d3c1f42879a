' Builds the index files (namm/namg) and fixed-length binary record files for case files (Akten).
' AktenIndexdateienSchreiben and ErstelleNamenslistenFile read the Akten and their participants
' from SQL, rebuild the participant objects, and pass each Akte to clsAktenroutinen, which
' supplies the index entries. AktenIndexdateienSchreiben buffers the entries per index file and
' appends them in batches of 100. The Jahrgang constructors open six files under path\pr.
' PutAktInSpeicher then writes one record per Akte at the slot given by its running number, and
' PutAkteFlush closes the files and removes empty ones. All record writers share the open writers,
' the padding string Nullstring and the Aktenkurzbezeichnung field.
Imports System.IO
Imports System.Data.Common
Imports galvolin.common.xptrace
Imports galvolin.common.utils
Imports galvolin.common.contracts
Imports galvolin.common.contracts.RADataHelper
Imports galvolin.common.ramain
Imports System.Threading
Imports Selvolio.Adressen.Shared


''' <summary>
''' An instance serves one of two modes. The (zielpath, quellpoolKuerzel) constructor prepares the
''' two index-file methods. The Jahrgang constructors open the record files for PutAktInSpeicher and
''' PutAkteFlush. Only the first constructor creates the trace object, and only the second kind
''' opens the writers. Calling a record method on an index-mode instance therefore meets Nothing
''' writers.
''' </summary>
Public Class clsAktenMassenSchreiben
    'Ereignissepezifikationen
    Public Event Completed()
    ''' <summary>
    ''' Raised once per Akte that has been processed and once per index buffer written at the end.
    ''' The last report is forced up to the maximum announced by Started.
    ''' </summary>
    Public Event Progress(ByVal Counter As Integer, ByVal Text As String)
    ''' <summary>
    ''' Count is the progress maximum: the number of distinct Akten numbers plus a reserve of 100
    ''' for the final buffer flushes.
    ''' </summary>
    Public Event Started(ByVal Count As Integer)


#Region "Verteilung Indexdateienerzeugung"

    ''' <summary>
    ''' Rebuilds the namm and namg index files from scratch. It first clears both folders, then
    ''' reads every Akte joined with its participants, ordered so that all rows of one Akte are
    ''' consecutive. It runs a control-break loop: each time the Akten number changes, the Akte
    ''' collected so far is sent to AkteInIndexdateienSchreiben. The returned index lines are
    ''' gathered per target file name. The result is True on every path.
    ''' </summary>
    Public Function AktenIndexdateienSchreiben() As Boolean
        AktenIndexdateienSchreiben = True

        ' Without the conversion state NL nothing is touched, and the function still reports True
        ' because the result was set first.
        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.NL) = False Then
            Exit Function
        End If


        Const cFctName As String = "AktenIndexdateienErstellen"

        If _XPTrace IsNot Nothing AndAlso _XPTrace.RADebugFlag Then _XPTrace.Monitor(cFctName, "In")

        ' All index output goes below the target path. When a pool code is set, a subfolder named
        ' after it is added, so sPath becomes zielpath\pool.
        Dim sPath = m_zielpath

        'Wenn Pool-Kürzel vorhanden dann "versteckt am Ende anhängen"
        If Not String.IsNullOrEmpty(m_quellPoolKuerzel) Then
            sPath = IO.Path.Combine(sPath, m_quellPoolKuerzel)
        End If

        Dim sNamMPath As String = IO.Path.Combine(sPath, "namm")
        Dim sNamGPath As String = IO.Path.Combine(sPath, "namg")

        '' Indexdateien löschen
        For Each sIndexPfad In {sNamMPath, sNamGPath}
            ' The folders are emptied before writing because AppendIndexFile only appends.
            ' Leftover files would otherwise be extended with a second copy of the entries. A
            ' failed delete is only traced, and the run continues.
            If (IO.Directory.GetFiles(sIndexPfad, "*.*").Length > 0) Then
                Try
                    Kill(IO.Path.Combine(sIndexPfad, "*.*"))
                Catch ex As Exception
                    If _XPTrace IsNot Nothing AndAlso _XPTrace.RADebugFlag Then _XPTrace.Monitor(cFctName, "Error", "Dateien löschen", sIndexPfad, ex.Message)
                Finally
                    If _XPTrace IsNot Nothing AndAlso _XPTrace.RADebugFlag Then _XPTrace.Monitor(cFctName, "Dateien löschen", sIndexPfad, "Code ausgeführt")
                End Try
            End If
        Next

        '' Index schreiben
        If _XPTrace IsNot Nothing AndAlso _XPTrace.RADebugFlag Then _XPTrace.Monitor(cFctName, "Akten lesen")

        Dim adrrelDatenhaltung As New AdrrelDS("SELVOLIO", m_quellPoolKuerzel, False, False, True)
        Dim dtAkten As System.Data.DataTable = Nothing
        ' The LEFT OUTER JOIN keeps Akten without participants (iBeteiligtenArt NULL), and ISNULL
        ' turns their address into 0. Later, the address filter drops such rows before
        ' BeteiligtenArt is converted, so CInt never sees the NULL. The ORDER BY groups the rows
        ' by Akte and keeps the participants in ID order, which fixes their rank numbers.
        Using sr As DbDataReader = adrrelDatenhaltung.Fill_Data("SELECT sAktenNummer AS AktenNummer, sAktenKurzBezeichnung AS AktenKurzBezeichnung, ISNULL(iAdressnummer, 0) AS AdressNummer, iBeteiligtenArt AS BeteiligtenArt FROM tblAkten LEFT OUTER JOIN tblAktenBeteiligte ON tblAkten.GUIDAkte = tblAktenBeteiligte.GUIDAkte WHERE iBeteiligtenArt IS NULL OR iBeteiligtenArt = 1 OR iBeteiligtenArt = 2 ORDER BY iAktenjahrgang ASC, iLaufendeNummer ASC, yIDUnterakte ASC, iIDBeteiligter ASC")
            ' When the query returns no rows, dtAkten stays Nothing. In that case no events are
            ' raised at all, not even Started or Completed.
            If sr.HasRows Then
                dtAkten = New System.Data.DataTable
                dtAkten.Load(sr)
            End If
        End Using
        If _XPTrace IsNot Nothing AndAlso _XPTrace.RADebugFlag Then _XPTrace.Monitor(cFctName, "Akten lesen", "Code ausgeführt")

        If dtAkten IsNot Nothing Then
            Dim aktk As clsAkte = Nothing
            ' A single routine object is shared by every Akte in the run. Its flags are set once,
            ' and sAlternativerPool points it at the same pool folder whose namm/namg subfolders
            ' were just cleared.
            Dim routAkte As clsAktenroutinen = New clsAktenroutinen With {.AktenDLL_FASTnamGNamM = True, .bAkten_Auf_SQL_Temporär_abgeschaltet = True, .sAlternativerPool = sPath}

            ' Running rank counters for the two participant kinds. They are reset whenever a new
            ' Akte starts, so ranks count from 1 within each Akte.
            Dim lfdNummerAuftraggeber As Integer = 0
            Dim lfdNummerAuftragnehmer As Integer = 0
            Dim lCounter As Integer = 0

            ' One buffer per distinct index file name, separately for namm and namg. Each buffer
            ' holds the pending text and how many entries it contains.
            Dim indexfilesM As New List(Of CIndexFileInfo)
            Dim indexfilesG As New List(Of CIndexFileInfo)

            Dim sAktennummer As String = String.Empty

            ' Distinct Akten numbers are counted with ToTable(True, ...). For example, 250 rows
            ' for 80 Akten give 80 + 100 = 180.
            Dim ProgressMaximum As Integer = dtAkten.DefaultView.ToTable(True, "AktenNummer").Rows.Count + 100
            If _XPTrace IsNot Nothing AndAlso _XPTrace.RADebugFlag Then _XPTrace.Monitor(cFctName, "Akten verarbeiten", CStr(ProgressMaximum))
            RaiseEvent Started(ProgressMaximum)

            For Each dr As System.Data.DataRow In dtAkten.Rows
                Dim strAktenzeichen = CStr(dr("AktenNummer"))

                ' Control break. The first row of a new Akte finishes the previous one, then
                ' starts a fresh clsAkte. Later rows of the same Akte only add participants.
                If strAktenzeichen <> sAktennummer Then
                    lCounter += 1

                    If _XPTrace IsNot Nothing AndAlso _XPTrace.RADebugFlag Then _XPTrace.Monitor(cFctName, "Progress", strAktenzeichen)


                    ' On the very first row sAktennummer is still empty, so there is nothing to
                    ' finish yet.
                    If sAktennummer.Length > 0 Then
                        Dim strContentM As String = String.Empty
                        Dim sNamM As String = String.Empty

                        Dim strContentG As String = String.Empty
                        Dim sNamG As String = String.Empty

                        ' The routine fills sNamM/strContentM and sNamG/strContentG by reference
                        ' with the target file names and the text to add. An empty name means no
                        ' entry for that index.
                        routAkte.AkteInIndexdateienSchreiben(sAktennummer, aktk, "", False, sNamM, strContentM, sNamG, strContentG)

                        If sNamM.Length > 0 Then
                            ' Entries are grouped by file name, so each index file is written in
                            ' large chunks instead of once per Akte.
                            Dim indexfile As CIndexFileInfo = indexfilesM.Find(Function(x) x.FileName = sNamM)
                            Dim newindex As Boolean

                            If indexfile Is Nothing Then
                                newindex = True
                                indexfile = New CIndexFileInfo With {.FileName = sNamM, .Max = 100}
                            Else
                                newindex = False
                            End If

                            ' The check runs before appending, so a buffer holds at most Max = 100
                            ' entries. Example: entry 101 for the same file first appends the 100
                            ' buffered entries to disk, resets the count to 0, and then becomes
                            ' entry 1 of the new batch.
                            If indexfile.Counter = indexfile.Max Then
                                ' In Datei schreiben
                                AppendIndexFile(IO.Path.Combine(sNamMPath, indexfile.FileName), indexfile.FileContent.ToString)
                                indexfile.Counter = 0
                                indexfile.FileContent.Clear()
                            End If

                            indexfile.FileContent.Append(strContentM)
                            indexfile.Counter += 1

                            ' A new buffer is added to the list only after its first entry, so the
                            ' list never holds an empty buffer that was just created.
                            If newindex Then
                                indexfilesM.Add(indexfile)
                            End If
                        End If

                        ' Same batching as above, for the namg index and its folder.
                        If sNamG.Length > 0 Then
                            Dim indexfile As CIndexFileInfo = indexfilesG.Find(Function(x) x.FileName = sNamG)
                            Dim newindex As Boolean

                            If indexfile Is Nothing Then
                                newindex = True
                                indexfile = New CIndexFileInfo With {.FileName = sNamG, .Max = 100}
                            Else
                                newindex = False
                            End If

                            If indexfile.Counter = indexfile.Max Then
                                ' In Datei schreiben
                                AppendIndexFile(IO.Path.Combine(sNamGPath, indexfile.FileName), indexfile.FileContent.ToString)
                                indexfile.Counter = 0
                                indexfile.FileContent.Clear()
                            End If

                            indexfile.FileContent.Append(strContentG)
                            indexfile.Counter += 1

                            If newindex Then
                                indexfilesG.Add(indexfile)
                            End If
                        End If

                        ' lCounter counts Akten started, so it runs one ahead of the Akte reported
                        ' here.
                        RaiseEvent Progress(lCounter, sAktennummer)
                    End If

                    ' The short description is shortened by AktenKurzbezeichnungKuerzen before it
                    ' goes into the new Akte that later rows will fill.
                    aktk = New clsAkte With {.sAktennummer = strAktenzeichen,
                                             .sAktenkurzbezeichnung = clsAktenroutinen.AktenKurzbezeichnungKuerzen(CStr(dr("AktenKurzbezeichnung")))}

                    lfdNummerAuftraggeber = 0
                    lfdNummerAuftragnehmer = 0

                    sAktennummer = strAktenzeichen
                End If

                Dim lngAdressnummer As Integer = CInt(dr("AdressNummer"))
                ' Address 0 (no participant, or a NULL address) is skipped. So are the two
                ' addresses 199998 and 199999, which never appear as participants in the index.
                If lngAdressnummer > 0 AndAlso (lngAdressnummer < 199998 OrElse lngAdressnummer > 199999) Then
                    Dim aktbet As New clsAktenbeteiligter With {.lAdressnummer = lngAdressnummer}

                    Dim bArt As RABeteiligtenArt = CType(CInt((dr("BeteiligtenArt"))), RABeteiligtenArt)
                    aktbet.lBeteiligtenArt = bArt

                    ' Each kind keeps its own running rank. For example, rows Auftraggeber,
                    ' Auftragnehmer, Auftraggeber give ranks 1, 1 and 2. Any other kind keeps the
                    ' default rank.
                    Select Case bArt
                        Case RABeteiligtenArt.Auftraggeber
                            lfdNummerAuftraggeber += 1
                            aktbet.lRangfolge = lfdNummerAuftraggeber
                        Case RABeteiligtenArt.Auftragnehmer
                            lfdNummerAuftragnehmer += 1
                            aktbet.lRangfolge = lfdNummerAuftragnehmer

                    End Select

                    aktk.colAktenbeteiligte.Add(aktbet)

                End If
            Next

            ' Writes out whatever each buffer still holds after the loop. Each non-empty buffer
            ' adds one to lCounter, which the reserve of 100 in ProgressMaximum accounts for.
            For Each inxfile In indexfilesM
                If inxfile.Counter > 0 Then
                    lCounter += 1
                    AppendIndexFile(IO.Path.Combine(sNamMPath, inxfile.FileName), inxfile.FileContent.ToString)
                    RaiseEvent Progress(lCounter, inxfile.FileName)
                End If
            Next

            For Each inxfile In indexfilesG
                If inxfile.Counter > 0 Then
                    lCounter += 1
                    AppendIndexFile(IO.Path.Combine(sNamGPath, inxfile.FileName), inxfile.FileContent.ToString)
                    RaiseEvent Progress(lCounter, inxfile.FileName)
                End If
            Next

            ' When fewer steps were reported than announced, a final Progress at the maximum lets
            ' a listener's bar end full.
            If lCounter < ProgressMaximum Then
                RaiseEvent Progress(ProgressMaximum, String.Empty)
            End If

            RaiseEvent Completed()

            If _XPTrace IsNot Nothing AndAlso _XPTrace.RADebugFlag Then _XPTrace.Monitor(cFctName, "Akten verarbeiten", lCounter.ToString, "Code ausgeführt")
        End If


        If _XPTrace IsNot Nothing AndAlso _XPTrace.RADebugFlag Then _XPTrace.Monitor(cFctName, "Out")

    End Function

#End Region

    ''' <summary>
    ''' Older single-pass variant of the index rebuild. It clears namm/namg under zielpath\pool and
    ''' loads every participant of kind 1 or 2 into memory. It then walks the Akten by year and
    ''' running number and writes each one through AkteInIndexdateienSchreiben directly. No
    ''' batching, progress events or ranks are involved.
    ''' </summary>
    Public Function ErstelleNamenslistenFile() As Boolean

        ' As in AktenIndexdateienSchreiben, a missing NL conversion state ends the call with True.
        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.NL) = False Then
            ErstelleNamenslistenFile = True
            Exit Function

        End If


        Try
            ' Delete errors, such as a missing folder or no matching files, are swallowed so the
            ' rebuild goes on.
            Kill(m_zielpath & "\" & m_quellPoolKuerzel & "\namm\*.*")
        Catch ex As Exception

        End Try

        Try
            Kill(m_zielpath & "\" & m_quellPoolKuerzel & "\namg\*.*")
        Catch ex As Exception

        End Try

        Dim adrrelDatenhaltung As New AdrrelDS("SELVOLIO", m_quellPoolKuerzel, False, False, True)
        Dim rauteakten As New clsAktenroutinen
        rauteakten.sAlternativerPool = m_zielpath & "\" & m_quellPoolKuerzel

        Dim Beteiligte As New List(Of cBeteiligte)
        ' All participants are loaded up front and matched to their Akte by the GUID text. This
        ' avoids one query per Akte.
        Using dtrGuid As DbDataReader = adrrelDatenhaltung.Fill_Data("SELECT GuidAkte,iAdressnummer,ibeteiligtenart FROM tblAktenbeteiligte where iBeteiligtenart=1 or ibeteiligtenart=2")
            If dtrGuid.HasRows Then

                Do While dtrGuid.Read()
                    Beteiligte.Add(New cBeteiligte(dtrGuid.Item("Guidakte").ToString, CInt(dtrGuid.Item("iAdressnummer")), CInt(dtrGuid.Item("iBeteiligtenart"))))
                Loop

            End If
        End Using
        ' Akten without any row in the participant list are still written, just with an empty
        ' participant collection.
        Using dtrAktenliste As DbDataReader = adrrelDatenhaltung.Fill_Data("SELECT GuidAkte, sAktenNummer, sAktenKurzBezeichnung FROM tblAkten order by iaktenjahrgang, ilaufendenummer")
            If dtrAktenliste.HasRows Then

                Do While dtrAktenliste.Read()

                    Dim rauteAkte As New clsAkte
                    rauteAkte.sAktennummer = dtrAktenliste.Item("sAktennummer").ToString()
                    rauteAkte.sAktenkurzbezeichnung = clsAktenroutinen.AktenKurzbezeichnungKuerzen(dtrAktenliste.Item("sAktenKurzBezeichnung").ToString)

                    ' A linear FindAll per Akte, so the work grows with the number of Akten times
                    ' the number of participants.
                    Dim sa As List(Of cBeteiligte) = Beteiligte.FindAll(Function(x) x.GuidAkte = dtrAktenliste.Item("Guidakte").ToString)

                    If sa.Count > 0 Then
                        For z As Integer = 0 To sa.Count - 1
                            Dim rauteAktenB As New clsAktenbeteiligter
                            rauteAktenB.lAdressnummer = sa(z).iAdressnummer
                            rauteAktenB.lBeteiligtenArt = CType(sa(z).iBeteiligtenart, RABeteiligtenArt)
                            rauteAkte.colAktenbeteiligte.Add(rauteAktenB)

                        Next z

                    End If
                    sa = Nothing

                    'Hier muss die Akte in die IndexDateienSchreiben
                    rauteakten.bAkten_Auf_SQL_Temporär_abgeschaltet = True
                    rauteakten.AktenDLL_FASTnamGNamM = True
                    rauteakten.AkteInIndexdateienSchreiben(dtrAktenliste.Item("sAktennummer").ToString(), rauteAkte)

                Loop
            End If
        End Using
        ErstelleNamenslistenFile = True
    End Function

    ''' <summary>
    ''' A row holder for one participant line: the Akte GUID as text, the address and the kind as
    ''' integers.
    ''' </summary>
    Private Class cBeteiligte
        Friend GuidAkte As String
        Friend iAdressnummer As Integer
        Friend iBeteiligtenart As Integer

        Friend Sub New(ByVal AkteGuid As String, Adressnummer As Integer, BeteiligtenArt As Integer)
            GuidAkte = AkteGuid
            iAdressnummer = Adressnummer
            iBeteiligtenart = BeteiligtenArt


        End Sub
    End Class

    ''' <summary>
    ''' Appends text to an index file using the default encoding. AppendAllText creates a missing
    ''' file. An IOException, such as the file being held by another process, is retried up to 10
    ''' more times with RABSleep(100) between attempts. Any other exception is traced once and the
    ''' text is dropped.
    ''' </summary>
    Private Sub AppendIndexFile(ByVal FileName As String, ByVal FileContent As String)
        Dim Tries As Integer = 0
        Const cFctName As String = "AppendIndexFile"
        Dim lfName As String = FileName.ToLower()

        If _XPTrace IsNot Nothing AndAlso _XPTrace.RADebugFlag Then _XPTrace.Monitor(cFctName, "In", lfName)

        Do
            Try
                System.IO.File.AppendAllText(FileName, FileContent, System.Text.Encoding.Default)
            Catch ex As IO.IOException
                ' Continue Do skips the Exit Do below, so only the IOException path loops. After
                ' the 10th retry the error is traced and the content is not written.
                If Tries < 10 Then
                    Tries += 1
                    RARuntime.Instance.RABSleep(100)
                    Continue Do
                Else
                    If _XPTrace IsNot Nothing AndAlso _XPTrace.RADebugFlag Then _XPTrace.Monitor(cFctName, "Error", lfName, ex.Message)
                    Exit Do
                End If
            Catch ex As Exception
                If _XPTrace IsNot Nothing AndAlso _XPTrace.RADebugFlag Then _XPTrace.Monitor(cFctName, "Error", lfName, ex.Message)
            End Try
            ' Reached after a success or after a non-IO exception, and ends the loop after a
            ' single pass.
            Exit Do
        Loop

        If _XPTrace IsNot Nothing AndAlso _XPTrace.RADebugFlag Then _XPTrace.Monitor(cFctName, "Out")
    End Sub

#Region "Variablendeclaration"


    ''' <summary>
    ''' Holds the shortened short description of the Akte last written by Schreibe_PR_Speicher.
    ''' Schreibe_PB_Speicher reads characters 25–29 from it, so the PR record of an Akte must be
    ''' written before its PB record.
    ''' </summary>
    Dim Aktenkurzbezeichnung As String = ""

    ''' <summary>
    ''' One FileStream/BinaryWriter pair per record file (PR, PB, WV, info, participants, AB). They
    ''' are opened by Init, shared by the Speicher methods, and closed and set to Nothing by
    ''' PutAkteFlush.
    ''' </summary>
    Private prStream As FileStream = Nothing
    Private prBinwriter As BinaryWriter = Nothing

    Private pbStream As FileStream = Nothing
    Private pbBinwriter As BinaryWriter = Nothing

    Private wvStream As FileStream = Nothing
    Private wvBinwriter As BinaryWriter = Nothing

    Private infoStream As FileStream = Nothing
    Private infoBinwriter As BinaryWriter = Nothing

    Private betStream As FileStream = Nothing
    Private betBinwriter As BinaryWriter = Nothing

    Private abStream As FileStream = Nothing
    Private abBinwriter As BinaryWriter = Nothing

    Private m_path As String = String.Empty
    ''' <summary>
    ''' 200 NUL characters. ConvertString_ToByteArray cuts this to the needed width to write
    ''' NUL-filled fields and reserves, so no single NUL field can be wider than 200.
    ''' </summary>
    Private Nullstring As String = New String(Chr(0), 200)

    ''' <summary>
    ''' Read from GLOBAL.INI in Init. It decides whether partner shares in the info record carry one
    ''' or two characters of the staff code.
    ''' </summary>
    Private mbSachbearbeiterZweistellig As Boolean
    Private caktenroutinen As clsAktenroutinen
    Private m_Jahrgang As Integer

    ''' <summary>
    ''' Bit 30 is ORed into the day number that starts each PR record.
    ''' </summary>
    Const P_CLIDDATUM As Integer = &H40000000
    ''' <summary>
    ''' Target folder and pool code for the index-file methods. Together they form zielpath\pool.
    ''' </summary>
    Private m_zielpath As String = ""
    Private m_quellPoolKuerzel As String = ""


#End Region


    ''' <summary>
    ''' Single characters built from bytes 2 and 8 in code page 850. They are written as markers
    ''' into PR records.
    ''' </summary>
    Private _ASCII_002 As String = Text.Encoding.GetEncoding(850).GetString(New Byte() {2})
    Private _ASCII_008 As String = Text.Encoding.GetEncoding(850).GetString(New Byte() {8})

    ''' <summary>
    ''' Only created by the index-mode constructor. Every trace call checks for Nothing and for
    ''' RADebugFlag first.
    ''' </summary>
    Private _XPTrace As XPTrace = Nothing

    ''' <summary>
    ''' Index-mode constructor. It only stores the paths and sets up tracing; no record files are
    ''' opened.
    ''' </summary>
    Public Sub New(ByVal zielpath As String, ByVal quellpoolKuerzel As String)
        m_zielpath = zielpath
        m_quellPoolKuerzel = quellpoolKuerzel

        _XPTrace = New XPTrace("stm.AkMS", XPtraceAssemblyDebug.Reserved11)

        If _XPTrace.RADebugFlag Then _XPTrace.Monitor("New", "Out")

    End Sub

    ''' <summary>
    ''' Record-mode constructor for main Akten. It opens all six record files at once through Init,
    ''' with unterakte False.
    ''' </summary>
    Public Sub New(ByVal Jahrgang As Integer, ByVal path As String)
        'und noch gleich alle Dateien öffnen.
        Init(Jahrgang, path, False)
    End Sub

    Public Sub New(ByVal Jahrgang As Integer, ByVal path As String, ByVal unterakte As Boolean)
        'und noch gleich alle Dateien öffnen.
        Init(Jahrgang, path, unterakte)
    End Sub

    ''' <summary>
    ''' Works out the year text for the file names and opens the six record files. It then prepares
    ''' the routine object used for memos, reminders, Betreff lines and the Akten state, reads the
    ''' staff-code setting, and keeps path and year for later calls.
    ''' </summary>
    Private Sub Init(ByVal Jahrgang As Integer, ByVal path As String, ByVal unterakte As Boolean)
        Dim strJahr As String

        ' Sub-Akten of years up to 2019 go into the main-Akten files under a year 50 lower. For
        ' example, 2015 with unterakte becomes 1965, written to pr-… rather than pru-….
        If Jahrgang <= 2019 And unterakte = True Then
            Jahrgang -= 50
            unterakte = False
        End If


        strJahr = RASubString(Jahrgang.ToString, 2, 2)

        ' Only when today's year is after 2020 and the year itself is after 2020 does the full
        ' four-digit year name the files. Otherwise the shortened form from RASubString is used.
        If Date.Today.Year > 2020 And Jahrgang > 2020 Then
            strJahr = Jahrgang.ToString
        End If

        ' Each open retries on its own. A failed open shows a message and leaves that writer
        ' Nothing, and the later writes to that file then fail.
        Schreibe_PR_Open(strJahr, path, unterakte)
        Schreibe_PB_Open(strJahr, path, unterakte)
        Schreibe_WV_Open(strJahr, path, unterakte)
        Schreibe_Info_Open(strJahr, path, unterakte)
        ' The participant file always uses the full year number, after any 50-year shift, instead
        ' of the shortened year text.
        Schreibe_BET_Open(Jahrgang.ToString, path, unterakte)
        Schreibe_AB_Open(strJahr, path, unterakte)

        ' sAlternativerPool sends the routine's own writes (memo, Akten state, Betreff) to the
        ' same base path as the record files.
        caktenroutinen = New clsAktenroutinen
        caktenroutinen.bAkten_Auf_SQL_Temporär_abgeschaltet = True
        caktenroutinen.sAlternativerPool = path

        If RARuntime.Instance.RAGetProfileBoolean("AKTENVERWALTUNG", "SACHBEARBEITER_ZWEISTELLIG", False, "GLOBAL.INI") Then
            mbSachbearbeiterZweistellig = True
        Else
            mbSachbearbeiterZweistellig = False
        End If

        m_path = path
        m_Jahrgang = Jahrgang

    End Sub
    ''' <summary>
    ''' Writes one Akte into the open record files. The slot is its running number, or for a
    ''' sub-Akte the number taken from sUnterAkteZurHauptakte. Writing again with the same number
    ''' overwrites the slot in place, because every writer seeks to (number − 1) × record size.
    ''' </summary>
    Public Function PutAktInSpeicher(ByVal cAkte As clsAkte) As Boolean
        Dim llfdNummer As Integer

        llfdNummer = cAkte.lLaufendenummer
        ' Val reads the leading digits of the main-Akte reference. For example, "12/3" gives 12,
        ' so the sub-Akte shares the slot numbering of its main Akte.
        If cAkte.sUnterakte.Length > 0 Then
            llfdNummer = CInt(Val(cAkte.sUnterAkteZurHauptakte))
        End If
        ' The memo is keyed by the main-Akte number for sub-Akten and by the Akte's own number
        ' otherwise.
        If cAkte.sAktenNotiz.Length > 0 Then
            If cAkte.sUnterakte.Length > 0 Then
                caktenroutinen.AktenMemoSchreiben(cAkte.sUnterAkteZurHauptakte, cAkte.sAktenNotiz)
            Else
                caktenroutinen.AktenMemoSchreiben(cAkte.sAktennummer, cAkte.sAktenNotiz)
            End If
        End If

        ' The order matters: PR stores the shortened description in Aktenkurzbezeichnung, which PB
        ' reads next.
        Schreibe_PR_Speicher(llfdNummer, cAkte)
        Schreibe_PB_Speicher(llfdNummer, cAkte)
        Schreibe_WV_Speicher(llfdNummer, cAkte)
        Schreibe_Info_Speicher(llfdNummer, cAkte)
        Schreibe_bet_Speicher(llfdNummer, cAkte)

        Return True
    End Function

    ''' <summary>
    ''' Flushes and closes all six writers and sets them to Nothing, so it may be called only once
    ''' per instance. If no PR record was ever written, the PB, WV, info and participant files are
    ''' deleted too, because emptiness is judged only from the PR stream.
    ''' </summary>
    Public Function PutAkteFlush() As Boolean
        Dim isEmpty As Boolean

        ' The length is taken before closing, since a closed stream can no longer report it.
        If prBinwriter.BaseStream.Length = 0 Then
            isEmpty = True
        Else
        End If

        prBinwriter.Flush()
        prBinwriter.Close()
        prStream.Dispose()
        ' The file name is still readable from the disposed stream, so the delete can follow the
        ' close.
        If isEmpty Then
            File.Delete(prStream.Name)
        End If
        prBinwriter = Nothing
        prStream = Nothing

        pbBinwriter.Flush()
        pbBinwriter.Close()
        pbStream.Dispose()
        If isEmpty Then
            File.Delete(pbStream.Name)
        End If
        pbBinwriter = Nothing
        pbStream = Nothing

        wvBinwriter.Flush()
        wvBinwriter.Close()
        wvStream.Dispose()
        If isEmpty Then
            File.Delete(wvStream.Name)
        End If
        wvBinwriter = Nothing
        wvStream = Nothing

        infoBinwriter.Flush()
        infoBinwriter.Close()
        infoStream.Dispose()
        If isEmpty Then
            File.Delete(infoStream.Name)
        End If
        infoBinwriter = Nothing
        infoStream = Nothing

        betBinwriter.Flush()
        betBinwriter.Close()
        betStream.Dispose()
        If isEmpty Then
            File.Delete(betStream.Name)
        End If
        betBinwriter = Nothing
        betStream = Nothing

        ' isEmpty is only ever set to True, never cleared. The AB file is therefore deleted when
        ' its own stream is empty or when PR was already empty.
        If abBinwriter.BaseStream.Length = 0 Then
            isEmpty = True
        Else
        End If

        abBinwriter.Flush()
        abBinwriter.Close()
        abStream.Dispose()
        If isEmpty Then
            File.Delete(abStream.Name)
        End If
        abBinwriter = Nothing
        abStream = Nothing


        Return True
    End Function

    ''' <summary>
    ''' Opens the PR file: path\pr\pr-&lt;year&gt;, or pru-&lt;year&gt; for sub-Akten. Any exception
    ''' is retried up to 10 times with RABSleep(500) between attempts. After the last failure a
    ''' message box shows the error and False is returned without a writer.
    ''' </summary>
    Private Function Schreibe_PR_Open(ByVal jahrgang As String, ByVal path As String, ByVal unterakte As Boolean) As Boolean

        Dim versuch As Integer
        While versuch < 10
            Try
                If unterakte = True Then
                    ' OpenOrCreate keeps existing content without truncating it. Records are later
                    ' placed by seeking, so an existing file is updated slot by slot.
                    ' FileShare.ReadWrite lets other readers and writers open the file at the same
                    ' time.
                    prStream = New FileStream(path & "\pr\pru-" & jahrgang, FileMode.OpenOrCreate, FileAccess.Write, FileShare.ReadWrite)
                Else
                    prStream = New FileStream(path & "\pr\pr-" & jahrgang, FileMode.OpenOrCreate, FileAccess.Write, FileShare.ReadWrite)
                End If

                ' Setting the counter to 10 is the success exit from the retry loop.
                versuch = 10
            Catch expi As Exception
                versuch += 1
                If versuch < 10 Then
                    RARuntime.Instance.RABSleep(500)
                Else
                    MsgBox(expi.ToString)
                    Return False
                End If
            End Try
        End While
        versuch = 0


        ' The writer wraps the stream that was just opened. BinaryWriter writes numbers
        ' little-endian.
        prBinwriter = New BinaryWriter(prStream)

    End Function
    ''' <summary>
    ''' Same open-and-retry pattern for the PB file (pb-/pbu-).
    ''' </summary>
    Private Function Schreibe_PB_Open(ByVal jahrgang As String, ByVal path As String, ByVal unterakte As Boolean) As Boolean

        Dim versuch As Integer


        While versuch < 10
            Try
                If unterakte = True Then
                    pbStream = New FileStream(path & "\pr\pbu-" & jahrgang, FileMode.OpenOrCreate, FileAccess.Write, FileShare.ReadWrite)

                Else
                    pbStream = New FileStream(path & "\pr\pb-" & jahrgang, FileMode.OpenOrCreate, FileAccess.Write, FileShare.ReadWrite)

                End If

                versuch = 10
            Catch expi As Exception
                versuch += 1
                If versuch < 10 Then
                    RARuntime.Instance.RABSleep(500)
                Else
                    MsgBox(expi.ToString)
                    Return False
                End If
            End Try
        End While
        versuch = 0

        pbBinwriter = New BinaryWriter(pbStream)

    End Function
    ''' <summary>
    ''' Same open-and-retry pattern for the reminder file (wv-/wvu-).
    ''' </summary>
    Private Function Schreibe_WV_Open(ByVal jahrgang As String, ByVal path As String, ByVal unterakte As Boolean) As Boolean

        Dim versuch As Integer


        While versuch < 10
            Try
                If unterakte = True Then
                    wvStream = New FileStream(path & "\pr\wvu-" & jahrgang, FileMode.OpenOrCreate, FileAccess.Write, FileShare.ReadWrite)
                Else
                    wvStream = New FileStream(path & "\pr\wv-" & jahrgang, FileMode.OpenOrCreate, FileAccess.Write, FileShare.ReadWrite)
                End If
                versuch = 10
            Catch expi As Exception
                versuch += 1
                If versuch < 10 Then
                    RARuntime.Instance.RABSleep(500)
                Else
                    MsgBox(expi.ToString)
                    Return False
                End If
            End Try
        End While
        versuch = 0

        wvBinwriter = New BinaryWriter(wvStream)

    End Function
    ''' <summary>
    ''' Same open-and-retry pattern for the info file (info-/infou-).
    ''' </summary>
    Private Function Schreibe_Info_Open(ByVal jahrgang As String, ByVal path As String, ByVal unterakte As Boolean) As Boolean

        Dim versuch As Integer


        While versuch < 10
            Try
                If unterakte = True Then
                    infoStream = New FileStream(path & "\pr\infou-" & jahrgang, FileMode.OpenOrCreate, FileAccess.Write, FileShare.ReadWrite)
                Else
                    infoStream = New FileStream(path & "\pr\info-" & jahrgang, FileMode.OpenOrCreate, FileAccess.Write, FileShare.ReadWrite)
                End If
                versuch = 10
            Catch expi As Exception
                versuch += 1
                If versuch < 10 Then
                    RARuntime.Instance.RABSleep(500)
                Else
                    MsgBox(expi.ToString)
                    Return False
                End If
            End Try
        End While
        versuch = 0

        infoBinwriter = New BinaryWriter(infoStream)

    End Function
    ''' <summary>
    ''' Same open-and-retry pattern for the participant file (bet-/betu-). It receives the full year
    ''' from Init.
    ''' </summary>
    Private Function Schreibe_BET_Open(ByVal jahrgang As String, ByVal path As String, ByVal unterakte As Boolean) As Boolean

        Dim versuch As Integer


        While versuch < 10
            Try
                If unterakte = True Then
                    betStream = New FileStream(path & "\pr\betu-" & jahrgang, FileMode.OpenOrCreate, FileAccess.Write, FileShare.ReadWrite)
                Else
                    betStream = New FileStream(path & "\pr\bet-" & jahrgang, FileMode.OpenOrCreate, FileAccess.Write, FileShare.ReadWrite)
                End If
                versuch = 10
            Catch expi As Exception
                versuch += 1
                If versuch < 10 Then
                    RARuntime.Instance.RABSleep(500)
                Else
                    MsgBox(expi.ToString)
                    Return False
                End If
            End Try
        End While
        versuch = 0


        betBinwriter = New BinaryWriter(betStream)

    End Function
    ''' <summary>
    ''' Same open-and-retry pattern for the AB file (ab-/abu-).
    ''' </summary>
    Private Function Schreibe_AB_Open(ByVal jahrgang As String, ByVal path As String, ByVal unterakte As Boolean) As Boolean

        Dim versuch As Integer


        While versuch < 10
            Try
                If unterakte = True Then
                    abStream = New FileStream(path & "\pr\abu-" & jahrgang, FileMode.OpenOrCreate, FileAccess.Write, FileShare.ReadWrite)
                Else
                    abStream = New FileStream(path & "\pr\ab-" & jahrgang, FileMode.OpenOrCreate, FileAccess.Write, FileShare.ReadWrite)
                End If
                versuch = 10
            Catch expi As Exception
                versuch += 1
                If versuch < 10 Then
                    RARuntime.Instance.RABSleep(500)
                Else
                    MsgBox(expi.ToString)
                    Return False
                End If
            End Try
        End While
        versuch = 0

        abBinwriter = New BinaryWriter(abStream)

    End Function

    ''' <summary>
    ''' Writes the 160-byte PR record of one Akte at slot llfdNummer. Each ConvertString_ToByteArray
    ''' call writes a field of the given width. The widths add up to 160: 4 date, 1 marker, 25
    ''' description, 11 storage, 16 fill, 1 + 2 department, 5 mark, 5 fill, 25 sub-Akten, 4
    ''' Dezernat, 29 hourly rates, 29 password, 2 + 1 tail. On any exception the whole record is
    ''' written again, up to 10 times, 500 ms apart.
    ''' </summary>
    Private Function Schreibe_PR_Speicher(ByVal llfdNummer As Integer, ByVal mvarclsakte As clsAkte) As Boolean
        Dim versuch As Integer
        Dim i As Integer
        Dim scan As Boolean = False

        While versuch < 10
            Try
                ' Missing slots before the target are filled with placeholder records ("*" plus
                ' today's date, then 151 bytes of 255). For example, an empty file and llfdNummer
                ' 3 get slots 1 and 2 filled (320 bytes), then the seek to 320 writes slot 3.
                With prBinwriter


                    'Position auf das "Ende" des Streams setzen...
                    For i = CInt(.BaseStream.Length \ 160) To llfdNummer - 2
                        .BaseStream.Position = .BaseStream.Length
                        .Write(clsAktenroutinen.ConvertString_ToByteArray("*" & Now.ToString("dd.MM.yy"), 9))
                        .Write(clsAktenroutinen.ConvertString_ToByteArray(New String(Chr(255), 151), 151))
                    Next i
                    .BaseStream.Position = (llfdNummer - 1) * 160
                    ' ToOADate counts days from 30 Dec 1899, and Floor drops the time of day. For
                    ' example, 1 Jan 2000 gives 36526; ORed with &H40000000 (1073741824) it
                    ' becomes 1073778350, written as a 4-byte integer.
                    Dim DatumAsInteger As Integer = CInt(Math.Floor(mvarclsakte.dtAnlagedatum.ToOADate))
                    DatumAsInteger = DatumAsInteger Or P_CLIDDATUM
                    .Write(DatumAsInteger)

                    ' Multi-character marks are kept only when setting 607 contains "A". Then
                    ' _ASCII_002 stands in the 1-byte slot and the mark itself goes into the
                    ' 5-byte field further on.
                    If RARuntime.Instance.RADat(607).Contains("A") Then
                        If mvarclsakte.sAktenkennzeichen.Length > 1 Then scan = True
                    End If
                    If scan Then
                        .Write(System.Text.Encoding.GetEncoding(850).GetBytes(_ASCII_002))
                    Else


                        ' Otherwise a mark longer than one character is cleared on the caller's
                        ' Akte object, and the 1-byte slot gets the single character or padding.
                        If mvarclsakte.sAktenkennzeichen.Length > 1 Then
                            mvarclsakte.sAktenkennzeichen = String.Empty
                        End If

                        .Write(clsAktenroutinen.ConvertString_ToByteArray(RARuntime.Instance.RAToOem(mvarclsakte.sAktenkennzeichen), 1))
                    End If

                    ' The shortened description is kept in the class field so that
                    ' Schreibe_PB_Speicher can store characters 25–29, which do not fit into the
                    ' 25 bytes here.
                    Aktenkurzbezeichnung = clsAktenroutinen.AktenKurzbezeichnungKuerzen(mvarclsakte.sAktenkurzbezeichnung.Trim)

                    .Write(clsAktenroutinen.ConvertString_ToByteArray(RARuntime.Instance.RAToOem(Aktenkurzbezeichnung.Trim), 25))

                    'wenn abgelegt
                    If mvarclsakte.lAblagenummer > 0 Then
                        ' Archived Akte: a 1 flag, the archive number, and the archive date as
                        ' ddMMyy in 6 bytes.
                        .Write(clsAktenroutinen.ConvertString_ToByteArray(Chr(1), 1))
                        .Write(mvarclsakte.lAblagenummer)
                        .Write(clsAktenroutinen.ConvertString_ToByteArray(mvarclsakte.dtAblagedatum.ToString("ddMMyy"), 6))
                    Else

                        .Write(clsAktenroutinen.ConvertString_ToByteArray(" ", 1))

                        ' Not archived: a space, then either "*" with the minimum time as a raw
                        ' character, or spaces and "G". Both variants fill 10 bytes.
                        If mvarclsakte.lMindestZeit > 0 Then
                            .Write(clsAktenroutinen.ConvertString_ToByteArray("*", 1))
                            .Write(clsAktenroutinen.ConvertString_ToByteArray(Chr(mvarclsakte.lMindestZeit), 1))
                            .Write(clsAktenroutinen.ConvertString_ToByteArray(Space(2) & "G", 3))
                            .Write(clsAktenroutinen.ConvertString_ToByteArray(Nullstring, 5))
                        Else
                            .Write(clsAktenroutinen.ConvertString_ToByteArray(Space(4) & "G", 5))
                            .Write(clsAktenroutinen.ConvertString_ToByteArray(Nullstring, 5))
                        End If

                    End If

                    'leerzeichen bis lfdNummer am Ende oder füllung mit Text Fundgrube aus TBL_Fundgrube
                    .Write(clsAktenroutinen.ConvertString_ToByteArray(Nullstring, 16))
                    ' A "*" followed by the department number, always two digits, e.g. 7 becomes
                    ' "07".
                    .Write(clsAktenroutinen.ConvertString_ToByteArray("*", 1))
                    .Write(clsAktenroutinen.ConvertString_ToByteArray(mvarclsakte.lReferat.ToString("00"), 2))
                    If scan Then
                        .Write(clsAktenroutinen.ConvertString_ToByteArray(mvarclsakte.sAktenkennzeichen, 5))
                    Else
                        .Write(clsAktenroutinen.ConvertString_ToByteArray(String.Empty, 5))
                    End If

                    .Write(clsAktenroutinen.ConvertString_ToByteArray(Nullstring, 5))
                    ' Builds the 25-byte sub-Akten field. It starts with the main-Akte reference
                    ' framed by _ASCII_008 characters, or with 6 NULs when there is none.
                    Dim bingo As String = String.Empty
                    If Not mvarclsakte Is Nothing Then
                        If Not mvarclsakte.sHauptAkteZurUnterakte Is Nothing Then
                            If mvarclsakte.sHauptAkteZurUnterakte.Trim.Length > 0 Then
                                bingo = _ASCII_008 & mvarclsakte.sHauptAkteZurUnterakte.Trim & _ASCII_008
                            End If
                        End If
                    End If
                    If bingo.Length = 0 Then
                        bingo = Nullstring.Substring(0, 6)
                    End If
                    Dim lfak As Integer = 0
                    If Not mvarclsakte Is Nothing Then
                        If Not mvarclsakte.colUnterAkteAlteStruktur Is Nothing Then
                            If mvarclsakte.colUnterAkteAlteStruktur.Count > 0 Then
                                Dim sAkNr As String
                                ' With old-structure sub-Akten, a character 8 follows, then two
                                ' bytes per sub-Akte number. The part RASplitABC leaves in sAkNr
                                ' is turned into a short and packed by RAMakeStringFromInteger.
                                bingo += ChrW(8)
                                Dim stopperformid As Integer = mvarclsakte.colUnterAkteAlteStruktur.Count - 1
                                Dim laufVar As Integer = 0
                                Do While laufVar <= stopperformid
                                    sAkNr = mvarclsakte.colUnterAkteAlteStruktur(laufVar).sAktenNr
                                    Dim dummy As String = String.Empty
                                    RARuntime.Instance.RASplitABC(sAkNr, dummy, "/")
                                    bingo += RASubString(RARuntime.Instance.RAMakeStringFromInteger(CShort(sAkNr)) & Chr(0), 0, 2)

                                    laufVar += 1
                                Loop
                                lfak = laufVar
                                ' Pads with NUL pairs up to index 8, i.e. nine 2-byte slots in
                                ' total. For example, 3 sub-Akten plus 6 empty pairs after the 6
                                ' NULs and the marker give 6 + 1 + 18 = 25 bytes.
                                For laufVar = lfak To 8

                                    bingo += Chr(0) & Chr(0)
                                Next
                                .Write(clsAktenroutinen.ConvertString_ToByteArray(bingo, 25))
                            Else
                                .Write(clsAktenroutinen.ConvertString_ToByteArray(bingo & Nullstring, 25))
                            End If
                        Else
                            .Write(clsAktenroutinen.ConvertString_ToByteArray(bingo & Nullstring, 25))
                        End If
                    Else
                        .Write(clsAktenroutinen.ConvertString_ToByteArray(bingo & Nullstring, 25))
                    End If


                    ' Notizmerker = HABEN

                    If InStr(RARuntime.Instance.RADat(642), "F") > 0 Then
                        ' Only when setting 642 contains "F" is the Dezernat stored. It is padded
                        ' with NULs and its first characters fill 4 bytes.
                        .Write(clsAktenroutinen.ConvertString_ToByteArray(CStr(String.Concat(mvarclsakte.sDezernat, Nullstring)).Substring(0, 5), 4))
                    Else
                        .Write(clsAktenroutinen.ConvertString_ToByteArray(Nullstring, 4))
                    End If


                    ' Hourly rates: a character 8, then up to three entries of 2 bytes of staff
                    ' code plus a 4-byte Single each. Further entries are not written.
                    If mvarclsakte.lstStundensaetze.Count > 0 Then
                        .Write(clsAktenroutinen.ConvertString_ToByteArray(Chr(8), 1))
                        Dim intCounter As Integer
                        For intCounter = 0 To mvarclsakte.lstStundensaetze.Count - 1
                            .Write(clsAktenroutinen.ConvertString_ToByteArray(CStr(String.Concat(mvarclsakte.lstStundensaetze(intCounter).Sachbearbeiter, Nullstring)).Substring(0, 2), 2))
                            .Write(CSng(mvarclsakte.lstStundensaetze(intCounter).Stundensatz))
                            If (intCounter = mvarclsakte.lstStundensaetze.Count - 1) Or intCounter = 2 Then
                                ' NUL padding keeps the field at 29 bytes. For example, one entry
                                ' gives 1 + 6 + 22 and three entries give 1 + 18 + 10.
                                .Write(clsAktenroutinen.ConvertString_ToByteArray(Nullstring, 28 - ((intCounter + 1) * 6)))
                                Exit For
                            End If
                        Next

                    Else
                        .Write(clsAktenroutinen.ConvertString_ToByteArray(Nullstring, 29))
                    End If
                    ' A password starting with "@" stores "@", its next three characters (or "000"
                    ' when it is shorter than four), and 25 NULs: 29 bytes. An empty password
                    ' stores 29 NULs.
                    If mvarclsakte.sPasswort.StartsWith("@") Then
                        .Write(New Byte() {64})
                        If mvarclsakte.sPasswort.Length < 4 Then
                            .Write(New Byte() {48, 48, 48})

                        ElseIf mvarclsakte.sPasswort.Length > 3 Then
                            .Write(System.Text.Encoding.GetEncoding(850).GetBytes(mvarclsakte.sPasswort.Substring(1, 3)))
                        End If

                        .Write(System.Text.Encoding.GetEncoding(850).GetBytes(Nullstring.Substring(0, 25)))
                    ElseIf mvarclsakte.sPasswort.Length = 0 Then
                        .Write(System.Text.Encoding.GetEncoding(850).GetBytes(Nullstring.Substring(0, 29)))
                    End If
                    .Write(clsAktenroutinen.ConvertString_ToByteArray(Nullstring, 2))
                    .Write(clsAktenroutinen.ConvertString_ToByteArray(Space(1), 1))

                End With
                ' The Catch retries the whole record. The seek at the start of the loop puts the
                ' writer back at the slot first.
                versuch = 10
            Catch expi As Exception
                versuch += 1
                If versuch < 10 Then
                    RARuntime.Instance.RABSleep(500)
                Else
                    MsgBox(expi.ToString)
                    Return False
                End If
            End Try
        End While

        Return True
    End Function
    ''' <summary>
    ''' Writes the 200-byte PB record: start marker 253, long description, subject value, currency,
    ''' archive date, retention, GwG check, remark, fee key, staff code, status bytes, flags and
    ''' stop marker 253. Unlike PR, an exception shows a message box and ends the write without
    ''' retrying.
    ''' </summary>
    Private Function Schreibe_PB_Speicher(ByVal llfdNummer As Integer, ByVal mvarclsakte As clsAkte) As Boolean

        Dim versuch As Integer
        Dim i As Integer
        Dim gv As Byte

        Dim bytTmp As Byte

        ' ooho nach hinten verschieben
        While versuch < 10
            Try
                Dim aCounter As Integer = 0

                ' The gap loop runs up to llfdNummer − 1, so it also pre-fills the target slot.
                ' For example, an empty file and number 3 get three 200-byte placeholder records,
                ' and slot 3 is then overwritten at offset 400.
                With pbBinwriter

                    'Position auf das "Ende" des Streams setzen...
                    For i = CInt(.BaseStream.Length \ 200) To llfdNummer - 1
                        .BaseStream.Position = .BaseStream.Length


                        .Write(clsAktenroutinen.ConvertString_ToByteArray(Chr(253), 1)) ' P_StartZeichen
                        .Write(clsAktenroutinen.ConvertString_ToByteArray(Space(189), 189)) ' sAktenlangbezeichnung
                        .Write(clsAktenroutinen.ConvertString_ToByteArray(Nullstring, 1)) ' cGegenstandswert Byte
                        .Write(clsAktenroutinen.ConvertString_ToByteArray(Space(1), 1)) ' sWährung
                        .Write(clsAktenroutinen.ConvertString_ToByteArray(Nullstring, 2)) ' sHonorarschlüssel
                        .Write(clsAktenroutinen.ConvertString_ToByteArray(Space(1), 1)) ' sSachbearbeiter
                        .Write(clsAktenroutinen.ConvertString_ToByteArray(Nullstring, 4)) ' nur 2K4 32Bit CLID
                        .Write(clsAktenroutinen.ConvertString_ToByteArray(Chr(253), 1)) ' P_StopZeichen


                    Next i
                    .BaseStream.Position = (llfdNummer - 1) * 200


                    .Write(clsAktenroutinen.ConvertString_ToByteArray(Chr(253), 1)) ' P_StartZeichen

                    .Write(clsAktenroutinen.ConvertString_ToByteArray(RARuntime.Instance.RAToOem(mvarclsakte.sAktenlangbezeichnung.Replace(Chr(&H80), Chr(3))), 50)) ' sAktenlangbezeichnung

                    ' Str always uses "." as the decimal sign, which is swapped for a comma. For
                    ' example, 1234.5 becomes "1234,5" in a 12-byte field.
                    .Write(clsAktenroutinen.ConvertString_ToByteArray(Str(mvarclsakte.cGegenstandswert).Trim.Replace(".", ","), 12)) ' cGegenstandswert

                    ' The currency code is framed by characters 2 and 9 in a 5-byte field, so at
                    ' most three characters of the code fit.
                    .Write(clsAktenroutinen.ConvertString_ToByteArray(Chr(2) & mvarclsakte.sWaehrung & Chr(9), 5)) ' sWährung

                    .Write(CByte(2))

                    ' The e-Akte archive date is stored as a whole OLE day number, the same way as
                    ' the PR date.
                    .Write(CInt(Math.Floor(mvarclsakte.dtEAkteArchivierung.ToOADate()))) ' dtEAkteArchivierung

                    gv = ToByte_SetZeroIfOutOfRange(mvarclsakte.lAufbewahrungsfrist)
                    .Write(gv) ' Aufbewahrungsfrist
                    If mvarclsakte.bLoeschschutz Then ' Lösch Schutz
                        .Write(clsAktenroutinen.ConvertString_ToByteArray(Chr(1), 1))
                    Else
                        .Write(clsAktenroutinen.ConvertString_ToByteArray(Chr(0), 1))
                    End If

                    bytTmp = ToByte_SetZeroIfOutOfRange(mvarclsakte.lPruefungGwG)
                    .Write(bytTmp)

                    .Write(clsAktenroutinen.ConvertString_ToByteArray(Space(32), 19)) ' PruefungGwg(2) PruefungGwg(16) PruefungGwg(1) ansetzen ' char[19] bReserve = " ";

                    .Write(clsAktenroutinen.ConvertString_ToByteArray(RARuntime.Instance.RAToOem(mvarclsakte.sAktenBemerkung.Replace(Chr(&H80), Chr(3))), 53)) ' Aktenbemerkung

                    .Write(clsAktenroutinen.ConvertString_ToByteArray(Space(28), 28)) ' char[28] bReserve = " ";

                    .Write(clsAktenroutinen.ConvertString_ToByteArray(mvarclsakte.sHonorarschlüssel, 2)) ' sHonorarschlüssel
                    .Write(clsAktenroutinen.ConvertString_ToByteArray(RARuntime.Instance.RAToOem(mvarclsakte.sAktensachbearbeiter), 2)) ' sSachbearbeiter
                    .Write(clsAktenroutinen.ConvertString_ToByteArray(mvarclsakte.sMandatsstatus, 1)) ' char[1] Mandatsstatus
                    .Write(clsAktenroutinen.ConvertString_ToByteArray(mvarclsakte.sInsolvensverfahrensstatus, 1)) ' char[1] Insolvensverfahrensstatus

                    ' Characters 25–29 of the description stored by the PR write. For example, a
                    ' 27-character description gives its last 2 characters and 3 spaces. They are
                    ' followed by a 1, the RSV flag and a 0, 8 bytes in total.
                    Dim stemp As String = Aktenkurzbezeichnung & Space(30)
                    stemp = stemp.Substring(0, 30).Substring(25, 5)
                    stemp += Chr(1) ' On Kürzung true da

                    Dim ultemp As String = Chr(0) ' On RSV false da

                    If mvarclsakte.bRSVDeckungszusage Then
                        ultemp = Chr(1) ' On RSV
                    End If
                    stemp += ultemp + Chr(0) ' ON COMMAND RF...
                    .Write(clsAktenroutinen.ConvertString_ToByteArray(stemp, 8))
                    .Write(clsAktenroutinen.ConvertString_ToByteArray(Chr(mvarclsakte.lAktenTyp), 1))
                    ' Bit field with 7 as its base: WebAkte adds &H10 and a fee agreement adds
                    ' &H80. For example, both set give 7 Or 16 Or 128 = 151.
                    aCounter = 7 ' Adressiertes Konto
                    If mvarclsakte.bWebAkte Then aCounter = aCounter Or &H10 ' WebAkte
                    If mvarclsakte.bHonorarVereinbarung Then aCounter = aCounter Or &H80
                    .Write(clsAktenroutinen.ConvertString_ToByteArray(Chr(aCounter), 1))
                    'FF..kl., 1020ff. [11 Byte]
                    If mvarclsakte.bAkteAusDatenImport Then
                        .Write(clsAktenroutinen.ConvertString_ToByteArray(Chr(1), 1)) 'cGebuehrenordnung = Chr(1)
                    Else
                        .Write(clsAktenroutinen.ConvertString_ToByteArray(Chr(0), 1)) 'cGebuehrenordnung = Chr(0)
                    End If

                    .Write(clsAktenroutinen.ConvertString_ToByteArray(Nullstring, 1))

                    .Write(clsAktenroutinen.ConvertString_ToByteArray(mvarclsakte.sGerichtsstand, 1))

                    .Write(clsAktenroutinen.ConvertString_ToByteArray("0", 1))

                    .Write(clsAktenroutinen.ConvertString_ToByteArray(mvarclsakte.sVerfahrensstatus + Nullstring, 3))


                    .Write(clsAktenroutinen.ConvertString_ToByteArray(Chr(253), 1)) ' P_StopZeichen


                End With
                versuch = 10
            Catch expi As Exception
                MsgBox(expi.ToString)
                versuch = 10
            End Try
        End While

    End Function
    ''' <summary>
    ''' Writes the 100-byte reminder record. It holds two reminder slots of 14 bytes (date dd.MM.yy,
    ''' reason, interval, effort, first staff character), 4 reserved bytes, the second staff
    ''' characters, location, number of clients, extra reason bytes and fixed markers, between 253
    ''' start and stop bytes.
    ''' </summary>
    Private Function Schreibe_WV_Speicher(ByVal llfdNummer As Integer, ByVal mvarclsakte As clsAkte) As Boolean
        Dim versuch As Integer
        Dim i As Integer

        Dim Grund1 As String = String.Empty
        Dim Grund2 As String = String.Empty

        'ooho nach hinten verschieben
        While versuch < 10
            ' Fills placeholder records from the first missing slot up to the one before the
            ' target. For example, an empty file and number 3 get slots 1 and 2, and the seek then
            ' lands at 200.
            Try
                'Position auf das "Ende" des Streams setzen...
                For i = CInt(wvBinwriter.BaseStream.Length \ 100) + 1 To llfdNummer - 1
                    wvBinwriter.BaseStream.Position = wvBinwriter.BaseStream.Length

                    wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Chr(253), 1)) ' P_StartZeichen
                    wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Space(8), 8)) ' dtWV1Datum
                    wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Nullstring, 2)) ' sWiedervorlageGrund1
                    wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(" ", 1)) ' sWiedervorlageturnus1
                    wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Nullstring, 2)) ' sWiedervorlagezeitaufwand1
                    wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(" ", 1)) ' sWiedervorlageSB1
                    wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Space(8), 8)) ' dtWV2Datum
                    wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Nullstring, 2)) ' sWiedervorlageGrund2
                    wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(" ", 1)) ' sWiedervorlageturnus2
                    wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Nullstring, 2)) ' sWiedervorlagezeitaufwand2
                    wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(" ", 1)) ' sWiedervorlageSB2


                    wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Nullstring, 6)) ' PD bytArchiviert, bytAnfragePd, bytInfoSchreiben
                    wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Space(66), 64)) ' sActenstandort + endung 64?
                    wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Chr(253), 1)) ' P_StopZeichen


                Next i
                wvBinwriter.BaseStream.Position = (llfdNummer - 1) * 100

                wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Chr(253), 1)) ' P_StartZeichen

                ' char[18] s1winfo
                With mvarclsakte
                    If Not .colWiedervorlagen Is Nothing Then
                        If .colWiedervorlagen.Count >= 1 Then

                            With .colWiedervorlagen(0)
                                wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(.dtWiedervorlagedatum.ToString("dd.MM.yy"), 8)) 'dtwv1 =(dd.MM.YY)

                                If .sWiedervorlageGrundAlsTextOrginal.Length > 0 Then
                                    ' If the reason was given as text, SchreibeWVGrund turns it
                                    ' into a reason number, which is stored back on the reminder
                                    ' before it is encoded.
                                    .lWiedervorlageGrund = caktenroutinen.SchreibeWVGrund(.lWiedervorlageGrund, .sWiedervorlageGrundAlsTextOrginal)
                                End If

                                Grund1 = RARuntime.Instance.RAMakeStringFromLong(.lWiedervorlageGrund)

                                ' The reason number is turned into a string by
                                ' RAMakeStringFromLong. Its first two characters go into this
                                ' slot, and characters 2 and 3 are written later in the record as
                                ' extra bytes.
                                wvBinwriter.Write(RARuntime.Instance.RAMakeIntegerFromString(RASubString(Grund1, 0, 2))) ' sWiedervorlageGrund1
                                wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(.sWiedervorlageturnus, 1)) ' sWiedervorlageturnus1
                                wvBinwriter.Write(CShort(.lWiedervorlagezeitaufwand)) ' sWiedervorlagezeitaufwand1
                                wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(RARuntime.Instance.RAToOem(.sWiedervorlageSB).PadRight(2).Substring(0, 1), 1)) ' sWiedervorlageSB1
                            End With


                        Else
                            wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Space(8), 8)) 'dtwv1 =(dd.MM.YY)
                            wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Nullstring, 2)) ' sWiedervorlageGrund1
                            wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(" ", 1)) ' sWiedervorlageturnus1
                            wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Nullstring, 2)) ' sWiedervorlagezeitaufwand1
                            wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(" ", 1)) ' sWiedervorlageSB1
                        End If

                        ' The second slot is filled only when the list holds exactly two
                        ' reminders. With any other count it is written blank and Grund2 stays
                        ' empty.
                        If .colWiedervorlagen.Count = 2 Then

                            With .colWiedervorlagen(1)
                                wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(.dtWiedervorlagedatum.ToString("dd.MM.yy"), 8)) 'dtwv2 =(dd.MM.YY)

                                If .sWiedervorlageGrundAlsTextOrginal.Length > 0 Then
                                    .lWiedervorlageGrund = caktenroutinen.SchreibeWVGrund(.lWiedervorlageGrund, .sWiedervorlageGrundAlsTextOrginal)
                                End If

                                Grund2 = RARuntime.Instance.RAMakeStringFromLong(.lWiedervorlageGrund)


                                wvBinwriter.Write(RARuntime.Instance.RAMakeIntegerFromString(RASubString(Grund2, 0, 2))) ' sWiedervorlageGrund2

                                wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(.sWiedervorlageturnus, 1)) ' sWiedervorlageturnus2
                                wvBinwriter.Write(CShort(.lWiedervorlagezeitaufwand)) ' sWiedervorlagezeitaufwand2
                                wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(RARuntime.Instance.RAToOem(.sWiedervorlageSB).PadRight(2).Substring(0, 1), 1)) ' sWiedervorlageSB2
                            End With

                        Else
                            wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Space(8), 8)) 'dtwv2 =(dd.MM.YY)
                            wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Nullstring, 2)) ' sWiedervorlageGrund2
                            wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(" ", 1)) ' sWiedervorlageturnus2
                            wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Nullstring, 2)) ' sWiedervorlagezeitaufwand2
                            wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(" ", 1)) ' sWiedervorlageSB2
                        End If
                    Else
                        wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Space(8), 8)) 'dtwv1 =(dd.MM.YY)
                        wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Nullstring, 2)) ' sWiedervorlageGrund1
                        wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(" ", 1)) ' sWiedervorlageturnus1
                        wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Nullstring, 2)) ' sWiedervorlagezeitaufwand1
                        wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(" ", 1)) ' sWiedervorlageSB1
                        wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Space(8), 8)) 'dtwv2 =(dd.MM.YY)
                        wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Nullstring, 2)) ' sWiedervorlageGrund2
                        wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(" ", 1)) ' sWiedervorlageturnus2
                        wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Nullstring, 2)) ' sWiedervorlagezeitaufwand2
                        wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(" ", 1)) ' sWiedervorlageSB2
                    End If


                    wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Nullstring, 4)) ' nur 2K4 32Bit

                    If Not .colWiedervorlagen Is Nothing Then
                        If .colWiedervorlagen.Count > 0 Then
                            If .colWiedervorlagen.Count >= 1 Then
                                ' The second character of each staff code goes here, separate from
                                ' the first one stored in the slot. PadRight(2) makes a one-letter
                                ' code give a space. For example, "AB" puts "A" in the slot and
                                ' "B" here.
                                wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(RARuntime.Instance.RAToOem(.colWiedervorlagen(0).sWiedervorlageSB).PadRight(2).Substring(1, 1), 1)) ' sWiedervorlageSB1
                            Else
                                wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(" ", 1)) ' sWiedervorlageSB1
                            End If

                            If .colWiedervorlagen.Count = 2 Then
                                wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(RARuntime.Instance.RAToOem(.colWiedervorlagen(1).sWiedervorlageSB).PadRight(2).Substring(1, 1), 1)) ' sWiedervorlageSB2
                            Else
                                wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(" ", 1)) ' sWiedervorlageSB2
                            End If
                        Else
                            wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray("  ", 2)) ' sWiedervorlageSB1
                        End If
                    Else
                        wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray("  ", 2)) ' sWiedervorlageSB1
                    End If


                    wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(RARuntime.Instance.RAToOem(.sAktenStandort), 17))
                    wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(.lAnzahlAuftraggeber.ToString, 3)) ' lAnzahlAuftraggeber

                    ' The remaining characters of the two reason strings. When a character is
                    ' missing, a NUL is written instead.
                    Dim buf As String = RASubString(Grund1, 2, 1)
                    If buf.Length > 0 Then
                        wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(buf, 1))
                    Else
                        wvBinwriter.Write(ChrW(0))
                    End If
                    buf = RASubString(Grund1, 3, 1)
                    If buf.Length > 0 Then
                        wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(buf, 1))
                    Else
                        wvBinwriter.Write(ChrW(0))
                    End If

                    buf = RASubString(Grund2, 2, 1)
                    If buf.Length > 0 Then
                        wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(buf, 1))
                    Else
                        wvBinwriter.Write(ChrW(0))
                    End If
                    buf = RASubString(Grund2, 3, 1)
                    If buf.Length > 0 Then
                        wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(buf, 1))
                    Else
                        wvBinwriter.Write(ChrW(0))
                    End If

                    ' Prüfung Sicherstellung von Akten
                    ' Prüfungsgrund Bemerkung
                    ' Löschung von Akten
                    ' Löschungsdatum
                    wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Space(66), 24))


                    ' Eakte Onlineauftrag Kennzeichen
                    wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Chr(2), 1))
                    ' Two fixed bytes of value 2 follow 24 spaces of reserve. After them come 14
                    ' more spaces and the stop marker, which brings the record to 100 bytes.
                    wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Chr(2), 1))

                    ' Eakte Onlineauftrag Referenz
                    ' Eakte karesullnr
                    ' Eakte karesultext
                    ' Eakte Wv Insolvent

                    wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Space(66), 14))


                    wvBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Chr(253), 1)) ' P_StopZeichen

                End With

                versuch = 10
            Catch expi As Exception
                MsgBox(expi.ToString)
                versuch = 10
            End Try
        End While

    End Function
    ''' <summary>
    ''' Writes the 120-byte info record: two balances of 11 bytes each, 17 bytes of partner shares,
    ''' 20 entries of 4 bytes and a trailing NUL. Unlike the other writers, an exception is retried
    ''' silently up to 20 times, 500 ms apart, with no message.
    ''' </summary>
    Private Function Schreibe_Info_Speicher(ByVal llfdNummer As Integer, ByVal mvarclsakte As clsAkte) As Boolean
        Dim versuch As Integer
        Dim i As Integer

        'ooho nach hinten verschieben
        While versuch < 20
            ' The gap loop writes placeholder records of 39 spaces, 80 bytes of 235 and a NUL for
            ' every missing slot before the target.
            Try
                ' ADTEILUNGBEG

                'Position auf das "Ende" des Streams setzen...
                For i = CInt(infoBinwriter.BaseStream.Length \ 120) + 1 To llfdNummer - 1
                    infoBinwriter.BaseStream.Position = infoBinwriter.BaseStream.Length

                    ' begintbil ++++++++++++++++++++++++++++++++++++++++++++++++++++++++++ von hier

                    infoBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Space(39), 39))

                    infoBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(New String(Chr(235), 80), 80))
                    infoBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Nullstring, 1))
                    ' begintbil ++++++++++++++++++++++++++++++++++++++++++++++++++++++++++ bis hier

                Next i
                infoBinwriter.BaseStream.Position = (llfdNummer - 1) * 120
                ' ADTEILUNGEND
                ' begintbil ++++++++++++++++++++++++++++++++++++++++++++++++++++++++++ von hier
                With mvarclsakte.clsInfoDatei

                    ' The balance is formatted with the current culture, and "," is replaced by
                    ' ".". For example, 1234.5 gives "1234.50" under a German culture, in an
                    ' 11-byte field.
                    infoBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(.curSaldoAktenkonto.ToString("0.00").Replace(",", ".").Trim, 11))
                    ' begintbil ++++++++++++++++++++++++++++++++++++++++++++++++++++++++++ bis hier
                    infoBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(.curSaldoForderung.ToString("0.00").Replace(",", ".").Trim, 11))

                    Dim Sozinfo As String = String.Empty
                    Dim Sozinfo2 As String = String.Empty

                    If RARuntime.Instance.RADat(184).Trim.Length > 0 Then

                        ' Setting 184 chooses the partner-share layout. A value of 100 or 50
                        ' stores "\" only. A value of 200 stores "*" followed by each share as a
                        ' staff code (1 or 2 characters, per GLOBAL.INI) plus the share as a raw
                        ' character.
                        Select Case Val(RARuntime.Instance.RADat(184))
                            Case 100.0R, 50.0R
                                Sozinfo += "\"
                            Case 200.0R
                                Sozinfo += "*"

                                Dim laengesach As Integer

                                laengesach = 1
                                If mbSachbearbeiterZweistellig Then
                                    laengesach = 2
                                End If

                                For Each d In .colSotietätsAnteile

                                    Sozinfo2 += RARuntime.Instance.RAToOem(d.sSachbearbeiterKürzel).PadRight(laengesach) & Chr(d.lAnteil)
                                Next

                        End Select

                    End If

                    Sozinfo += Sozinfo2

                    'ein weiterer Reservepuffer
                    Sozinfo += New String(Chr(0), 17)

                    ' The string is padded with 17 NULs and cut to 17 bytes. For example, with
                    ' two-character codes, "*" plus three shares takes 10 bytes and the rest is
                    ' NUL.
                    infoBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Sozinfo, 17)) ' 17 Byte

                    ' A non-empty remark is written separately through AktenStandSchreiben, using
                    ' the slot number and the year from Init.
                    If mvarclsakte.clsInfoDatei.sBemerkung.Length > 0 Then
                        caktenroutinen.AktenStandSchreiben(mvarclsakte, llfdNummer, m_Jahrgang, 0)
                    End If
                    ' Only the last 20 entries fit. Older ones are removed from the front of the
                    ' caller's own list until 20 remain.
                    If mvarclsakte.clsInfoDatei.colInfoDatei.Count > 20 Then
                        While mvarclsakte.clsInfoDatei.colInfoDatei.Count <> 20
                            mvarclsakte.clsInfoDatei.colInfoDatei.RemoveAt(0)
                        End While
                    End If
                    ' Each entry is day, month, two-digit year and type, one byte each. Unused
                    ' entries up to 20 are filled with 235.
                    For i = 0 To 19
                        With .colInfoDatei

                            If i < .Count Then
                                With .Item(i)
                                    infoBinwriter.Write(CByte(.dtInfoDatum.ToString("dd"))) ' dtInfoDatum.Tag
                                    infoBinwriter.Write(CByte(.dtInfoDatum.ToString("MM"))) ' dtInfoDatum.Monat
                                    infoBinwriter.Write(CByte(.dtInfoDatum.ToString("yy"))) ' dtInfoDatum.Jahr
                                    infoBinwriter.Write(CByte(.lInfoTyp)) ' Grund
                                End With
                            Else

                                infoBinwriter.Write(CByte(235))
                                infoBinwriter.Write(CByte(235))
                                infoBinwriter.Write(CByte(235))
                                infoBinwriter.Write(CByte(235))

                            End If

                        End With

                    Next i

                    infoBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Chr(0), 1))

                End With

                versuch = 20
            Catch expi As Exception
                versuch += 1
                If versuch <> 20 Then
                    RARuntime.Instance.RABSleep(500)
                End If
            End Try
        End While

    End Function
    ''' <summary>
    ''' Writes the 1464-byte participant record: 30 slots of 48 bytes, then 24 NUL bytes.
    ''' Participants beyond the 30th are not stored. Betreff lines that do not fit into 29 bytes are
    ''' moved out through PutBetreff, and the slot keeps a "#number" reference.
    ''' </summary>
    Private Function Schreibe_bet_Speicher(ByVal llfdNummer As Integer, ByVal mvarclsakte As clsAkte) As Boolean
        Dim versuch As Integer
        Dim i As Integer
        Dim zeile As Int32

        'ooho nach hinten verschieben
        While versuch < 10
            ' Each missing record before the target is filled with 30 empty slots (NUL address,
            ' spaces, NULs) plus 24 NULs.
            Try
                'Position auf das "Ende" des Streams setzen...
                For i = CInt(betBinwriter.BaseStream.Length \ 1464) + 1 To llfdNummer - 1
                    betBinwriter.BaseStream.Position = betBinwriter.BaseStream.Length

                    For zeile = 0 To 29
                        betBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Nullstring, 4)) ' iAdressnummer
                        betBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Space(4), 4)) ' sKennzeichen(4)
                        betBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Nullstring, 40))
                    Next

                    betBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Nullstring, 24))
                Next i
                betBinwriter.BaseStream.Position = (llfdNummer - 1) * 1464


                'kl hoch runter

                For zeile = 0 To 29
                    If zeile < mvarclsakte.colAktenbeteiligte.Count Then
                        With mvarclsakte.colAktenbeteiligte.Item(zeile)

                            ' The 48 bytes of a slot: address 4, mark 4, contact 1, tax flag 1,
                            ' sub-participants 2, Betreff 29, kind 1, rank 2, deductible 2 + 1,
                            ' and 1 NUL.
                            betBinwriter.Write(.lAdressnummer)

                            betBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(RARuntime.Instance.RAToOem(.sKennzeichen), 4)) ' sKennzeichen(4)

                            betBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Chr(.lAnsprechpartnerNr), 1)) ' sAnsprechpartnerNr
                            Dim jotte As Byte
                            ' Deactivated participants are stored as the input-tax value plus 10.
                            ' For example, 1 and deactivated becomes 11.
                            jotte = .yVorsteuerabzug
                            If .bDeaktiviert Then jotte += CByte(10)

                            betBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Chr(jotte), 1)) ' yVorsteuerabzug


                            betBinwriter.Write(CShort(.lUnterbeteiligte)) ' lUnterbeteiligte

                            Dim becolon As String = String.Empty
                            ' A given Betreff number stores the lines under that number. The
                            ' counter in DatDollar 112 is raised when this number is higher than
                            ' the one stored there, so later free numbers do not collide with it.
                            Dim lngBetreffNummer As Integer = CInt(Val(.sBetreffnummer))

                            If lngBetreffNummer > 0 Then

                                If caktenroutinen.PutBetreff(lngBetreffNummer, .sBetreffzeile1, .sBetreffzeile2, .sBetreffzeile3) Then
                                    Dim dbreta As String = String.Empty

                                    If RARuntime.Instance.RADatDollarEx(112, dbreta) = 0 Then
                                        Dim merker As Integer = CInt(Val(dbreta))

                                        If lngBetreffNummer > merker Then
                                            RARuntime.Instance.RAWriteDatDollar(112, CStr(lngBetreffNummer))
                                        End If
                                    End If
                                End If
                            Else

                                lngBetreffNummer = 0

                                If Len(.sBetreffzeile1) > 29 Or Len(.sBetreffzeile2) > 0 Or Len(.sBetreffzeile3) > 0 Then
                                    If caktenroutinen.FreiBetreffNr_ermitteln(lngBetreffNummer) Then
                                        caktenroutinen.PutBetreff(lngBetreffNummer, .sBetreffzeile1, .sBetreffzeile2, .sBetreffzeile3)
                                    End If
                                Else
                                    becolon = .sBetreffzeile1
                                End If
                            End If

                            If lngBetreffNummer > 0 Then
                                .sBetreffzeile1 = "#" & lngBetreffNummer
                            End If

                            betBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(.sBetreffzeile1, 29)) ' sBetreffzeile1
                            betBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Chr(.lBeteiligtenArt), 1)) ' Art
                            betBinwriter.Write(CShort(.lRangfolge)) ' Rang

                            ' The integer part of the deductible is packed into 2 bytes by
                            ' RAMakeStringFromInteger. A further byte is built from the Str text
                            ' split at "." by RASplitABC and converted with CByte.
                            betBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(RARuntime.Instance.RAMakeStringFromInteger(Fix(CShort(.dSelbstbeteiligung))) & Nullstring, 2)) ' Selbstbeteiligung Integer

                            Dim Vorkommastring As String = Str(.dSelbstbeteiligung)
                            RARuntime.Instance.RASplitABC(Vorkommastring, Vorkommastring, ".")
                            Dim Vorkommabyte As Byte = 0
                            If Vorkommastring.Length > 0 Then
                                Vorkommabyte = CByte(Vorkommastring)
                            End If
                            betBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Chr(Vorkommabyte), 1))
                            betBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Nullstring, 1))
                        End With
                    Else
                        betBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Nullstring, 4))
                        betBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Space(4), 4)) ' sKennzeichen(4)
                        betBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Nullstring, 40))
                    End If

                Next
                ' The 24 trailing NULs complete 30 × 48 + 24 = 1464 bytes, the record size used
                ' for seeking.
                betBinwriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Nullstring, 24)) ' nur 2K8 64Bit

                versuch = 10
            Catch expi As Exception
                MsgBox(expi.ToString)
                versuch = 10
            End Try
        End While

    End Function
    ''' <summary>
    ''' Writes the 100-byte AB record: 60 NUL bytes, surcharge kind, 3 reserve bytes, the surcharge
    ''' as a Double, the fee-agreement date as an OLE day number, the memo colour, 5 bytes of
    ''' dictation mark and 15 NULs. An exception shows a message box and the write is not retried.
    ''' </summary>
    Private Function Schreibe_AB_Speicher(ByVal llfdNummer As Integer, ByVal mvarclsakte As clsAkte) As Boolean
        Dim versuch As Integer
        Dim i As Integer

        'ooho nach hinten verschieben
        While versuch < 10
            Try
                ' Missing slots before the target are filled with 100 NUL bytes each, then the
                ' writer seeks to (llfdNummer − 1) × 100.
                With abBinwriter
                    'Position auf das "Ende" des Streams setzen...
                    For i = CInt(.BaseStream.Length \ 100) + 1 To llfdNummer - 1
                        .BaseStream.Position = .BaseStream.Length
                        .Write(clsAktenroutinen.ConvertString_ToByteArray(Nullstring, 100))
                    Next i
                    .BaseStream.Position = (llfdNummer - 1) * 100

                    .Write(clsAktenroutinen.ConvertString_ToByteArray(Nullstring, 60))

                    .Write(clsAktenroutinen.ConvertString_ToByteArray(Chr(mvarclsakte.OnlineAufschlagArt), 1)) ' OnlineAufschlagArt


                    .Write(clsAktenroutinen.ConvertString_ToByteArray(Nullstring, 3)) ' Reserve

                    ' The surcharge is written as an 8-byte Double. The date after it is a whole
                    ' day number, like the other date fields.
                    .Write(CDbl(mvarclsakte.dOnlineAufschlag)) ' OnlineAufschlag


                    .Write(CInt(Math.Floor(mvarclsakte.dtHonorarvereinbarung.ToOADate())))

                    .Write(mvarclsakte.lFarbeAktennotiz)

                    .Write(clsAktenroutinen.ConvertString_ToByteArray(RARuntime.Instance.RAToOem(mvarclsakte.sDiktatzeichenErsteller), 5))

                    .Write(clsAktenroutinen.ConvertString_ToByteArray(Nullstring, 15))

                End With
                versuch = 10
            Catch expi As Exception
                MsgBox(expi.ToString)
                versuch = 10
            End Try
        End While

    End Function

End Class
