' Keeps per-surname index text files of contact persons under adr\ansp\nam and loads the full
' address data into a string array. Each index line is one pipe-separated record that starts with
' the address number. Interactive edits lock the file's section, read it, add or remove lines, and
' swap in a temp file. A bulk path appends lines taken from a database reader without locking.
' Loading either marks every slot as "Tabelle" once SQL conversion is done, or reads the numbered
' files "00a", "01a" and so on from a pool directory.
Imports Selvolio.Adressen.Shared
Imports talrevik.common.contracts
Imports talrevik.common
Imports talrevik.common.constants
Imports System.IO
Imports Selvolio.CentralDatabase
Imports System.Text
Imports talrevik.lpmasch.common.contracts
Imports SELVOLIO.EBRIEF.Interfaces
Imports SELVOLIO.EBRIEF
Imports galvolin.common.ramain
Imports galvolin.common.contracts

''' <summary>Selvolio Adressen-Klasse, inkl. Sortierung und Adress-Daten-Funktionen</summary>
Partial Public Class AdressenClass

    ''' <summary>
    ''' Writes one index line per contact person of clsAdresse into the file picked by that person's
    ''' surname, or with bDelete removes every line of the address number. Each file gets its own
    ''' lock section for the whole read, modify and replace sequence.
    ''' </summary>
    Private Sub IndexdateiAnsprechpartnerSchreiben(ByRef clsAdresse As Adresse, Optional ByVal bDelete As Boolean = False)
        ' h and i are 1-based character positions used while cutting lines out of Data in delete
        ' mode.
        Dim h, i As Integer

        Dim RRow As String = String.Empty
        Dim p As String
        Dim NewFile As String
        Dim clsSperren As SperrenClass
        Dim Data As String = String.Empty
        Dim Sektion As String
        Dim result, ZÜHide2 As Integer
        Dim Fehlermeldung As String
        Dim TempFile As String
        Dim PfadName As String
        ' AddRecToFile marks that Data was changed in memory. ChangeToTempFile marks that a .tmp
        ' copy was written successfully. WriteFile marks that the old file must be removed.
        Dim AddRecToFile As Boolean
        Dim WriteFile As Boolean
        Dim ChangeToTempFile As Boolean
        '
        For Each item As clsAnsprechpartner In clsAdresse.colAnsprechpartner

            Dim AdressenNam As String = item.sNachname
            ' An empty file name means no index file applies to this surname, so the contact is
            ' skipped and no lock is taken.
            NewFile = DateinameFürNam(AdressenNam, String.Empty)
            '
            If NewFile.Length > 0 Then
                '
                clsSperren = New SperrenClass()
                '
                If Me.msNeuerDatenPath.Length > 0 Then
                    ' With an alternative data path, the lock files and the index file both live
                    ' under that path instead of the pool path.
                    clsSperren.sAlternativerPath = Me.msNeuerDatenPath
                    PfadName = msNeuerDatenPath
                Else
                    PfadName = RAPLATZ.sPoolPath
                End If
                '
                NewFile = RARuntime.Instance.RAAddBackSlash(PfadName) & "adr\ansp\nam\" & LCase(NewFile) & ".txt"
                ' The lock section is the bare file name plus "-ansp", so contacts sharing a file
                ' name share one lock.
                Sektion = RARuntime.Instance.RAStripPath(RARuntime.Instance.RAStripExtension(NewFile)) & "-ansp"
                clsSperren.bMitEigenemUnterverzeichnis = True
                '
                ZÜHide2 = 0
                Dim Antwort As MsgBoxResult
                ' Retries the lock every 100 ms. After 11 failed tries it shows who holds the lock
                ' and asks Retry or Cancel; Retry resets the counter.
                Do While Not clsSperren.Sperren(Sektion)  'File sperren
                    If ZÜHide2 > 10 Then
                        Antwort = MsgBox(clsSperren.SperrInfoLesen(Sektion), _
                                         MsgBoxStyle.RetryCancel Or MsgBoxStyle.SystemModal, _
                                         "RAAdressen.AdressenClass.IndexdateiAnsprechpartnerSchreiben")
                        If (Antwort = MsgBoxResult.Retry) Then
                            ZÜHide2 = 0
                        Else
                            ' Cancel leaves the whole method, so later contacts of this address
                            ' are not written either.
                            Exit Sub
                        End If
                    Else
                        Call RARuntime.Instance.RABSleep(100)
                        ZÜHide2 = ZÜHide2 + 1
                    End If
                Loop
                '
                If bDelete = False Then
                    ' The company-side display name is built by prepending parts, giving the order
                    ' title, first name, nobility prefix, last name; e.g. Nam "X", Adel "von", Vor
                    ' "Y", Titel "Dr." gives "Dr. Y von X".
                    RRow = clsAdresse.Nam
                    If clsAdresse.sAdelsprädikat.Length > 0 Then
                        RRow = clsAdresse.sAdelsprädikat & " " & RRow
                    End If
                    If clsAdresse.Vor.Length > 0 Then
                        RRow = clsAdresse.Vor & " " & RRow
                    End If
                    If clsAdresse.sAkademischerTitel.Length > 0 Then
                        RRow = clsAdresse.sAkademischerTitel & " " & RRow
                    End If
                    ' Field order: Nr|PLZ|Ort|Straße|Sel|contact
                    ' text|Tel1|Tel2|Fax|birthday|mobile|e-mail|contact no.|first name +
                    ' title|Selektion2|Kennzeichen3. The delete branch relies on Nr being the
                    ' first field.
                    RRow = clsAdresse.Nr & "|" _
                     & clsAdresse.PLZ & "|" _
                     & clsAdresse.OrtNam & "|" _
                     & clsAdresse.Stra & "|" _
                     & clsAdresse.Sel & "|" _
                     & item.sNachname & ", Ansprechpartner bei " & RRow & "|" _
                     & item.sTelefon1 & "|" _
                     & item.sTelefon2 & "|" _
                     & item.sFax & "|"
                    'Geburtsdatum hier erst, weil Text-Compare durcheinanderkommt
                    If Val(item.dtGeburtstag) > 0 Then
                        RRow = RRow & FormatDateTime(item.dtGeburtstag, DateFormat.ShortDate)
                    End If
                    RRow = RRow & "|" _
                         & item.sMobilTelefon & "|" _
                         & item.E_Mail & "|" _
                         & item.lAnsprechpartnerNr & "|" _
                         & item.sVorname
                    ' Without a first name the field holds only the title, with no leading space.
                    If item.sVorname.Length > 0 Then RRow = RRow & " " ' unechtes Leerzeichen
                    RRow = RRow & item.sTitel & "|" _
                         & clsAdresse.Selektion2 & "|" _
                         & clsAdresse.sKennzeichen3

                End If

                '
                ZÜHide2 = 0
                ' Resets the per-file state, because these variables are reused for every contact
                ' in the loop.
                AddRecToFile = False
                WriteFile = False
                ChangeToTempFile = False
                Data = String.Empty
                TempFile = String.Empty
                '
                'Ziel-Datei lesen
