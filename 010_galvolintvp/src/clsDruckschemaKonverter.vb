' Converts the print schemas in the user INI file from the old [Druckschema Word] layout to the
' [Druckschemata] layout. KonvertierungErforderlich only inspects the file text. Konvertiere reads
' the old Schema01.. entries into a dictionary. KonvertiereAltNachNeu rebuilds each pipe-separated
' definition into a 49-field record, and SpeichernDruckschema writes the records back under
' numbered keys. Every step resolves the same file through DruckschemaDatei, and Konvertiere does
' not repeat the KonvertierungErforderlich test itself. Errors in the inner steps are rethrown as
' new exceptions, which the two Konvertiere overloads turn into either an exception or a status
' value.
Option Strict On
Option Explicit On

Imports System.IO
Imports galvolin.common
Imports galvolin.common.xptrace
Imports galvolin.common.ramain

''' <summary>
''' Druckschemata konvertieren erforderlich ?
''' </summary>
Friend Class clsDruckschemaKonverter

    ''' <summary>
    ''' Result of the tracing Konvertiere overload: conversionNoNeed means no old entries were
    ''' found, while conversionFailed covers a count mismatch and any exception.
    ''' </summary>
    Friend Enum KonvertStatus
        [Unknown] = 0
        conversionNoNeed = 1
        conversionDone = 2
        conversionFailed = 3
    End Enum

    ''' <summary>
    ''' Path of the schema INI file below the RAPlatz data directory; every read and write in this
    ''' class goes to this one file.
    ''' </summary>
    Private Shared Function DruckschemaDatei() As String
        Dim spfad As String = (RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath) & "Benutzer\32WWDrck.ini")
        Return spfad
    End Function


    ''' <returns>True, wenn Konvertierung erforderlich ist</returns>
    Public Shared Function KonvertierungErforderlich() As Boolean
        ' Starts False, so a missing file means no conversion is needed.
        Dim bKonvertErford As Boolean = (1 = 0)
        Dim sIniFile As String = String.Empty

        Try
            sIniFile = DruckschemaDatei()
            If File.Exists(sIniFile) = True Then
                Dim sIniInhalt As String = File.ReadAllText(sIniFile, System.Text.Encoding.UTF8)
                ' Contains is case-sensitive, so only these exact lowercase headers count;
                ' conversion is needed when the old section exists and the new one does not yet.
                If sIniInhalt.Contains("[druckschema word]") Then
                    If Not sIniInhalt.Contains("[druckschemata]") Then
                        bKonvertErford = True
                    End If
                End If
            End If

        Catch ex As Exception
            ' Any read error is replaced by this message, so the caller sees only the file name.
            Throw New Exception("Kann Druckschemadatei <" & sIniFile & "> nicht lesen")
        End Try
        Return bKonvertErford

    End Function


    ''' <summary>
    ''' Reads Anzahl from [Druckschema Word] and then the keys Schema01 up to that count; zero or a
    ''' missing count yields an empty dictionary.
    ''' </summary>
    Private Shared Function LeseAlteDruckschemaDefinitionen() As Dictionary(Of String, String)
        Dim sIniFile As String = String.Empty
        Dim DruckschemaTemp As Dictionary(Of String, String) = New Dictionary(Of String, String)

        Try
            sIniFile = DruckschemaDatei()
            If File.Exists(sIniFile) = True Then
                Dim iSchemaAnzahl As Integer = RARuntime.Instance.RAGetProfileInteger("Druckschema Word", "Anzahl", 0, sIniFile)
                Dim sSchemaID As String
                Dim sDruckschema As String
                Dim iIndex As Integer = 1

                While iIndex <= iSchemaAnzahl
                    ' Two-digit format: index 5 gives Schema05, 12 gives Schema12 and 100 gives
                    ' Schema100.
                    sSchemaID = ("Schema" & iIndex.ToString("00"))
                    sDruckschema = RARuntime.Instance.RAGetProfile("Druckschema Word", sSchemaID, Nothing, sIniFile)

                    ' Empty entries are skipped, as are those EQ matches with locked, so the kept
                    ' keys can have gaps; they keep the SchemaNN form that KonvertiereAltNachNeu
                    ' later cuts to the number.
                    If Not String.IsNullOrEmpty(sDruckschema) AndAlso Not EQ(sDruckschema, "locked") Then
                        DruckschemaTemp.Add(sSchemaID, sDruckschema)

                    End If
                    iIndex += 1
                End While

            Else
                ' Thrown inside the Try, so the catch below replaces it with the 'nicht lesen'
                ' message.
                Throw New Exception("Kann Druckschemadatei <" & sIniFile & "> nicht finden")
            End If

        Catch ex As Exception
            Throw New Exception("Kann Druckschemadatei <" & sIniFile & "> nicht lesen")
        End Try
        Return DruckschemaTemp

    End Function

    ''' <summary>
    ''' Plain overload: nothing is saved unless every old schema produced a new entry, and an empty
    ''' old section and any inner error both surface as the generic conversion exception.
    ''' </summary>
    Public Shared Function Konvertiere() As Boolean
        Dim bErfolg As Boolean = (0 = 1)

        Try
            Dim tmp1 = LeseAlteDruckschemaDefinitionen()
            If tmp1.Count > 0 Then
                Dim tmp2 = KonvertiereAltNachNeu(tmp1)

                If tmp1.Count = tmp2.Count Then
                    bErfolg = SpeichernDruckschema(tmp2)
                End If


            Else
                Throw New Exception("Konnte alte Druckschemadefinitionen nicht lesen")
            End If

        Catch ex As Exception
            Throw New Exception("Fehler bei der Druckschemakonvertierung aufgetreten")

        End Try
        Return bErfolg
    End Function

    ''' <summary>
    ''' Tracing overload that reports a status instead of throwing; every exception becomes
    ''' conversionFailed.
    ''' </summary>
    Public Shared Function Konvertiere(ByRef oXPTrace As XPTrace) As KonvertStatus
        Dim lKonvStatus As KonvertStatus = KonvertStatus.Unknown
        Dim tmp1 As Dictionary(Of String, String)
        Dim tmp2 As Dictionary(Of String, String)
        ' Starts True so the catch still tries to log if reading fails before tracing is queried;
        ' ProtokolliereGgf itself ignores a missing trace.
        Dim bMonitor As Boolean = 1 = 1

        Try
            tmp1 = LeseAlteDruckschemaDefinitionen()
            ' Called unconditionally to learn whether tracing is on; later log calls are skipped
            ' when it returned False.
            bMonitor = ProtokolliereGgf(oXPTrace, "Konvertiere", "Gelesen")
            If tmp1.Count > 0 Then
                tmp2 = KonvertiereAltNachNeu(tmp1, oXPTrace)
                If tmp1.Count = tmp2.Count Then
                    If bMonitor Then ProtokolliereGgf(oXPTrace, "Konvertiere", "vor Speichern")
                    If SpeichernDruckschema(tmp2) Then
                        lKonvStatus = KonvertStatus.conversionDone
                    End If

                Else
                    If bMonitor Then ProtokolliereGgf(oXPTrace, "ERR", "Anzahl ungleich")
                    lKonvStatus = KonvertStatus.conversionFailed
                End If
            Else
                ' No readable old schema means there is nothing to convert, which is not treated
                ' as a failure.
                lKonvStatus = KonvertStatus.conversionNoNeed
            End If
        Catch ex As Exception
            If bMonitor Then ProtokolliereGgf(oXPTrace, "ERR", ex.Message)
            lKonvStatus = KonvertStatus.conversionFailed
        End Try
        If bMonitor Then ProtokolliereGgf(oXPTrace, "Konvertiere:", lKonvStatus.ToString)

        Return lKonvStatus
    End Function


    ''' <summary>
    ''' Writes each definition to [Druckschemata] under a numeric key, then writes Schemazahl and
    ''' SchemaAktuell. In Evalis mode values arrive as 'NN&lt;Tab&gt;definition', and the old number
    ''' NN decides the key: 1 to 3 keep their number, and larger ones take a running counter that
    ''' starts at 4. Values without a tab are numbered 1, 2, 3 and so on, in the dictionary's
    ''' enumeration order.
    ''' </summary>
    Private Shared Function SpeichernDruckschema(DruckschemaDefinition As Dictionary(Of String, String)) As Boolean
        Dim bErfolg As Boolean = (1 = 0)
        Dim sIniFile As String = String.Empty
        Dim inDefinition As String
        Dim sKey As String
        Dim sEntry As String
        Dim iKeyIndex As Integer = 0
        Dim iNoOrg As Integer
        Dim akKeyPos As Integer

        Try
            sIniFile = DruckschemaDatei()

            For Each sKey In DruckschemaDefinition.Keys
                inDefinition = DruckschemaDefinition(sKey)
                If inDefinition.Contains(vbTab) Then
                    akKeyPos = inDefinition.IndexOf(vbTab)
                    ' Val reads the leading digits, so '05' gives 5; the prefix and tab are then
                    ' cut off so only the definition is stored.
                    iNoOrg = CInt(Val(inDefinition.Substring(0, akKeyPos)))
                    inDefinition = inDefinition.Substring(akKeyPos + 1)
                Else
                    iNoOrg = 0
                End If

                If iNoOrg > 0 Then
                    If iNoOrg < 4 Then ' initiale Schemata
                        sEntry = iNoOrg.ToString
                    Else
                        iKeyIndex += 1
                        ' Example: old Schema01, Schema02 and Schema07 are written as keys 1, 2
                        ' and 4, because for the third entry the counter goes from 0 to 1 and is
                        ' raised to 4.
                        If iKeyIndex < 4 Then iKeyIndex = 4
                        sEntry = iKeyIndex.ToString
                    End If
                Else
                    iKeyIndex += 1
                    sEntry = iKeyIndex.ToString
                End If
                SetIniEntryFromFile("Druckschemata", sEntry, inDefinition, sIniFile)

            Next
            ' Schemazahl is at least 3: in the example above it is 4, and with two unnumbered
            ' schemas it is still 3.
            If iKeyIndex < 3 Then iKeyIndex = 3
            SetIniEntryFromFile("Druckschemata", "Schemazahl", iKeyIndex.ToString, sIniFile)
            SetIniEntryFromFile("Druckschemata", "SchemaAktuell", "Individuell", sIniFile)

            bErfolg = True

        Catch ex As Exception
            ' wollen wir hier nicht behandeln
            Throw New Exception(ex.Message)

        End Try

        Return bErfolg

    End Function

    ''' <summary>
    ''' Builds one new 49-field definition per old one. The old fields are split on '|' and copied
    ''' or moved by position into a blank array; only the positions named in the Select are taken,
    ''' and all other old fields are dropped. The result is keyed by the schema name in field 0.
    ''' </summary>
    Private Shared Function KonvertiereAltNachNeu(AltDefinition As Dictionary(Of String, String), Optional oXPTrace As XPTrace = Nothing) As Dictionary(Of String, String)
        Dim NeueDefinition As New Dictionary(Of String, String)
        Dim elemente() As String
        Dim neueelemente() As String
        Dim schema As String
        Dim schemaNeu As String
        Dim sKey As String
        Dim iCopy As Integer
        Dim iWert As Integer
        Dim sIniAnlagenPfad As String
        ' Evalis mode changes the Kompl, stamp-type and field-39 mappings, adds fields 45 to 48
        ' and keeps the old schema number with each value.
        Dim Evalis As Boolean = AufParameterAktiv(50010, 0) OrElse RARuntime.Instance.RADat(644).Contains("EV")              '#$ 20230115
        Dim bStempel = False
        Dim bKompl = False
        Dim bWieOrg = False
        Dim bMonitor = True

        Try
            bMonitor = ProtokolliereGgf(oXPTrace, "KonvertAltNachNeu", "IN")

            If Evalis Then
                ' Used only to obtain the RAWORD INI path; the Using block disposes the helper
                ' right away.
                Using oIniPrepare As New clsIniPrepare("KonvertiereAltNachNeu")                    '#13682
                    sIniAnlagenPfad = oIniPrepare.sRAWORDiniPfad                                   '#$ 20230115
                End Using

                ' Each flag is true only when its Anlagen value reads as 1; missing or other
                ' values give false.
                bStempel = (Val(RARuntime.Instance.RAGetProfile("Anlagen", "DruckStempel", "", sIniAnlagenPfad)) = 1)
                bKompl = (Val(RARuntime.Instance.RAGetProfile("Anlagen", "DruckKomplett", "", sIniAnlagenPfad)) = 1)
                bWieOrg = (Val(RARuntime.Instance.RAGetProfile("Anlagen", "WieOriginal", "", sIniAnlagenPfad)) = 1)
            End If

            For Each sKey In AltDefinition.Keys
                schema = AltDefinition(sKey)
                If Not String.IsNullOrEmpty(schema) Then
                    If bMonitor Then ProtokolliereGgf(oXPTrace, sKey, schema)

                    elemente = schema.Split(New String() {"|"}, StringSplitOptions.None)
                    ' ReDim 48 gives indexes 0 to 48, and each slot is set to an empty string, so
                    ' the joined record always has 49 fields even when the old record has fewer
                    ' parts.
                    ReDim neueelemente(48)
                    For iCopy = 0 To neueelemente.Length - 1
                        neueelemente(iCopy) = String.Empty
                    Next

                    If bMonitor Then ProtokolliereGgf(oXPTrace, "übernimm Werte", elemente.Length.ToString)
                    ' Loops only over the parts present, in ascending order; case 39 relies on
                    ' case 12 having already set field 10.
                    For iCopy = 0 To elemente.Length - 1
                        Select Case iCopy
                            Case 0, 1, 2, 3, 4, 5, 6, 11
                                neueelemente(iCopy) = elemente(iCopy)
                            Case 7 ' Regionalverbandname ist neu nach Bezeichnung
                                neueelemente(12) = elemente(iCopy)
                            Case 9, 10 ' Absenderstempel
                                neueelemente(iCopy - 2) = elemente(iCopy)
                            Case 12 ' Kompl
                                ' eval: 0 = Originalschriftstück
                                '       1 = Stempel im Original
                                '       2 = Stempel im Duplikat
                                ' Düsseld : 0 = Original inkl. Anlagen
                                '           2 = Duplikat inkl. Pr.- und Druckvermerk
                                If Evalis Then
                                    iWert = CInt(Val(elemente(iCopy)))
                                    ' alt                       ab Version 5
                                    ' 1 = Kopie ohne Anlagen   ': DruckKomplett1
                                    ' 2 = Kopie mit Anlagen    ': DruckKomplett2
                                    ' 4 = Duplikat             ': StempelDuplikat
                                    '  neuArchivKopie   =	0 - Kopie nicht archivieren   1 - Kopie archivieren
                                    '  neuStempel       =  0 - im Original            1 - im Duplikat
                                    '  neuDuplikat      =  0 - Original               1 - Kopie inkl. Anlagen
                                    '                      2 - Kopie ohne Anlagen
                                    If bMonitor Then ProtokolliereGgf(oXPTrace, "Wert Kompl", iWert.ToString)
                                    ' Bit tests on the old value: for 7, field 42 becomes '1',
                                    ' field 43 becomes '2' (the masked value) and field 10 becomes
                                    ' '2'; for 0 all three are '0'.
                                    neueelemente(42) = (iWert And 1).ToString ' Kopie archivieren
                                    neueelemente(43) = (iWert And 2).ToString ' Kopie mit Anlagen
                                    neueelemente(10) = IIf((iWert And 4) = 4, "2", "0").ToString ' Stempel im Duplikat
                                Else
                                    neueelemente(42) = (CInt(Val(elemente(iCopy))) And 1).ToString ' Kopie archivieren
                                    neueelemente(43) = (CInt(Val(elemente(iCopy))) And 2).ToString ' Kopie mit Anlagen
                                End If
                            Case 13, 14 '  Kopien
                                neueelemente(iCopy + 7) = elemente(iCopy)
                            Case 15 '  Kopien
                                neueelemente(24) = elemente(iCopy)
                            Case 16 '  Kopien
                                neueelemente(22) = elemente(iCopy)
                            Case 17 '  Kopien
                                ' A dash sets both the value field and its companion field to 1
                                ' instead of copying; old fields 22 and 27 follow the same
                                ' pattern.
                                If elemente(iCopy) = "-" Then
                                    neueelemente(25) = "1"
                                    neueelemente(23) = "1"
                                Else
                                    neueelemente(25) = elemente(iCopy)
                                End If
                            Case 18, 19 '  Kopien
                                neueelemente(iCopy + 9) = elemente(iCopy)

                            Case 20 '  Kopien
                                neueelemente(31) = elemente(iCopy)
                            Case 21 '  Kopien
                                neueelemente(29) = elemente(iCopy)
                            Case 22 '  Kopien
                                If elemente(iCopy) = "-" Then
                                    neueelemente(32) = "1"
                                    neueelemente(30) = "1"
                                Else
                                    neueelemente(32) = elemente(iCopy)
                                End If
                            Case 23, 24 '  Kopien
                                neueelemente(iCopy + 12) = elemente(iCopy)

                            Case 25 '  Kopien
                                neueelemente(39) = elemente(iCopy)
                            Case 26 '  Kopien
                                neueelemente(37) = elemente(iCopy)
                            Case 27 '  Kopien
                                If elemente(iCopy) = "-" Then
                                    neueelemente(40) = "1"
                                    neueelemente(38) = "1"
                                Else
                                    neueelemente(40) = elemente(iCopy)
                                End If
                            Case 28 '  Kopien
                                neueelemente(34) = elemente(iCopy)

                            Case 29, 31 '  Kopien
                                ' default-AbsenderStempel ist der 1. Eintrag  der neueelemente(11, 13, 14,34)
                                If Val(neueelemente(14)) <> 0 OrElse Val(elemente(iCopy)) = 0 Then
                                Else
                                    neueelemente(14) = "1"
                                End If

                            Case 33 '  Kopien
                                neueelemente(13) = elemente(iCopy)
                            Case 34 '  Kopien   - hier muss auch Evalis die alte Konvertierung greifen
                                If Evalis Then  ' wie im Webdruck (analog setStemplArt) 0->2, 1->1 , 2->0							#13760
                                    ' Evalis keeps 1 and 2, and anything else, including an empty
                                    ' part, gives 0; the other path keeps only 1.
                                    Select Case Val(elemente(iCopy))
                                        Case 1.0 : neueelemente(41) = "1"   ' StempelOriginal
                                        Case 2.0 : neueelemente(41) = "2"   ' StempelDuplikat   -  auch wenn erstmal nur==StempelKopie
                                        Case Else : neueelemente(41) = "0"
                                    End Select                                                                                          ' #$ 20230115
                                Else
                                    If Val(elemente(iCopy)) = 1.0 Then neueelemente(41) = "1" Else neueelemente(41) = "0"
                                End If                                                                                                  ' #$ 20230115
                            Case 35 '  Kopien
                                neueelemente(19) = elemente(iCopy)

                            Case 36 '  Kopien
                                neueelemente(26) = elemente(iCopy)
                            Case 37 '  Kopien
                                neueelemente(33) = elemente(iCopy)

                            Case 39
                                ' Raises the field-10 value from case 12 by one, so an old Kompl
                                ' with bit 4 set plus field 39 = 1 gives '3', and otherwise '1'.
                                If Evalis AndAlso Val(elemente(iCopy)) = 1.0 Then
                                    neueelemente(10) = (CInt(Val(neueelemente(10))) + 1).ToString               ' #$ 20230115
                                End If

                            Case 41 ' Sachgebietsname gibt's in alter Version nicht
                                neueelemente(9) = elemente(iCopy)
                        End Select
                    Next
                    ' Field 15 is set to 1 for every record regardless of the old data.
                    neueelemente(15) = "1" ' assume ADR1-Align default 1

                    If Evalis Then

                        neueelemente(45) = IIf(bKompl, "1", "0").ToString
                        neueelemente(46) = IIf(bStempel, "1", "0").ToString
                        neueelemente(47) = IIf(bWieOrg, "1", "0").ToString
                        ' Field 48 is always the opposite of field 47.
                        neueelemente(48) = IIf(bWieOrg, "0", "1").ToString
                    End If

                    schemaNeu = String.Join("|", neueelemente)
                    If Not String.IsNullOrEmpty(schemaNeu) Then
                        schema = elemente(0)
                        If bMonitor Then ProtokolliereGgf(oXPTrace, schema, "zusammengefügt")
                        ' A repeated name gets a suffix starting at (2): a second 'Brief' becomes
                        ' 'Brief(2)' and a third 'Brief(3)'. The first field of the joined record
                        ' is then swapped for the new name, which works because field 0 holds
                        ' elemente(0).
                        If NeueDefinition.ContainsKey(schema) Then ' #$ 20230117
                            If bMonitor Then ProtokolliereGgf(oXPTrace, schema, "doppelt")
                            iCopy = 1
                            Do
                                iCopy += 1
                                schema = elemente(0) & "(" & iCopy.ToString & ")"
                            Loop While NeueDefinition.ContainsKey(schema)
                            If bMonitor Then ProtokolliereGgf(oXPTrace, schema, "changed")
                            schemaNeu = schema & schemaNeu.Substring(elemente(0).Length)
                        End If

                        If Evalis Then
                            If bMonitor Then ProtokolliereGgf(oXPTrace, "ADDNEU", sKey.Substring(6) & "=" & schema)
                            ' sKey has the form SchemaNN, so Substring(6) yields NN, for example
                            ' '05'; it is stored before a tab so that SpeichernDruckschema can
                            ' turn it back into the key number.
                            NeueDefinition.Add(schema, sKey.Substring(6) & vbTab & schemaNeu)
                        Else
                            If bMonitor Then ProtokolliereGgf(oXPTrace, "ADD", schema)
                            NeueDefinition.Add(schema, schemaNeu)
                        End If

                    End If
                End If
            Next

        Catch ex As Exception
            If bMonitor Then ProtokolliereGgf(oXPTrace, "ERR", ex.Message)
            ' Logs, then rethrows with only the message.
            Throw New Exception(ex.Message)
        End Try

        If bMonitor Then ProtokolliereGgf(oXPTrace, "KonvertAltNachNeu", "OUT")
        Return NeueDefinition

    End Function

    ''' <summary>
    ''' Logs through the trace only when one is given and its debug flag is set, and returns that
    ''' condition so callers can cache it in bMonitor.
    ''' </summary>
    Private Shared Function ProtokolliereGgf(ByRef oXPTrace As XPTrace, sInfo1 As String, sInfo2 As String) As Boolean
        Dim bMonitor = False
        If oXPTrace IsNot Nothing AndAlso oXPTrace.RADebugFlag() Then
            oXPTrace.Monitor("clsDruckschKonv", sInfo1, sInfo2)
            bMonitor = True
        End If
        Return bMonitor
    End Function
End Class
