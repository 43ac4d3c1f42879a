' Rewrites the contact persons (Ansprechpartner) of one address in a pipe-delimited text file
' shared by all addresses whose numbers end in the same two digits. Under a named lock it reads
' the file into an ADO Recordset or an ADO.NET DataTable, deletes the address's existing rows and
' appends the rows from the given collection. It then serializes the table back as three header
' lines (names, type codes, sizes) plus one line per row, writes a .tmp file and swaps it in for
' the original. AdressbezugSchreiben is called around this, once for the previously linked address
' numbers and once for the newly written ones. ParseDataType turns DataTable column types into the
' numeric type codes the ADO path writes, so both paths produce the same header.
Option Strict Off
Option Explicit On

Imports galvolin.common.ramain

Partial Public Class AdressenClass
    ''' <summary>
    ''' Returns True only after the file has been rewritten and the lock released; it returns False
    ''' when contact persons are disabled or when the user cancels waiting for the lock. With
    ''' bDelete True, the address's rows are removed and none are added back.
    ''' </summary>
    Function AnsprechpartnerSchreiben(ByVal lAdressNr As Long, ByVal colAnsprechP As colAnsprechpartner, ByVal sCurrentPath As String, Optional ByVal bDelete As Boolean = False) As Boolean
        ' When the newer data access handler is active, the whole job goes to the DataTable
        ' variant, and the Recordset code below never runs.
        If G.IsNewDataAccessHandler Then Return AnsprechpartnerSchreibenADONET(lAdressNr, colAnsprechP, sCurrentPath, bDelete)

        Dim rsBeschreibung As ADODB.Recordset
        Dim sDateiName As String
        Dim sWert As String
        Dim sAnsprechzte As String
        Dim iTemp As Integer
        Dim sTemp As String = String.Empty
        Dim sTempName As String

        AnsprechpartnerSchreiben = False

        ' With the global contact person switch off, nothing is read, locked or written, and the
        ' result stays False.
        If Not gbAnsprechpartner Then Exit Function

        ' Takes the last two digits of the address number, padding single digits, so 1234 gives
        ' "34" and 7 gives "07". Both the lock name and the file name are built from this suffix,
        ' so up to 100 addresses share one file and one lock.
        sAnsprechzte = Right("0" & lAdressNr, 2)

        lAdressNr.ToString()
        Dim sMsg As String
        Dim oSperre As SperrenClass
        Dim iGesamtAnzahl As Integer
        Dim iIndex As Integer
        Dim sLoeschZte As String = String.Empty

        oSperre = New SperrenClass
        ' The lock is placed relative to the given data path, so callers working on another data
        ' directory lock their own file.
        oSperre.sAlternativerPath = sCurrentPath
        oSperre.bMitEigenemUnterverzeichnis = True
        sMsg = "AnSp" & sAnsprechzte

        iIndex = 0
        ' Each pass tries to take the lock. On success the file is processed once and the loop
        ' ends; otherwise the branch at the bottom waits or asks the user.
        Do
            If oSperre.Sperren(sMsg) Then
                rsBeschreibung = New ADODB.Recordset
                ' AnsprechpartnerBeschreibung defines the fields of the empty Recordset, which
                ' must be opened before the file contents can be loaded into it.
                AnsprechpartnerBeschreibung(rsBeschreibung)

                With rsBeschreibung
                    .Open()
                End With

                ' For suffix "34" under data path C:\Daten this gives C:\Daten\ADR\AnSp\34.txt.
                sDateiName = RARuntime.Instance.RAAddBackSlash(sCurrentPath) & "ADR\AnSp\" & sAnsprechzte & ".txt"

                AnsprechpartnerDateiLesen(sDateiName, rsBeschreibung, -1)

                With rsBeschreibung
                    ' Limits the Recordset to this address's rows and deletes each one. Linked
                    ' contact address numbers above zero are collected as a comma list, e.g.
                    ' "12,45".
                    .Filter = "lAdrNr=" & lAdressNr
                    Do Until .EOF
                        If .Fields("lAnsprechpartnerAdressNr").Value > 0 Then
                            If Len(sLoeschZte) > 0 Then
                                sLoeschZte = sLoeschZte & ","
                            End If
                            sLoeschZte = sLoeschZte & .Fields("lAnsprechpartnerAdressNr").Value
                        End If
                        ' After deleting the current record, MoveNext advances through the
                        ' filtered set until EOF.
                        .Delete(ADODB.AffectEnum.adAffectCurrent)
                        .MoveNext()
                    Loop
                    ' The filter must be cleared, or the rows of the other addresses in the same
                    ' file would be left out of the serialization below.
                    .Filter = ADODB.FilterGroupEnum.adFilterNone

                End With

                ' The old links are passed with the final flag True before any new rows are added.
                ' The list is then emptied so it can collect the new contacts' numbers.
                If Len(sLoeschZte) > 0 Then
                    AdressbezugSchreiben(lAdressNr, sLoeschZte, 3, sCurrentPath, True)
                    sLoeschZte = String.Empty
                End If

                ' The contact objects of the caller are changed here: each gets
                ' bBriefanredeNichtÄndern set to True before its values are copied into a new
                ' record.
                If Not bDelete Then
                    For Each Ansp As clsAnsprechpartner In colAnsprechP
                        Ansp.bBriefanredeNichtÄndern = True
                        With rsBeschreibung

                            .AddNew()

                            With .Fields
                                .Item("lAdrNr").Value = lAdressNr
                                .Item("bEMailAnfragenAutorisierung").Value = Ansp.bEMailAnfragenAutorisierung
                                .Item("lAnsprechpartnerNr").Value = Ansp.lAnsprechpartnerNr
                                .Item("sbeAID").Value = Ansp.BeaId
                                .Item("sbeAUser").Value = Ansp.BeaUser
                                .Item("sTitel").Value = Ansp.sTitel
                                .Item("sAnrede").Value = Ansp.sAnrede
                                .Item("sVorname").Value = Ansp.sVorname
                                .Item("sNachname").Value = Ansp.sNachname
                                .Item("sAbteilung").Value = Ansp.sAbteilung
                                .Item("sTelefon1").Value = Ansp.sTelefon1
                                .Item("sTelefon2").Value = Ansp.sTelefon2
                                .Item("sFax").Value = Ansp.sFax
                                .Item("sMobilTelefon").Value = Ansp.sMobilTelefon
                                .Item("E_Mail").Value = Ansp.E_Mail
                                .Item("sBemerkung").Value = Ansp.sBemerkung
                                .Item("sBriefanrede").Value = Ansp.sBriefanrede
                                .Item("sAdelspraedikat").Value = Ansp.sAdelspraedikat
                                .Item("dtGeburtstag").Value = Ansp.dtGeburtstag
                                .Item("lAnsprechpartnerAdressNr").Value = Ansp.lAdressnummer
                                .Item("sRAEAdresse").Value = Ansp.sRAEAdresse
                            End With


                            ' Each new record is committed separately, so every contact becomes
                            ' one row appended to the shared table.
                            .Update()

                            ' Builds the list of linked address numbers for the second
                            ' AdressbezugSchreiben call in the same comma form.
                            If Ansp.lAdressnummer > 0 Then
                                If Len(sLoeschZte) > 0 Then
                                    sLoeschZte = sLoeschZte & ","
                                End If
                                sLoeschZte = sLoeschZte & Ansp.lAdressnummer
                            End If
                        End With
                    Next
                End If

                With rsBeschreibung
                    ' The index of the last field. The loops below walk fields 0 to this index,
                    ' writing one header line of field names, one of ADO type numbers and one of
                    ' defined sizes.
                    iGesamtAnzahl = (.Fields.Count - 1)

                    '// Bezeichnung der Felder auslesen
                    For iTemp = 0 To iGesamtAnzahl
                        sTemp = sTemp & .Fields(iTemp).Name & "|"
                    Next iTemp
                    ' RARechtsEinsKuerzer is applied to the whole buffer right after each line's
                    ' trailing separator, before the line break is appended. The same pattern
                    ' repeats for every header and data line.
                    RARuntime.Instance.RARechtsEinsKuerzer(sTemp)
                    sTemp = sTemp & vbNewLine

                    '-------------------
                    '// Typen der Felder auslesen
                    For iTemp = 0 To iGesamtAnzahl
                        ' These are the numeric ADODB.DataTypeEnum values, such as 3 for
                        ' adInteger; ParseDataType produces the same numbers in the DataTable
                        ' path.
                        sTemp = sTemp & .Fields(iTemp).Type & "|"
                    Next iTemp
                    RARuntime.Instance.RARechtsEinsKuerzer(sTemp)
                    sTemp = sTemp & vbNewLine
                    '-------------------
                    '// Länge der Felder auslesen
                    For iTemp = 0 To iGesamtAnzahl
                        sTemp = sTemp & .Fields(iTemp).DefinedSize & "|"
                    Next iTemp
                    RARuntime.Instance.RARechtsEinsKuerzer(sTemp)
                    sTemp = sTemp & vbNewLine

                    '-------------------
                    If .EOF And .BOF Then GoTo tag_Endlos_Schleife
                    ' The If above skips this MoveFirst when the Recordset is empty, since BOF and
                    ' EOF are then both true; the Do loop below then writes no data lines.
                    .MoveFirst()
tag_Endlos_Schleife:

                    Do Until .EOF

                        For iTemp = 0 To iGesamtAnzahl
                            ' Each value is turned into text by field type. Integers are written
                            ' as they are, True becomes "1" and False an empty field, and dates go
                            ' through the branch below.
                            Select Case .Fields(iTemp).Type
                                Case ADODB.DataTypeEnum.adInteger
                                    sWert = .Fields(iTemp).Value
                                Case ADODB.DataTypeEnum.adBoolean
                                    If CBool(.Fields(iTemp).Value) Then
                                        sWert = "1"
                                    Else
                                        sWert = ""
                                    End If
                                Case ADODB.DataTypeEnum.adDate
                                    ' A date whose numeric value is not above zero is written as
                                    ' an empty field. Other dates use the short date format of the
                                    ' current culture.
                                    If Val(.Fields(iTemp).Value) > 0 Then
                                        sWert = DirectCast(.Fields(iTemp).Value, Date).ToShortDateString
                                    Else
                                        sWert = String.Empty
                                    End If
                                Case Else
                                    ' Text is trimmed, then CR, LF and "|" are replaced by "_13",
                                    ' "_10" and "_124", so no value can split a line or a column.
                                    ' For example "Abt. 1|2" is stored as "Abt. 1_1242".
                                    sWert = .Fields(iTemp).Value.ToString.Trim
                                    sWert = Replace(sWert, vbCr, "_13")
                                    sWert = Replace(sWert, vbLf, "_10")
                                    sWert = Replace(sWert, "|", "_124")
                            End Select

                            sTemp = sTemp & sWert & "|"
                        Next iTemp

                        RARuntime.Instance.RARechtsEinsKuerzer(sTemp)
                        sTemp = sTemp & vbNewLine

                        .MoveNext()
                    Loop
                    ' Closing the Recordset here is safe because the file contents now exist only
                    ' in sTemp.
                    .Close()

                End With

                ' The new contents go to a sibling file with the .tmp extension, e.g. 34.tmp, so
                ' the original is replaced only after the write has completed.
                sTempName = RARuntime.Instance.RAStripExtension(sDateiName) & ".tmp"

                iIndex = 0
                ' Up to ten write attempts with 100 ms pauses between them. After the tenth
                ' failure the error is shown; Retry resets the counter, while Cancel leaves it at
                ' 10 and ends the loop.
                Do While iIndex < 10

                    Try
                        ' Overwrites any leftover .tmp file and writes it in the system default
                        ' encoding.
                        FileIO.FileSystem.WriteAllText(sTempName, sTemp, False, System.Text.Encoding.Default)
                        iIndex = 10
                    Catch ex As Exception
                        iIndex = iIndex + 1
                        If iIndex < 10 Then
                            RARuntime.Instance.RABSleep(100)
                        Else
                            If MsgBox(ex.Message.ToString & Chr(13) & Chr(10) & ex.StackTrace.ToString, MsgBoxStyle.RetryCancel + MsgBoxStyle.SystemModal, "Ansprechpartner schreiben") = MsgBoxResult.Retry Then
                                iIndex = 0
                            End If
                        End If
                    End Try

                Loop

                iIndex = 0
                ' Same retry scheme for the swap: the old file is deleted and the .tmp file
                ' renamed to the original name. The swap counts as done only when the target file
                ' exists afterward.
                Do While iIndex < 10

                    Try

                        If RARuntime.Instance.RAFileExist(sDateiName) Then
                            iIndex = 0
                            ' Kill is repeated until the file is really gone, because Rename fails
                            ' if the target name still exists.
                            Do
                                Kill(sDateiName)

                                If RARuntime.Instance.RAFileExist(sDateiName) = False Then
                                    Exit Do
                                End If
                            Loop
                        End If

                        Rename(sTempName, sDateiName)

                        If RARuntime.Instance.RAFileExist(sDateiName) Then
                            iIndex = 10
                        End If

                    Catch ex As Exception
                        iIndex = iIndex + 1
                        If iIndex < 10 Then
                            RARuntime.Instance.RABSleep(100)
                        Else
                            If MsgBox(ex.Message.ToString & Chr(13) & Chr(10) & ex.StackTrace.ToString, MsgBoxStyle.RetryCancel + MsgBoxStyle.SystemModal, "Bankdaten schreiben") = MsgBoxResult.Retry Then
                                iIndex = 0
                            End If
                        End If

                    End Try

                Loop

                ' The second call passes the newly written links with the final flag False. It
                ' happens only after the file swap, while the lock is still held.
                If Len(sLoeschZte) > 0 Then
                    AdressbezugSchreiben(lAdressNr, sLoeschZte, 3, sCurrentPath, False)
                End If

                ' The lock is released only on this success path, and the loop is then left with
                ' the result True.
                oSperre.Entsperren(sMsg)


                AnsprechpartnerSchreiben = True
                Exit Do
            Else
                ' When the lock is held elsewhere, the code waits 100 ms per attempt for 11
                ' attempts (iIndex 0 to 10). On the next failure it shows the lock information;
                ' Retry starts the count again, and Cancel exits with False.
                If iIndex > 10 Then
                    If MsgBox(oSperre.SperrInfoLesen(sMsg), MsgBoxStyle.RetryCancel + MsgBoxStyle.SystemModal, "AnsprechpartnerSchreiben") = MsgBoxResult.Retry Then
                        iIndex = 0
                    Else
                        Exit Do
                    End If
                Else
                    RARuntime.Instance.RABSleep(100)
                    iIndex = iIndex + 1
                End If
            End If
        Loop


    End Function

    ''' <summary>
    ''' Does the same as the Recordset version, but with a DataTable. Deletion, empty birthdays and
    ''' the type header need separate handling here, as noted below.
    ''' </summary>
    Function AnsprechpartnerSchreibenADONET(ByVal lAdressNr As Long, ByVal colAnsprechP As colAnsprechpartner, ByVal sCurrentPath As String, Optional ByVal bDelete As Boolean = False) As Boolean
        Dim rsBeschreibung As System.Data.DataTable
        Dim sDateiName As String
        Dim sWert As String
        Dim sAnsprechzte As String
        Dim iTemp As Integer
        Dim sTemp As String = String.Empty
        Dim sTempName As String

        AnsprechpartnerSchreibenADONET = False

        If Not gbAnsprechpartner Then Exit Function

        sAnsprechzte = Right("0" & lAdressNr, 2)

        lAdressNr.ToString()
        Dim sMsg As String
        Dim oSperre As SperrenClass
        Dim iGesamtAnzahl As Integer
        Dim iIndex As Integer
        Dim sLoeschZte As String = String.Empty

        oSperre = New SperrenClass
        oSperre.sAlternativerPath = sCurrentPath
        oSperre.bMitEigenemUnterverzeichnis = True
        sMsg = "AnSp" & sAnsprechzte

        iIndex = 0
        Do
            If oSperre.Sperren(sMsg) Then
                rsBeschreibung = New System.Data.DataTable
                AnsprechpartnerBeschreibung(rsBeschreibung)

                sDateiName = RARuntime.Instance.RAAddBackSlash(sCurrentPath) & "ADR\AnSp\" & sAnsprechzte & ".txt"

                AnsprechpartnerDateiLesen(sDateiName, rsBeschreibung, -1)

                With rsBeschreibung
                    ' Select returns an array of matching rows, so the rows can be marked deleted
                    ' while this array is looped over.
                    Dim rows() = .Select("lAdrNr=" & lAdressNr)
                    For Each r In rows
                        If r("lAnsprechpartnerAdressNr") > 0 Then
                            If Len(sLoeschZte) > 0 Then
                                sLoeschZte = sLoeschZte & ","
                            End If
                            sLoeschZte = sLoeschZte & r("lAnsprechpartnerAdressNr").ToString()
                        End If
                        r.Delete()
                    Next
                    ' AcceptChanges physically removes the deleted rows. Without it, the For Each
                    ' over Rows below would meet deleted rows, whose values cannot be read.
                    .AcceptChanges()

                End With

                If Len(sLoeschZte) > 0 Then
                    AdressbezugSchreiben(lAdressNr, sLoeschZte, 3, sCurrentPath, True)
                    sLoeschZte = String.Empty
                End If

                If Not bDelete Then
                    For Each Ansp As clsAnsprechpartner In colAnsprechP
                        Ansp.bBriefanredeNichtÄndern = True

                        With rsBeschreibung

                            Dim dr = .NewRow()

                            dr("lAdrNr") = lAdressNr
                            dr("bEMailAnfragenAutorisierung") = Ansp.bEMailAnfragenAutorisierung
                            dr("lAnsprechpartnerNr") = Ansp.lAnsprechpartnerNr
                            dr("sbeAID") = Ansp.BeaId
                            dr("sbeAUser") = Ansp.BeaUser
                            dr("sTitel") = Ansp.sTitel
                            dr("sAnrede") = Ansp.sAnrede
                            dr("sVorname") = Ansp.sVorname
                            dr("sNachname") = Ansp.sNachname
                            dr("sAbteilung") = Ansp.sAbteilung
                            dr("sTelefon1") = Ansp.sTelefon1
                            dr("sTelefon2") = Ansp.sTelefon2
                            dr("sFax") = Ansp.sFax
                            dr("sMobilTelefon") = Ansp.sMobilTelefon
                            dr("E_Mail") = Ansp.E_Mail
                            dr("sBemerkung") = Ansp.sBemerkung
                            dr("sBriefanrede") = Ansp.sBriefanrede
                            dr("sAdelspraedikat") = Ansp.sAdelspraedikat
                            ' Date.MinValue stands for no birthday and is stored as DBNull, which
                            ' the serializer writes as an empty field, as the Recordset path does.
                            dr("dtGeburtstag") = IIf(Ansp.dtGeburtstag.Equals(Date.MinValue), DBNull.Value, Ansp.dtGeburtstag)
                            dr("lAnsprechpartnerAdressNr") = Ansp.lAdressnummer
                            dr("sRAEAdresse") = Ansp.sRAEAdresse
                            .Rows.Add(dr)
                            ' Accepting after each added row keeps every row Unchanged, so the
                            ' serializer only ever sees plain current rows.
                            .AcceptChanges()


                            If Ansp.lAdressnummer > 0 Then
                                If Len(sLoeschZte) > 0 Then
                                    sLoeschZte = sLoeschZte & ","
                                End If
                                sLoeschZte = sLoeschZte & Ansp.lAdressnummer
                            End If
                        End With
                    Next
                End If

                With rsBeschreibung
                    iGesamtAnzahl = (.Columns.Count() - 1)

                    '// Bezeichnung der Felder auslesen
                    For iTemp = 0 To iGesamtAnzahl
                        sTemp = sTemp & .Columns(iTemp).ColumnName & "|"

                    Next iTemp

                    RARuntime.Instance.RARechtsEinsKuerzer(sTemp)
                    sTemp = sTemp & vbNewLine

                    '-------------------
                    '// Typen der Felder auslesen
                    For iTemp = 0 To iGesamtAnzahl
                        ' ParseDataType maps .NET column types to the same numbers the Recordset
                        ' path writes from Field.Type. This keeps the type line of the file the
                        ' same whichever path wrote it.
                        sTemp = sTemp & ParseDataType(.Columns(iTemp)).ToString & "|"
                    Next iTemp

                    RARuntime.Instance.RARechtsEinsKuerzer(sTemp)
                    sTemp = sTemp & vbNewLine
                    '-------------------
                    '// Länge der Felder auslesen
                    For iTemp = 0 To iGesamtAnzahl
                        ' The size line is taken from the column's "Size" extended property. A
                        ' column without one contributes an empty entry.
                        sTemp = sTemp & .Columns(iTemp).ExtendedProperties("Size") & "|"
                    Next iTemp

                    RARuntime.Instance.RARechtsEinsKuerzer(sTemp)
                    sTemp = sTemp & vbNewLine

                    '-------------------

                    For Each r As System.Data.DataRow In .Rows

                        For iTemp = 0 To iGesamtAnzahl
                            Select Case .Columns(iTemp).DataType
                                Case GetType(System.Boolean)
                                    ' DBNull and False both become an empty field and only True
                                    ' becomes "1", matching the Recordset encoding.
                                    If Not IsDBNull(r(iTemp)) AndAlso CType(r(iTemp), Boolean) = True Then
                                        sWert = "1"
                                    Else
                                        sWert = ""
                                    End If
                                Case GetType(Int32)
                                    sWert = r(iTemp).ToString
                                Case GetType(System.DateTime)
                                    ' A DBNull date is written empty, and any other date in the
                                    ' current culture's short format.
                                    If Not System.DBNull.Value.Equals(r.Item(iTemp)) Then
                                        Dim d As Date = r(iTemp)
                                        sWert = d.ToShortDateString
                                    Else
                                        sWert = String.Empty
                                    End If
                                Case Else
                                    sWert = r(iTemp).ToString.Trim
                                    sWert = Replace(sWert, vbCr, "_13")
                                    sWert = Replace(sWert, vbLf, "_10")
                                    sWert = Replace(sWert, "|", "_124")
                            End Select

                            sTemp = sTemp & sWert & "|"
                        Next iTemp

                        RARuntime.Instance.RARechtsEinsKuerzer(sTemp)
                        sTemp = sTemp & vbNewLine


                    Next

                End With

                sTempName = RARuntime.Instance.RAStripExtension(sDateiName) & ".tmp"

                iIndex = 0
                Do While iIndex < 10


                    Try
                        FileIO.FileSystem.WriteAllText(sTempName, sTemp, False, System.Text.Encoding.Default)
                        iIndex = 10
                    Catch ex As Exception
                        iIndex = iIndex + 1
                        If iIndex < 10 Then
                            RARuntime.Instance.RABSleep(100)
                        Else
                            If MsgBox(ex.Message.ToString & Chr(13) & Chr(10) & ex.StackTrace.ToString, MsgBoxStyle.RetryCancel + MsgBoxStyle.SystemModal, "Ansprechpartner schreiben") = MsgBoxResult.Retry Then
                                iIndex = 0
                            End If
                        End If
                    End Try

                Loop

                iIndex = 0
                Do While iIndex < 10

                    Try

                        If RARuntime.Instance.RAFileExist(sDateiName) Then
                            iIndex = 0
                            Do
                                Kill(sDateiName)

                                If RARuntime.Instance.RAFileExist(sDateiName) = False Then
                                    Exit Do
                                End If
                            Loop
                        End If

                        Rename(sTempName, sDateiName)

                        If RARuntime.Instance.RAFileExist(sDateiName) Then
                            iIndex = 10
                        End If

                    Catch ex As Exception
                        iIndex = iIndex + 1
                        If iIndex < 10 Then
                            RARuntime.Instance.RABSleep(100)
                        Else
                            If MsgBox(ex.Message.ToString & Chr(13) & Chr(10) & ex.StackTrace.ToString, MsgBoxStyle.RetryCancel + MsgBoxStyle.SystemModal, "Bankdaten schreiben") = MsgBoxResult.Retry Then
                                iIndex = 0
                            End If
                        End If

                    End Try

                Loop

                If Len(sLoeschZte) > 0 Then
                    AdressbezugSchreiben(lAdressNr, sLoeschZte, 3, sCurrentPath, False)
                End If

                oSperre.Entsperren(sMsg)

                AnsprechpartnerSchreibenADONET = True
                Exit Do
            Else
                If iIndex > 10 Then
                    If MsgBox(oSperre.SperrInfoLesen(sMsg), MsgBoxStyle.RetryCancel + MsgBoxStyle.SystemModal, "AnsprechpartnerSchreiben") = MsgBoxResult.Retry Then
                        iIndex = 0
                    Else
                        Exit Do
                    End If
                Else
                    RARuntime.Instance.RABSleep(100)
                    iIndex = iIndex + 1
                End If
            End If
        Loop

    End Function

    ''' <summary>
    ''' Bestimmt den Typ der Spalte und gibt ihn als Integer zurück 
    ''' </summary>
    Private Function ParseDataType(dtColumn As DataColumn) As Integer
        ' Works on the TypeCode of the column's .NET type, so nullable or custom types fall to the
        ' default branch.
        Select Case Type.GetTypeCode(dtColumn.DataType)

            ' All numeric types, including Int64, Double and Decimal, are written with the single
            ' code 3, the ADO adInteger value. The type line therefore does not tell integers from
            ' fractional numbers.
            Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32, TypeCode.Int64,
        TypeCode.UInt64, TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                Return 3
            Case TypeCode.Boolean
                Return 11
            Case TypeCode.DateTime
                Return 7
            Case TypeCode.String
                Return 200
            ' Any other type, such as Guid or Object, is reported as 0, the ADO adEmpty value.
            Case Else
                Return 0
        End Select

    End Function

End Class