tryIndexdateiAnsprechpartnerEinfuegenZiel:
                ' A failed read is retried every 100 ms. After 11 failures the user is asked; a
                ' missing file is not an error and leaves Data empty.
                Try
                    If System.IO.File.Exists(NewFile) = True Then
                        Data = FileIO.FileSystem.ReadAllText(NewFile, System.Text.Encoding.Default)
                    End If

                    result = 0
                Catch exp As Exception
                    If ZÜHide2 > 10 Then
                        Fehlermeldung = "Die Datei " & NewFile & " wird gerade von einem anderen Benutzer bearbeitet."
                        If (MsgBox(Fehlermeldung, MsgBoxStyle.RetryCancel Or MsgBoxStyle.SystemModal, "RAAdressen.AdressenClass.IndexdateiAnsprechpartnerSchreiben") = MsgBoxResult.Retry) Then
                            ZÜHide2 = 0
                            GoTo tryIndexdateiAnsprechpartnerEinfuegenZiel
                        Else
                            ' Cancel sets result to 70, which skips all writing but still releases
                            ' the lock at the end.
                            result = 70
                        End If
                    Else
                        Call RARuntime.Instance.RABSleep(100)
                        ZÜHide2 = ZÜHide2 + 1
                        GoTo tryIndexdateiAnsprechpartnerEinfuegenZiel
                    End If
                End Try


                If result = 0 Then

                    If Data.Length > 0 Then
                        ' The key is the trimmed address number followed by "|". Matching it right
                        ' after a line break keeps "12|" from matching inside "112|".
                        p = Trim(clsAdresse.Nr) & "|"
                        If bDelete = True Then
                            Do
                                ' Prefixing Data with vbCrLf lets the first line match too. The
                                ' match position in the prefixed text equals the record's start in
                                ' Data: for Data "7|a"+CRLF+"8|b"+CRLF and p "8|", h is 6 and
                                ' Data(6) is "8".
                                h = InStr(vbCrLf & Data, vbCrLf & p)
                                If h > 0 Then
                                    ' Finds the line end after the key and moves past it. If there
                                    ' is no line end, the record is the last line and the cut runs
                                    ' to the end.
                                    i = InStr(h + Len(p), Data, vbCrLf)
                                    If i > 0 Then
                                        i = i + 2
                                    Else
                                        i = Len(Data) + 1
                                    End If
                                    ' Keeps the first h-1 characters. In the example above,
                                    ' Mid(Data,1,5) plus Mid(Data,11) leaves "7|a"+CRLF. The loop
                                    ' repeats until no line with this number remains.
                                    h = h - 1
                                    Data = Mid(Data, 1, h) & Mid(Data, i)
                                    AddRecToFile = True
                                Else
                                    Exit Do
                                End If
                            Loop
                        Else
                            ' The files written here end with vbCrLf, so the new record starts its
                            ' own line.
                            Data = Data & RRow
                            AddRecToFile = True
                        End If
                    Else
                        If bDelete = True Then
                            'nichts machen
                        Else
                            ' With no existing content, the line is appended directly and no
                            ' temp-file swap is needed.
                            FileIO.FileSystem.WriteAllText(NewFile, RRow & vbCrLf, True, System.Text.Encoding.Default)
                        End If
                    End If
                    '
                    If AddRecToFile = True Then
                        ' Strips every trailing vbCrLf so exactly one can be added back. h tracks
                        ' the remaining length.
                        h = Len(Data)
                        Do While Right(Data, 2) = vbCrLf
                            h = h - 2
                            Data = Left(Data, h)
                        Loop
                        ' If lines remain, they go to a .tmp file beside the index. If a delete
                        ' removed everything, h is 0 and only WriteFile is set, so the old file is
                        ' deleted and not replaced.
                        If h > 0 Then
                            TempFile = RARuntime.Instance.RAStripExtension(NewFile) & ".tmp"
                            '
                            Try
                                ' If writing the temp file throws, neither flag is set and the
                                ' original index file stays untouched.
                                If Right(Data, 2) <> vbCrLf Then Data &= vbCrLf
                                '
                                FileIO.FileSystem.WriteAllText(TempFile, Data, False, System.Text.Encoding.Default)
                                '
                                ChangeToTempFile = True
                                WriteFile = True
                            Catch ex As Exception
                            End Try
                        Else
                            WriteFile = True
                        End If
                    End If
                    '
                    If ChangeToTempFile = True Or WriteFile = True Then
                        ' The target must be gone before Rename, because Rename does not overwrite
                        ' an existing file.
                        If RARuntime.Instance.RAFileExist(NewFile) <> 0 Then
                            ZÜHide2 = 0
                            Do Until RARuntime.Instance.RAFileExist(NewFile) = 0
                                Kill(NewFile)
                                If (RARuntime.Instance.RAFileExist(NewFile) = 0) Then
                                    Exit Do
                                End If
                                ' If Kill returns but the file still exists, error 70 is raised to
                                ' the caller.
                                Err.Raise(70, , "Zugriff verweigert")
                            Loop
                        End If

                        If ChangeToTempFile = True Then
                            ' Error 53 is raised if the renamed file cannot be found afterwards.
                            Rename(TempFile, NewFile)
                            If RARuntime.Instance.RAFileExist(NewFile) = 0 Then
                                Err.Raise(53)
                            End If
                        End If
                    End If
                End If
                ' Reached on every path after the lock was taken, except when an error was raised
                ' above.
                clsSperren.Entsperren(Sektion)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Appends one index line for the current row of drReader, using the same file naming and field
    ''' layout as IndexdateiAnsprechpartnerSchreiben up to the first-name/title field. It takes no
    ''' lock and does not check for existing lines; the reader must already be positioned on a row.
    ''' </summary>
    Friend Shared Sub IndexdateiAnsprechpartnerSchreibenSQLToFile(ByVal drReader As Data.Common.DbDataReader, ByVal sPoolPath As String)
        Dim Sektion As String = String.Empty
        Dim RRow As String = String.Empty
        Dim NewFile As String
        Dim NewFileUnterverz As String = String.Empty

        Dim AdressenNam As String = drReader("sNachname").ToString
        NewFile = DateinameFürNam(AdressenNam,
                                  NewFileUnterverz)
        If NewFile.Length > 0 Then
            ' The directory is built from the given sPoolPath. The alternative data path of an
            ' instance is not considered here.
            NewFile = RARuntime.Instance.RAAddBackSlash(sPoolPath) & "adr\ansp\nam\" & LCase(NewFile) & ".txt"
            RRow = drReader("Nachname").ToString
            If drReader("Adel").ToString.Length > 0 Then
                RRow = drReader("Adel").ToString & " " & RRow
            End If
            If drReader("Vorname").ToString.Length > 0 Then
                RRow = drReader("Vorname").ToString & " " & RRow
            End If
            ' As in the instance method, the display name ends up in the order title, first name,
            ' nobility prefix, last name.
            If drReader("Titel").ToString.Length > 0 Then
                RRow = drReader("Titel").ToString & " " & RRow
            End If
            '

            RRow = drReader("iAdressnummer").ToString & "|" _
     & drReader("PLZ").ToString & "|" _
     & drReader("Ort").ToString & "|" _
     & drReader("Straße").ToString & "|" _
     & drReader("Kennzeichen").ToString & "|" _
     & drReader("sNachname").ToString & ", Ansprechpartner bei " & RRow & "|" _
     & drReader("sTelefon").ToString & "|" _
     & drReader("sTelefon2").ToString & "|" _
     & drReader("sTeleFax").ToString & "|"

            'Geburtsdatum hier erst, weil Text-Compare durcheinanderkommt
            If CDate(drReader("dtGeburtstag")).Year > 1899 Then
                ' Only dates with a year after 1899 are written. Earlier values leave the birthday
                ' field empty between its pipes.
                RRow = RRow & FormatDateTime(CDate(drReader("dtGeburtstag").ToString), DateFormat.ShortDate)
            End If
            RRow = RRow & "|" _
                 & drReader("sMobiltelefon").ToString & "|" _
                 & drReader("sEmail").ToString & "|" _
                 & drReader("iIDAnsprechpartner").ToString & "|" _
                 & drReader("sVorname").ToString
            If drReader("sVorname").ToString.Length > 0 Then RRow = RRow & " " ' unechtes Leerzeichen
            RRow = RRow & drReader("sTitel").ToString
            ' The final field is the first name plus title; the Selektion2 and Kennzeichen3 fields
            ' of the instance method are not written.
            FileIO.FileSystem.WriteAllText(NewFile, RRow & vbCrLf, True, System.Text.Encoding.Default)
        End If
    End Sub

    ''' <summary>
    ''' Wraps the trimmed value in an element named skennzeichen. Value " 5 " with tag "Nr" gives
    ''' "&lt;Nr&gt;5&lt;/Nr&gt;".
    ''' </summary>
    Private Function baueXML(ByVal value As String,
                     ByVal skennzeichen As String,
                     Optional bimmerschreiben As Boolean = False) As String
        Dim r As String

        ' A blank value yields an empty string unless bimmerschreiben forces an empty element such
        ' as "<Nr></Nr>".
        If value.Trim.Length > 0 Or bimmerschreiben Then
            r = "<" & skennzeichen & ">" & value.Trim & "</" & skennzeichen & ">"
        Else
            r = String.Empty
        End If

        Return r
    End Function


    ''' <summary>
    ''' Uses the mode that shows a message box after the final failed attempt.
    ''' </summary>
    Private Function LeseAdressenAlle(ByRef ADR() As String, ByVal WoLesen As WelcheAdressen) As Boolean
        Return LeseAdressenAlle(ADR, WoLesen, Enums.ExceptionHandling.CatchWithDisplayingErrorMsg)
    End Function

    Private Function LeseAdressenAlle(ByRef ADR() As String, ByVal WoLesen As WelcheAdressen, exHandling As Enums.ExceptionHandling) As Boolean
        'Liest alle Adressen In Adressdaten-Array(99) 
        ' -> sowohl Adress-Datei, als auch ggfs.Telefonnummern-Datei...
        Dim i As Integer
        Dim tPath As String
        Dim Sektion As String
        Dim zaehl As Integer
        Dim FileAlt As String = String.Empty
        ' Up to 10 attempts. Each exception waits 500 ms, and the 10th decides by exHandling
        ' whether to rethrow or show a message.
        Do Until zaehl >= 10
            Try
                ' The SQL route needs all three: conversion state SQL reached, SQL reading not
                ' switched off, and a request that is not for temporary addresses. Temporary
                ' addresses always come from files.
                If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.SQL) And mbLesenSQLAdressenAbschalten = False And WoLesen <> WelcheAdressen.TemporaereAdressen Then
                    'Konvertierung abgeschlossen -> SQL
                    '------------------------------------
                    Err.Clear()
                    ' clsListe is replaced on each SQL attempt. For normal addresses the report
                    ' includes court-location addresses.
                    clsListe = New clsListen

                    If WoLesen = WelcheAdressen.Adressen Then
                        '***************************************************************
                        clsListe.Filter.Gerichtsorteadressen = clsListenFilter.eOhneMitNur.Mit
                        If clsListe.CreateReport(True) Then
                        Else
                            GoTo STANDARD
                        End If
                        '***************************************************************

                        For i = 0 To 99 ' auffüllen der filenamen bis 99
                            ' Every slot 0..99 is set to "Tabelle" as a marker, so ADR must have
                            ' at least 100 elements. A smaller array throws and is retried like
                            ' any other error.
                            ADR(i) = "Tabelle"
                        Next

                        Return True
                    Else
                        'Gerichtsorte:

                        For i = 0 To 99 ' auffüllen der filenamen bis 99
                            ADR(i) = "Tabelle"
                        Next

                        Return True
                    End If

