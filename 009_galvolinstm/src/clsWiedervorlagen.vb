' Models resubmission entries and turns their reason numbers into text. colWiedervorlagen is a
' list of entries tied to a file number and an optional alternative pool path, from which it
' derives a storage folder below the pool's wv directory. Each clsWiedervorlagen holds one entry's
' values as properties and loads its reason text lazily through the shared WVGrundLesen.
' WVGrundLesen picks its source by number range: the TextWV mask or standard text below 100, the
' 40-character records of pr\WVGrund for the higher range, and built-in texts for a reserved
' block.
Option Explicit On

Imports System.Runtime.CompilerServices
Imports galvolin.ui
Imports galvolin.common.ramain
Imports Selvolio.Central.Ui.Dialogs

<Serializable()> Public Class colWiedervorlagen : Inherits List(Of clsWiedervorlagen)
    Private msAktenNummer As String = String.Empty
    Private msAlternativerPoolPath As String = String.Empty

    Friend Property sAktennummer() As String
        Get
            Return msAktenNummer
        End Get
        Set(ByVal value As String)
            msAktenNummer = value
        End Set
    End Property

    Friend Property sAlternativerPoolpath() As String
        Get
            Return msAlternativerPoolPath
        End Get
        Set(ByVal value As String)
            msAlternativerPoolPath = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the alternative pool path when it is non-empty and the workstation pool path otherwise.
    ''' It appends the wv folder and descends into the folder for the file number; with no file
    ''' number set, the wv folder itself is returned.
    ''' </summary>
    Public ReadOnly Property sZusatzVerzeichnis() As String
        Get
            Dim s As String
            If Len(msAlternativerPoolPath) > 0 Then
                s = msAlternativerPoolPath
            Else
                s = RAPLATZ.sPoolPath
            End If
            s = RARuntime.Instance.RAAddBackSlash(s) & "wv"

            s = GetResubmissionNoteDirectory(s, msAktenNummer)

            Return s
        End Get
    End Property

    ''' <summary>
    ''' Maps a file number to a folder two levels below pathToWvDir. A sub-file suffix is cut off
    ''' first and RASplitABC splits the rest at '/'. The last two characters of sAreaDir name the
    ''' first level, and the number left in s picks a block of 100 for the second level.
    ''' </summary>
    Public Shared Function GetResubmissionNoteDirectory(pathToWvDir As String, aktenNr As String) As String
        If String.IsNullOrWhiteSpace(aktenNr) Then
            Return pathToWvDir
        End If

        Dim sAreaDir = String.Empty
        Dim LoDummy As Integer
        Dim s = aktenNr
        If IsUnterAktenNummer(s, LoDummy) Then
            s = Left(s, LoDummy - 1)
        End If
        RARuntime.Instance.RASplitABC(s, sAreaDir, "/")
        ' Val reads the leading number and Mod 1000 keeps its last three digits, so 12345 becomes
        ' 345.
        Dim lAreaDir = CInt(Val(s) Mod 1000)
        Dim lSelection = 0
        Dim lIntervall = 99
        ' Steps the range up by 100 until it covers the number. 345 passes 99, 199 and 299 and
        ' ends at 300 to 399, while anything up to 99 never enters the loop and gives 000-099.
        Do While lIntervall < lAreaDir
            lSelection += 100
            lIntervall += 100
        Loop
        ' Right with the "00" prefix pads to three digits, so 0 becomes 000 and 99 becomes 099.
        Dim sSelectionDir As String = Right(sAreaDir, 2) & "\" & Right("00" & lSelection, 3) & "-" & Right("00" & lIntervall, 3)
        Return System.IO.Path.Combine(pathToWvDir, sSelectionDir)
    End Function

End Class

