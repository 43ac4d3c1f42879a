' Shared helpers for the rest of the program: feature and licence switches, file I/O, contact-name
' formatting, path checks, printer names and dialogs. Most switches read text from the runtime
' singleton's RADat(n) and test it for a marker substring. AufParameterAktiv(Integer) is the
' central switch table, and IsOfficeVersion64bit, IsPD8, IsPD9, IsRM8, BereinigteSelvoLioVersion
' and NewMsgQuestion build on it. The three GetAnsprechpartnerString overloads and
' GetAnsprechpartnerAusAdresse call each other to turn a contact or its linked address into one
' display line. NewMsgQuestion and GetDialogIni together decide whether a question is suppressed
' by an entry in the user's dialog ini.
Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class Helper
    Private Declare Function GetWindow Lib "user32" (ByVal hWnd As IntPtr, ByVal uCmd As UInt32) As IntPtr
    Public Const gkiAnsprechpartnerMehrfachAuswahl As Integer = 255
    ''' <summary>
    ''' The trailing "\par " is the RTF paragraph control word, so this text is meant to be spliced
    ''' into RTF content.
    ''' </summary>
    Public Const sInSachen As String = "In Sachen\par "

    ''' <summary>
    ''' Declared with the ANSI entry point; the ByRef String lParam is marshalled as an ANSI
    ''' character buffer for the call.
    ''' </summary>
    Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As System.IntPtr, _
                                       ByVal wMsg As Integer, _
                                       ByVal wParam As IntPtr, _
                                       ByRef lParam As String) As Integer

    ''' <summary>
    ''' Reports in Wow64Process whether the given process runs under the 32-bit emulation layer of a
    ''' 64-bit Windows.
    ''' </summary>
    Private Declare Function IsWow64Process Lib "kernel32" (ByVal hProcess As Integer, ByRef Wow64Process As Integer) As Integer

    Private Declare Function GetCurrentProcess Lib "kernel32" () As Integer

    ''' <summary>
    ''' Runs on 64 bit Operating System
    ''' </summary>
    Public Shared Function Is64BitOS() As Boolean
        Dim lRet As Integer = 0

        Try
            ' Any exception from the native call, such as a missing entry point, is swallowed, so
            ' lRet stays 0 and the function returns False.
            IsWow64Process(GetCurrentProcess, lRet)
        Catch ex As System.Exception

        End Try
        ' lRet is an Integer returned as Boolean; any non-zero value the API wrote becomes True, 0
        ' becomes False.
        Return lRet
    End Function

    ''' <summary>
    ''' runs with 64 bit Office
    ''' </summary>
    Public Shared Function IsOfficeVersion64bit() As Boolean
        Dim bRetval As Boolean
        ' Switch 64 tests RADat(283) for "64bit", which forces True; otherwise the bitness of the
        ' running process decides.
        If AufParameterAktiv(64) Then
            bRetval = True
        Else
            bRetval = Environment.Is64BitProcess
        End If
        Return bRetval
    End Function

    ''' <summary>
    ''' Testet, ob mind. eine RALizenz von BeA Easy vorhanden ist
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function RALizenzIsBeaEasy() As Boolean
        Dim bRet As Boolean = False
        Return bRet
    End Function

    ''' <summary>
    ''' True when RADat(607) contains the marker "ELO"; Contains is ordinal and case-sensitive.
    ''' </summary>
    Public Shared Function ELOstattEAkte() As Boolean
        Return galvolin.common.ramain.RARuntime.Instance.RADat(607).Contains("ELO")
    End Function


    ''' <summary>
    ''' Same check on RADat(607) with the marker "ELY"; both markers can be present at once, so this
    ''' and ELOstattEAkte are independent.
    ''' </summary>
    Public Shared Function ELOzusaetzlich() As Boolean
        Return galvolin.common.ramain.RARuntime.Instance.RADat(607).Contains("ELY")
    End Function

    ''' <summary>
    ''' Prüft, ob der übergebene Parameter in RADat(283) enthalten ist
    ''' </summary>
    ''' <param name="sKuerzel">Kuerzel des Parameters, z.B. rm, pr</param>
    ''' <param name="iTicketnummer">Nummer des Tickets, z.B. für Parameter "rm9476", dann später auch "rm80123"</param>
    ''' <returns>True, wenn aktiv, False, wenn nicht aktiv</returns>
    Public Shared Function AufParameterAktiv(ByVal sKuerzel As String, ByVal iTicketnummer As Integer) As Boolean
        Dim bRetval As Boolean = False
        Dim sRAParam As String
        ' Any abbreviation that is Nothing, empty or not exactly two characters long gives False
        ' without reading RADat.
        If Not String.IsNullOrEmpty(sKuerzel) AndAlso sKuerzel.Length = 2 Then
            ' Ticket number 1 short-circuits to True without a lookup in RADat(283).
            If iTicketnummer = 1 Then
                bRetval = True
            Else
                'sKuerzel.Substring(0, 1), iTicketnummer.ToString und sKuerzel.Substring(1) ergeben dann z.B. "rm" & "9476" & "4" bzw "rm" & "80123" & "4"
                'Dann wird geprüft, ob z.B. "rm94764" bzw "rm801234" in RADat(283) enthalten ist.
                sRAParam = String.Concat(sKuerzel.Substring(0, 1), iTicketnummer.ToString, sKuerzel.Substring(1))
                bRetval = galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains(sRAParam)
            End If
        End If
        Return bRetval
    End Function

    ''' <summary>
    ''' Goes through the MK range of the Integer overload: 20555 becomes "MK555", searched in
    ''' RADat(283) and then in RADat(644).
    ''' </summary>
    Public Shared Function BereinigteSelvoLioVersion() As Boolean
        Return AufParameterAktiv(20555)
    End Function

    ''' <summary>
    ''' Central switch table: each known number maps to a fixed result or a substring test on one
    ''' RADat entry, and unknown numbers are turned into a marker by range. Both parameters are
    ''' optional, so a call without arguments takes case 0. A one-argument call like
    ''' AufParameterAktiv(64) lands here because the String overload needs two arguments. Cases that
    ''' assign bRetval instead of returning fall out of the Select to the final Return.
    ''' </summary>
    Public Shared Function AufParameterAktiv(Optional ByVal iWieAktiv As Integer = 0, Optional ByVal iWordHauptVersion As Integer = 0) As Boolean
        Dim bRetval As Boolean = False
        Dim sDBS As String
        Dim s As String
        Dim sZusatz As String
        Dim iKdTyp As Integer = 0
        Dim iLetzteSchluesselnummer As Integer = 0

        ' Explicit Case values are matched before Case Else, so a number listed here never reaches
        ' the range logic; 70108, for example, tests "#23702" instead of an "OS108" marker.
        Select Case iWieAktiv
            Case 0
                ' InStr is 1-based and returns 0 when absent, so "> 0" means the marker occurs
                ' anywhere in the text.
                Return InStr(galvolin.common.ramain.RARuntime.Instance.RADat(283), "Version") > 0
            Case 20045
                Return True
            Case 20
                ' Matches any capital "V" in RADat(283), so every "V…" marker listed further down
                ' also makes this case True.
                Return InStr(galvolin.common.ramain.RARuntime.Instance.RADat(283), "V") > 0
            Case 1, 6
                Return True
            Case 7
                Return False
            Case 216
                Return galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains("dpn")
            Case 212
                Return galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains("rmv")
            Case 211
                Return galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains("rmm")
            Case 100 'rm100
                Return galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains("rm1")
            Case 8 'rm8
                Return galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains("rm8")
            Case 99 'rm9
                Return galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains("rm9")
            Case 2014
                Return galvolin.common.ramain.RARuntime.Instance.RADat(659).Contains("rab")
            Case 80
                ' The only case-insensitive test: RADat(283) is upper-cased before searching for
                ' "JURA".
                Return galvolin.common.ramain.RARuntime.Instance.RADat(283).ToUpper.Contains("JURA")
            Case 98, 128
                Return True
            Case 256
                Return InStr(galvolin.common.ramain.RARuntime.Instance.RADat(283), "zorro") > 0
            Case 283
                Return InStr(galvolin.common.ramain.RARuntime.Instance.RADat(283), "PLB") > 0
            Case 2016
                Return galvolin.common.ramain.RARuntime.Instance.RADat(672).Contains("Q")
            Case 2020
                Return galvolin.common.ramain.RARuntime.Instance.RADat(693).Contains("B")
            Case 2019
                Return galvolin.common.ramain.RARuntime.Instance.RADat(691).Contains("Q")
            Case 2007
                Return galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains("W2007")
            Case 2010
                ' Non-short-circuit Or: both lookups run, and either marker "W2007" or "W2010"
                ' gives True.
                Return galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains("W2007") Or galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains("W2010")
            Case 2013
                Return galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains("W2013")
            Case 2023
                Return galvolin.common.ramain.RARuntime.Instance.RADat(635).Contains("2023.03.24")
            Case 2009
                Return InStr(galvolin.common.ramain.RARuntime.Instance.RADat(283), "V3.09") > 0
            Case 9500
                Return True
            Case 9600
                Return InStr(galvolin.common.ramain.RARuntime.Instance.RADat(283), "V6.09") > 0
            Case 9, 9800
                Return InStr(galvolin.common.ramain.RARuntime.Instance.RADat(283), "V8.09") > 0
            Case 644
                ' When iWordHauptVersion differs from WM_SETTEXT, no Return is hit and the method
                ' ends with bRetval still False.
                If iWordHauptVersion = WM_SETTEXT Then
                    Return InStr(galvolin.common.ramain.RARuntime.Instance.RADat(644), "W") > 0
                End If
            Case 64
                Return galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains("64bit")

            Case 69
                Return InStr(galvolin.common.ramain.RARuntime.Instance.RADat(283), "U99") > 0

            Case 310
                Return InStr(galvolin.common.ramain.RARuntime.Instance.RADat(283), "V3.10") > 0
            Case 11
                Return InStr(galvolin.common.ramain.RARuntime.Instance.RADat(283), "V11.09") > 0
            Case 10 'db10
                Return False
            Case 3865
                Return galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains("V3865")
            Case 5018
                Return InStr(galvolin.common.ramain.RARuntime.Instance.RADat(283), "V5018") > 0
            Case 5040
                Return InStr(galvolin.common.ramain.RARuntime.Instance.RADat(283), "V5040") > 0
            Case 5405
                Return galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains("V5405")
            Case 6000
                Return galvolin.common.ramain.RARuntime.Instance.RADat(699).Contains("H")
            Case 4374
                Return galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains("V4374")
            Case 10155
                Return galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains("V10155")
            Case 14345
                Return galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains("V14345")
            Case 20684
                ' MK684 in RADat(283) wins outright; only without it does the fallback through
                ' RADat(199) run.
                bRetval = galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains("MK684")
                If Not bRetval Then
                    sDBS = galvolin.common.ramain.RARuntime.Instance.RADat(199)

                    s = Nothing
                    sZusatz = Nothing
                    If Not String.IsNullOrEmpty(sDBS) Then
                        ' RAErzeuge_KdNr receives the RADat(199) text and leaves its results in s,
                        ' sZusatz, iKdTyp and iLetzteSchluesselnummer; only the last two are used.
                        galvolin.common.ramain.RARuntime.Instance.RAErzeuge_KdNr(sDBS, s, sZusatz, iKdTyp, iLetzteSchluesselnummer)
                        ' True only for type 1 with a last key number below 1982; for example,
                        ' type 1 with 1500 gives True, while type 1 with 1982 or type 2 with 1500
                        ' gives False. If RADat(199) is empty, bRetval stays False.
                        bRetval = (iLetzteSchluesselnummer < 1982) And (iKdTyp = 1)
                    End If
                End If
            Case 20072
                Return True
            Case 70108
                Return galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains("#23702")
            Case 20221
                ' "VV" in RADat(644) is tried first; the "MK221" marker in RADat(283) is checked
                ' only when that fails.
                bRetval = galvolin.common.ramain.RARuntime.Instance.RADat(644).Contains("VV")
                If Not bRetval Then
                    bRetval = galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains("MK221")
                End If
            Case 20959
                Return True
            Case 80098
                Return galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains("TFS80092X")
            Case 20425
                Return galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains("MK425")
            Case 20625
                Return galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains("MK625")

            Case 20365
                Return galvolin.common.ramain.RARuntime.Instance.RADat(698).Contains("G")

            Case Else
                s = Nothing
                ' Both bounds are exclusive: 11000 is searched as "V11000", while 10500 and 15000
                ' themselves fall through to the final Else.
                If iWieAktiv > 10500 And iWieAktiv < 15000 Then

                    s = "V" & iWieAktiv.ToString
                    Return galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains(s)


                ElseIf iWieAktiv > 35000 AndAlso iWieAktiv < 40000 Then
                    ' 35001 to 39999 are caught here before the broader ">30000" branch and map to
                    ' a V marker minus 30000; for example, 36000 becomes "V6000".
                    s = "V" & (iWieAktiv - 30000).ToString

                    Return galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains(s)

                ElseIf iWieAktiv > 70000 Then
                    ' The ElseIf chain is ordered from the highest threshold down, so each number
                    ' takes only the first matching range. Format pads to at least three digits:
                    ' 70042 becomes "OS042", and it is searched in RADat(283) and then RADat(644).
                    s = "OS" & Format(iWieAktiv - 70000, "000")
                    bRetval = galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains(s)

                    If Not bRetval Then
                        bRetval = galvolin.common.ramain.RARuntime.Instance.RADat(644).Contains(s)
                    End If
                ElseIf iWieAktiv > 60000 Then
                    ' 60001 to 70000 map to "ME" plus a padded offset; 65001 becomes "ME001".
                    ' Offsets of 1000 or more stay unpadded, for example 61234 becomes "ME1234".
                    s = "ME" & Format(iWieAktiv - 60000, "000")
                    Return galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains(s)

                ElseIf iWieAktiv > 50000 Then
                    s = "MF" & Format(iWieAktiv - 50000, "000")
                    Return galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains(s)

                ElseIf iWieAktiv > 30000 Then
                    ' Covers 30001 to 35000 and 40000 to 50000, because 35001 to 39999 were taken
                    ' above; 31234 becomes "MiKo1234" and 40000 becomes "MiKo10000".
                    s = "MiKo" & Format(iWieAktiv - 30000, "000")
                    Return galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains(s)

                ElseIf iWieAktiv > 20000 Then
                    ' 20001 to 30000 map to "MK" plus a padded offset, for example 20555 to
                    ' "MK555"; like the OS range, RADat(644) is the fallback when RADat(283) lacks
                    ' the marker.
                    s = "MK" & Format(iWieAktiv - 20000, "000")
                    bRetval = galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains(s)

                    If Not bRetval Then
                        bRetval = galvolin.common.ramain.RARuntime.Instance.RADat(644).Contains(s)
                    End If

                Else
                    ' Every unlisted number outside the ranges, including 15000 to 20000, values
                    ' up to 10500, zero-free negatives and the exact boundaries, is treated as
                    ' active. The warning box appears only when the "zorro" marker of switch 256
                    ' is present.
                    If AufParameterAktiv(256) Then MsgBox("Parameter Nummer " & iWieAktiv.ToString & " wird abgefragt, ist aber nicht berücksichtigt!")
                    Return True
                End If
        End Select
        ' Reached only by cases that assigned bRetval and did not return, such as 20684, 20221,
        ' the OS and MK ranges, or 644 with a non-matching Word version.
        Return bRetval
    End Function
   
    ''' <summary>
    ''' true: wenn touchoptimierte Anzeigen und Menüs gewünscht sind
    ''' </summary>
    Public Shared Function IsTouchWanted() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' true if kompakt version is active
    ''' </summary>
    Public Shared Function IsKomapktVersion() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' check wheter calendar version 8 is active
    ''' </summary>
    Public Shared Function IsMitKalender8() As Boolean
        ' An exclusive-or of two tests: True when exactly one of RADat(656) and RADat(693)
        ' contains "N", and False when both or neither do.
        Return ((galvolin.common.ramain.RARuntime.Instance.RADat(656).Contains("N")) And Not galvolin.common.ramain.RARuntime.Instance.RADat(693).Contains("N")) _
        Or (Not (galvolin.common.ramain.RARuntime.Instance.RADat(656).Contains("N")) And galvolin.common.ramain.RARuntime.Instance.RADat(693).Contains("N"))

    End Function

    ''' <summary>
    ''' fügt Checkbox in eine Abschlussleiste ein
    ''' </summary>
    ''' <param name="Abschlussleiste">Abschlussleiste, in die eingefügt wird</param>
    ''' <param name="chk">einzufügende Checkbox</param>
    ''' <param name="text">Text der Checkbox</param>
    ''' <returns>Index des Buttons, auf dem die Checkbox liegt</returns>
    Public Shared Function AddCheckBoxButton(ByVal Abschlussleiste As galvolin.ui.XPSAbschluss, ByVal chk As CheckBox, ByVal text As String) As Integer
        Dim i As Integer
        ' Adds an OK-type button to the bar and uses its returned index to reach that button; the
        ' checkbox is then placed on it instead of a label.
        i = Abschlussleiste.Add(galvolin.ui.XPButton.BtnStdType.Okay, True, True, String.Empty, String.Empty, Nothing)
        chk.Text = text
        chk.BackColor = Color.Transparent
        chk.FlatStyle = FlatStyle.Flat
        ' Centres the checkbox vertically with integer division; for example, a button 40 high and
        ' a checkbox 17 high give a top of (40-17)\2 = 11, at 10 pixels from the left.
        chk.Location = New Point(10, (Abschlussleiste.Button(i).Height - chk.Height) \ 2)
        ' The width fills the rest of the button to its right edge; a button 120 wide gives 120-10
        ' = 110.
        chk.Width = Abschlussleiste.Button(i).Width - chk.Left
        ' Setting Parent makes the button the container, so Location and Width above are in the
        ' button's coordinates.
        chk.Parent = Abschlussleiste.Button(i)
        Return i
    End Function

    ''' <summary>
    ''' Schreibt einen String in ein file
    ''' </summary>
    ''' <param name="sFile">File, in das geschrieben wird</param>
    ''' <param name="WriteString">String der geschrieben wird</param>
    Public Shared Function CWriteFileString(ByVal sFile As String, ByVal WriteString As String) As Integer
        Dim oFileStream As IO.FileStream = Nothing
        Dim oFileStreamWriter As IO.StreamWriter = Nothing
        Dim lError As Integer = 0
        Try
            ' FileMode.Create creates the file or truncates an existing one, and FileShare.None
            ' keeps other handles out while writing.
            oFileStream = New IO.FileStream(sFile, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.None)
            ' Code page 1252 is the Windows Western European ANSI encoding; CReadFileString uses
            ' the same encoding, so text round-trips between the two.
            oFileStreamWriter = New IO.StreamWriter(oFileStream, System.Text.Encoding.GetEncoding(1252))
            ' WriteLine appends a line break, so reading the file back yields the string followed
            ' by CR LF.
            oFileStreamWriter.WriteLine(WriteString)
        Catch ex As Exception
            ' Err.Number of the caught exception is returned, so 0 means success and any other
            ' value means the write failed.
            lError = Err.Number
        Finally
            ' The writer is closed before the stream so buffered text is flushed into it; closing
            ' the already-closed stream again afterwards has no further effect.
            If oFileStreamWriter IsNot Nothing Then
                oFileStreamWriter.Close()
                oFileStreamWriter.Dispose()
            End If
            If oFileStream IsNot Nothing Then
                oFileStream.Close()
                oFileStream.Dispose()
            End If
        End Try
        Return lError
    End Function

    ''' <summary>
    ''' Liest einen String aus einem File
    ''' </summary>
    ''' <param name="sFile">File, aus dem Gelesen wird</param>
    ''' <param name="ReadString">String der aus dem File gelesen wurde</param>
    ''' <remarks>File muss existieren</remarks>
    Public Shared Function CReadFileString(ByVal sFile As String, ByRef ReadString As String) As Integer
        Dim oFileStream As IO.FileStream = Nothing
        Dim oFileStreamReader As IO.StreamReader = Nothing
        Dim lError As Integer = 0
        Try
            ' FileMode.Open fails when the file is missing, which is then reported as a non-zero
            ' error number. FileShare.ReadWrite lets others keep the file open for writing while
            ' it is read.
            oFileStream = New IO.FileStream(sFile, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
            oFileStreamReader = New IO.StreamReader(oFileStream, System.Text.Encoding.GetEncoding(1252))
            ' ReadString is assigned only on success; after an error it keeps whatever value the
            ' caller passed in.
            ReadString = oFileStreamReader.ReadToEnd()
        Catch ex As Exception
            ' Returns 0 on success, or the Err.Number of the exception.
            lError = Err.Number
        Finally
            If oFileStreamReader IsNot Nothing Then
                oFileStreamReader.Close()
                oFileStreamReader.Dispose()
            End If
            If oFileStream IsNot Nothing Then
                oFileStream.Close()
                oFileStream.Dispose()
            End If
        End Try

        Return lError
    End Function

    ''' <summary>
    ''' Get complete Ansprechpartner String
    ''' </summary>
    ''' <param name="sAdressNummer">Adressnummer</param>
    ''' <param name="vlIndex">Index vom Ansprechpartner in der Adresse</param>
    Public Shared Function GetAnsprechpartnerString(ByVal sAdressNummer As String, ByVal vlIndex As Integer, ByRef vsBriefanrede As String, ByRef vsEMail As String, ByRef vsFax As String,
                                                    ByRef vsAbteilung As String) As String
        Dim cAP As galvolin.stm.clsAnsprechpartner
        Dim cAdr As galvolin.stm.Adresse = Nothing
        Dim sRet As String = String.Empty
        Dim cAdrClass As New galvolin.stm.AdressenClass()
        Try
            cAP = New galvolin.stm.clsAnsprechpartner
            ' Loads the address by number into cAdr; if none is found, the next line fails on
            ' Nothing, the Catch swallows it, and the method returns an empty string with the
            ' ByRef outputs untouched.
            cAdrClass.GetAdresse(sAdressNummer, cAdr, "", "", False, True)
            cAdrClass = Nothing
            ' vlIndex is passed straight to the collection's Item, so its base follows that
            ' collection's indexing.
            cAP = cAdr.colAnsprechpartner.Item(vlIndex)
            If cAP IsNot Nothing Then
                With cAP
                    vsBriefanrede = .sBriefanrede
                    vsEMail = .E_Mail
                    vsFax = .sFax
                    vsAbteilung = .sAbteilung
                    sRet = .sAnrede
                    ' The accusative "Herrn" is turned into "Herr" so the result reads as a
                    ' nominative name line.
                    If sRet = "Herrn" Then sRet = "Herr"
                    ' Empty parts leave runs of spaces; for example, Anrede "Herrn", no title,
                    ' Vorname "Max", no predicate and Nachname "Muster" give "Herr  Max  Muster",
                    ' which the loop below collapses to "Herr Max Muster".
                    sRet = Trim(sRet & " " & .sTitel & " " & .sVorname & " " & .sAdelspraedikat & " " & .sNachname)
                    'entfernen von eventuell doppelten Abständen
                    Do While InStr(sRet, "  ") > 0
                        sRet = (Replace(sRet, "  ", " "))
                    Loop
                End With
            End If
        Catch
        End Try
        cAP = Nothing
        Return sRet
    End Function

    ''' <summary>
    ''' Liefert den Index des Ansprechpartners mit der übergebenen Nummer
    ''' </summary>
    ''' <param name="colAnsprechpartner">Auflistung von Ansprechpartner aus Adressen</param>
    ''' <param name="AP">eindeutige Nummer des ANsprechpartners</param>
    ''' <returns>Index oder -1, wenn nicht gefunden</returns>
    Public Shared Function GetAPIndex(ByVal colAnsprechpartner As galvolin.stm.colAnsprechpartner, ByVal AP As Integer) As Integer
        ' Returns -1 when the collection is Nothing, when it is empty or when no entry carries the
        ' number.
        Dim index As Integer = -1
        Dim i As Integer
        If Not colAnsprechpartner Is Nothing Then
            ' Scans from index 0 and stops at the first match, so with duplicate numbers the
            ' lowest index wins.
            For i = 0 To colAnsprechpartner.Count - 1
                With colAnsprechpartner(i)
                    If .lAnsprechpartnerNr = AP Then
                        index = i
                        Exit For
                    End If
                End With
            Next
        End If
        Return index
    End Function

    ''' <summary>
    ''' Liefert Anrede und Name aus der Adresse des APs, wenn es ein Kontakt ist 
    ''' </summary>
    ''' <param name="sAdressNr">Adressnummer</param>
    ''' <param name="sAPBriefanrede">Briefanrede aus der Adresse</param>
    ''' <param name="sAPEMail">E-Mail aus der Adresse</param>
    ''' <param name="sAPFax">Fax aus der Adresse</param>
    Private Shared Function GetAnsprechpartnerAusAdresse(ByVal sAdressNr As String, ByRef sAPBriefanrede As String, ByRef sAPEMail As String, ByRef sAPFax As String) As String

        Dim sAdressAP As String = String.Empty
        Dim Adre As galvolin.stm.Adresse = Nothing
        Dim cAdrClass As New galvolin.stm.AdressenClass
        Dim sAnrede As String

        Try
            
            ' Loads the address into Adre; when it stays Nothing, the result is an empty string
            ' and the ByRef outputs are not written.
            cAdrClass.GetAdresse(sAdressNr, Adre, "", "", False, True)

           
            If Adre IsNot Nothing Then
                sAdressAP = Adre.Vor_Nachname

                ' An empty name means the address is not used as a contact: Anrede, mail, fax and
                ' Briefanrede are skipped, and the caller receives "".
                If sAdressAP.Length > 0 Then
                    'Briefanrede und Anrede:
                    sAnrede = Adre.Adr1
                    ' When Adr1 is empty, the fallback depends on RADat(642): a "P" selects Code,
                    ' otherwise the first address line.
                    If String.IsNullOrEmpty(sAnrede) Then
                        If galvolin.common.ramain.RARuntime.Instance.RADat(642).Contains("P") Then
                            sAnrede = Adre.Code
                        Else
                            sAnrede = Adre.sErsteAdressZeile
                        End If
                    End If
                    If Not String.IsNullOrEmpty(sAnrede) Then
                        If sAnrede = "Herrn" Then sAnrede = "Herr"
                        sAdressAP = sAnrede & " " & sAdressAP
                    End If

                    'Mail und Fax:
                    sAPEMail = Adre.MAIL
                    sAPFax = Adre.fax
                    sAPBriefanrede = Adre.IAnr
                End If

            End If
        Catch
        End Try

        Return sAdressAP
    End Function

    ''' <summary>
    ''' Anrede und Name des Ansprechpartners einer Adresse zusammefügen
    ''' </summary>
    ''' <param name="oAdresse">Adresse</param>
    ''' <param name="iIndex">Index vom Ansprechpartner in der Adresse</param>
    ''' <returns>Basisstring von Anrede, Titel, sVorname und Nachname</returns>
    Public Shared Function GetAnsprechpartnerString(ByVal oAdresse As galvolin.stm.Adresse, ByRef iIndex As Integer, ByRef sBriefanrede As String, ByRef sEMail As String, ByRef sFax As String,
                                                    ByRef sAbteilung As String) As String
        ' Assigning the function name presets the result, so an exception in the Try still returns
        ' an empty string.
        GetAnsprechpartnerString = String.Empty
        Try
            Dim cAP As New galvolin.stm.clsAnsprechpartner

            cAP = oAdresse.colAnsprechpartner.Item(iIndex)
            If cAP IsNot Nothing Then
                ' Delegates to the clsAnsprechpartner overload with full information; for a
                ' contact linked to an address, that call rewrites the contact's fields.
                GetAnsprechpartnerString = GetAnsprechpartnerString(cAP, True)

                ' Read after the call above, so for a linked contact these outputs carry the
                ' address's Briefanrede, mail and fax, with Abteilung emptied.
                sBriefanrede = cAP.sBriefanrede
                sEMail = cAP.E_Mail
                sFax = cAP.sFax
                sAbteilung = cAP.sAbteilung
            End If

        Catch

        End Try
    End Function

    ''' <summary>
    ''' Anrede und Name zusammefügen
    ''' </summary>
    ''' <param name="clsAnsp">Verweis auf den __Privatansprechpartner</param>
    ''' <param name="bFullInformation">Wenn False, dann sBriefanrede nicht setzen. Sonst alle Infos setzen. Default: False</param>
    ''' <returns>Basisstring von Anrede, Titel, sVorname und Nachname</returns>
    Public Shared Function GetAnsprechpartnerString(ByRef clsAnsp As galvolin.stm.clsAnsprechpartner, Optional ByVal bFullInformation As Boolean = False) As String
        ' Builds the name either from the address the contact points to (lAdressnummer > 0) or
        ' from the contact's own name fields. With bFullInformation, data from the linked address
        ' is written back into clsAnsp.
        Dim sRet As String = String.Empty
        Dim lAdr As Integer = 0
        Dim s As String = Nothing

        Try

            If Not clsAnsp Is Nothing Then
                'falls ein kontakt vorliegt: daten aus adresse übernehmen und in den __privatansprechpartner schreiben:

                With clsAnsp

                    ' If reading the address number throws, lAdr stays 0 and the contact's own
                    ' fields are used instead.
                    Try
                        lAdr = .lAdressnummer
                    Catch
                    End Try

                    ' Any positive address number routes to the address lookup; zero or negative
                    ' uses the contact's own fields.
                    If lAdr > 0 Then


                        If bFullInformation Then
                            Dim sAPBriefanrede As String = Nothing
                            Dim sAPEMail As String = Nothing
                            Dim sAPFax As String = Nothing
                            sRet = GetAnsprechpartnerAusAdresse(.lAdressnummer.ToString, sAPBriefanrede, sAPEMail, sAPFax)
                            ' The contact is overwritten only when the address yielded a name,
                            ' because GetAnsprechpartnerAusAdresse sets its outputs only in that
                            ' case. Abteilung is cleared since an address has none.
                            If Not String.IsNullOrEmpty(sRet) Then
                                .sBriefanrede = sAPBriefanrede
                                .E_Mail = sAPEMail
                                .sFax = sAPFax
                                .sAbteilung = String.Empty
                            End If
                        Else
                            ' Without full information only the returned name is wanted; the empty
                            ' strings are passed as throwaway ByRef arguments, and clsAnsp is left
                            ' unchanged.
                            sRet = GetAnsprechpartnerAusAdresse(.lAdressnummer.ToString, String.Empty, String.Empty, String.Empty)
                        End If

                    Else
                        ' Same formatting as the address-number overload: "Herrn" becomes "Herr",
                        ' parts are joined with spaces, trimmed and double spaces collapsed.
                        s = .sAnrede

                        If s = "Herrn" Then s = "Herr"

                        sRet = Trim(s & " " & .sTitel & " " & .sVorname & " " & .sAdelspraedikat & " " & .sNachname)
                        'entfernen von eventuell doppelten Abständen
                        Do While InStr(sRet, "  ") > 0
                            sRet = (Replace(sRet, "  ", " "))
                        Loop
                    End If
                End With
            End If


        Catch

        End Try

        Return sRet
    End Function

    ''' <summary>
    ''' kopiert code von frmAkte
    ''' anzahl unterbeteiligte ermitteln => von rmHelper.NBGibAnzahlUnterbeteiligte()
    ''' </summary>
    ''' <param name="myAkte">Akte</param>
    ''' <param name="varrMU">Anzahl Unterbeteiligte auf Mandantenseite</param>
    ''' <param name="varrGU">Anzahl Unterbeteiligte auf Gegnerseite</param>
    Public Shared Sub NBGibAnzahlUnterbeteiligte(ByRef myAkte As galvolin.stm.clsAkte, _
                                        ByRef varrMU() As Integer, ByRef varrGU() As Integer)

        Dim cB As galvolin.stm.clsAktenbeteiligter
        Dim i As Integer

        Try
            ' Both arrays must allow indexes 1 to 9; slot 0 is not reset or used. A shorter array
            ' throws, and the Catch ends the counting silently.
            For i = 1 To 9
                varrMU(i) = 0
                varrGU(i) = 0
            Next i

            With myAkte
                ' colAktenbeteiligte is walked from 1 to Count, so it is indexed 1-based here.
                For i = 1 To .colAktenbeteiligte.Count
                    cB = .colAktenbeteiligte(i)
                    ' Only sub-party numbers 1 to 9 are counted, which keeps the array index in
                    ' range; 0 and 10 or more are ignored.
                    If cB.lUnterbeteiligte > 0 And cB.lUnterbeteiligte < 10 Then
                        Select Case cB.lBeteiligtenArt
                            Case RABeteiligtenArt.Klaeger, RABeteiligtenArt.Streitgenosse_Klaeger, RABeteiligtenArt.Nebenintervenient_Klaeger
                                varrMU(cB.lUnterbeteiligte) = varrMU(cB.lUnterbeteiligte) + 1
                            Case RABeteiligtenArt.Beklagter, RABeteiligtenArt.Streitgenosse_Beklagter, RABeteiligtenArt.Nebenintervenient_Beklagter
                                varrGU(cB.lUnterbeteiligte) = varrGU(cB.lUnterbeteiligte) + 1
                        End Select
                    End If
                Next i
            End With
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' checks whether given pfadname is fully qualified name
    ''' </summary>
    Public Shared Function GanzerPfad(ByVal vsPfad As String) As Boolean
        GanzerPfad = False
        If Not String.IsNullOrEmpty(vsPfad) Then
            ' A colon anywhere counts, so "C:\Daten" and any text containing ":" are full paths,
            ' and so are UNC paths starting with "\\"; "Daten\Akte" and empty or Nothing are not.
            If vsPfad.Contains(":") Then
                GanzerPfad = True
            ElseIf vsPfad.StartsWith("\\") Then
                GanzerPfad = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Gibt zurück ob Pfad ein Online-Pfad ist
    ''' </summary>
    Public Shared Function IsOnlinePath(ByVal Pfad As String) As Boolean
        Return Not String.IsNullOrEmpty(Pfad) AndAlso Pfad.StartsWith("https://")
    End Function

    ''' <summary>
    ''' Gibt zurück ob die eWDM aktiviert ist
    ''' </summary>
    Public Shared Function IsDokumentenkennsystemAktiv() As Boolean
        ' Negates the ViewStyle flag of section E-Akte in Global.ini; since the default is False,
        ' a missing entry makes this return True.
        Return Not galvolin.common.ramain.RARuntime.Instance.RAGetProfileBoolean("E-Akte", "ViewStyle", False, "Global.ini")
    End Function

    ''' <summary>
    ''' 17.7.2024: Prüft ob PD9 aktiv ist.
    ''' </summary>
    Public Shared Function IsPD9() As Boolean
        IsPD9 = False
        ' Switch 99 is the "rm9" marker in RADat(283), and its presence alone gives True.
        If Helper.AufParameterAktiv(99) Then
            IsPD9 = True
        ElseIf (galvolin.common.ramain.RARuntime.Instance.RARMXStatus And 128) = 128 Then
            ' Without "rm9", bit 128 of RARMXStatus gives True unless RADat(283) holds "rm7" or
            ' "rm8"; with the bit clear, the result stays False.
            IsPD9 = Not (galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains("rm7") Or Helper.AufParameterAktiv(8))
        End If
    End Function

    ''' <summary>
    ''' 17.7.2024: Prüft ob PD7 aktiv ist.
    ''' </summary>
    Public Shared Function IsPD7() As Boolean
        ' Plain substring test on RADat(283); unlike IsPD9, RARMXStatus is not consulted.
        Return galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains("rm7")
    End Function

    Public Shared Function IsPD8() As Boolean
        IsPD8 = False
        ' Switch 8 is the "rm8" marker in RADat(283).
        If Helper.AufParameterAktiv(8) Then
            IsPD8 = True
        End If
    End Function

    ''' <summary>
    ''' 17.7.2024: Verifiziert das PD8 oder PD9 installiert sind. Deckt abhandene Verwendungen ab.
    ''' </summary>
    Public Shared Function IsRM8() As Boolean
        ' With bit 128 of RARMXStatus set, the result depends only on the absence of "rm7";
        ' otherwise either "rm8" or "rm9" in RADat(283) gives True.
        If (galvolin.common.ramain.RARuntime.Instance.RARMXStatus And 128) = 128 Then

            Return Not (galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains("rm7"))
        Else
            Return Helper.AufParameterAktiv(8) Or Helper.AufParameterAktiv(99)
        End If

    End Function


    ''' <summary>
    ''' Gibt Druckernamen ohne Portnamen zurück
    ''' </summary>
    ''' <param name="sPrinterMitPort">Druckername mit Port um Printer.DeviceName zu setzen</param>
    Public Shared Function GetNurPrinterName(ByVal sPrinterMitPort As String) As String
        GetNurPrinterName = Nothing
        If sPrinterMitPort IsNot Nothing Then
            ' InStr is 1-based and returns 0 when " on " is absent, which leaves the name
            ' unchanged.
            Dim iPosition As Integer = InStr(sPrinterMitPort, " on ")

            ' Requires at least two characters before " on " before any stripping is attempted.
            If iPosition > 2 Then
                ' Strips in two cases: exactly five characters after " on " ending in ":", or a
                ' port starting with "\\". For example, "Laser on Ne01:" has length 14 with " on "
                ' at 6, and 14-6 = 8 with a trailing colon, so the result is "Laser".
                If (Len(sPrinterMitPort) - iPosition = 8 And Right(sPrinterMitPort, 1) = ":") Or Mid(sPrinterMitPort, iPosition + 4, 2) = "\\" Then
                    'Dies ist der Postscript-Port
                    sPrinterMitPort = Left(sPrinterMitPort, iPosition - 1)
                End If
            End If

            ' Input without a recognised port suffix is returned as given; a Nothing input skips
            ' this block and returns Nothing.
            Return sPrinterMitPort
        End If
    End Function

    ''' <summary>
    ''' sets the path to global dialog.ini
    ''' </summary>
    Public Shared Function GetDialogIni() As String
        ' A path already set in the dialogs' SharedProperties takes priority; the per-user default
        ' is built only when it is empty.
        GetDialogIni = Selvolio.Central.Ui.Dialogs.SharedProperties.IniFile
        If String.IsNullOrEmpty(GetDialogIni) Then
            With galvolin.common.ramain.RARuntime.Instance
                ' Builds <data path>\Benutzer\<user number>\DIALOG.INI, with RAAddBackSlash
                ' applied to the data path; user number 12, for example, gives
                ' "…\Benutzer\12\DIALOG.INI".
                GetDialogIni = .RAAddBackSlash(.RAPlatz.sDatPath) & "Benutzer\" & .RABenutzer.lNummer.ToString & "\DIALOG.INI"
            End With
        End If
    End Function

    ''' <summary>
    ''' show a question-dialog
    ''' </summary>
    ''' <param name="vsText">text to show</param>
    ''' <param name="captxtwahl">coption for repsose</param>
    ''' <param name="sNoShowIniEntry">option e.g. "nicht mehr fragen"</param>
    Public Shared Function NewMsgQuestion(ByVal vsText As String, ByVal captxtwahl As String, Optional ByVal sNoShowIniEntry As String = Nothing) As Boolean
        ' ConvertCaption turns the caption choice into the dialog title; the same text is also the
        ' ini section for the don't-ask-again entry.
        Dim cap As String = ConvertCaption(captxtwahl)
        Dim value As String
        'Cancel Stile überall für Quest buttons entfernen
        If AufParameterAktiv(50555) Then
            ' Switch 50555 is the "MF555" marker; the button style is stored in shared dialog
            ' state, so it also applies to later dialogs.
            Selvolio.Central.Ui.Dialogs.SharedProperties.AlternativeButtonStyle = True
        End If

        If String.IsNullOrEmpty(sNoShowIniEntry) Then
            Return (Selvolio.Central.Ui.Dialogs.QuestionDialog.Show(vsText, cap) = Selvolio.Central.Ui.Dialogs.DialogButtons.Yes)
        Else
            'check ini-file:
            value = GetDialogIni()
            ' A True entry under section cap with key sNoShowIniEntry in the dialog ini counts as
            ' an earlier "don't ask again", so Yes is returned without showing anything.
            If galvolin.common.ramain.RARuntime.Instance.RAGetProfileBoolean(cap, sNoShowIniEntry, False, value) Then
                'dont show the message and set Yes
                Return True
            End If

            ' CheckboxKey must be set before Show so that the dialog can offer and save the
            ' don't-ask-again choice under this key.
            Selvolio.Central.Ui.Dialogs.SharedProperties.CheckboxKey = sNoShowIniEntry
            Return (Selvolio.Central.Ui.Dialogs.QuestionDialog.Show(vsText, cap) = Selvolio.Central.Ui.Dialogs.DialogButtons.Yes)
        End If
    End Function

    Public Shared Function MsgJaNein(ByVal vsText As String, ByVal captxtwahl As String) As Boolean
        Dim cap As String = ConvertCaption(captxtwahl)
        ' A plain MsgBox with Yes and No; True only for Yes, and closing the box counts as No.
        Return (MsgBox(vsText, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, cap) = MsgBoxResult.Yes)
    End Function

    Public Shared Function GetCurrentNameForWDM(ByVal Art As WDM_Art) As String
        GetCurrentNameForWDM = String.Empty

        ' Any WDM_Art value not listed here returns an empty string.
        Select Case Art
            Case WDM_Art.eWDM_lang
                GetCurrentNameForWDM = "TVM Textvariablen-Manager"
            Case WDM_Art.eWDM_kurz
                GetCurrentNameForWDM = "TVM"
            Case WDM_Art.eWDM_var
                GetCurrentNameForWDM = "TVM Textvariablen"
        End Select
    End Function

    ''' <summary>
    ''' show a message-box in black with an 'OK' - button
    ''' </summary>
    ''' <param name="vsText">text to show</param>
    ''' <param name="captxtwahl">coption for repsose</param>
    Public Shared Function NewMsgTip(ByVal vsText As String, ByVal captxtwahl As String) As Boolean
        Dim cap As String = ConvertCaption(captxtwahl)
        ' True only when the dialog reports OK; any other way of closing gives False.
        Return (Selvolio.Central.Ui.Dialogs.MessageDialog.Show(vsText, cap) = Selvolio.Central.Ui.Dialogs.DialogButtons.OK)
    End Function

    ''' <summary>
    ''' liefert den Font-Typ je nachdem ob die Rm8 Anmeldung aktiv ist
    ''' </summary>
    ''' <param name="bNeueSchrift">gibt an ob es Scheift normal/neu ist</param>
    Private Shared Function GetActualRAfontFamily(ByVal bNeueSchrift As Boolean) As String

        ' Chooses between the two font families by the flag alone, without reading any runtime
        ' setting.
        If bNeueSchrift Then
            Return "Segoe UI"
        Else
            Return "Verdana"
        End If
    End Function

    ''' <summary>
    ''' liefert die Font-Größe je nachdem ob die Rm8 Anmeldung aktiv ist
    ''' </summary>
    ''' <param name="bMitLink">gibt an ob ein Link angezeigt wird</param>
    ''' <param name="bNeueSchrift">gibt an ob es Scheift normal/neu ist</param>
    Private Shared Function GetActualRAfontSize(ByVal bMitLink As Boolean, ByVal bNeueSchrift As Boolean) As String

        ' The size is returned as text; the new font is always "11", and the old font is "12" with
        ' a link or "13" without one.
        If bNeueSchrift Then
            Return "11"
        Else
            If bMitLink Then
                'Das "alte" 8.15.01 für die Anmeldung
                Return "12"
            Else
                'Das "alte" 8.15.01 für die Anmeldung
                Return "13"
            End If
        End If

    End Function


End Class
