Public Class WdmDataHelper

    ''' <summary>
    ''' wdm always receives a new WDMClass, even when the check fails. Returns False with
    ''' errorText set unless Status is exactly WDMSTAT_READY.
    ''' </summary>
    Private Function InitWdm(ByRef wdm As WDMClass, ByRef errorText As String) As Boolean
        wdm = New WDMClass()
        If wdm.Status <> WDMClass.eWDMSTATUS.WDMSTAT_READY Then
            'WDM nicht sauber eingerichtet
            errorText = "WDM nicht korrekt eingerichtet"
            Return False
        End If
        Return True
    End Function

    ''''' <summary>
    ''''' Fügt die übergebenen Daten zu einer Akte hinzu.
    ''''' </summary>
    ''''' <param name="sAktennummer">Akte, die beschrieben werden soll</param>
    ''''' <param name="dicDaten">Datenelemente in der Form: new Dictionary(Of String, String), wobei Key=Variablenname und Value=Variablenwert</param>
    ''''' <param name="errorText">Enthält bei der Rückgabe -1 die aufgetretenen Fehler.</param>
    ''''' <returns>Eine negative Zahl bei Fehler (siehe Rückgabewert im Fehlerfall)
    '''''          Return <param name="errorText"></param>
    '''''          0, wenn die Daten aktuell sind oder die Masken oder Variablen alle gesperrt sind.
    '''''          Ein positiver Wert zeigt die Anzahl der hinzugefügten Datenelemente im WDM an, wenn alles
    '''''          funktioniert hat.
    '''''          Es wird nur -1 bei einem Fehler zurickgegeben.
    ''''' </returns>
    Public Function FügeDatenHinzu(sAktennummer As String, _
               dicDaten As IDictionary(Of String, String), ByRef errorText As String) As Integer

        ' Result: -1 on any error, 0 when no value was accepted, otherwise the number of
        ' values written. errorText collects one line per rejected field, so it can be
        ' non-empty even when the result is positive.
        Dim wdm As WDMClass = Nothing
        Dim pool As WDMPoolClass
        Dim lReferat, lPoolID As Integer
        Dim lAnzahlDaten As Integer
        Dim daten As WDMDatenClass
        Dim sValue As String

        FügeDatenHinzu = 0
        errorText = ""

        If dicDaten.Count = 0 Then
            errorText = "Es wurden keine Daten übergeben"
            Return -1
        Else
            If (Len(sAktennummer) = 0) Then
                errorText = "Aktennummer fehlt"
                Return -1
            Else
                Dim pAkteObj As galvolin.stm.clsAktenroutinen = New galvolin.stm.clsAktenroutinen
                Dim Akte As galvolin.stm.clsAkte
                ' The file is read only to get its department. The reference is dropped before
                ' any form data work starts.
                Akte = pAkteObj.getakte_net(sAktennummer, galvolin.stm.clsAktenroutinen.raEnumlleseart.RAL_READ_ONLY, True)
                If Akte Is Nothing OrElse Len(Akte.sAktennummer) = 0 Then
                    errorText = "Akte nicht angelegt"
                    Return -1
                End If
                ' Only a positive department number is accepted. It selects the form pool
                ' below.
                If (Akte.lReferat > 0) Then
                    lReferat = CInt(Akte.lReferat)
                Else
                    errorText = "Der Akte ist kein Referat zugeordnet"
                    Return -1
                End If
                Akte = Nothing
                If Not InitWdm(wdm, errorText) Then
                    wdm = Nothing
                    Return -1
                End If

                wdm.RefreshMaskenList(True)
                'nach der Masken-Pool-ID zum übergebenen
                'Aktenreferat suchen, Masken-Pool-ID ist
                'wie eine Instanz der ermittelten Masken
                'in der übergebenen Akte
                'hier wird auch die Masken-Pool-ID gesetzt
                pool = wdm.PoolList.PoolByReferat(lReferat)
                If pool Is Nothing Then
                    errorText = "Zum Referat wurden keine Masken gefunden"
                    FügeDatenHinzu = -1
                Else

                    lPoolID = pool.PoolId
                    wdm.VarNameSortOrder = WDMClass.eVARNAMESORTORDER.VNSORT_BY_LEN_DESC
                    wdm.GetDaten(lPoolID, sAktennummer)

                    ' A pool with no data elements for this file ends with -1. The dictionary
                    ' is left untouched.
                    If wdm.Daten.Count = 0 Then
                        errorText = "Keine Daten im WDM vorhanden"
                        FügeDatenHinzu = -1
                    Else

                        'alle Datenelemente neu erzeugen, 
                        'auch wenn eventuell nicht alle zu
                        'ändernden Datenelemente auf einmal
                        'per Funktion gegeben werden
                        For Each daten In wdm.Daten.Values
                            ' Names starting with RAA$ or RAW$ are never written. Such keys
                            ' stay in dicDaten and are reported below as not changeable.
                            If (Left(daten.Name, 4) <> "RAA$" And Left(daten.Name, 4) <> "RAW$") Then
                                'eigentlich nur sinnvoll, Systemvariablen nicht zu ändern
                                If dicDaten.ContainsKey(daten.Name) Then
                                    sValue = dicDaten.Item(daten.Name)
                                    Select Case daten.VarTyp
                                        Case WDMDatenClass.VARTYPES.VAR_TEXT
                                            daten.Value = sValue
                                            lAnzahlDaten += 1
                                        Case WDMDatenClass.VARTYPES.VAR_BETRAG
                                            ' IsNumeric uses the current culture, so which
                                            ' decimal and group separators pass depends on the
                                            ' machine settings.
                                            If IsNumeric(sValue) Then
                                                daten.Value = sValue
                                                lAnzahlDaten += 1
                                            Else
                                                errorText &= vbCr & daten.Name & " fehlerhaft: kein Betragswert"
                                            End If
                                        Case WDMDatenClass.VARTYPES.VAR_CHECKBOX
                                            ' Only the exact strings "Ja" and "N" are accepted.
                                            If sValue = "Ja" Or sValue = "N" Then
                                                daten.Value = sValue
                                                lAnzahlDaten += 1
                                            Else
                                                errorText &= vbCr & daten.Name & " fehlerhaft: ungültiger Checkboxwert"
                                            End If
                                        Case WDMDatenClass.VARTYPES.VAR_DATUM
                                            If IsDate(sValue) Then
                                                daten.Value = sValue
                                                lAnzahlDaten += 1
                                            Else
                                                errorText &= vbCr & daten.Name & " fehlerhaft: kein Datum"
                                            End If
                                        ' Address values are always rejected. Multiline text
                                        ' and any type without a case here are removed from
                                        ' dicDaten below without being counted or reported.
                                        Case WDMDatenClass.VARTYPES.VAR_ADRESSE
                                            errorText &= vbCr & daten.Name & " fehlerhaft: Typ Adresse unzulässig"
                                        Case WDMDatenClass.VARTYPES.VAR_TEXT_MULTILINE
                                            'noch nicht getestet
                                    End Select
                                    ' Every matched key is removed, accepted or not. Leftover
                                    ' keys are therefore only unknown or system names. This
                                    ' loop enumerates wdm.Daten, so removing from dicDaten
                                    ' does not disturb it.
                                    dicDaten.Remove(daten.Name)
                                    If dicDaten.Count = 0 Then Exit For
                                End If
                            End If
                        Next

                        ' Example: keys A (valid), B (bad date), RAW$X and Z (unknown) give
                        ' errorText lines for B, RAW$X and Z, and a result of 1.
                        If dicDaten.Count > 0 Then
                            Dim sKey As String
                            For Each sKey In dicDaten.Keys
                                If Left(sKey, 4) = "RAA$" Or Left(sKey, 4) = "RAW$" Then
                                    errorText &= vbCr & sKey & " fehlerhaft: Wert nicht änderbar"
                                Else
                                    errorText &= vbCr & sKey & " fehlerhaft: Variable nicht vorhanden"
                                End If
                            Next
                        End If

                        ' Accepted values are saved even if other fields were rejected.
                        ' Rejected fields never block the save.
                        If lAnzahlDaten > 0 Then
                            'nur neue Datenelemente aufnehmen, ist also MERGE
                            If wdm.SaveDaten() Then
                                FügeDatenHinzu = lAnzahlDaten
                            Else
                                errorText &= vbCr & "WDM.SaveDaten liefert False"
                                FügeDatenHinzu = -1
                            End If
                        Else
                            ' 0 rather than -1 when nothing was accepted, even if errorText
                            ' lists rejections.
                            FügeDatenHinzu = 0 'oder -1 --> DA KONSEQUENT NEGATIV, AUF NULL SETZEN
                        End If

                        ' The caller's dictionary object is emptied here. On the earlier error
                        ' returns it keeps its entries.
                        dicDaten.Clear()

                    End If

                End If

                ' This clears only the local parameter. The caller still holds the same, now
                ' empty, dictionary.
                dicDaten = Nothing
                daten = Nothing
                pool = Nothing
                wdm = Nothing

            End If
        End If

        On Error GoTo 0

    End Function

    ''''' <summary>
    ''''' Überprüft ob im übergebenen Referat/Refpool die Maske vorhanden ist (Name, nicht die Instanz)
    ''''' </summary>
    ''''' <param name="iReferat">Das Referat in dem die Masken-Gruppe nachgesehen werden soll.</param>
    ''''' <param name="sMaske">Der Masken-Name.</param>
    ''''' <param name="errorText">Enthält bei der Rückgabe den Fehlertext.</param>
    Public Function ExistiertMaske(iReferat As Integer, _
        sMaske As String, ByRef errorText As String) As Boolean
        Dim wdm As WDMClass = Nothing
        If Not InitWdm(wdm, errorText) Then
            Return False
        Else
            ExistiertMaske = ExistiertMaskeInternal(wdm, iReferat, sMaske, errorText)
            wdm = Nothing
        End If
    End Function

    ''' <summary>
    ''' The mask name is looked up among all masks, not within the department's pool. True means
    ''' the name exists and the department has some pool.
    ''' </summary>
    Private Function ExistiertMaskeInternal(wdm As WDMClass, iReferat As Integer, _
        sMaske As String, ByRef errorText As String) As Boolean
        errorText = ""

        ' Any exception becomes False with a generic text. The exception details are not
        ' passed on.
        Try
            wdm.RefreshMaskenList(True)
            If Not wdm.Masken.ContainsKey(sMaske) Then
                errorText = "Die Maske wurde nicht gefunden"
                Return False
            Else
                If wdm.PoolList.PoolByReferat(iReferat) Is Nothing Then
                    errorText = "Zum Referat wurden keine Masken gefunden"
                    Return False
                Else
                    Return True
                End If
            End If
        Catch ex As Exception
            errorText = "Bei dem Zugriff auf die Maskendaten trat ein Fehler auf."
            Return False
        End Try
    End Function


End Class
