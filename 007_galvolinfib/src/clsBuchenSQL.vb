' Writes a list of main bookings with their sub-bookings into the SQL tables tblFibuHaupt and
' tblFibuTeil, all inside one transaction on the instance's clsSql connection. For each main
' booking, Buchen inserts the header row and takes the returned value as its ID. It then either
' updates existing sub rows or inserts new ones through bildeTeilsatz, and may split one
' sub-booking into several rows by the share percentages stored on the file. Any failed step rolls
' back the whole list and returns False, and the commit happens only after the last booking. The
' shared Get_NewOPRgNr reserves the next invoice number of a year range by inserting it into
' tblOp, retrying on failure.
Imports galvolin.common.ramain

Class clsBuchenSQL
    Implements IBuchen

    Dim m_sRechnungsnummer As String

    ''' <summary>
    ''' One connection helper per instance, created in both constructors. Buchen hands it to
    ''' bildeTeilsatz so that every insert and update joins the same transaction.
    ''' </summary>
    Dim clsSql As clsFunktionenAccess_SQL

    ' Für Installation Konvertierung
    Dim m_sAlternativerPoolPath As String = ""


    Public Event StarteProgress As IBuchen.StarteProgressEventHandler Implements IBuchen.StarteProgress

    Public Event Progress As IBuchen.ProgressEventHandler Implements IBuchen.Progress

    Public Event BeendeProgress As IBuchen.BeendeProgressEventHandler Implements IBuchen.BeendeProgress

    ''' <summary>
    ''' The passed objects are changed in place: booking texts, advance amounts, share amounts and
    ''' sub-booking invoice numbers. bBuchungstextAngepasst is declared outside the loop, so once it
    ''' is set by one main booking, every later booking's text is also rewritten at the update
    ''' below.
    ''' </summary>
    Private Function Buchen(ByVal lstBuchungen As List(Of clsHauptbuchung)) As Boolean Implements IBuchen.Buchen
        ' Funktion nicht weiterentwickeln
        Dim bBuchungstextAngepasst As Boolean = False

        '    Die neue Datenbankstruktur sieht die OP-Teiltilgung vor.
        '    Es kann auf systeminterne Konten verwiesen werden, ohne dass ein echter OP-Betrag vorliegt. Änderungen in diesem Sinne

        clsSql.BeginTransaktion()

        For iNr As Integer = 0 To lstBuchungen.Count - 1
            Dim oBuchung As clsHauptbuchung
            oBuchung = lstBuchungen(iNr)

            '    Anweisung für Systembuchungen, z.B. Druckkosten
            If Not oBuchung.sBelegnummer Is Nothing Then
                ' A receipt number of "n" in any case gets a freshly generated number before the
                ' insert. A Nothing receipt number is left unchanged.
                If oBuchung.sBelegnummer.ToLower = "n" Then
                    oBuchung.sBelegnummer = clsBuchen.sBildeneueBelegnummer()
                End If
            End If

            ' Advances the stored counter in RADatDollar(8) only when this receipt number is
            ' exactly the next one. For example, a stored "41" and a booking "42" store "42",
            ' while a booking "45" leaves the counter alone. Val yields 0 for non-numeric text.
            If Val(oBuchung.sBelegnummer) = Val(RARuntime.Instance.RADatDollar(8)) + 1 Then
                RARuntime.Instance.RAWriteDatDollar(8, oBuchung.sBelegnummer)
            End If

            Dim sBuchung As String


            Dim bSoziengebucht As Boolean
            Dim sTeilBuchungen As String

            ' The header values are concatenated into the statement. Single quotes are doubled,
            ' except in the booking text, where they are removed and the text is cut to 200
            ' characters. The decimal comma of amounts becomes a point, so 1234,56 is written as
            ' 1234.56.
            sBuchung = "insert into tblFibuHaupt "
            sBuchung += "(sBelegnummer,dtBuchungsdatum,iFinanzKonto,cGesamtbetrag,sBuchungstext,dtErfassungsdatum,sDiktatzeichen,sBuchart,iBuchungsart,sProtokoll,sZVKennzeichen,bSoziengebucht)"
            sBuchung = sBuchung & " values(" & "'" & Replace(oBuchung.sBelegnummer, "'", "''") & "'" & ","
            sBuchung = sBuchung & "'" & CStr(oBuchung.dtBuchungsDatum) & "'" & ","
            sBuchung = sBuchung & oBuchung.lFinanzKonto.ToString & ","
            sBuchung = sBuchung & oBuchung.cGesamtBetrag.ToString.Replace(",", ".") & ","
            sBuchung = sBuchung & "'" & oBuchung.sBuchungsText.RASubString(0, 200).Replace("'", "") & "'" & ","
            sBuchung = sBuchung & "'" & Now & "'" & ","
            sBuchung = sBuchung & "'" & Replace(oBuchung.sDiktatzeichen, "'", "''") & "'" & ","
            sBuchung = sBuchung & "'" & Replace(oBuchung.sAktenBuchungsArt, "'", "''") & "'" & ","
            sBuchung = sBuchung & CType(oBuchung.BuchungsArt, Integer) & ","
            sBuchung = sBuchung & "'" & Replace(oBuchung.sBerechtigung, "'", "''") & "'" & ","
            sBuchung = sBuchung & "'" & Replace(oBuchung.sZVKennzeichen, "'", "''") & "'" & ","
            ' The Boolean is concatenated as its text form, so the column receives 'True' or
            ' 'False'.
            sBuchung = sBuchung & "'" & oBuchung.bSoziengebucht & "')"


            Dim lHauptbuchung_insID As Integer
            ' The Insert_Data result with True is used as the new header ID. Only a positive value
            ' leads to sub rows and follow-up updates; otherwise the loop moves on to the next
            ' booking without rolling back.
            lHauptbuchung_insID = CInt(clsSql.Insert_Data(sBuchung, True))
            ' Starts from the booking's own flag; the share branches below may set it to True, and
            ' it is persisted after all sub-bookings.
            bSoziengebucht = oBuchung.bSoziengebucht

            If lHauptbuchung_insID > 0 Then
                ' Reset once per main booking, not per sub-booking. A sub-booking without OP
                ' bookings therefore passes on the previous sub-booking's value to bildeTeilsatz.
                sTeilBuchungen = ""
                For iTNr As Integer = 0 To oBuchung.listTeilbuchungen.Count - 1
                    Dim oTeilbuchung As clsTeilBuchung
                    oTeilbuchung = oBuchung.listTeilbuchungen(iTNr)
                    ' A positive ID means the tblFibuTeil row already exists, so only its invoice
                    ' number is rewritten. Val drops a trailing "R", so "12345R" is stored as
                    ' 12345. The number of updated rows is not checked here.
                    If oTeilbuchung.lID_TeilBuchung > 0 Then  'Spezielle Rechnungsnummer
                        Dim sqlFibutUpdate As String
                        sqlFibutUpdate = "UPDATE tblFibuTeil SET lRechnungsnummer=" & Val(oTeilbuchung.sRechnungsnummer).ToString & " WHERE tblFibuTeil.ID = " & oTeilbuchung.lID_TeilBuchung
                        clsSql.Update_Data(sqlFibutUpdate)
                    Else  'Neue Buchung
                        For iOPBNr As Integer = 0 To oTeilbuchung.listOPBuchungen.Count - 1
                            Dim oOPBuchung As OPliste.OPBuchSatz
                            oOPBuchung = oTeilbuchung.listOPBuchungen(iOPBNr)

                            Dim bOnloy_BuchungsText As Boolean = False
                            ' For a credit note whose OP record carries the default invoice
                            ' number, the OP result is only appended to the booking text, and the
                            ' advance handling below is skipped.
                            If oOPBuchung.RgNr = OPliste.OPBuchSatz.RGNR_DEFAULT And lstBuchungen(iNr).BuchungsArt = clsFunktionen.eBuchungsArt.baGutschrift Then
                                bOnloy_BuchungsText = True
                            End If
                            sTeilBuchungen = bucheOPSQL(lstBuchungen(iNr).listTeilbuchungen(iTNr).listOPBuchungen(iOPBNr), lstBuchungen(iNr).dtBuchungsDatum, lstBuchungen(iNr).listTeilbuchungen(iTNr).dAktennummer, clsSql, lstBuchungen(iNr).sDiktatzeichen)

                            If sTeilBuchungen = "" Then  ' Return sString ist "" im Fehlerfall
                                clsSql.RollbackTransaktion()
                                Return False
                            End If
                            ' Reads the first OP sub-record, so at least one must exist. The
                            ' appended "R" is what later makes bildeTeilsatz write 'R' as
                            ' sOPKennzeichen.
                            If oOPBuchung.listOPBuchTeilSatz.Item(0).Empfart = 2 Then
                                sTeilBuchungen += "R"
                            End If

                            If bOnloy_BuchungsText Then
                                lstBuchungen(iNr).sBuchungsText &= " " & sTeilBuchungen & " "
                            Else
                                ' For an advance with court-cost advance, the absolute amount is
                                ' noted in the text and deducted from cVorschussrechnung. For
                                ' example, 500 with 100 leaves 400. The changed text is written
                                ' back to the header after the loop.
                                If oOPBuchung.Typ = OPliste.OPTyp.optVorschuss And lstBuchungen(iNr).listTeilbuchungen(iTNr).cGerichtskostenvorschuss <> 0 Then
                                    lstBuchungen(iNr).sBuchungsText &= "  (davon GKV: " & modFunktionen.toStringN2(Math.Abs(lstBuchungen(iNr).listTeilbuchungen(iTNr).cGerichtskostenvorschuss)) & ")"
                                    lstBuchungen(iNr).listTeilbuchungen(iTNr).cVorschussrechnung -= lstBuchungen(iNr).listTeilbuchungen(iTNr).cGerichtskostenvorschuss
                                    bBuchungstextAngepasst = True
                                End If
                            End If
                            oOPBuchung = Nothing
                        Next iOPBNr

                        ' Teilsatzbuchung direkt nach Laden der Daten erfolgen!
                        If lstBuchungen(iNr).bSoziengebucht Then
                            ' Already flagged bookings get exactly one sub row, without any share
                            ' split.
                            If Not bildeTeilsatz(lstBuchungen(iNr).listTeilbuchungen(iTNr), sTeilBuchungen, lHauptbuchung_insID, clsSql) Then
                                clsSql.RollbackTransaktion()
                                Return False
                            End If
                        Else
                            'sie können nicht aufgesozietätt werden...
                            If InStr(RARuntime.Instance.RADat(184), "200") = 0 Or Len(oTeilbuchung.sAktennummer) = 0 Or oTeilbuchung.lSachKonto < 8001 Or oTeilbuchung.lSachKonto > 8999 Then
                                If Not bildeTeilsatz(lstBuchungen(iNr).listTeilbuchungen(iTNr), sTeilBuchungen, lHauptbuchung_insID, clsSql) Then
                                    clsSql.RollbackTransaktion()
                                    Return False
                                End If
                            Else
                                Dim oAkte As galvolin.stm.clsAkte
                                ' Loads the file's info data from the alternative pool set by the
                                ' conversion constructor. An empty sAktennummer on the result is
                                ' treated as "no file" and leads to a single row.
                                oAkte = New galvolin.stm.clsAktenroutinen With {.sAlternativerPool = Me.m_sAlternativerPoolPath}.getakte_net(oTeilbuchung.sAktennummer, galvolin.stm.clsAktenroutinen.raEnumlleseart.raInfoDatei, False)
                                If oAkte.sAktennummer.Length > 0 Then
                                    Dim lAnzahlSozAnteile As Integer = oAkte.clsInfoDatei.colSotietätsAnteile.Count
                                    If lAnzahlSozAnteile > 0 Then

                                        ' The totals are captured before the loop because the same
                                        ' sub-booking object is overwritten with each share's
                                        ' values.
                                        Dim dEinnahmen As Decimal = oTeilbuchung.cGebuehren
                                        Dim dGebuehrengesamt As Decimal = dEinnahmen

                                        Dim dSozMwStGesamt As Decimal = oTeilbuchung.cMwstBetrag
                                        Dim dMwstGesamt As Decimal = dSozMwStGesamt

                                        ' Every share but the last gets RARunde(total × dAnteil /
                                        ' 100), and the last gets the remainder, so the rows add
                                        ' up exactly to the total. For example, fees 250 with
                                        ' shares 60 and 40 give 150 and then 100. The last share's
                                        ' own percentage is not used. Income is derived from the
                                        ' fees total, not from the previous cEinnahmen.
                                        For iSozi As Integer = 0 To lAnzahlSozAnteile - 1
                                            If iSozi < lAnzahlSozAnteile - 1 Then
                                                oTeilbuchung.cEinnahmen = CDec(RARuntime.Instance.RARunde(dGebuehrengesamt * oAkte.clsInfoDatei.colSotietätsAnteile.Item(iSozi).dAnteil / 100))
                                                oTeilbuchung.cGebuehren = oTeilbuchung.cEinnahmen
                                                ' A non-zero advance amount is replaced by the
                                                ' share's income instead of being split on its own.
                                                If oTeilbuchung.cVorschussrechnung <> 0 Then
                                                    oTeilbuchung.cVorschussrechnung = oTeilbuchung.cEinnahmen
                                                End If
                                                oTeilbuchung.cMwstBetrag = CDec(RARuntime.Instance.RARunde(dMwstGesamt * oAkte.clsInfoDatei.colSotietätsAnteile.Item(iSozi).dAnteil / 100))
                                                dEinnahmen -= oTeilbuchung.cEinnahmen
                                                dSozMwStGesamt -= oTeilbuchung.cMwstBetrag
                                            Else
                                                oTeilbuchung.cEinnahmen = dEinnahmen
                                                oTeilbuchung.cGebuehren = oTeilbuchung.cEinnahmen
                                                If oTeilbuchung.cVorschussrechnung <> 0 Then
                                                    oTeilbuchung.cVorschussrechnung = oTeilbuchung.cEinnahmen
                                                End If
                                                oTeilbuchung.cMwstBetrag = dSozMwStGesamt
                                            End If

                                            ' Each row is credited to the share's staff
                                            ' abbreviation. After the loop the object keeps the
                                            ' last share's values.
                                            oTeilbuchung.sSachbearbeiter = oAkte.clsInfoDatei.colSotietätsAnteile.Item(iSozi).sSachbearbeiterKürzel

                                            ' The same object is inserted once per share with its
                                            ' current values, giving one tblFibuTeil row per share
                                            ' under the same header ID.
                                            If Not bildeTeilsatz(lstBuchungen(iNr).listTeilbuchungen(iTNr), sTeilBuchungen, lHauptbuchung_insID, clsSql) Then
                                                clsSql.RollbackTransaktion()
                                                Return False
                                            End If

                                            ' Es gibt einen Teilsatz, den zweiten in einem eventuellen Sozietätsverbund. Wenn alle Teilsätze der aktuellen Buchung abegearbeitet sind
                                            ' ist die Buchung gebucht.
                                            bSoziengebucht = True

                                        Next iSozi
                                    Else
                                        ' keine Sozietät
                                        ' Es gibt einen Teilsatz, den ersten in einem eventuellen Sozietätsverbund
                                        bSoziengebucht = True
                                        'erster Teilsatz, ob gebucht oder nicht, entscheidet über die Rechnung
                                        If Not bildeTeilsatz(lstBuchungen(iNr).listTeilbuchungen(iTNr), sTeilBuchungen, lHauptbuchung_insID, clsSql) Then
                                            clsSql.RollbackTransaktion()
                                            Return False
                                        End If
                                    End If
                                Else
                                    ' keine Sozietät
                                    ' Es gibt einen Teilsatz, den ersten in einem eventuellen Sozietätsverbund
                                    bSoziengebucht = True
                                    'erster Teilsatz, ob gebucht oder nicht, entscheidet über die Rechnung
                                    If Not bildeTeilsatz(lstBuchungen(iNr).listTeilbuchungen(iTNr), sTeilBuchungen, lHauptbuchung_insID, clsSql) Then
                                        clsSql.RollbackTransaktion()
                                        Return False
                                    End If
                                End If
                            End If
                        End If
                    End If
                    oTeilbuchung = Nothing
                Next


                ' The additional text is appended on a new line after the header insert, which is
                ' why it needs the update below.
                If lstBuchungen(iNr).sZusatztext.Length > 0 Then
                    lstBuchungen(iNr).sBuchungsText &= vbCrLf & lstBuchungen(iNr).sZusatztext
                    bBuchungstextAngepasst = True
                End If

                ' Änderung Buchungstext wegen SEPA
                If bBuchungstextAngepasst Then
                    Dim sqlFibuhuandern As String
                    ' Applies the same 200-character cut and quote removal as the insert. Zero
                    ' updated rows counts as failure and rolls back everything.
                    sqlFibuhuandern = "update tblFibuHaupt set sBuchungstext='" & lstBuchungen(iNr).sBuchungsText.RASubString(0, 200).Replace("'", "") & "' where id=" & lHauptbuchung_insID.ToString
                    If clsSql.Update_Data(sqlFibuhuandern) = 0 Then
                        clsSql.RollbackTransaktion()
                        Return False
                    End If
                End If

                ' Persists the flag when it came from the booking or was set by a share branch.
                If bSoziengebucht Then
                    Dim sqlFibuhuSozieguebchen As String
                    sqlFibuhuSozieguebchen = "update tblFibuHaupt set bSoziengebucht='True' where id=" & lHauptbuchung_insID.ToString
                    If clsSql.Update_Data(sqlFibuhuSozieguebchen) = 0 Then
                        clsSql.RollbackTransaktion()
                        Return False
                    End If
                End If

            End If
            oBuchung = Nothing
        Next iNr
        ' Reached only when every booking succeeded, or was skipped because its header ID was not
        ' positive.
        clsSql.CommitTransaktion()
        Return True
    End Function


    Public Function Buchen(ByVal clsBuchung As clsHauptbuchung) As Boolean Implements IBuchen.Buchen
    End Function

    ''' <summary>
    ''' Always returns the same fixed message.
    ''' </summary>
    Public ReadOnly Property Buchungsmeldung As String Implements IBuchen.Buchungsmeldung
        Get
            Return "gespeichert"
        End Get
    End Property

    Public ReadOnly Property Rechnungsnummer As String Implements IBuchen.Rechnungsnummer
        Get
            Return m_sRechnungsnummer
        End Get
    End Property

    Private Function bucheOPSQL(ByVal OPBuchung As galvolin.fib.OPliste.OPBuchSatz, ByVal dtBuchungsDatum As Date, ByVal dAktennummer As Double, ByVal clsSql As clsFunktionenAccess_SQL, sDiktatZeichen As String) As String
        ' #! muss überarbeitet werden
        MsgBox("Funktion muss überarbeitet werden.")

        Return String.Empty
    End Function

    ''' <summary>
    ''' Numbers of a year lie between year × 1000000 and (year + 1) × 1000000. The next number is
    ''' the range maximum + 1, or year × 1000000 + 1 when the range is empty; for example, 24 gives
    ''' 24000001 first and then 24000002. The function returns 0 when all attempts fail.
    ''' </summary>
    Public Shared Function Get_NewOPRgNr(ByVal iAktuelljahr As Integer, ByVal clssql As clsFunktionenAccess_SQL) As Integer
        '----------------------------------------------------------------------------------------------------------------
        'Prozedur.......: Get_NewOPRgNr
        'Beschreibung...: Bildet eine neue Rechnungsnummer
        'Notiz..........: Vor Funktionsaufruf die 7. und 8. Ziffer vergeben
        '                 aber vorher noch eine Prüfung vornehmen
        '----------------------------------------------------------------------------------------------------------------
        '
        'Nimmt die größte verfügbare Rechnungsnummer auf.
        '1. Bis zur 999999 ist alles an einfachster Logik
        '2. Nach der 999999 stehen die Jahreszahlen drin, also z.B. 92 und die Folgenummer
        '5. Flag: Max(lRechnungsnummer) darf nicht bei 0 anfangen. besser überlesen !

        Dim sSelect As String, sInsert As String
        Dim iNr As Integer = 0
        Dim lRet As Long = 1

        ' The SQL Server hints TABLOCK and HOLDLOCK make the read take a table lock that is held
        ' to the end of the transaction. isnull turns an empty range into 0.
        sSelect = "Select isnull(Max(lRechnungsnummer),0) as RgNr from tblOP with (TABLOCK,HOLDLOCK) where (lRechnungsnummer between " & iAktuelljahr * 1000000 & " AND  " & (iAktuelljahr + 1) * 1000000 & ") "

        Do
            Dim dr As System.Data.Common.DbDataReader


            ' Reset on every attempt so that a reader without rows gives the empty-range start
            ' again.
            iNr = 0         'Nummer zurücksetzen

            dr = clssql.Fill_Data(sSelect)

            If dr.HasRows Then
                ' The aggregate returns a single row; if several rows came back, the last value
                ' read would win.
                Do While dr.Read()
                    iNr = CInt(Val(dr.Item("RgNr")))
                Loop
            End If

            ' Closed before the insert so the connection can run the next command.
            dr.Close()

            If iNr = 0 Then
                'Dies kann bedeuten, dass die Datenbank nicht richtig reagiert
                '+iNr=XXXXXX0000 -für den Sortierablauf: wie oben kommentiert.
                iNr = iAktuelljahr * 1000000 + 1
            Else
                iNr = iNr + 1
            End If

            sInsert = "Insert into tblOp (lRechnungsnummer, dtrechnungsdatum) Values(" & iNr & ",'01.01.2007')"


            ' A result of "0" counts as failure: the code waits 200 ms and reads the maximum
            ' again, which picks up any number another caller reserved meanwhile.
            If clssql.Insert_Data(sInsert, False) <> "0" Then
                Get_NewOPRgNr = iNr
                Return Get_NewOPRgNr
            Else

                RARuntime.Instance.RABSleep(200)
            End If

            ' lRet starts at 1 and the loop ends once it passes 30, so at most 30 attempts are
            ' made.
            lRet = lRet + 1


        Loop Until lRet > 30
        Get_NewOPRgNr = 0
    End Function

    ''' <summary>
    ''' Builds one tblFibuTeil row from cteil under header ID liIDHB and writes the invoice number
    ''' string back into cteil.sRechnungsnummer. The numeric column gets Val of the string, and an
    ''' "R" anywhere in it sets sOPKennzeichen to 'R'. The function returns True when Insert_Data
    ''' returns anything but "".
    ''' </summary>
    Private Shared Function bildeTeilsatz(ByVal cteil As clsTeilBuchung, ByVal srechnungsnummer As String, ByVal liIDHB As Integer, ByVal clssql As clsFunktionenAccess_SQL) As Boolean
        Dim sInsert As String

        With cteil
            sInsert = "insert into tblFibuTeil "

            sInsert = sInsert & "(tblFiBuHaupt_ID,iSachkonto,dAktenNummer,sAktennummer,lRechnungsnummer,sOPKennzeichen,tblInventar_ID,cEinnahmen,cAusgaben,cAuslagen,cGebuehren,cFremdgeld"
            sInsert = sInsert & ",cVorschussrechnung,cGerichtskostenvorschuss,sSachbearbeiter,cMwStSatz,cMwStBetrag,cHonorarauslagen)"
            sInsert = sInsert & " values(" & liIDHB.ToString & ","
            sInsert = sInsert & .lSachKonto.ToString & ","
            sInsert = sInsert & .dAktennummer.ToString.Replace(",", ".") & ","
            sInsert = sInsert & "'" & Replace(.sAktennummer, "'", "''") & "'" & ","
            ' Val of an empty string is 0, so a sub-booking without an invoice number stores 0.
            sInsert = sInsert & Val(srechnungsnummer).ToString & ","

            .sRechnungsnummer = srechnungsnummer
            If srechnungsnummer.Contains("R") Then
                sInsert = sInsert & "'R',"
            Else
                sInsert = sInsert & "'',"
            End If

            'Das System hat noch keine Inventarnummern 
            sInsert = sInsert & "0,"
            sInsert = sInsert & .cEinnahmen.ToString.Replace(",", ".") & ","
            sInsert = sInsert & .cAusgaben.ToString.Replace(",", ".") & ","
            sInsert = sInsert & .cAuslagen.ToString.Replace(",", ".") & ","
            ' The fees column receives fees plus fee expenses, for example 100 + 20 gives 120,
            ' while the expenses are also stored separately in cHonorarauslagen.
            sInsert = sInsert & (.cGebuehren + .cHonorarauslagen).ToString.Replace(",", ".") & ","
            sInsert = sInsert & .cFremdgeld.ToString.Replace(",", ".") & ","
            sInsert = sInsert & .cVorschussrechnung.ToString.Replace(",", ".") & ","
            sInsert = sInsert & .cGerichtskostenvorschuss.ToString.Replace(",", ".") & ","
            sInsert = sInsert & "'" & Replace(.sSachbearbeiter, "'", "''") & "',"
            sInsert = sInsert & .cMwstSatz.ToString.Replace(",", ".") & ","
            sInsert = sInsert & .cMwstBetrag.ToString.Replace(",", ".") & ","
            sInsert = sInsert & .cHonorarauslagen.ToString.Replace(",", ".") & ")"
        End With

        Return clssql.Insert_Data(sInsert, False) <> ""
    End Function

    ''' <summary>
    ''' Uses the default connection of clsFunktionenAccess_SQL and no alternative pool path.
    ''' </summary>
    Sub New()
        clsSql = New clsFunktionenAccess_SQL

    End Sub

    ''' <summary>
    ''' Switches the connection to the given pool and builds the pool's data path from
    ''' RAPlatz.sDatPath plus the pool abbreviation. Buchen uses that path when it loads files for a
    ''' share split.
    ''' </summary>
    Sub New(ByVal poolKuerzel As String, ByVal konvertierung As Boolean)
        clsSql = New clsFunktionenAccess_SQL
        clsSql.ChangeConnection = poolKuerzel
        Me.m_sAlternativerPoolPath = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath) & poolKuerzel
    End Sub

End Class