<Serializable()> Public Class clsWiedervorlagen
    Private m_sWiedervorlageturnus As String = String.Empty
    Private m_dtWiedervorlagedatum As Date
    Private m_lWiedervorlageGrund As Integer
    Private m_lWiedervorlagezeitaufwand As Integer
    Private m_sWiedervorlageSB As String = String.Empty
    Private mvarsWiedervorlageGrundAlsTextOrginal As String = String.Empty
    Private m_sGUID As String = String.Empty
    Private m_sWiedervorlageGrund As String = String.Empty
    Private m_sBemerkung As String = String.Empty

    ''' <summary>
    ''' When a reason number is set and nothing is cached, the getter loads the text through
    ''' WVGrundLesen. An empty result is not remembered, so the lookup repeats on the next access.
    ''' The setter trims the value and passes it through RASubString(0, 40).
    ''' </summary>
    Public Property sWiedervorlageGrundAlsTextOrginal() As String
        Get
            If m_lWiedervorlageGrund > 0 AndAlso Len(mvarsWiedervorlageGrundAlsTextOrginal) = 0 Then
                mvarsWiedervorlageGrundAlsTextOrginal = WVGrundLesen(m_lWiedervorlageGrund)
            End If
            Return mvarsWiedervorlageGrundAlsTextOrginal
        End Get
        Set(ByVal Value As String)
            mvarsWiedervorlageGrundAlsTextOrginal = Value.Trim.RASubString(0, 40)
        End Set
    End Property

    ''' <summary>
    ''' Uses the same lazy load, then applies RASplitABC with '#', '&amp;' and '*' in turn. Only
    ''' what remains in sTemp is returned; the parts split into sAlterText are discarded.
    ''' </summary>
    Public ReadOnly Property sWiedervorlageGrundAlsText() As String
        Get
            Dim sAlterText As String = String.Empty
            Dim sTemp As String = String.Empty

            If m_lWiedervorlageGrund > 0 AndAlso Len(mvarsWiedervorlageGrundAlsTextOrginal) = 0 Then
                mvarsWiedervorlageGrundAlsTextOrginal = WVGrundLesen(m_lWiedervorlageGrund)
            End If
            sTemp = mvarsWiedervorlageGrundAlsTextOrginal
            ' abtrennen der Variablen '#' '&' '*' ...
            RARuntime.Instance.RASplitABC(sTemp, sAlterText, "#")
            RARuntime.Instance.RASplitABC(sTemp, sAlterText, "&")
            RARuntime.Instance.RASplitABC(sTemp, sAlterText, "*")
            Return sTemp
        End Get
    End Property

    Public Property dtWiedervorlagedatum() As Date
        Get
            Return m_dtWiedervorlagedatum
        End Get
        Set(ByVal Value As Date)
            m_dtWiedervorlagedatum = Value
        End Set
    End Property

    Public Property lWiedervorlageGrund() As Integer
        Get
            Return m_lWiedervorlageGrund
        End Get
        Set(ByVal Value As Integer)
            m_lWiedervorlageGrund = Value
        End Set
    End Property

    Public Property lWiedervorlagezeitaufwand() As Integer
        Get
            Return m_lWiedervorlagezeitaufwand
        End Get
        Set(ByVal Value As Integer)
            m_lWiedervorlagezeitaufwand = Value
        End Set
    End Property

    Public Property sWiedervorlageSB() As String
        Get
            Return m_sWiedervorlageSB
        End Get
        Set(ByVal Value As String)
            m_sWiedervorlageSB = Value
        End Set
    End Property

    Public Property sWiedervorlageturnus() As String
        Get
            Return m_sWiedervorlageturnus
        End Get
        Set(ByVal Value As String)
            m_sWiedervorlageturnus = Value
        End Set
    End Property

    Public Property sGUID() As String
        Get
            Return m_sGUID
        End Get
        Set(ByVal Value As String)
            m_sGUID = Value
        End Set
    End Property

    Public Property sWiedervorlageGrund() As String
        Get
            Return m_sWiedervorlageGrund
        End Get
        Set(ByVal Value As String)
            m_sWiedervorlageGrund = Value
        End Set
    End Property

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The cached reason text starts empty, so the first read of either text property loads it from
    ''' the reason number; the GUID is kept in its string form.
    ''' </summary>
    Friend Sub New(ByVal Turnus As String, ByVal Datum As Date, ByVal Grund As Integer, ByVal Zeit As Integer, ByVal SB As String, ByVal sGuid As System.Guid, ByVal sGrund As String, ByVal Bemerkung As String)
        m_sWiedervorlageturnus = Turnus
        m_dtWiedervorlagedatum = Datum
        m_lWiedervorlageGrund = Grund
        m_lWiedervorlagezeitaufwand = Zeit
        m_sWiedervorlageSB = SB
        mvarsWiedervorlageGrundAlsTextOrginal = String.Empty
        m_sGUID = sGuid.ToString
        m_sWiedervorlageGrund = sGrund
        m_sBemerkung = Bemerkung
    End Sub

    Public Shared Function WVGrundLesen(ByVal lWVNummer As Integer) As String
        Return WVGrundLesen(lWVNummer, String.Empty)
    End Function

    ''' <summary>
    ''' Returns the text for a reason number, or an empty string. Errors, including a
    ''' TimeoutException when another user holds the file, are shown in an error dialog and also
    ''' yield an empty string.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining Or MethodImplOptions.NoOptimization)>
    Public Shared Function WVGrundLesen(ByVal lWVNummer As Integer, ByVal alternativerPoolpath As String) As String
        Dim Textdatei As String
        Dim sDatenText As String
        Dim sLines() As String
        Dim bRetVal As Boolean
        WVGrundLesen = String.Empty

        Try
            ' bRetVal records the source format: True means the mask file with one line per
            ' number, False means the standard text file.
            bRetVal = True      'Voreinstellung, Maske und nicht MASKMEMO verwenden
            ' With an alternative pool, the mask file is taken from there, falling back to the
            ' data path's MAS folder when it is absent.
            If Not String.IsNullOrEmpty(alternativerPoolpath) Then
                Textdatei = RARuntime.Instance.RAAddBackSlash(alternativerPoolpath) & "MAS\TextWV.msk"
                If RARuntime.Instance.RAFileExist(Textdatei) = 0 Then
                    Textdatei = RARuntime.Instance.RAAddBackSlash(RAPLATZ.sDatPath) & "MAS\TextWV.msk"
                End If
                If Len(Textdatei) = 0 Then
                    Textdatei = RARuntime.Instance.RAAddBackSlash(alternativerPoolpath) & "standard\TextWV.txt"
                    bRetVal = False
                    If RARuntime.Instance.RAFileExist(Textdatei) = False Then
                        If RARuntime.Instance.RAFileExist(RARuntime.Instance.RAAddBackSlash(RAPLATZ.sDatPath) & "Standard\TextWV.txt") Then
                            FileCopy(RARuntime.Instance.RAAddBackSlash(RAPLATZ.sDatPath) & "Standard\TextWV.txt", Textdatei)
                        End If
                    End If
                End If
            Else
                Textdatei = RARuntime.Instance.RAGetPoolOrDatFileName("TextWV.msk", "MAS")
                ' When no mask file is found, the pool's standard TextWV.txt is used, copied first
                ' from the data path's Standard folder if the pool lacks it.
                If Len(Textdatei) = 0 Then
                    Textdatei = RARuntime.Instance.RAAddBackSlash(RAPLATZ.sPoolPath) & "standard\TextWV.txt"
                    bRetVal = False
                    If RARuntime.Instance.RAFileExist(Textdatei) = False Then
                        If RARuntime.Instance.RAFileExist(RARuntime.Instance.RAAddBackSlash(RAPLATZ.sDatPath) & "Standard\TextWV.txt") Then
                            FileCopy(RARuntime.Instance.RAAddBackSlash(RAPLATZ.sDatPath) & "Standard\TextWV.txt", Textdatei)
                        End If
                    End If
                End If
            End If

            WVGrundLesen = String.Empty         'Voreinstellung

            Select Case lWVNummer
                Case Is < 100
                    ' RAFileExist is compared with -1, the numeric value of True.
                    If RARuntime.Instance.RAFileExist(Textdatei) = -1 Then
                        sDatenText = FileIO.FileSystem.ReadAllText(Textdatei, System.Text.Encoding.Default)
                        sLines = Split(sDatenText, vbCrLf)
                        If bRetVal = True Then           'Text aus MASKMEMO entnehmen
                            ' The line index equals the reason number; a number past the last line
                            ' leaves the result empty.
                            If sLines.Length > lWVNummer Then
                                WVGrundLesen = sLines(lWVNummer).Trim
                            End If
                        Else            'TEXT STANDARD\TEXTWV.TXT
                            ' The standard text file is read one line further down, so reason 5
                            ' reads sLines(6).
                            WVGrundLesen = RARuntime.Instance.RAToAnsi(sLines(lWVNummer + 1).Trim)
                        End If
                    End If
                ' Covers 100 to 32099 and 32900 to 53687099, while numbers from 32100 to 32899 go
                ' to the fixed texts or Case Else. A given alternative pool path replaces the
                ' workstation pool, and a missing file leaves the result empty.
                Case Is < 32100, 32900 To 53687099
                    Textdatei = RARuntime.Instance.RAAddBackSlash(RAPLATZ.sPoolPath) & "pr\WVGrund"
                    If Not String.IsNullOrEmpty(alternativerPoolpath) Then
                        Textdatei = RARuntime.Instance.RAAddBackSlash(alternativerPoolpath) & "pr\WVGrund"
                    End If
                    If RARuntime.Instance.RAFileExist(Textdatei) <> -1 Then
                        Exit Select
                    End If
                    ' Reason 100 is record 1 of the file, so 105 becomes record 6. The record must
                    ' lie within the file length divided by 40, so a 250-byte file holds records 1
                    ' to 6.
                    lWVNummer -= 99
                    If (FileLen(Textdatei) \ 40) >= lWVNummer And lWVNummer > 0 Then
                        ' Configuration value 283 selects the reading method. With "#36080", only
                        ' the one 40-character record is read through FileIOWrapper. Otherwise the
                        ' whole file is read and the record is cut out at offset (n - 1) * 40,
                        ' which is 200 to 239 for record 6.
                        If RARuntime.Instance.RADat(283).Contains("#36080") Then
                            Dim fileWrapper As New FileIOWrapper
                            Using fileStream = fileWrapper.OpenFileStreamReadOnly(Textdatei, NameOf(WVGrundLesen))
                                sDatenText = fileWrapper.ReadOnlyRecord(fileStream, lWVNummer, 40)

                                If String.IsNullOrEmpty(sDatenText) Then
                                    WVGrundLesen = String.Empty     'Eintrag leer aber schon mal vorhanden
                                    Exit Select
                                End If
                                sDatenText = Replace(sDatenText, vbNullChar, " ").Trim
                                ' Null characters count as blanks; a record that is blank or
                                ' starts with character code 200 leaves the result empty.
                                If Len(sDatenText) > 0 AndAlso Asc(sDatenText) <> 200 Then
                                    WVGrundLesen = RARuntime.Instance.RAToAnsi(sDatenText)
                                    Exit Select
                                End If
                            End Using
                        Else
                            sDatenText = FileIO.FileSystem.ReadAllText(Textdatei, System.Text.Encoding.Default)
                            sDatenText = sDatenText.Substring((lWVNummer - 1) * 40, 40)
                            sDatenText = Replace(sDatenText, vbNullChar, " ").Trim
                            If Len(sDatenText) > 0 AndAlso Asc(sDatenText) <> 200 Then  'unlesbar am 200
                                WVGrundLesen = RARuntime.Instance.RAToAnsi(sDatenText)
                                Exit Select
                            End If
                        End If
                    End If
                ' Numbers 32760 to 32766 get fixed texts; the rest of 32100 to 32899 and anything
                ' above 53687099 fall to Case Else.
                Case 32760
                    WVGrundLesen = "Akte wieder aufnehmen"
                Case 32761
                    WVGrundLesen = "Aktenwächter"
                Case 32762
                    WVGrundLesen = "Aktenwächter Aktenkonto"
                Case 32763
                    WVGrundLesen = "Aktenwächter Foko – Bewegungen"
                Case 32764
                    WVGrundLesen = "Aktenwächter Foko – Ratenzahlung"
                Case 32765
                    WVGrundLesen = "Aktenwächter E-Akte"
                Case 32766
                    WVGrundLesen = "Aktenwächter unerledigte Verfügung"
                Case Else
                    WVGrundLesen = "Akte wieder aufnehmen"
            End Select
            ' Keeps the text chosen above; only the exception paths reach the reset to empty
            ' below.
            Exit Function
        Catch ex0 As System.TimeoutException
            ErrorDialog.Show("WVGrundLesen", "Der Vorgang wurde abgebrochen, weil die Datei gerade von einem anderen Benutzer bearbeitet wird.", "Lese Wiedervorlagengrund")
        Catch ex1 As Exception
            ErrorDialog.Show("WVGrundLesen", ex1, "Lese Wiedervorlagengrund")
        End Try
        WVGrundLesen = String.Empty
    End Function

    Public Property sBemerkung As String
        Get
            Return m_sBemerkung
        End Get
        Set(value As String)
            m_sBemerkung = value
        End Set
    End Property
End Class
