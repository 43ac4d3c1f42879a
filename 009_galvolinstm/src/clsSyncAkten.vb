' Copies case files year by year from the regular data pool into a target pool, and stores the job
' definitions that decide which cases are copied. Jobs are clsSyncFilter objects kept as one
' serialized list in an XML file under the pool's "standard" folder. LeseSyncAktenfilter reads
' that list, liefereJobs turns it into menu captions, and SyncAkten loads the filter with the
' given job number into m_cFilter. For each year, SyncAkten first clears the target's files for
' that year, then copies every case that entsprichtFilter accepts. Progress and errors are
' reported only through events, so callers must attach handlers before starting.
Imports galvolin.common
Imports galvolin.common.ramain
Imports System.Xml.Serialization
Imports System.Windows.Forms.ListBox
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.FileIO
Imports rm.datenhaltung

Public Class clsSyncAkten

    ''' <summary>
    ''' Progress events are raised once per run, once per year (with that year's highest case number
    ''' as the maximum), every 16th case, and once at the end.
    ''' </summary>
    Public Event starteprogress()
    Public Event starteprogressJahrgang(Jahrgang As String, MaxAnzahlAkten As Integer)
    Public Event progress(AnzahlSyncAkten As Integer)
    Public Event beendeprogress()
    ''' <summary>
    ''' Carries every error text; SyncAkten and the delete helpers report failures here instead of
    ''' throwing.
    ''' </summary>
    Public Event Fehlernachricht(Nachricht As String)

    ''' <summary>
    ''' The active job filter, shared by cFilter, SyncAkten and entsprichtFilter; SyncAkten
    ''' overwrites it with the stored filter for the job number.
    ''' </summary>
    Private m_cFilter As clsSyncFilter
    ''' <summary>
    ''' Opens the job editor modally for one job and target path; returns True only if the dialog
    ''' was closed with OK.
    ''' </summary>
    Public Function StarteAktenJobEingabe(Jobnummer As Integer, zielpfad As String) As Boolean
        Dim dialog As New frmSyncAkten(Jobnummer, zielpfad)
        dialog.ShowDialog()
        Return dialog.DialogResult = DialogResult.OK
    End Function

    ''' <summary>
    ''' Returns exactly nine captions "1)" to "9)". Each caption gets the name of the first stored
    ''' filter with that job number appended, for example "1) Alle Akten". Numbers without a stored
    ''' filter stay bare.
    ''' </summary>
    Public Function liefereJobs() As List(Of String)
        Dim ergebnis As New List(Of String)
        Dim lst As List(Of clsSyncFilter) = LeseSyncAktenfilter()
        For icount = 1 To 9
            Dim i = icount.ToString + ")"
            Dim sjobnummer As String = icount.ToString
            ' Job numbers are stored as strings, so the comparison is against the string form of
            ' the loop counter.
            Dim lstfilter As List(Of clsSyncFilter) = lst.FindAll(
                                              Function(c As clsSyncFilter)
                                                  Return c.Jobnummer = sjobnummer
                                              End Function)
            If lstfilter.Count > 0 Then
                i += " " + lstfilter(0).Jobname
            End If
            lstfilter = Nothing
            ergebnis.Add(i)

        Next
        Return ergebnis
    End Function

    ''' <summary>
    ''' The getter creates an empty filter on first access, so callers never get Nothing back, even
    ''' after Nothing was assigned.
    ''' </summary>
    Public Property cFilter() As clsSyncFilter
        Get
            If m_cFilter Is Nothing Then
                m_cFilter = New clsSyncFilter
            End If
            Return m_cFilter
        End Get
        Set(value As clsSyncFilter)
            m_cFilter = value
        End Set
    End Property
    ''' <summary>
    ''' Target pool root; it must be set before löscheDaten runs, because löscheDatei and löschePfad
    ''' resolve every path against it.
    ''' </summary>
    Private m_Zielpfad As String
    Public Function SyncAkten(Jobnummer As Integer, zielpfad As String) As Boolean
        m_Zielpfad = zielpfad
        ' Only the first filter whose job number matches is used. If none matches, m_cFilter keeps
        ' whatever it held before.
        Dim lstfilter As List(Of clsSyncFilter) = LeseSyncAktenfilter.FindAll(
                                              Function(c As clsSyncFilter)
                                                  Return c.Jobnummer = Jobnummer.ToString
                                              End Function)
        If lstfilter.Count > 0 Then
            m_cFilter = lstfilter(0)
        End If
        lstfilter = Nothing
        ' Val returns 0 for an empty, missing or non-numeric start year, so such a filter stops
        ' the run before anything is deleted.
        If Val(m_cFilter.vonJahrgang) = 0 Then
            RaiseEvent Fehlernachricht("Fehlerhafter Filter: " + Jobnummer.ToString)
            Return False
        End If
        Dim aktenDLL_Quelle As New clsAktenroutinen()
        Dim aktenDLL_Ziel As New clsAktenroutinen()
        ' The target routines write into the alternative pool at zielpfad, while the source
        ' routines keep the default pool.
        aktenDLL_Ziel.sAlternativerPool = zielpfad
        RaiseEvent starteprogress()
        ' "Aktuelles Jahr" is the placeholder written by LeseSyncAktenfilter's default job. It is
        ' replaced here on the shared filter object, so the loop bounds below are both numeric.
        If m_cFilter.bisJahrgang = "Aktuelles Jahr" Then
            m_cFilter.bisJahrgang = Now().Year.ToString
        End If
        For JahrgangFor As Integer = CInt(m_cFilter.vonJahrgang) To CInt(m_cFilter.bisJahrgang)
            'akten lesen
            Dim etzteAkte As Integer = aktenDLL_Quelle.AktenDLL_LieferLetzteAktenNr(JahrgangFor)
            RaiseEvent starteprogressJahrgang("Jahrgang: " + JahrgangFor.ToString, etzteAkte)
            ' Copying a year only starts after all of its target files have been deleted; if any
            ' delete fails, the whole year is skipped and reported.
            If löscheDaten(JahrgangFor) = True Then

                For startc As Integer = 1 To etzteAkte
                    ' Case numbers run from 1 to the year's last number and take the form
                    ' "number/two-digit year". For example, case 7 of 2023 becomes "7/23".
                    Dim sAktenzeichen As String = startc.ToString + "/" + JahrgangFor.ToString.Substring(2, 2)
                    Dim clsAkte As clsAkte = aktenDLL_Quelle.getakte_net(sAktenzeichen, clsAktenroutinen.raEnumlleseart.RaAlleDatenLesen, False)
                    ' Throttles progress reporting to cases 16, 32, 48 and so on.
                    If (startc Mod 16) = 0 Then
                        RaiseEvent progress(startc)
                    End If

                    ' A case with a missing or empty case number is treated as not existing, so
                    ' gaps in the numbering are skipped.
                    If Not clsAkte.sAktennummer Is Nothing Then
                        If clsAkte.sAktennummer.Length > 0 Then
                            ' These flags are set before each PutAkte so the target accepts
                            ' writing the case as a new one.
                            aktenDLL_Ziel.AktenDLL_PutAkteNeueAkte = True
                            aktenDLL_Ziel.AktenDLL_PutAkteZulassen = True
                            If entsprichtFilter(clsAkte) Then
                                aktenDLL_Ziel.PutAkte(sAktenzeichen, clsAkte)
                            End If

                        End If
                    End If
                Next
            Else                 'löschen hat nicht geklappt
                RaiseEvent Fehlernachricht("Wegen eines Fehlers beim Löschen keine Synchronisation der Daten des Jahrgangs: " + JahrgangFor.ToString)

            End If

        Next

        'Unterakten

        For i_unterakte_jahrgang = SubtractYearOffset(CInt(m_cFilter.vonJahrgang)) To SubtractYearOffset(CInt(m_cFilter.bisJahrgang))
            'akten lesen
            Dim etzteAkte As Integer = aktenDLL_Quelle.AktenDLL_LieferLetzteAktenNr(i_unterakte_jahrgang)
            ' The sub-case pass mirrors the main loop over the year range converted by
            ' SubtractYearOffset. The caption and error texts convert back with AddYearOffset, so
            ' the user sees the same year span. Unlike the main loop, a read case is put without
            ' checking its case number.
            RaiseEvent starteprogressJahrgang("Unterakten Jahrgang: " + AddYearOffset(i_unterakte_jahrgang).ToString, etzteAkte)
            If löscheDaten(i_unterakte_jahrgang) = True Then
                For startc As Integer = 1 To etzteAkte
                    Dim sAktenzeichen As String = startc.ToString + "/" + i_unterakte_jahrgang.ToString.Substring(2, 2)
                    Dim clsAkte As clsAkte = aktenDLL_Quelle.getakte_net(sAktenzeichen, clsAktenroutinen.raEnumlleseart.RaAlleDatenLesen, False)
                    If (startc Mod 16) = 0 Then
                        RaiseEvent progress(startc)
                    End If

                    aktenDLL_Ziel.AktenDLL_PutAkteNeueAkte = True
                    aktenDLL_Ziel.AktenDLL_PutAkteZulassen = True
                    If entsprichtFilter(clsAkte) Then
                        aktenDLL_Ziel.PutAkte(sAktenzeichen, clsAkte)
                    End If
                Next
            Else                 'löschen hat nicht geklappt
                RaiseEvent Fehlernachricht(
                                "Wegen eines Fehlers beim Löschen keine Synchronisation der Daten der Unterakten des Jahrgangs: " +
                                AddYearOffset(i_unterakte_jahrgang).ToString)
            End If

        Next

        ' Reached whether or not individual years failed. The True result only means the run
        ' finished; per-year failures come through Fehlernachricht.
        RaiseEvent beendeprogress()
        aktenDLL_Quelle = Nothing
        aktenDLL_Ziel = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Deletes one file under the target's "pr" folder. A missing file counts as success, so a
    ''' first sync into an empty target goes ahead.
    ''' </summary>
    Private Function löscheDatei(sFilename As String) As Boolean
        sFilename = FileIO.FileSystem.CombinePath(m_Zielpfad, "pr\" + sFilename)
        If FileIO.FileSystem.FileExists(sFilename) Then
            Try
                FileIO.FileSystem.DeleteFile(sFilename)
                Return True
            Catch ex As Exception
                ' The exception text is reported and False is returned, which makes löscheDaten
                ' abandon the year.
                RaiseEvent Fehlernachricht(ex.Message + vbCr + "Beim Löschen der Datei: " + sFilename)
                Return False
            End Try
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Deletes a directory relative to the target root, including all of its contents; a missing
    ''' directory counts as success.
    ''' </summary>
    Private Function löschePfad(pfadname As String) As Boolean
        pfadname = FileIO.FileSystem.CombinePath(m_Zielpfad, pfadname)
        If FileIO.FileSystem.DirectoryExists(pfadname) Then
            Try
                FileIO.FileSystem.DeleteDirectory(pfadname, DeleteDirectoryOption.DeleteAllContents)
                Return True
            Catch ex As Exception
                RaiseEvent Fehlernachricht(ex.Message + vbCr + "Beim Löschen des Verzeichnisses: " + pfadname)
                Return False
            End Try
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Clears the target's data for one year, stopping at the first failure. Most names use the
    ''' last two digits of the year (2023 gives "pr-23" and "memo\23"), but "bet-" uses the full
    ''' year ("bet-2023").
    ''' </summary>
    Private Function löscheDaten(iJahrgang As Integer) As Boolean
        Dim sJahrgang As String = iJahrgang.ToString.Substring(2, 2)
        If Not löscheDatei("pr-" + sJahrgang) Then Return False
        If Not löscheDatei("pb-" + sJahrgang) Then Return False
        If Not löscheDatei("wv-" + sJahrgang) Then Return False
        If Not löscheDatei("ab-" + sJahrgang) Then Return False
        If Not löscheDatei("info-" + sJahrgang) Then Return False
        If Not löscheDatei("bet-" & iJahrgang) Then Return False
        If Not löschePfad("memo\" + iJahrgang.ToString.Substring(2, 2)) Then Return False
        If Not löschePfad("pr\aktstand\" + iJahrgang.ToString.Substring(2, 2)) Then Return False
        ' Both the current year and the synced year must be after 2020. In that case the full-year
        ' files and folders (for example "pr-2023" and "memo\2023") and the "u" variants such as
        ' "pru-2023" are removed as well.
        If System.DateTime.Today.Year > 2020 And iJahrgang > 2020 Then
            If Not löscheDatei("pr-" & iJahrgang) Then Return False
            If Not löscheDatei("pb-" & iJahrgang) Then Return False
            If Not löscheDatei("wv-" & iJahrgang) Then Return False
            If Not löscheDatei("ab-" & iJahrgang) Then Return False
            If Not löscheDatei("info-" & iJahrgang) Then Return False
            If Not löschePfad("memo\" & iJahrgang) Then Return False
            If Not löschePfad("pr\aktstand\" & iJahrgang) Then Return False
            If Not löscheDatei("pru-" & iJahrgang) Then Return False
            If Not löscheDatei("pbu-" & iJahrgang) Then Return False
            If Not löscheDatei("wvu-" & iJahrgang) Then Return False
            If Not löscheDatei("abu-" & iJahrgang) Then Return False
            If Not löscheDatei("infou-" & iJahrgang) Then Return False
        End If

        Return True
    End Function


    ''' <summary>
    ''' Applies the filter's rules in order and rejects on the first mismatch. An empty
    ''' Sachbearbeiter, Referat or Mandant list means no restriction on that field.
    ''' </summary>
    Private Function entsprichtFilter(clsAkte As clsAkte) As Boolean
        With m_cFilter
            If .bMitAbgelegtenAkten = False And clsAkte.bAkteIstAbgelegt = True Then
                Return False
            End If
            If .bMitNotarakten = False And clsAkte.bNotarAkte = True Then
                Return False
            End If
            If .lstSachbearbeiter.Count > 0 Then
                If .lstSachbearbeiter.FindAll(Function(c As String)
                                                  Return c = clsAkte.sAktensachbearbeiter
                                              End Function).Count = 0 Then
                    Return False
                End If
            End If
            If .lstReferate.Count > 0 Then
                If .lstReferate.FindAll(Function(c As String)
                                            ' Referate are compared as two-digit strings, so
                                            ' Referat 5 matches the stored entry "05" but not "5".
                                            Return c = clsAkte.lReferat.ToString("00")
                                        End Function).Count = 0 Then
                    Return False
                End If
            End If
            ' The Mandant check is the last rule. A case passes as soon as any participant of type
            ' Mandant has an address number in the list; otherwise it is rejected.
            If .lstMandantenAdresse.Count > 0 Then
                For Each befindet As clsAktenbeteiligter In clsAkte.colAktenbeteiligte
                    If befindet.lBeteiligtenArt = RABeteiligtenArt.RaMandant Then
                        If .lstMandantenAdresse.FindAll(Function(c As Integer)
                                                            Return c = befindet.lAdressnummer
                                                        End Function).Count > 0 Then
                            Return True ' gefunden
                        End If
                    End If
                Next
                Return False 'nicht gefunden

            End If
        End With
        Return True ' alles durch kein filter ausgeschlossen
    End Function


    ''' <summary>
    ''' Overwrites the job file, because FileMode.Create truncates any existing file, and writes the
    ''' whole list as UTF-16 XML. A serialization error is only shown in a message box, and the
    ''' function still returns True.
    ''' </summary>
    Public Shared Function SchreibeSyncAktenfilter(lstSyncAktenfilter As List(Of clsSyncFilter)) As Boolean
        Const filedummy As String = "Aktenjob.xml"
        Dim filename As String = FileIO.FileSystem.CombinePath(RARuntime.Instance.RAPlatz.sPoolPath, "standard\" + filedummy)
        Using stream As IO.Stream = New IO.FileStream(filename, IO.FileMode.Create)
            Dim xml_writer As Xml.XmlWriter = New Xml.XmlTextWriter(stream, System.Text.Encoding.Unicode)
            Dim serialiser As XmlSerializer = New XmlSerializer(lstSyncAktenfilter.GetType)
            Try
                serialiser.Serialize(xml_writer, lstSyncAktenfilter)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Information)
            End Try
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Reads the job list from the same file that SchreibeSyncAktenfilter writes. If the file is
    ''' missing, it returns one default job "1"/"Alle Akten" covering all years up to the current
    ''' one. If the file cannot be read, it shows the error and returns an empty list.
    ''' </summary>
    Public Shared Function LeseSyncAktenfilter() As List(Of clsSyncFilter)
        Dim result As New List(Of clsSyncFilter)
        Const filedummy As String = "Aktenjob.xml"
        Dim filename As String = FileIO.FileSystem.CombinePath(RARuntime.Instance.RAPlatz.sPoolPath, "standard\" + filedummy)
        If FileIO.FileSystem.FileExists(filename) Then
            Using stream As IO.Stream = New IO.FileStream(filename, IO.FileMode.Open)
                Dim serialiser As XmlSerializer = New XmlSerializer(result.GetType)
                Try
                    Return serialiser.Deserialize(stream)
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Information)
                End Try
            End Using
        Else
            Dim neuFilter As New clsSyncFilter
            Dim aktenroutinen As New clsAktenroutinen
            Dim iVonJahrMin, iVonJahrMAX As Integer
            ' The default job starts at the earliest year reported by the case routines; the
            ' maximum year is not used, because "Aktuelles Jahr" is resolved only when a sync
            ' runs.
            aktenroutinen.AktenDLL_AktenJahrgängeErmitteln(iVonJahrMin, iVonJahrMAX)
            neuFilter.vonJahrgang = iVonJahrMin.ToString
            neuFilter.bisJahrgang = "Aktuelles Jahr"
            neuFilter.bMitAbgelegtenAkten = True
            neuFilter.bMitNotarakten = True
            neuFilter.Jobname = "Alle Akten"
            neuFilter.Jobnummer = "1"
            result.Add(neuFilter)
        End If
        Return result
    End Function
End Class

''' <summary>
''' One stored sync job: a job number and name, a year range, and the inclusion rules that
''' entsprichtFilter checks. Its public properties make up the XML written to the job file.
''' </summary>
Public Class clsSyncFilter
    Private m_lstSachbearbeiter As List(Of String)
    Private m_lstReferate As List(Of String)
    Private m_vonJahrgang As String
    Private m_bisJahrgang As String
    Private m_bMitNotarakten As Boolean
    Private m_bMitAbgelegtenAkten As Boolean
    Private m_lstMandantenAdresse As List(Of Integer)
    Private m_Jobnummer As String
    Private m_Jobname As String

    ''' <summary>
    ''' This getter and the other list getters create an empty list on demand, so deserialized or
    ''' new filters never give Nothing to entsprichtFilter.
    ''' </summary>
    Public Property lstMandantenAdresse() As List(Of Integer)
        Get
            If m_lstMandantenAdresse Is Nothing Then
                m_lstMandantenAdresse = New List(Of Integer)
            End If
            Return m_lstMandantenAdresse
        End Get
        Set(value As List(Of Integer))
            m_lstMandantenAdresse = value
        End Set
    End Property


    Public Property lstSachbearbeiter() As List(Of String)
        Get
            If m_lstSachbearbeiter Is Nothing Then
                m_lstSachbearbeiter = New List(Of String)
            End If
            Return m_lstSachbearbeiter
        End Get
        Set(value As List(Of String))
            m_lstSachbearbeiter = value
        End Set
    End Property

    Public Property lstReferate() As List(Of String)
        Get
            If m_lstReferate Is Nothing Then
                m_lstReferate = New List(Of String)
            End If
            Return m_lstReferate
        End Get
        Set(value As List(Of String))
            m_lstReferate = value
        End Set
    End Property

    Public Property vonJahrgang() As String
        Get
            Return m_vonJahrgang
        End Get
        Set(value As String)
            m_vonJahrgang = value
        End Set
    End Property

    ''' <summary>
    ''' Kept as a string because it may hold the placeholder "Aktuelles Jahr" instead of a year
    ''' number.
    ''' </summary>
    Public Property bisJahrgang() As String
        Get
            Return m_bisJahrgang
        End Get
        Set(value As String)
            m_bisJahrgang = value
        End Set
    End Property

    Public Property bMitNotarakten() As Boolean
        Get
            Return m_bMitNotarakten
        End Get
        Set(value As Boolean)
            m_bMitNotarakten = value
        End Set
    End Property

    Public Property bMitAbgelegtenAkten() As Boolean
        Get
            Return m_bMitAbgelegtenAkten
        End Get
        Set(value As Boolean)
            m_bMitAbgelegtenAkten = value
        End Set
    End Property

    Public Property Jobnummer() As String
        Get
            Return m_Jobnummer
        End Get
        Set(value As String)
            m_Jobnummer = value
        End Set
    End Property

    Public Property Jobname() As String
        Get
            Return m_Jobname
        End Get
        Set(value As String)
            m_Jobname = value
        End Set
    End Property
End Class
