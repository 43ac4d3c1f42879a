' Writes case follow-up data into shared binary files in the pool directory. schreibe_wv builds
' one fixed 100-byte record per case number in a year file and appends blank records up to that
' number. It encodes up to two Wiedervorlage entries, and an entry that carries original reason
' text is first passed to SchreibeWVGrund to get its reason number. SchreibeWVGrund keeps reason
' texts in 40-byte records of pr\WVGrund, with record 1 holding a counter used to allocate new
' records. When a setting contains "#36080" it hands the work to SchreibeWVGrundNeu, which applies
' the same numbering through FileIOWrapper streams.
Imports System.IO
Imports talrevik.central.definitions
Imports Selvolio.Central.Ui.Dialogs
Imports talrevik.central.user.interface.components
Imports rm.vertrauensstellungen

Imports Microsoft.VisualBasic.CallType
Imports galvolin.com.selvolio.drivers
Imports galvolin.common
Imports galvolin.common.abstraction
Imports galvolin.common.ramain
Imports galvolin.stm.io

Partial Public Class clsAktenroutinen


    ''' <summary>
    ''' Writes the record for case number llfdNummer into the year file under spath and returns True
    ''' on success. It returns False, after a message box, when the open retries run out or a write
    ''' fails. The trailing comments give each field as width.end-offset; for example 8.09 is an
    ''' 8-byte field ending at offset 9.
    ''' </summary>
    Friend Function schreibe_wv(ByVal mvarclsakte As clsAkte, ByVal llfdNummer As Integer, ByVal iJahrgang As Integer, ByVal spath As String) As Boolean

      Dim i As Integer

      ' Nullstring is a class field that is refilled here with 200 zero characters, so the writes
      ' below can take zero bytes of any needed width from it.
      Nullstring = New String(vbNullChar, 200)
      Dim iErrLoop As Integer

      Dim ff As FileStream = Nothing
      Dim fSW As BinaryWriter = Nothing

      Dim sWiedervorlageGrund1 As String = String.Empty
      Dim sWiedervorlageGrund2 As String = String.Empty
      Dim sWVAktenPath As String
      Dim sWv As String

      While Not (iErrLoop >= 10)
        Try
          ' The default name uses the third and fourth digits of the year, so 2019 gives "wv-19".
          ' A year with fewer than four digits throws here and is handled like a failed open.
          sWVAktenPath = spath & "wv-" & iJahrgang.ToString.Substring(2, 2)
          ' The full year is used only when both the current year and iJahrgang are after 2020,
          ' and then sub-cases get their own file: 2023 gives "wvu-2023" for a sub-case and
          ' "wv-2023" otherwise. Because And does not short-circuit, IsUnterAktenNummer runs even
          ' for older years.
          If Date.Today.Year > 2020 And iJahrgang > 2020 And (IsUnterAktenNummer(mvarclsakte.sAktennummer, 0) OrElse mvarclsakte.bIsUnterakte) Then
            sWVAktenPath = spath & "wvu-" & iJahrgang
          Else
            If Date.Today.Year > 2020 And iJahrgang > 2020 Then
              sWVAktenPath = spath & "wv-" & iJahrgang
            End If
          End If

          ' OpenOrCreate with FileShare.ReadWrite lets other users keep the file open while this
          ' code writes; an exception here is retried.
          ff = New FileStream(sWVAktenPath, FileMode.OpenOrCreate, FileAccess.Write, FileShare.ReadWrite)
          iErrLoop = 10
        Catch ex As System.Exception
          ' Each failure waits 500 ms before the next attempt. On the tenth failure, after nine
          ' waits of about 4.5 seconds in total, the exception text is shown and False is
          ' returned.
          iErrLoop += 1
          If iErrLoop < 10 Then
            RARuntime.Instance.RABSleep(500)
          Else
            MsgBox(ex.ToString)
            schreibe_wv = False
            Exit Function
          End If
        End Try
      End While

      ' The second loop body runs only once, because both success and failure set iErrLoop to 10.
      iErrLoop = 0
      While iErrLoop < 10
        Try
          fSW = New BinaryWriter(ff)

          ' Appends blank 100-byte records at the end of the file until it holds llfdNummer - 1 of
          ' them. A 200-byte file starts at 200 \ 100 + 1 = 3, so for llfdNummer 5 records 3 and 4
          ' are added. If the file is already long enough, the loop does not run.
          For i = CType((ff.Length \ 100) + 1, Integer) To llfdNummer - 1
            'Move Pointer
            fSW.BaseStream.Position = ff.Length

            ' A blank record is framed by 0xFD bytes. It has spaces in the 8-byte date fields,
            ' zero bytes in the numeric fields and spaces in the one-character fields, and the
            ' widths add up to 100 bytes.
            fSW.Write(ConvertString_ToByteArray(CStr(Chr(&HFD)), 1))             '- 1.00
            fSW.Write(ConvertString_ToByteArray(Space(8), 8))                    '- 8.09
            fSW.Write(ConvertString_ToByteArray(Nullstring, 2))                  '- 2.11
            fSW.Write(ConvertString_ToByteArray(" ", 1))                         '- 1.12
            fSW.Write(ConvertString_ToByteArray(Nullstring, 2))                  '- 2.14
            fSW.Write(ConvertString_ToByteArray(" ", 1))                         '- 1.15

            fSW.Write(ConvertString_ToByteArray(Space(8), 8))                    '- 8.23
            fSW.Write(ConvertString_ToByteArray(Nullstring, 2))                  '- 2.25
            fSW.Write(ConvertString_ToByteArray(" ", 1))                         '- 1.26
            fSW.Write(ConvertString_ToByteArray(Nullstring, 2))                  '- 2.28
            fSW.Write(ConvertString_ToByteArray(" ", 1))                         '- 1.29

            fSW.Write(ConvertString_ToByteArray(Nullstring, 6))                  '- 6.35

            fSW.Write(ConvertString_ToByteArray(Space(66), 64))                  '- 64.99
            fSW.Write(ConvertString_ToByteArray(CStr(Chr(&HFD)), 1))             '- 1.100
            fSW.Flush()
          Next i

          'Eintrag schreiben
          'Move Pointer
          fSW.BaseStream.Position = CLng((llfdNummer - 1) * gconstMaxAkten_kostenlos)

          ' The target record starts at (llfdNummer - 1) times gconstMaxAkten_kostenlos and, like
          ' the padding records, opens with the 0xFD marker.
          fSW.Write(ConvertString_ToByteArray(CStr(Chr(&HFD)), 1))                   '- 1.00

          With mvarclsakte
            ' Without a Wiedervorlage collection, both 14-byte slots are written blank and the two
            ' reason strings stay empty, so the four reason bytes further down become zero
            ' characters.
            If .colWiedervorlagen IsNot Nothing Then
              .colWiedervorlagen.sAktennummer = .sAktennummer
              ' msAlternativerPool is also the path SchreibeWVGrund uses in place of the
              ' workstation pool path.
              If Len(msAlternativerPool) > 0 Then
                .colWiedervorlagen.sAlternativerPoolpath = msAlternativerPool
              End If

              ' The first entry fills slot one: the date as dd.MM.yy, a value taken from the
              ' reason, the interval character, the time spent as a 16-bit value, and the first
              ' character of the clerk code.
              If .colWiedervorlagen.Count >= 1 Then
                With .colWiedervorlagen(0)
                  fSW.Write(ConvertString_ToByteArray(CStr(.dtWiedervorlagedatum.ToString("dd.MM.yy")), 8))             '8.09
                  ' When the entry carries original reason text, SchreibeWVGrund stores that text.
                  ' The number it returns replaces lWiedervorlageGrund before encoding, so the
                  ' entry object is updated as well.
                  If .sWiedervorlageGrundAlsTextOrginal.Length > 0 Then
                    .lWiedervorlageGrund = SchreibeWVGrund(.lWiedervorlageGrund, .sWiedervorlageGrundAlsTextOrginal)
                  End If
                  ' The reason number is turned into a string. Its first two characters feed the
                  ' field here, and its third and fourth characters are written later in the
                  ' record.
                  sWiedervorlageGrund1 = RARuntime.Instance.RAMakeStringFromLong(.lWiedervorlageGrund)                                    '
                  fSW.Write(RARuntime.Instance.RAMakeIntegerFromString(sWiedervorlageGrund1.RASubString(0, 2)))                           '2.11
                  fSW.Write(ConvertString_ToByteArray(.sWiedervorlageturnus, 1))                                                  '1.12
                  fSW.Write(CType(.lWiedervorlagezeitaufwand, Short))                                                             '2.14
                  ' PadRight(2) guarantees two characters, so a one-letter code such as "A" yields
                  ' "A" here and a space in the second-character byte written further down.
                  fSW.Write(ConvertString_ToByteArray(RARuntime.Instance.RAToOem(.sWiedervorlageSB()).PadRight(2).Substring(0, 1), 1))  '1.15
                End With
              Else
                fSW.Write(ConvertString_ToByteArray(Space(8), 8))                    '- 8.09
                fSW.Write(ConvertString_ToByteArray(Nullstring, 2))                  '- 2.11
                fSW.Write(ConvertString_ToByteArray(" ", 1))                         '- 1.12
                fSW.Write(ConvertString_ToByteArray(Nullstring, 2))                  '- 2.14
                fSW.Write(ConvertString_ToByteArray(" ", 1))                         '- 1.15
              End If

              ' The second slot is filled only when the collection holds exactly two entries;
              ' otherwise it is written blank.
              If .colWiedervorlagen.Count = 2 Then
                With .colWiedervorlagen(1)
                  fSW.Write(ConvertString_ToByteArray(CStr(.dtWiedervorlagedatum.ToString("dd.MM.yy")), 8))             '8.09
                  If .sWiedervorlageGrundAlsTextOrginal.Length > 0 Then
                    .lWiedervorlageGrund = SchreibeWVGrund(.lWiedervorlageGrund, .sWiedervorlageGrundAlsTextOrginal)
                  End If
                  sWiedervorlageGrund2 = RARuntime.Instance.RAMakeStringFromLong(.lWiedervorlageGrund)                                    '
                  fSW.Write(RARuntime.Instance.RAMakeIntegerFromString(sWiedervorlageGrund2.RASubString(0, 2)))                           '2.11
                  fSW.Write(ConvertString_ToByteArray(.sWiedervorlageturnus, 1))                                                  '1.12
                  fSW.Write(CType(.lWiedervorlagezeitaufwand, Short))                                                             '2.14
                  fSW.Write(ConvertString_ToByteArray(RARuntime.Instance.RAToOem(.sWiedervorlageSB()).PadRight(2).Substring(0, 1), 1))  '1.15
                End With
              Else
                fSW.Write(ConvertString_ToByteArray(Space(8), 8))                    '- 8.09
                fSW.Write(ConvertString_ToByteArray(Nullstring, 2))                  '- 2.11
                fSW.Write(ConvertString_ToByteArray(" ", 1))                         '- 1.12
                fSW.Write(ConvertString_ToByteArray(Nullstring, 2))                  '- 2.14
                fSW.Write(ConvertString_ToByteArray(" ", 1))                         '- 1.15
              End If
            Else
              fSW.Write(ConvertString_ToByteArray(Space(8), 8))          '- 8.23
              fSW.Write(ConvertString_ToByteArray(Nullstring, 2))        '- 2.25
              fSW.Write(ConvertString_ToByteArray(" ", 1))               '- 1.26
              fSW.Write(ConvertString_ToByteArray(Nullstring, 2))        '- 2.28
              fSW.Write(ConvertString_ToByteArray(" ", 1))               '- 1.29

              fSW.Write(ConvertString_ToByteArray(Space(8), 8))          '- 8.23
              fSW.Write(ConvertString_ToByteArray(Nullstring, 2))        '- 2.25
              fSW.Write(ConvertString_ToByteArray(" ", 1))               '- 1.26
              fSW.Write(ConvertString_ToByteArray(Nullstring, 2))        '- 2.28
              fSW.Write(ConvertString_ToByteArray(" ", 1))               '- 1.29
            End If

            ' Four zero bytes follow the two slots and bring the record to offset 33.
            fSW.Write(ConvertString_ToByteArray(Nullstring, 4))                        '- 2.33
            ' The second character of each clerk code is written to its own byte, one byte per
            ' slot.
            If .colWiedervorlagen IsNot Nothing AndAlso .colWiedervorlagen.Count > 0 Then
              If .colWiedervorlagen.Count >= 1 Then
                fSW.Write(ConvertString_ToByteArray(RARuntime.Instance.RAToOem(.colWiedervorlagen(0).sWiedervorlageSB).PadRight(2).Substring(1, 1), 1))         '1.'34
              Else
                fSW.Write(ConvertString_ToByteArray(" ", 1))                         '- 1.'34
              End If

              If .colWiedervorlagen.Count = 2 Then
                fSW.Write(ConvertString_ToByteArray(RARuntime.Instance.RAToOem(.colWiedervorlagen(1).sWiedervorlageSB).PadRight(2).Substring(1, 1), 1))         '1.'35
              Else
                fSW.Write(ConvertString_ToByteArray(" ", 1))                         '- 1.'35
              End If

            Else
              fSW.Write(ConvertString_ToByteArray("  ", 2))                        '- 2.35
            End If
            ' The OEM-converted location and the number of Auftraggeber as text take 17 and 3
            ' bytes, ending at offset 55.
            fSW.Write(ConvertString_ToByteArray(RARuntime.Instance.RAToOem(.sAktenStandort), 17))          '17.52
            fSW.Write(ConvertString_ToByteArray(.lAnzahlAuftraggeber.ToString, 3))                '3.55

            ' Characters three and four of each reason string fill four single bytes. Where a
            ' string is too short or empty, vbNullChar is written instead, which BinaryWriter's
            ' default UTF-8 encoding stores as one byte.
            sWv = sWiedervorlageGrund1.RASubString(2, 1)
            If sWv.Length > 0 Then
              fSW.Write(ConvertString_ToByteArray(sWv, 1))             '- 1.96
            Else
              fSW.Write(vbNullChar)      '- 1.96
            End If

            sWv = sWiedervorlageGrund1.RASubString(3, 1)
            If sWv.Length > 0 Then
              fSW.Write(ConvertString_ToByteArray(sWv, 1))             '- 1.96
            Else
              fSW.Write(vbNullChar)      '- 1.96
            End If

            sWv = sWiedervorlageGrund2.RASubString(2, 1)
            If sWv.Length > 0 Then
              fSW.Write(ConvertString_ToByteArray(sWv, 1))             '- 1.96
            Else
              fSW.Write(vbNullChar)      '- 1.96
            End If

            sWv = sWiedervorlageGrund2.RASubString(3, 1)
            If sWv.Length > 0 Then
              fSW.Write(ConvertString_ToByteArray(sWv, 1))             '- 1.96
            Else
              fSW.Write(vbNullChar)      '- 1.96
            End If

            ' Space padding, two 0x02 marker bytes, 14 spaces and the closing 0xFD end the record
            ' at 100 bytes, the same as the padding records.
            fSW.Write(ConvertString_ToByteArray(Space(66), 24))
            fSW.Write(ConvertString_ToByteArray((Chr(&H2)), 1))                   'Markierung Aktenentnahme
            fSW.Write(ConvertString_ToByteArray((Chr(&H2)), 1))                   'Markierung
            fSW.Write(ConvertString_ToByteArray(Space(66), 14))
            fSW.Write(ConvertString_ToByteArray(CStr(Chr(&HFD)), 1))                   '- 1.100
          End With

          ' Rueckgabewerte: Alle OK
          iErrLoop = 10
          schreibe_wv = True
        Catch ex As System.Exception
          MsgBox(ex.ToString, , "schreibe_wv (binwriter)")
          schreibe_wv = False
          iErrLoop = 10
        Finally
          ' Closing the writer and disposing the stream releases the file for the other users who
          ' share it.
          fSW.Close()
          ff.Dispose()
        End Try
      End While
    End Function

    ''' <summary>
    ''' Stores reason text and returns its public number, which is the record number in pr\WVGrund
    ''' plus 99, or 0 on failure. It follows the same rules as SchreibeWVGrund, but reads the
    ''' counter with ReadAndLockRecord so that reading, incrementing and writing it back happens
    ''' under a lock.
    ''' </summary>
    Friend Function SchreibeWVGrundNeu(ByVal lWVGrundNr As Integer,
                                       ByVal sWVGrundText As String) As Integer

      Dim sFilename As String = String.Empty
      Dim rwv As wv
      Dim lPointer As Long
      Dim blnLockInFunction As Boolean
      Dim lLOF As Long
      Dim lLOFMax As Long
      Dim bSchreibe As Boolean
      Dim lRecords As Long

      Try
        Select Case lWVGrundNr
          ' Numbers 32760 to 32766 are kept only when no text is given or the text matches what
          ' WVGrundLesen returns for them. Different text turns the request into a new record (0).
          Case 32760 To 32766
            If Not String.IsNullOrEmpty(sWVGrundText) Then
              If sWVGrundText <> clsWiedervorlagen.WVGrundLesen(lWVGrundNr) Then
                lWVGrundNr = 0
              End If
            End If
        End Select

        rwv.sGrund = String.Empty

        ' And binds tighter than Or, so the file is used for 0, for 100 to 32099 and for 32900 to
        ' 53687099. Other numbers, such as 1 to 99 or 32100 to 32899, are returned unchanged
        ' without touching the file.
        If lWVGrundNr = 0 Or lWVGrundNr > 99 And lWVGrundNr < 32100 Or lWVGrundNr > 32899 And lWVGrundNr < 53687100 Then
          Dim sPrPath As String
          If Len(msAlternativerPool) > 0 Then
            sPrPath = msAlternativerPool
          Else
            sPrPath = modmain_adressen.RAPLATZ.sPoolPath
          End If
          sPrPath = RARuntime.Instance.RAAddBackSlash(sPrPath)
          sPrPath &= "pr"
          sFilename = RARuntime.Instance.RAAddBackSlash(sPrPath) & "WVGrund"

          ' Public numbers map to records by subtracting 99, so 105 addresses record 6. Record 1
          ' holds the counter, so any result below 2 becomes 2.
          If lWVGrundNr > 0 Then
            lWVGrundNr = lWVGrundNr - 99
            If lWVGrundNr < 2 Then
              lWVGrundNr = 2
            End If
          End If
          Dim objFileio As New FileIOWrapper
          Using stmFile As FileStream = objFileio.OpenOrCreateFileStream(sFilename, "SchreibeWVGrund")
            If stmFile Is Nothing Then
              Return 0
            End If
            lLOF = New System.IO.FileInfo(sFilename).Length
            ' An empty file is set up first. Record 1 gets the counter (the requested record, or 2
            ' for a new reason), and records 2 up to the one before it get the Chr(200)
            ' placeholder, so the text lands at the right offset.
            If lLOF = 0 Then
              If lWVGrundNr = 0 Then
                lWVGrundNr = 2
              End If
              rwv.sGrund = lWVGrundNr
              objFileio.WriteRecord(stmFile, rwv.sGrund, 1, 40)

              If lWVGrundNr > 2 Then
                rwv.sGrund = Chr(200)
                For lPointer = 2 To lWVGrundNr - 1
                  objFileio.WriteRecord(stmFile, rwv.sGrund, CInt(lPointer), 40)
                Next
              End If
            Else
              blnLockInFunction = False
              lLOFMax = 53687000         '*** ca. 53687000 Datensaetze
              bSchreibe = False
              ' A known record is overwritten in place. Only numbers above lLOFMax wrap to record
              ' 2 and rewrite the counter.
              If lWVGrundNr > 1 Then
                If lWVGrundNr > lLOFMax Then
                  lWVGrundNr = 2
                  bSchreibe = True
                End If
              Else
                ' For a new reason (0), the counter in record 1 is read and locked, so concurrent
                ' callers cannot hand out the same record.
                blnLockInFunction = True
                rwv.sGrund = objFileio.ReadAndLockRecord(stmFile, 1, 40)
                If String.IsNullOrEmpty(rwv.sGrund) Then
                  Return 0
                End If
                lWVGrundNr = CInt(Val(rwv.sGrund))
                ' Records 32001 to 32800 would give public numbers 32100 to 32899, the range
                ' passed through unchanged, so the counter jumps past them. At exactly 32000
                ' records (1280000 bytes) the gap is filled with placeholders, and the next new
                ' record is 32801, returned as 32900.
                If (lLOF = 1280000) And lWVGrundNr <= 32000 Then
                  lWVGrundNr = 32800
                  lRecords = lLOF \ 40 + 1
                  rwv.sGrund = Chr(200)
                  For lPointer = lRecords To lWVGrundNr
                    objFileio.WriteRecord(stmFile, rwv.sGrund, CInt(lPointer), 40)
                  Next

                ElseIf lLOF > 1312000 And lWVGrundNr = 32000 Then
                  ' A file that already extends past 32800 records but whose counter still reads
                  ' 32000 also continues at record 32801.
                  lWVGrundNr = 32800
                End If
                lWVGrundNr = lWVGrundNr + 1
                If lWVGrundNr > lLOFMax Then lWVGrundNr = 2
                bSchreibe = True
              End If
            End If
            If bSchreibe Then
              rwv.sGrund = lWVGrundNr
              ' WriteAndUnlockRecord is used only when record 1 was locked while reading the
              ' counter.
              If blnLockInFunction = False Then
                objFileio.WriteRecord(stmFile, rwv.sGrund, 1, 40)
              Else
                objFileio.WriteAndUnlockRecord(stmFile, rwv.sGrund, 1, 40)
              End If
              ' lRecords is the first record number past the end of the file; any records between
              ' it and the new record are filled with placeholders.
              lRecords = New System.IO.FileInfo(sFilename).Length \ 40 + 1
              If lWVGrundNr > lRecords Then
                rwv.sGrund = Chr(200)
                For lPointer = lRecords To lWVGrundNr - 1
                  objFileio.WriteRecord(stmFile, rwv.sGrund, CInt(lPointer), 40)
                Next
              End If
            End If
            ' Text that is empty after trimming is stored as the Chr(200) placeholder. Other text
            ' is trimmed and OEM-converted, while a placeholder passed in is stored as it is.
            If lWVGrundNr > 1 Then
              If sWVGrundText <> Chr(200) Then
                sWVGrundText = RARuntime.Instance.RAToOem(sWVGrundText.Trim)
              End If
              If sWVGrundText.Trim.Length = 0 Then
                sWVGrundText = Chr(200)
              End If
              rwv.sGrund = sWVGrundText
              objFileio.WriteRecord(stmFile, rwv.sGrund, CInt(lWVGrundNr), 40)
            End If
          End Using
          ' For example, a counter of 5 gives record 6 and the public number 105.
          Return lWVGrundNr + 99
        Else
          Return lWVGrundNr
        End If
      Catch ex As TimeoutException
        ' A TimeoutException shows the busy-file message; it and any other exception return 0.
        ErrorDialog.Show("SchreibeWVGrund",
                         "Der Vorgang wurde abgebrochen, weil die Datei gerade von einem anderen Benutzer bearbeitet wird.",
                          "Schreibe Wiedervorlagengrund")
        Return 0
      Catch ex As Exception
        ErrorDialog.Show("SchreibeWVGrund Datei:" & sFilename, ex, "Schreibe Wiedervorlagengrund")
        Return 0
      End Try
    End Function


    ''' <summary>
    ''' Returns the same numbers as SchreibeWVGrundNeu and hands the work to it when the data
    ''' setting contains "#36080". Otherwise it uses legacy numbered-file I/O; the record length of
    ''' 40 passed to FileOpen makes each FilePut and FileGet index address a 40-byte record.
    ''' </summary>
    Friend Function SchreibeWVGrund(ByVal lWVGrundNr As Integer,
                                    ByVal sWVGrundText As String) As Integer

      If RARuntime.Instance.RADat(RADATEINSTELLUNG.lDatenart).Contains("#36080") Then Return SchreibeWVGrundNeu(lWVGrundNr, sWVGrundText)

      Dim lRecords As Long
      Dim rwv As wv
      Dim lLenSatz As Long
      Dim lPointer As Long
      Dim sFilename As String = String.Empty
      Dim nFreeFile As Integer
      Dim blnOpen As Boolean
      Dim sTemp As String
      Dim lError As Long
      Dim lLOFMax As Long
      Dim bSchreibe As Boolean
      Dim blnLockInFunction As Boolean

      ' Errors jump to ErrorHandler, whose Resume repeats the failing statement, so a lock
      ' conflict retries exactly the open, lock or write that failed.
      On Error GoTo ErrorHandler
      SchreibeWVGrund = 0

      '*** Jedem Benutzer wird der gleiche Grund zugewiesen 
      '*** Dieser ist nur einmal vorhanden
      Select Case lWVGrundNr
        Case 32760 To 32766
          If Not String.IsNullOrEmpty(sWVGrundText) AndAlso sWVGrundText <> clsWiedervorlagen.WVGrundLesen(lWVGrundNr) Then
            lWVGrundNr = 0          '*** Grund des bestehenden Eintrages zurueckgeben
          End If
      End Select

      rwv.sGrund = String.Empty

      ''' Wenn der Wiedervorlagegrund in der Okular-spezifischen Liste 
      ''' gefunden wurde, ist nichts weiter zu tun. 
      If lWVGrundNr = 0 Or lWVGrundNr > 99 And lWVGrundNr < 32100 Or lWVGrundNr > 32899 And lWVGrundNr < 53687100 Then
        Dim sPrPath As String

        If Len(msAlternativerPool) > 0 Then
          sPrPath = msAlternativerPool
        Else
          sPrPath = modmain_adressen.RAPLATZ.sPoolPath
        End If
        sPrPath = RARuntime.Instance.RAAddBackSlash(sPrPath)
        sPrPath = sPrPath & "pr"

        sFilename = RARuntime.Instance.RAAddBackSlash(sPrPath) & "WVGrund"
        If lWVGrundNr > 0 Then
          lWVGrundNr = lWVGrundNr - 99
          If lWVGrundNr < 2 Then lWVGrundNr = 2
        End If

        blnOpen = False
        nFreeFile = FreeFile()
        lError = 0
        ' OpenShare.LockReadWrite keeps other processes out of the file for the whole call, and
        ' the Lock/Unlock pairs also guard single records.
        FileOpen(nFreeFile, sFilename, OpenMode.Random, OpenAccess.ReadWrite, OpenShare.LockReadWrite, 40)
        blnOpen = True
        lLenSatz = LOF(nFreeFile)
        If lLenSatz = 0 Then
          If lWVGrundNr = 0 Then lWVGrundNr = 2
          rwv.sGrund = lWVGrundNr
          Lock(nFreeFile, 1)
          FilePut(nFreeFile, rwv, 1)
          Unlock(nFreeFile, 1)

          If lWVGrundNr > 2 Then
            rwv.sGrund = Chr(200)
            For lPointer = 2 To lWVGrundNr - 1
              Lock(nFreeFile, lPointer)
              FilePut(nFreeFile, rwv, lPointer)
              Unlock(nFreeFile, lPointer)
            Next lPointer
          End If
        Else
          blnLockInFunction = False

          lLOFMax = 53687000 '*** ca. 53687000 Datensaetze

          bSchreibe = False

          If lWVGrundNr > 1 Then
            If lWVGrundNr > lLOFMax Then
              lWVGrundNr = 2
              bSchreibe = True
            End If
          Else
            ' Record 1 stays locked from reading the counter until the new value has been written
            ' back.
            Lock(nFreeFile, 1)
            blnLockInFunction = True
            FileGet(nFreeFile, rwv, 1)
            lWVGrundNr = CInt(Val(rwv.sGrund))
            If (lLenSatz = 1280000) And lWVGrundNr <= 32000 Then
              lWVGrundNr = 32800
              lRecords = lLenSatz \ 40 + 1
              rwv.sGrund = Chr(200)

              For lPointer = lRecords To lWVGrundNr
                Lock(nFreeFile, lPointer)
                FilePut(nFreeFile, rwv, lPointer)
                Unlock(nFreeFile, lPointer)
              Next lPointer
            ElseIf lLenSatz > 1312000 And lWVGrundNr = 32000 Then
              lWVGrundNr = 32800
            End If

            '*** Neuen Eintrag machen
            lWVGrundNr = lWVGrundNr + 1

            '*** Ueberlauf (2^32/80 ueberschritten)
            If lWVGrundNr > lLOFMax Then lWVGrundNr = 2

            bSchreibe = True
          End If
        End If

        If bSchreibe Then
          '*** Groesse des Records in $pr/WvGrund an akt. Groesse anpassen
          rwv.sGrund = lWVGrundNr

          ' Record 1 is not locked a second time if the counter read already holds the lock; the
          ' Unlock after FilePut releases it in both cases.
          If blnLockInFunction = False Then
            Lock(nFreeFile, 1)
          End If

          FilePut(nFreeFile, rwv, 1)

          Unlock(nFreeFile, 1)
          lRecords = LOF(nFreeFile) \ 40 + 1
          If lWVGrundNr > lRecords Then
            rwv.sGrund = Chr(200)
            For lPointer = lRecords To lWVGrundNr - 1
              Lock(nFreeFile, lPointer)
              FilePut(nFreeFile, rwv, lPointer)
              Unlock(nFreeFile, lPointer)
            Next lPointer
          End If
        End If

        If lWVGrundNr > 1 Then
          If sWVGrundText <> Chr(200) Then
            sWVGrundText = RARuntime.Instance.RAToOem(sWVGrundText.Trim)
          End If
          If sWVGrundText.Trim.Length = 0 Then sWVGrundText = Chr(200)
          rwv.sGrund = sWVGrundText

          Lock(nFreeFile, lWVGrundNr)
          FilePut(nFreeFile, rwv, lWVGrundNr)
          Unlock(nFreeFile, lWVGrundNr)
        End If

        ' blnOpen is cleared after closing so the handler does not close the file again.
        FileClose(nFreeFile)
        blnOpen = False
        SchreibeWVGrund = lWVGrundNr + 99
      Else

        SchreibeWVGrund = lWVGrundNr        '*** Wert in die Gesamtliste uebernehmen
      End If

      ' Exit Function keeps the normal path from falling through into ErrorHandler.
      Exit Function

ErrorHandler:

      If Err.Number <> 0 Then
        Select Case Err.Number
          'Die Datei \pr\WVGrund wird geladen oder der Datensatz ist gesperrt.
          Case 55, 70 'lock violation
            ' Errors 55 (file already open) and 70 (permission denied) are treated as lock
            ' conflicts. Each one waits 100 ms and resumes, allowing up to nine retries before the
            ' user is asked.
            lError = lError + 1
            RARuntime.Instance.RABSleep(100)
            If lError < 10 Then Resume
            sTemp = "Die Datei " & sFilename & " wird gerade von einem anderen Benutzer bearbeitet." & vbCr &
                    "Zeile: " & CStr(Erl)
            ' OkCancel Or YesNo is 1 Or 4 = 5, the RetryCancel buttons, so a Retry result is
            ' possible; choosing it resets the counter and starts retrying again.
            If MsgBox(sTemp, MsgBoxStyle.OkCancel Or MsgBoxStyle.YesNo Or MsgBoxStyle.SystemModal, "Funktion: SchreibeWVGrund") = MsgBoxResult.Retry Then
              lError = 0
              Resume
            End If
          Case Else
            sTemp = "Fehler: " & Err.Number & vbCr &
                     Err.Description & vbCr &
                    "Zeile: " & CStr(Erl) & vbCr &
                    "Datei: " & sFilename
            ' Critical Or Question is 16 Or 32 = 48, which shows the exclamation icon.
            MsgBox(sTemp, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, "Funktion: SchreibeWVGrund")
        End Select
        ' Any error not resolved by a retry returns 0, and the file is closed if it is still open.
        SchreibeWVGrund = 0
      End If

      If blnOpen Then
        FileClose(nFreeFile)
      End If

      On Error GoTo 0
    End Function

End Class
