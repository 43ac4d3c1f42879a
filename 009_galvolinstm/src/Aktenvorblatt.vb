' Prints or saves cover sheets for cases by handing a list of case numbers to an external program.
' Drucken builds the list from AktenListe when it has entries, and otherwise builds a range from
' the first and last number. It writes the list to a time-stamped text file in the temp folder. It
' then starts the program with the user number, the file name and, when saving, a PDF switch, and
' waits for the program to exit. Speichern sets the PDF flag only for the duration of one Drucken
' call.
Imports System.IO
Imports galvolin.common.ramain
Imports System.Windows.Forms

Public Class Aktenvorblatt
    Private _AktenvorblattAlsPDFSpeichern As Boolean = False
    Private _AktenListe As New List(Of clsAkte)
    Private _ErsteAktenNr As String = String.Empty
    Private _LetzteAktenNr As String = String.Empty


    Public Property AktenListe As List(Of clsAkte)
        Get
            Return _AktenListe
        End Get
        Set(value As List(Of clsAkte))
            _AktenListe = value
        End Set
    End Property

    Public Property ErsteAktenNummer As String
        Get
            Return _ErsteAktenNr
        End Get
        Set(value As String)
            _ErsteAktenNr = value
        End Set
    End Property

    Public Property LetzteAktenNummer As String
        Get
            Return _LetzteAktenNr
        End Get
        Set(value As String)
            _LetzteAktenNr = value
        End Set
    End Property

    Public Function Drucken() As Boolean
        Dim fDruckgestartet As Boolean = False
        Dim sAufrufprogramm As String = String.Empty
        Dim sDateiname As String = String.Empty
        Dim sPfad As String = String.Empty
        Dim sParameter As String = String.Empty
        Dim sAktenliste As String = String.Empty
        Dim sAktenvorblattDateiname As String = String.Empty


        'Aktenliste
        If _AktenListe.Count > 0 Then
            ' Explicit cases take precedence over the range, and their numbers are joined with
            ' commas, e.g. 12/23,13/23.
            For Each Akte As clsAkte In _AktenListe
                If sAktenliste.Length > 0 Then sAktenliste = sAktenliste & ","
                sAktenliste = sAktenliste & Akte.sAktennummer
            Next
        Else
            ' Open ends are allowed: only a first number gives 12/23-, only a last number gives
            ' -15/23, and both give 12/23-15/23. With neither, an empty file is written.
            If _ErsteAktenNr.Length > 0 Then sAktenliste = _ErsteAktenNr & "-"
            If _LetzteAktenNr.Length > 0 Then
                If sAktenliste.Length = 0 Then sAktenliste = "-"
                sAktenliste = sAktenliste & _LetzteAktenNr
            End If
        End If

        'Datei vorbereiten
        sDateiname = "avb" & Now.ToString("yyyyMMddHHmmss") & ".txt"
        ' Only the bare file name is passed to the program below, while the file itself is written
        ' to the temp folder.
        sAktenvorblattDateiname = Path.Combine(Path.GetTempPath(), sDateiname)
        Try
            Dim sw As New StreamWriter(sAktenvorblattDateiname)
            sw.Write(sAktenliste)
            sw.Close()
        Catch ex As Exception
            MessageBox.Show("Datei: " & sAktenvorblattDateiname & Environment.NewLine & ex.Message & Environment.NewLine & ex.StackTrace,
                            "Aktenvorblatt drucken", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
        ' A failed write has already been shown to the user, and the function ends here with its
        ' default result, False.
        If Not File.Exists(sAktenvorblattDateiname) Then Exit Function

        sAufrufprogramm = Path.Combine(RARuntime.Instance.RAPlatz.sExePath, "32areg.exe")
        ' The user number and the escape character come first, followed by the switches.
        sParameter = RARuntime.Instance.RABenutzer.lNummer.ToString() & ChrW(27)
        sParameter &= "/M:A98"
        sParameter &= " /File:" & sDateiname
        If _AktenvorblattAlsPDFSpeichern Then
            sParameter &= " /PDF"
        End If
        Dim prstart As New Process

        Try
            Dim proc = Process.Start(sAufrufprogramm, sParameter)
            ' Blocks until the program exits. The result is True once the program has been started
            ' and has finished, whatever its exit code.
            proc.WaitForExit()
            fDruckgestartet = True
        Catch ex As Exception
            MessageBox.Show("Datei: " & sAufrufprogramm & Environment.NewLine & ex.Message & Environment.NewLine & ex.StackTrace,
                            "Aktenvorblatt drucken", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
        Return fDruckgestartet
    End Function

    Public Function Speichern() As Boolean
        ' The flag is cleared after the call, so a following Drucken prints instead of saving.
        _AktenvorblattAlsPDFSpeichern = True
        Dim fDruckgestartet = Drucken()
        _AktenvorblattAlsPDFSpeichern = False
        Return fDruckgestartet
    End Function


End Class
