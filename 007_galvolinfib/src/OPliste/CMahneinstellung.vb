' Holds the dunning settings: deadlines, fees, default interest, collective dunning and letter
' options. LeseEinstellungMahnung loads them from the numbered RADat entries, the open-items ini
' section and a base-rate text file. Save_Mahneinstellung writes them back to the same stores.
' Entry 32 is shared: it carries the three deadlines as pipe-separated text plus an optional "N"
' for the acceleration law, so the read and save steps that touch it depend on each other. Some
' read steps also move old markers out of entry 270 into the ini.
Option Explicit On

Imports talrevik.central.routines
Imports Selvolio.ZV.Settings
Imports talrevik.business.windowsdatamanager
Imports talrevik.central.definitions
Imports talrevik.central.database.tier
Imports CCommon = galvolin.fib.OPliste.CCommon
Imports galvolin.common.contracts
Imports galvolin.common.ramain

Namespace OPliste

Public Class CMahneinstellung

    Private mbBeschleunigungsgesetz As Boolean = False
    Private miMahnungInAkteninfo As Boolean = False
    Private mbVerzugszinsAbErsterMahn As Boolean = False
    ''' <summary>
    ''' The three deadlines start at 1 and are replaced on reading. If parsing the stored text
    ''' throws, they keep whatever was assigned before the failure.
    ''' </summary>
    Private miErsteMahnfrist As Integer = 1
    Private miZweiteMahnfrist As Integer = 1
    Private miDritteMahnfrist As Integer = 1
    ''' <summary>
    ''' Per-address special deadlines. The field stays Nothing until LeseEinstellungMahnung creates
    ''' and fills it, so saving before reading makes Save_Adr_Fristen fail and return False.
    ''' </summary>
    Private mcolAdrMahnfrist As AdrSonderMahnfrist
    Private mcErsteMahngebuehr As Double = CDbl(0)
    Private mcZweiteMahngebuehr As Double = CDbl(0)
    Private mcDritteMahngebuehr As Double = CDbl(0)
    Private miMahnfristBeschleuniggesetz As Integer = 0
    Private mdVerzugszinsen As Double = CDbl(0)
    Private mbBriefanrede As Boolean = False
    Private m_cBasiszins As Double = 0
    Private m_iNachBasiszins As eVerzugszins
    Private m_Sammelmahnung As Boolean = False
    Private m_Sammelbetreff As String = ""
    Private _Use_Postfach As Boolean = False

    Public Enum eVerzugszins
        eBasisManuell = 0
        eBasis5 = 1
        eBasis8 = 2
    End Enum

    Public Property Sammelmahnung As Boolean
        Get
            Return m_Sammelmahnung
        End Get
        Set(value As Boolean)
            m_Sammelmahnung = value
        End Set
    End Property

    Public Property Sammelbetreff As String
        Get
            Return m_Sammelbetreff
        End Get
        Set(value As String)
            m_Sammelbetreff = value.Trim
        End Set
    End Property


    Public Property Beschleunigungsgesetz() As Boolean
        Get
            Beschleunigungsgesetz = mbBeschleunigungsgesetz
        End Get
        Set(ByVal Value As Boolean)
            mbBeschleunigungsgesetz = Value
        End Set
    End Property
    Public Property MahnungInAkteninfo() As Boolean
        Get
            MahnungInAkteninfo = miMahnungInAkteninfo
        End Get
        Set(ByVal Value As Boolean)
            miMahnungInAkteninfo = Value
        End Set
    End Property
    Public Property VerzugszinsAbErsterMahn() As Boolean
        Get
            VerzugszinsAbErsterMahn = mbVerzugszinsAbErsterMahn
        End Get
        Set(ByVal Value As Boolean)
            mbVerzugszinsAbErsterMahn = Value
        End Set
    End Property
    Public Property ErsteMahnfrist() As Integer
        Get
            ErsteMahnfrist = miErsteMahnfrist
        End Get
        Set(ByVal Value As Integer)
            miErsteMahnfrist = Value
        End Set
    End Property
    Public Property ZweiteMahnfrist() As Integer
        Get
            ZweiteMahnfrist = miZweiteMahnfrist
        End Get
        Set(ByVal Value As Integer)
            miZweiteMahnfrist = Value
        End Set
    End Property
    Public Property DritteMahnfrist() As Integer
        Get
            DritteMahnfrist = miDritteMahnfrist
        End Get
        Set(ByVal Value As Integer)
            miDritteMahnfrist = Value
        End Set
    End Property
    Public ReadOnly Property colAdrMahnfrist() As AdrSonderMahnfrist
        Get
            colAdrMahnfrist = mcolAdrMahnfrist
        End Get
    End Property
    ''' <summary>
    ''' This is a fixed value that ignores stored settings; Get_Mahnfrist adds 2 to it for the first
    ''' deadline.
    ''' </summary>
    Public ReadOnly Property MahnfristBeschleuniggesetz() As Short
        Get
            MahnfristBeschleuniggesetz = 30
        End Get
    End Property
    Public Property ErsteMahngebuehr() As Double
        Get
            ErsteMahngebuehr = mcErsteMahngebuehr
        End Get
        Set(ByVal Value As Double)
            mcErsteMahngebuehr = Value
        End Set
    End Property
    Public Property ZweiteMahngebuehr() As Double
        Get
            ZweiteMahngebuehr = mcZweiteMahngebuehr
        End Get
        Set(ByVal Value As Double)
            mcZweiteMahngebuehr = Value
        End Set
    End Property
    Public Property DritteMahngebuehr() As Double
        Get
            DritteMahngebuehr = mcDritteMahngebuehr
        End Get
        Set(ByVal Value As Double)
            mcDritteMahngebuehr = Value
        End Set
    End Property
    Public Property Verzugszinsen() As Double
        Get
            Verzugszinsen = mdVerzugszinsen
        End Get
        Set(ByVal Value As Double)
            mdVerzugszinsen = Value
        End Set
    End Property
    Public Property Briefanrede() As Boolean
        Get
            Briefanrede = mbBriefanrede
        End Get
        Set(ByVal Value As Boolean)
            mbBriefanrede = Value
        End Set
    End Property

    Public Property Use_Postfach() As Boolean
        Get
            Use_Postfach = _Use_Postfach
        End Get
        Set(value As Boolean)
            _Use_Postfach = value
        End Set
    End Property

    Public Property Basiszins As Double
        Get
            Return m_cBasiszins
        End Get
        Set(value As Double)
            m_cBasiszins = value
        End Set
    End Property

    ''' <summary>
    ''' Derives the rate from the mode. The manual mode returns Verzugszinsen as entered, and
    ''' eBasis5 adds 5 points to the base rate from the discount file, so 3.62 gives 8.62. A mode
    ''' value outside the enum matches no case and returns 0.
    ''' </summary>
    Public ReadOnly Property Zinssatz As Double
        Get
            Select Case NachBasiszins
                Case eVerzugszins.eBasisManuell
                    Return Verzugszinsen
                Case eVerzugszins.eBasis5
                    Return Basiszins + 5
                Case eVerzugszins.eBasis8
                    Return Basiszins + 9
            End Select
        End Get

    End Property

    Public Property NachBasiszins() As eVerzugszins
        Get
            Return m_iNachBasiszins
        End Get
        Set(value As eVerzugszins)
            m_iNachBasiszins = value
        End Set
    End Property

    ''' <summary>
    ''' Must run before the properties carry stored values and before Save_Mahneinstellung. The
    ''' acceleration flag is read before the deadlines, and both come from entry 32. Reading can
    ''' also rewrite entry 270 and the ini.
    ''' </summary>
    Public Sub LeseEinstellungMahnung()
        mcolAdrMahnfrist = New AdrSonderMahnfrist
        mcolAdrMahnfrist.Fill()
        mbBeschleunigungsgesetz = NachBeschleunigungsgesetz()
        Call Get_FristenStandardLesen()
        Read_Verzugszinsen()
        Call MahnInAkteninfo()
        Call Get_Mahngebuehren()
        Call Get_Basiszinsen()
        Call Test_NachBasiszins()
        Call Read_Sammelmahnung()
        mbBriefanrede = RARuntime.Instance.RAGetProfileBoolean("Offene Posten", "Keine_Briefanrede", False, CCommon.OPGLOBALINI)
        Use_Postfach = RARuntime.Instance.RAGetProfileBoolean("Offene Posten", "UsePostfach", False, CCommon.OPGLOBALINI)
    End Sub

    Private Sub Read_Sammelmahnung()
        ' An "S" anywhere in entry 147 switches collective dunning off; Save_Mahneinstellungen
        ' writes the flag the same way. The subject defaults to "Diverse offene Posten".
        Sammelmahnung = Not RARuntime.Instance.get_RADat(147).Contains("S")
        Sammelbetreff = RARuntime.Instance.RAGetProfile("Offene Posten", "Sammelmahnungsbetreff", "Diverse offene Posten", CCommon.OPGLOBALINI)
    End Sub

    ''' <summary>
    ''' The dunning stage picks the deadline. "0" gives the first deadline, or 30 + 2 = 32 days
    ''' under the acceleration law. "1" gives the second, and a value numerically 2 or higher gives
    ''' the third. Anything else returns 0.
    ''' </summary>
    Function Get_Mahnfrist(ByVal MS As String) As Integer
        Select Case MS
            Case "0"
                If mbBeschleunigungsgesetz Then
                    Get_Mahnfrist = MahnfristBeschleuniggesetz + 2
                Else
                    Get_Mahnfrist = CInt(Val(miErsteMahnfrist))
                End If
            Case "1"
                Get_Mahnfrist = CInt(Val(miZweiteMahnfrist))
            Case Is >= 2
                Get_Mahnfrist = CInt(Val(miDritteMahnfrist))
        End Select
    End Function

    Private Function NachBeschleunigungsgesetz() As Boolean
        Dim pcDAT32 As String

        ' An "N" anywhere in entry 32 sets the flag; without one the function returns False.
        pcDAT32 = RARuntime.Instance.get_RADat(32)
        If InStr(1, pcDAT32, "N") > 0 Then NachBeschleunigungsgesetz = True
    End Function


    Private Sub Get_FristenStandardLesen()
        Try
            Dim Standardfristen As String = RARuntime.Instance.get_RADat(32)
            ' Text whose leading number is 0 or missing, such as "N" alone, falls back to 14, 21
            ' and 28.
            If Val(Standardfristen) = 0.0 Then Standardfristen = "14|21|28"

            ' Example "14|21|28N": the first pipe is at 3, so the first deadline is 14. The second
            ' pipe is at 6, and Mid(s, 4, 3) = "21|" gives 21 because Val stops at the pipe.
            ' Right(s, 3) = "28N" gives 28. Text with only one pipe, or with two adjacent pipes,
            ' keeps the second and third at 21 and 28.
            Dim PosZeichen1 As Integer = InStr(Standardfristen, "|")

            If PosZeichen1 > 0 Then
                miErsteMahnfrist = CInt(Val(Left(Standardfristen, PosZeichen1 - 1)))
            Else
                miErsteMahnfrist = CInt(Val(Standardfristen))
            End If

            Dim PosZeichen2 As Integer = InStr(PosZeichen1 + 1, Standardfristen, "|")

            If PosZeichen2 > PosZeichen1 + 1 Then
                miZweiteMahnfrist = CInt(Val(Mid(Standardfristen, PosZeichen1 + 1, PosZeichen2 - PosZeichen1)))
                miDritteMahnfrist = CInt(Val(Right(Standardfristen, Len(Standardfristen) - PosZeichen2)))
            Else
                miZweiteMahnfrist = 21
                miDritteMahnfrist = 28
            End If
        Catch ex As Exception
            MessageBox.Show("Es ist ein Fehler bei der Auswertung der Standardmahnfristen aufgetreten!" & vbCrLf & "Möglicherweise ist ihre Datumsdatei defekt." & vbCrLf & "Sie können nach Bestätigung dieser Fehlermeldung neue Standardfristen eingeben!Bitte wenden Sie sich auf jeden Fall an den SELVOLIO AG Support." & vbCrLf, "Standardfristen lesen", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub Test_NachBasiszins()
        ' The ini key "Basiszins" holds the interest mode as its enum number, not a rate; a
        ' missing key gives the manual mode.
        m_iNachBasiszins = CType(RARuntime.Instance.RAGetProfileInteger("Offene Posten", "Basiszins", 0, CCommon.OPGLOBALINI), eVerzugszins)
    End Sub

    ''' <summary>
    ''' An old "1" or "0" in entry 270 is moved into the ini and all of its occurrences are stripped
    ''' from the entry. "1" is checked first. The ini value is always read afterwards, so it is the
    ''' one that counts.
    ''' </summary>
    Public Sub Read_Verzugszinsen()
        Dim pcKZ As String = ""
        If InStr(RARuntime.Instance.get_RADat(270), "1") > 0 Then
            mbVerzugszinsAbErsterMahn = True
            pcKZ = "1"
        ElseIf InStr(RARuntime.Instance.get_RADat(270), "0") > 0 Then
            mbVerzugszinsAbErsterMahn = False
            pcKZ = "0"
        End If
        If pcKZ.Length > 0 Then
            pcKZ = RARuntime.Instance.get_RADat(270).Replace(pcKZ, "")
            RARuntime.Instance.RAWriteDatDollar(270, pcKZ)
            RARuntime.Instance.RAPutProfileBoolean("Offene Posten", "VerzugszinsAbErsterMahn", mbVerzugszinsAbErsterMahn, CCommon.OPGLOBALINI)
        End If
        mbVerzugszinsAbErsterMahn = RARuntime.Instance.RAGetProfileBoolean("Offene Posten", "VerzugszinsAbErsterMahn", False, CCommon.OPGLOBALINI)
        ' Parsed with CDbl in the current culture, matching the ToString used when saving; the
        ' default text "0,00" uses a decimal comma.
        mdVerzugszinsen = CDbl(RARuntime.Instance.RAGetProfile("Offene Posten", "Verzugszinsen", "0,00", CCommon.OPGLOBALINI))
    End Sub

    Private Sub Get_Basiszinsen()
        m_cBasiszins = 0
        ' The base rate comes only from this file in the data path's Standard folder. A missing
        ' file warns the user and leaves the rate at 0.
        Dim txtfilename As String = RARuntime.Instance.RAPlatz.sDatPath & "\Standard\Diskont.txt"
        If RARuntime.Instance.get_RAFileExist(txtfilename) Then
            Try
                Dim zeilen() As String = FileIO.FileSystem.ReadAllText(txtfilename, System.Text.Encoding.Default).Split(vbCrLf)
                ' Scans from the end and takes the last line that is numeric and shorter than 8
                ' characters. If none qualifies, the rate stays 0.
                For index = zeilen.Length - 1 To 0 Step -1
                    If IsNumeric(zeilen(index)) And Len(zeilen(index)) < 8 Then
                        m_cBasiszins = CDbl(Val(zeilen(index)))
                        Exit For
                    End If
                Next
            Catch ex As Exception
                MessageBox.Show(ex.ToString)
            End Try
        Else
            MessageBox.Show("Die Datei " & txtfilename & " existiert nicht. Es kann kein Basiszins festgelegt werden.", "Mahneinstellung", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            m_cBasiszins = 0
        End If
    End Sub


    ''' <summary>
    ''' An "A" in entry 270 turns the setting on. The ini is set to True and the "A" removed only
    ''' when the ini did not already say True; otherwise the "A" stays in the entry. Without an "A"
    ''' the ini value is used.
    ''' </summary>
    Sub MahnInAkteninfo()
        Dim pbProfilVorhanden As Boolean = True
        If InStr(RARuntime.Instance.get_RADat(270), "A") > 0 Then
            miMahnungInAkteninfo = True
            pbProfilVorhanden = RARuntime.Instance.RAGetProfileBoolean("Offene Posten", "MahnungInAkteninfo", False, CCommon.OPGLOBALINI)
            If miMahnungInAkteninfo And Not pbProfilVorhanden Then
                RARuntime.Instance.RAPutProfileBoolean("Offene Posten", "MahnungInAkteninfo", miMahnungInAkteninfo, CCommon.OPGLOBALINI)
                RARuntime.Instance.RAWriteDatDollar(270, RARuntime.Instance.get_RADat(270).Replace("A", ""))
            End If
        Else
            miMahnungInAkteninfo = RARuntime.Instance.RAGetProfileBoolean("Offene Posten", "MahnungInAkteninfo", False, CCommon.OPGLOBALINI)
        End If
    End Sub

    Private Sub Get_Mahngebuehren()
        ' Missing fees default to 0 and are parsed in the current culture.
        mcErsteMahngebuehr = CDbl(RARuntime.Instance.RAGetProfile("Offene Posten", "Mahngebuehr1", "0,00", CCommon.OPGLOBALINI))
        mcZweiteMahngebuehr = CDbl(RARuntime.Instance.RAGetProfile("Offene Posten", "Mahngebuehr2", "0,00", CCommon.OPGLOBALINI))
        mcDritteMahngebuehr = CDbl(RARuntime.Instance.RAGetProfile("Offene Posten", "Mahngebuehr3", "0,00", CCommon.OPGLOBALINI))
    End Sub

    ''' <summary>
    ''' Each step catches its own errors and reports them only through a return value that is
    ''' ignored here. A failed step does not stop the later ones, and the caller gets no signal.
    ''' Save_Standardfristen must follow Save_Mahneinstellungen because both rewrite entry 32.
    ''' </summary>
    Sub Save_Mahneinstellung()
        Try
            Call Save_Adr_Fristen()
            Call Save_Mahneinstellungen()
            Call Save_Standardfristen()
        Catch ex As Exception
        End Try
    End Sub

    Private Function Save_Standardfristen() As Boolean
        Dim pcStandardfristen As String
        Dim pcDAT32 As String

        Try
            pcStandardfristen = CStr(ErsteMahnfrist) & "|" & CStr(ZweiteMahnfrist) & "|" & CStr(DritteMahnfrist)
            pcDAT32 = RARuntime.Instance.get_RADat(32)
            ' The "N" check sees the marker that Save_Mahneinstellungen has just written, so the
            ' saved entry reflects the current acceleration flag. Example: deadlines 10, 20 and 30
            ' with the flag on give "10|20|30N".
            If InStr(1, pcDAT32, "N") > 0 Then pcStandardfristen = pcStandardfristen & "N"
            RARuntime.Instance.RAWriteDatDollar(32, pcStandardfristen)
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

    Private Function Save_Adr_Fristen() As Boolean
        Try
            mcolAdrMahnfrist.Save()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function Save_Mahneinstellungen() As Boolean
        Try
            Dim pcDAT32 As String = RARuntime.Instance.get_RADat(32)
            ' Any old "N" is removed first, so the marker appears at most once and only when the
            ' flag is on.
            pcDAT32 = pcDAT32.Replace("N", "")
            If mbBeschleunigungsgesetz Then pcDAT32 = pcDAT32 & "N"
            RARuntime.Instance.RAWriteDatDollar(32, pcDAT32)
            RARuntime.Instance.RAPutProfileBoolean("Offene Posten", "Keine_Briefanrede", mbBriefanrede, CCommon.OPGLOBALINI)
            RARuntime.Instance.RAPutProfile("Offene Posten", "Verzugszinsen", mdVerzugszinsen.ToString, CCommon.OPGLOBALINI)
            ' The enum number of the interest mode is stored, not the rate; Test_NachBasiszins
            ' reads it back.
            RARuntime.Instance.RAPutProfile("Offene Posten", "Basiszins", CStr(CInt(m_iNachBasiszins)), CCommon.OPGLOBALINI)
            RARuntime.Instance.RAPutProfile("Offene Posten", "Mahngebuehr1", mcErsteMahngebuehr.ToString, CCommon.OPGLOBALINI)
            RARuntime.Instance.RAPutProfile("Offene Posten", "Mahngebuehr2", mcZweiteMahngebuehr.ToString, CCommon.OPGLOBALINI)
            RARuntime.Instance.RAPutProfile("Offene Posten", "Mahngebuehr3", mcDritteMahngebuehr.ToString, CCommon.OPGLOBALINI)

            RARuntime.Instance.RAPutProfileBoolean("Offene Posten", "MahnungInAkteninfo", miMahnungInAkteninfo, CCommon.OPGLOBALINI)
            RARuntime.Instance.RAPutProfileBoolean("Offene Posten", "UsePostfach", Use_Postfach, CCommon.OPGLOBALINI)
            RARuntime.Instance.RAPutProfileBoolean("Offene Posten", "VerzugszinsAbErsterMahn", mbVerzugszinsAbErsterMahn, CCommon.OPGLOBALINI)

            pcDAT32 = RARuntime.Instance.get_RADat(147)
            pcDAT32 = pcDAT32.Replace("S", "")
            ' Collective dunning off is stored as an "S" in entry 147. The subject is written only
            ' while the feature is on, so switching it off keeps the last subject in the ini.
            If Sammelmahnung = False Then
                pcDAT32 = pcDAT32 & "S"
            Else
                RARuntime.Instance.RAPutProfile("Offene Posten", "Sammelmahnungsbetreff", Sammelbetreff, CCommon.OPGLOBALINI)
            End If
            RARuntime.Instance.RAWriteDatDollar(147, pcDAT32)

        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

End Class
End Namespace