' Reached only through GoTo when CreateReport fails, because both branches above return first.
STANDARD:               If WoLesen = WelcheAdressen.Adressen Then
                        ' The flag chooses between the two reading variants in MSSQLAddressAccess
                        ' for normal and court-location addresses.
                        If G.IsNewDataAccessHandler Then
                            MSSQLAddressAccess.LeseAdrAllMSSQLADONET(ADR)
                        Else
                            MSSQLAddressAccess.LeseAdrAllMSSQL(ADR)
                        End If

                    Else    'Goadr
                        If G.IsNewDataAccessHandler Then
                            MSSQLAddressAccess.LeseGOAdrAllMSSQLADONET(ADR)
                        Else
                            MSSQLAddressAccess.LeseGOAdrAllMSSQL(ADR)
                        End If
                    End If


                    Return True
                Else
                    tPath = String.Empty
                    Sektion = String.Empty

                    ' Normal addresses use WorkingPoolPath and "adr", court locations use
                    ' WorkingDatPath and "goadr", and temporary addresses use sPoolPath and
                    ' "zadr".
                    If WoLesen = WelcheAdressen.Adressen Then
                        tPath = RAPLATZ.WorkingPoolPath
                    Else
                        If WoLesen = WelcheAdressen.Gerichtsort Then
                            tPath = RAPLATZ.WorkingDatPath
                            Sektion = "go"
                        Else
                            tPath = RAPLATZ.sPoolPath
                            Sektion = "z"
                        End If
                    End If
                    '
                    Sektion = Sektion & "adr"
                    '
                    If Me.msNeuerDatenPath.Length > 0 AndAlso WoLesen <> WelcheAdressen.Gerichtsort Then
                        ' The alternative data path replaces the base for normal and temporary
                        ' addresses but never for court locations.
                        tPath = Me.msNeuerDatenPath
                        If tPath.EndsWith("\") Then
                            tPath = tPath.TrimEnd("\")
                        End If
                    End If
                    tPath = System.IO.Path.Combine(tPath, Sektion)
                    '
                    FileAlt = String.Empty
                    For i = 0 To UBound(ADR)       'zuerst Datei lesen
                        ' Slot i maps to a two-digit name with "a", e.g. i = 7 gives "07a" in the
                        ' section directory. This branch fills every slot of ADR, whatever its
                        ' size.
                        FileAlt = Path.Combine(tPath, i.ToString("00") + "a")
                        ADR(i) = String.Empty
                        ' A missing file leaves its slot as an empty string. An existing file is
                        ' read whole with the system default encoding.
                        If System.IO.File.Exists(FileAlt) Then
                            Dim reader As New System.IO.StreamReader(FileAlt, System.Text.Encoding.Default)
                            Dim sb As New System.Text.StringBuilder(reader.ReadToEnd)
                            reader.Close()
                            ADR(i) = sb.ToString
                        End If
                    Next
                    Return True
                End If
            Catch ex As Exception
                zaehl += 1
                ' On the 10th failure the MsgBox path does not return a value, so the function
                ' ends with False.
                If zaehl = 10 Then
                    Select Case exHandling
                        Case Enums.ExceptionHandling.Throw
                            Throw
                        Case Enums.ExceptionHandling.CatchWithDisplayingErrorMsg
                            MsgBox(ex.Message.ToString & vbNewLine & ex.StackTrace.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, "leseadrall")
                        Case Else
                            Throw
                    End Select
                Else
                    ' Waits before the next attempt.
                    Call RARuntime.Instance.RABSleep(500)
                End If
            End Try
        Loop
    End Function


#Region "MSSQL Adressrelated"

#End Region


End Class
