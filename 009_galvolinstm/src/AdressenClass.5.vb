Imports talrevik.central.database.tier.oledb
Imports System.Drawing
Imports ADODB
Imports talrevik.central.trace.utility
Imports galvolin.common
Imports galvolin.common.ramain
Imports galvolin.common.contracts
Imports System.Linq
Imports Selvolio.Adressen.Shared
Imports SELVOLIO.EBrief.AutoComplete
Imports galvolin.common.extensions
Imports Selvolio.Adressen.Shared.Models
Partial Public Class AdressenClass

#Region "Support Methods"
    ''' <summary> Erzeugt die Klasse für die Kommunikationsindex-Dateien.  
    ''' <para>Wichtig: Gibt NULL zurück, wenn dies nicht gelingt.</para>
    ''' </summary>
    ''' <returns>Instanz von CommunicationIndexFileRoutines.</returns>
    Private Function TryCreateCommunicationIndexFileRoutines() As CommunicationIndexFileRoutines
        Try
            Dim indexFileRoutines = New CommunicationIndexFileRoutines
            ' PoolPath is set only for a configured path; otherwise the instance keeps its own
            ' default.
            If Not String.IsNullOrWhiteSpace(AdressDLL_NeuerDatenPath) Then indexFileRoutines.PoolPath = AdressDLL_NeuerDatenPath
            Return indexFileRoutines

        Catch ex As Exception
            LogDatei($"Fehler beim Init der KommunikationsindexRoutinen. Nr: {Err.Number}, Beschreibung: {Err.Description}", LogDateien.Stammdaten, AktionLog.Neuanlegen, StatusLog.Fehler, Nothing)
            ' Callers get Nothing on any error and must check for it before use.
            Return Nothing
        End Try
    End Function

    ''' <summary> Aktualisiert ggf. den eigenen Pool bzgl Autovervollständigungseinträge.  </summary>
    ''' <param name="adr">Adresse zur Pflege.</param>
    Private Sub UpdateRCPItem(ByVal adr As Adresse)
        Try
            Dim poolFolderName = GetContextPoolFolderName()

            ' Integer.Parse throws for numbers such as "123Z"; the error is logged and the index
            ' is not updated.
            AddOrUpdateRCPItem(RARuntime.Instance.RAPlatz.sDatPath, poolFolderName, Integer.Parse(adr.Nr))

        Catch ex As Exception
            LogDatei(ex.ToString, LogDateien.Stammdaten, AktionLog.Ändern, StatusLog.Fehler, Nothing)
        End Try
    End Sub

    ''' <summary> Fügt EINEN Eintrag in die Namensindex-Datei ein. 
    ''' <para>Macht einen Insert, wenn die Adress-Nr. nicht gefunden wird; ansonsten wird der bestehende Eintrag aktualisiert.</para>
    ''' </summary>
    ''' <param name="datPath">Erdat-Pfad.</param>
    ''' <param name="poolFolderName">Pool-Name, also Leerstring für Einträge, die man in RA.DAT schreibt. Ordnername für alle anderen.</param>
    ''' <param name="addressNr">Zu suchende AutoCompleteAddressItem.AddressNr.</param>
    Private Sub AddOrUpdateRCPItem(ByVal datPath As String, ByVal poolFolderName As String, ByVal addressNr As Integer)
        Dim helper = New ExternalAutoCompleteHelper

        helper.AddOrUpdateRCPItem(RARuntime.Instance.RAPlatz.sDatPath, poolFolderName, addressNr)
    End Sub

    ''' <summary> Liefert den Namen des Ordners, der den aktuell ausgewählten Pool enthält. </summary>
    ''' <remarks>Nimmt Default als Standard an.</remarks>
    ''' <returns>Name des Ordners, also nicht voll qualifiziert, oder Leerstring für Default.</returns>
    Private Function GetContextPoolFolderName() As String
        Dim contextPoolPath As String
        Dim normPoolPath, normDefaultPoolPath As String

        'Pool-Pfad aus der Konfiguration abholen
        If Not String.IsNullOrWhiteSpace(AdressDLL_NeuerDatenPath) Then
            ' A configured AdressDLL_NeuerDatenPath takes precedence over the workstation pool
            ' path.
            contextPoolPath = AdressDLL_NeuerDatenPath
        Else
            contextPoolPath = RARuntime.Instance.RAPlatz.sPoolPath
        End If

        normPoolPath = NormalizePath(contextPoolPath)
        normDefaultPoolPath = NormalizePath(RARuntime.Instance.RAPlatz.sDatPath)

        'Immer dann Default als Leerstring verwenden.
        Return If(String.Equals(normPoolPath, normDefaultPoolPath, StringComparison.OrdinalIgnoreCase), String.Empty, New IO.DirectoryInfo(normPoolPath).Name)
    End Function

    ''' <summary> Entfernt Zusätze wie letztes Zeichen backslash und abschließende Blanks. </summary>
    ''' <param name="path">Zu normalisierender Pfad.</param>
    ''' <returns>Normalisierter Pfad, wobei das letzte Zeichen kein backslash ist.</returns>
    Private Function NormalizePath(ByVal path As String) As String
        ' Removes any mix of trailing backslashes and spaces plus leading spaces: " C:\Dat\ "
        ' gives "C:\Dat".
        Return path.TrimEnd("\"c, " "c).TrimStart(" "c)
    End Function

#End Region


    ''' <summary>
    ''' Rsv-Nr. bzw. erste Nummer in einem String ermitteln
    ''' </summary>
    ''' <param name="Rechtschutz"></param>
    ''' <returns></returns>
    Public Overloads Function RSVNummer(ByVal Rechtschutz As String) As Integer
        ' Ermittelt aus dem gesamten Betreff die Rsv-Nr, anderenfalls wird die erste Nummer genommen        
        Dim SuchPosition As Integer
        Dim RsvNr As String
        Dim RsvNr_Nummer As Integer


        ' Any runtime error jumps to PROC_ERR, and the function returns whatever value it holds at
        ' that point, which is 0 unless the address check had already passed.
        On Error GoTo PROC_ERR
        RSVNummer = 0
        ' The first space ends the number; a comma is used only when the text contains no space.
        SuchPosition = InStr(Rechtschutz, Chr(32))
        If SuchPosition = 0 Then
            ' Ein Komma soll auch im Namen vorkommen können
            SuchPosition = InStr(Rechtschutz, Chr(44))
        End If
        If SuchPosition > 0 Then
            ' Val reads only leading digits: "4711 Müller" gives "4711", and text without leading
            ' digits gives "0".
            RsvNr = Val(Mid(Rechtschutz, 1, SuchPosition - 1)).ToString


        Else
            ' Die ersten 6 Stellen werden genommen
            RsvNr = Val(Mid(Rechtschutz, 1, 6)).ToString
        End If

        If RsvNr.Length > 0 Then
            RsvNr_Nummer = Val(RsvNr)
            ' Only a number that exists as an address is returned; anything else leaves 0.
            If ExistiertAdresse(RsvNr_Nummer) Then
                RSVNummer = Val(RsvNr)
            End If
        End If

        Exit Function

PROC_ERR:

    End Function

    ''' <summary>
    ''' Adresse aus den Datendateien holen, Postfach oder Straße+Ort überprüfen
    ''' </summary>
    ''' <param name="sAdressNr">Adresse-Nr als String</param>
    ''' <param name="AdrStruktur">die Adresse wird in übergebene Struktur zurückgegeben</param>
    ''' <param name="sPath">Pfad indem die Datendatei liegt oder leer für Standardpfad verwenden</param>
    ''' <param name="sDatei">Name der Datendatei</param>
    ''' <param name="SonderfunktionAus">True=obige Sonderfunktion Postfach oder Straße(Empfänger nachfragen) für Adresse ausschalten (wird von FindeAdresseAkte verwendet, braucht jeder Clouditem um richtig nach Akten zu suchen)</param>
    ''' <param name="OhneFrageAnPostfach">NEU 09.10.2012: True=Keine Abfrage ob Strasse oder Postfach, wenn Pos.=Ertnommen (früher getrennt true/false) und gleichzeitig der Straßen-Part weggelassen (nur Postfach oder Straße gedruckt)</param>
    ''' <remarks>Der letzter Punkt beschreibt am besten den Unterschied dieser Funktion zu "GetAdresseMitEmpfängerFragenWennNurPostfach".
    ''' Weiter wird ein ev. vorhandenes Postfach aufbereitet + Postfachstring in 
    ''' Deutsch/Französisch/Italienisch umgewandelt.</remarks>
    ''' <history>Last Change: 06.05.11
    ''' 23.10.04:       Parameter OhneFrageAnPostfach umbenannt nach SonderfunktionAus
    ''' 17.01.07:  Da hat jemand erfolgreich 2x im Code optimiert: *Aus* If Len(tblAdresse.Postfach_Ort) > 0 And Len(tblAdresse.Postfach_PLZ) > 0 Then bPostfachOrt = True else geht zu *jetzt* If Len(tblAdresse.Postfach_Ort) > 0 And Len(tblAdresse.Postfach_PLZ) > True then, bPostfachOrt = True, auch bei den StraßenOrt. 
    '''                     Das brauche ich aber zwingend, denn AusAus wird geprüft ob in Adresse wirklich ein Postfach steht, d.h. Nur Postfachort-Plz und nicht Stra+Ort!
    '''                     Ich habe die 2 beiden Codezeilen wieder miteinander getauscht.
    '''     23.06.09 Papierkorb Postversand für Adresse Dialog Postversanddialog - reagiert mit OK aber es entstehen keine Versanddateien, also kein Brief gedruckt.
    '''                 Das Problem war, das die Adresse, welche aus dem Papierkorb wiederhergestellt wurde, kein GÜltiges Postfach und Straße hatte.
    '''                 Straße: Öffentliches Deutsches Recht Rechtsanwälte
    '''                 Postfach: Gesetzliche Krankenkasse - hat zu obigem verhalten geführt
    '''     02.02.11 Auch beim Postfach immer die Postfach Nr. anzeigen und Nur wenn 1.Zeichen = "G" Zeile ohne Inhalt
    '''     06.05.11 Parameter Sql-Nr mit aufnehmen 
    ''' </history>
    Public Sub GetAdresse(ByVal sAdressNr As String, ByRef AdrStruktur As Adresse, Optional ByVal sPath As String = "", Optional ByVal sDatei As String = "", Optional ByVal SonderfunktionAus As Boolean = False, Optional ByVal OhneFrageAnPostfach As Boolean = False)

        ' This overload reports errors in a message box instead of throwing.
        GetAdresse(sAdressNr, AdrStruktur, sPath, sDatei, SonderfunktionAus, OhneFrageAnPostfach, Enums.ExceptionHandling.CatchWithDisplayingErrorMsg)
    End Sub

    ''' <summary>
    ''' Adresse aus den Datendateien holen, Postfach oder Straße+Ort überprüfen
    ''' </summary>
    ''' <param name="sAdressNr">Adresse-Nr als String</param>
    ''' <param name="AdrStruktur">die Adresse wird in übergebene Struktur zurückgegeben</param>
    ''' <param name="sPath">Pfad indem die Datendatei liegt oder leer für Standardpfad verwenden</param>
    ''' <param name="sDatei">Name der Datendatei</param>
    ''' <param name="SonderfunktionAus">True=obige Sonderfunktion Postfach oder Straße(Empfänger nachfragen) für Adresse ausschalten (wird von FindeAdresseAkte verwendet, braucht jeder Clouditem um richtig nach Akten zu suchen)</param>
    ''' <param name="OhneFrageAnPostfach">NEU 09.10.2012: True=Keine Abfrage ob Strasse oder Postfach, wenn Pos.=Ertnommen (früher getrennt true/false) und gleichzeitig der Straßen-Part weggelassen (nur Postfach oder Straße gedruckt)</param>
    ''' <remarks>
    ''' Der letzter Punkt beschreibt am besten den Unterschied dieser Funktion zu "GetAdresseMitEmpfängerFragenWennNurPostfach".
    ''' Weiter wird ein ev. vorhandenes Postfach aufbereitet + Postfachstring in 
    ''' Deutsch/Französisch/Italienisch umgewandelt.</remarks>
    ''' <history>Last Change: 06.05.11
    ''' 23.10.04:       Parameter OhneFrageAnPostfach umbenannt nach SonderfunktionAus
    ''' 17.01.07:  Da hat jemand erfolgreich 2x im Code optimiert: *Aus* If Len(tblAdresse.Postfach_Ort) > 0 And Len(tblAdresse.Postfach_PLZ) > 0 Then bPostfachOrt = True else geht zu *jetzt* If Len(tblAdresse.Postfach_Ort) > 0 And Len(tblAdresse.Postfach_PLZ) > True then, bPostfachOrt = True, auch bei den StraßenOrt. 
    '''                     Das brauche ich aber zwingend, denn AusAus wird geprüft ob in Adresse wirklich ein Postfach steht, d.h. Nur Postfachort-Plz und nicht Stra+Ort!
    '''                     Ich habe die 2 beiden Codezeilen wieder miteinander getauscht.
    '''     23.06.09 Papierkorb Postversand für Adresse Dialog Postversanddialog - reagiert mit OK aber es entstehen keine Versanddateien, also kein Brief gedruckt.
    '''                 Das Problem war, das die Adresse, welche aus dem Papierkorb wiederhergestellt wurde, kein GÜltiges Postfach und Straße hatte.
    '''                 Straße: Öffentliches Deutsches Recht Rechtsanwälte
    '''                 Postfach: Gesetzliche Krankenkasse - hat zu obigem verhalten geführt
    '''     02.02.11 Auch beim Postfach immer die Postfach Nr. anzeigen und Nur wenn 1.Zeichen = "G" Zeile ohne Inhalt
    '''     06.05.11 Parameter Sql-Nr mit aufnehmen 
    '''     02.04.2014  OrtsnetzKennzahl wird wenn gewünscht entfernt, wenn die Adresse als D gilt.
    ''' </history>
    Friend Sub GetAdresse(ByVal sAdressNr As String, ByRef AdrStruktur As Adresse, ByVal sPath As String, ByVal sDatei As String, ByVal SonderfunktionAus As Boolean, ByVal OhneFrageAnPostfach As Boolean, ByVal ExceptionHandling As Enums.ExceptionHandling)
        Dim bMitPostfach As Boolean
        Dim bMitStraße As Boolean
        Dim bKopfmenge As Boolean
        Dim lAdrNr As Integer
        Dim sPostfachOrt As String
        Dim Antwort As Long
        Dim bPostfachErtragen As Boolean
        Dim tblAdresseDoku_OhneFragePostfachErtragen As Adresse
        Dim bTemporäreAdressnummerÜberprüfen As Boolean

        Dim tblAdresse As New Adresse
        ' AdrStruktur is emptied before the Try and assigned only on success, so after an error
        ' shown in a message box the caller holds an empty Adresse.
        AdrStruktur = New Adresse

        Try
            'SQL ist nicht tauglich für temporäre Adressnummern, da z.B. beim Aufbau der Temp. Adr. die angelegten Adressen bereits in Sql sind (8018355 gibt es dann, 8018354 -50 z.B) 
            ' Also Abfrage hinzugefügt

            bTemporäreAdressnummerÜberprüfen = False

            'Merken, ob eine temporäre Adresse aufgebaut, oder eine spezielle Geschäftsstelle gesucht wird. Wenn ja, dann nicht in SQL nachschauen!!!
            If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.konvAdresssenvertrag) And mbLesenSQLAdressenAbschalten = False Then
                gbTemporäreAdr = False
                If Len(sAdressNr) > 1 Then
                    ' A number longer than one character ending in "Z" (either case) is read from
                    ' the data files, not from SQL. gbTemporäreAdr is reset only when the outer
                    ' condition holds; otherwise it keeps its previous value.
                    If Right(UCase(sAdressNr), 1) = "Z" Then
                        bTemporäreAdressnummerÜberprüfen = True
                        gbTemporäreAdr = bTemporäreAdressnummerÜberprüfen
                    End If
                End If
            End If

            bPostfachErtragen = False
            ' Neither flag set: the dialog may be shown. OhneFrageAnPostfach alone: no dialog.
            ' SonderfunktionAus wins over OhneFrageAnPostfach and only fills in the PO box when no
            ' street exists.
            If Not SonderfunktionAus And Not OhneFrageAnPostfach Then
                ' Adresse holen
                If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.konvAdresssenvertrag) And mbLesenSQLAdressenAbschalten = False And bTemporäreAdressnummerÜberprüfen = False Then

                    Dim addressSqlAccessor As MSSQLAdressen = MSSQLAddressAccess
                    addressSqlAccessor.GetrennteAusgabedesNamens = mbAkaAdelUndNachnameVor ' vorher glLight.eRaAusgabeAktNameAdName = NameNachname
                    addressSqlAccessor.bNurRufnameAusgeben = Not (mbKeineAustausch)

                    ' The fifth argument True matches the True given to GetAdresse_Alt below; the
                    ' OhneFrageAnPostfach branch passes False to both.
                    tblAdresse = addressSqlAccessor.GetAdresseMSSQL(sAdressNr, ExceptionHandling, sPath, sDatei, True, True)
                    ' Refreshed after every SQL read; the file path leaves the previous value.
                    msAdresszeile1Merker = addressSqlAccessor.sAdresszeile1Merker
                Else
                    'Adresse normal holen, also Antwort mit berücksichtigt.
                    GetAdresse_Alt(sAdressNr, tblAdresse, sPath, sDatei, True, ExceptionHandling)
                End If

                With tblAdresse
                    ' Prüfen ob Adresse Postfach hat 
                    If Len(.Postfach_Ort) > 0 And Len(.Postfach_PLZ) > 0 Then
                        bMitPostfach = True
                    Else
                        bMitPostfach = False
                    End If

                    If Len(.Stra) > 0 And Len(.Ort) > 0 Then
                        bMitStraße = True
                    Else
                        bMitStraße = False
                    End If

                    ' Kopfmenge testen
                    If InStr(RARuntime.Instance.RADat(173), "K") > 0 Then
                        bKopfmenge = True
                    Else
                        bKopfmenge = False
                    End If

                    ' Val gives 0 for a non-numeric Nr, which falls into the "up to 89000" part of
                    ' the test below.
                    lAdrNr = Val(.Nr)
                    ' Abfrage ob Straße oder Postfach:
                    ' RegDat(InfoRegister_allgemein (606) & "R", MitMitteilungen (28))
                    ' sowie
                    ' RArstru.Stufe(145) = “P” And AdrNr > 89000 And AdrNr < 100000 Or AdrNr >= 200000
                    If bMitPostfach And bMitStraße Then
                        ' Ask the recipient when RADat(606) contains "R" and one of these holds:
                        ' Kopfmenge is set and the number is up to 89000, or the number is 200000
                        ' or more, or RADat(145) has no "P" and the number lies in 89001..99999.
                        ' Without "R" in RADat(606), ask whenever Kopfmenge is set. And binds
                        ' tighter than Or, so the "P" test and the range form one term. Example:
                        ' "R" set, no Kopfmenge, number 95000 and RADat(145) without "P" shows the
                        ' dialog; with "P" the ElseIf below replaces the street without asking.
                        If (InStr(RARuntime.Instance.RADat(606), "R") > 0 And ((bKopfmenge And lAdrNr < 89001) Or (lAdrNr >= 200000) Or (InStr(RARuntime.Instance.RADat(145), "P") = 0) And (lAdrNr > 89000 And lAdrNr < 100000))) _
                            Or (InStr(RARuntime.Instance.RADat(606), "R") = 0 And bKopfmenge) _
                            Then
                            ' Empfänger fragen

                            Dim frm As New frmStraßeOderPostfach With {.Adreßübergabe = tblAdresse}
                            frm.ShowDialog()

                            ' Struktur übernehmen
                            Antwort = frm.AuswahlRückgabe

                            ' Answer 1 writes the PO box into Stra and Ort; any other answer keeps
                            ' the street.
                            If Antwort = 1 Then

                                If Len(.Postfach_PLZ) > 0 And Len(.Postfach_Ort) > 0 Then
                                    ' "GB123 London" in "Postfach GB123" umsetzen

                                    ' Postfach ausgeben immer
                                    ' Ist immer bei Organisationen der Fall (auch bei Briefversandprogrammen)
                                    If Asc(UCase(.Postfach_Nr) & Chr(0)) <> 71 Then
                                        ' Bei Kostenstelle darf Postfach nicht angezeigt werden (435 statt GB435)
                                        .Stra = "Postfach " & .Postfach_Nr
                                        bPostfachErtragen = True
                                    Else
                                        .Stra = Nothing
                                    End If

                                    ' Example: Postfach_PLZ "80331", Postfach_Ort "München" and
                                    ' Alkz "D" give Ort "D-80331 München".
                                    sPostfachOrt = .Postfach_PLZ & " " & .Postfach_Ort

                                    ' Alkz vorhanden, dann der Ort um die Alkz erweitert 
                                    If Len(.Alkz) > 0 Then
                                        sPostfachOrt = .Alkz & "-" & sPostfachOrt
                                    End If

                                    ' On this path only Ort is replaced; OrtNam and PLZ keep the
                                    ' values that were read.
                                    .Ort = sPostfachOrt

                                End If

                                ' mlPostfachOderStraße is set only on this dialog path; the other
                                ' paths keep its previous value.
                                mlPostfachOderStraße = 1
                            Else
                                mlPostfachOderStraße = 0
                            End If
                        ElseIf InStr(RARuntime.Instance.RADat(145), "P") > 0 Then
                            ' Straße wegen Postfach ersetzen (wenn vorhanden)
                            ' 15.10.08 ergänzt: "G" für Geschäftsstelle soll nicht ausgegeben werden
                            If Mid(.Postfach_Nr, 1, 1) = "G" Then
                                .Stra = ""
                            Else
                                .Stra = "Postfach"
                                bPostfachErtragen = True

                                ' Postfach ausgeben immer
                                ' Ist immer bei Organisationen der Fall (auch bei Briefversandprogrammen)
                                If Len(.Postfach_Nr) > 0 Then
                                    .Stra = .Stra & " " & .Postfach_Nr
                                End If
                            End If

                            sPostfachOrt = .Postfach_PLZ & " " & .Postfach_Ort

                            ' Alkz vorhanden, dann der Ort um die Alkz erweitert 
                            If Len(.Alkz) > 0 Then
                                sPostfachOrt = .Alkz & "-" & sPostfachOrt
                            End If

                            .Ort = sPostfachOrt

                        End If
                    ElseIf bMitPostfach And Not bMitStraße And Not mbKeineAustausch Then
                        ' Nur Postfach vorhanden -> nimm Postfach, wenn nicht temporere Adresse benötigt wird.
                        ' 03.01.05 Ergänzung: Kopfmenge testen, in Deutsch oder Fremdsprache (InStr(RADat(36), "9") = 0

                        ' 04.05.11 Auch beim Postfach immer die Postfach Nr. anzeigen und Nur wenn 1.Zeichen = "G" Zeile ohne Inhalt
                        If Len(.Postfach_Nr) > 0 Then
                            ' Len > 0 was checked just above, so Asc never receives an empty
                            ' string here.
                            If Asc(UCase(.Postfach_Nr)) <> 71 Then
                                ' Bei Kostenstelle darf Postfach nicht angezeigt werden (435 statt GB435)
                                .Stra = "Postfach " & .Postfach_Nr
                                bPostfachErtragen = True
                            Else
                                .Stra = String.Empty
                            End If
                        Else
                            .Stra = "Postfach " & .Postfach_Nr
                            bPostfachErtragen = True
                        End If

                        sPostfachOrt = .Postfach_PLZ & " " & .Postfach_Ort

                        ' Alkz vorhanden, dann der Ort um die Alkz erweitert 
                        If Len(.Alkz) > 0 Then
                            sPostfachOrt = .Alkz & "-" & sPostfachOrt
                        End If

                        .Ort = sPostfachOrt

                        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.konvAdresssenvertrag) Then
                            ' 03.02.09 Immer zusätzlich ex. Felder Postfach_Ort und Postfach_PLZ der tblAdresse oder RA_Fremdadressen auch in Ortnam und PLZ übertragen
                            ' Wichtig: Manche Programme steigen auf die Felder mit dem Kennzeichen Postfach_ aufgrund von Verschlüsselung nicht zu, daher immer
                            tblAdresse.OrtNam = tblAdresse.Postfach_Ort
                            tblAdresse.PLZ = tblAdresse.Postfach_PLZ
                        End If

                    End If
                End With
            ElseIf Not SonderfunktionAus And OhneFrageAnPostfach Then
                ' Adresse holen
                If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.konvAdresssenvertrag) And mbLesenSQLAdressenAbschalten = False And bTemporäreAdressnummerÜberprüfen = False Then
                    ' When Err.Number is not 0, nothing is read and tblAdresse stays the empty
                    ' Adresse created above.
                    If Err.Number = 0 Then

                        Dim addressSqlAccessor As MSSQLAdressen = MSSQLAddressAccess
                        addressSqlAccessor.GetrennteAusgabedesNamens = mbAkaAdelUndNachnameVor ' glLight.eRaAusgabeAktNameAdName = NameNachname
                        addressSqlAccessor.bNurRufnameAusgeben = Not (mbKeineAustausch)

                        tblAdresse = addressSqlAccessor.GetAdresseMSSQL(sAdressNr, ExceptionHandling, sPath, sDatei, False, True)
                        msAdresszeile1Merker = addressSqlAccessor.sAdresszeile1Merker
                    End If
                Else
                    'Adresse normal holen.
                    GetAdresse_Alt(sAdressNr, tblAdresse, sPath, sDatei, False, ExceptionHandling)
                End If

                'Rufnamen austauschen nur wenn 'Aufnahme als Rufname' gewollt ist
                If Not mbKeineAustausch Then
                    tblAdresseDoku_OhneFragePostfachErtragen = tblAdresse

                    With tblAdresseDoku_OhneFragePostfachErtragen

                        ' Prüfen ob Adresse Postfach hat 
                        If Len(.Postfach_Ort) > 0 And Len(.Postfach_PLZ) > 0 Then
                            bMitPostfach = True
                        Else
                            bMitPostfach = False
                        End If

                        If Len(.Stra) > 0 And Len(.Ort) > 0 Then
                            bMitStraße = True
                        Else
                            bMitStraße = False
                        End If

                        lAdrNr = Val(.Nr)
                        If bMitPostfach And bMitStraße Then
                            ' Here only numbers 89001..99999 with "R" in RADat(606) take the PO
                            ' box, and only if RADat(145) has "P". A "G" number always empties the
                            ' street; otherwise Stra and Ort change only if RADat(173) also
                            ' contains "K".
                            If (InStr(RARuntime.Instance.RADat(606), "R") > 0) And lAdrNr > 89000 And lAdrNr < 100000 Then
                                ' Straße wegen Postfach ersetzen (wenn vorhanden)
                                If InStr(RARuntime.Instance.RADat(145), "P") > 0 Then
                                    If Mid(.Postfach_Nr, 1, 1) = "G" Then
                                        .Stra = ""
                                    ElseIf InStr(RARuntime.Instance.RADat(173), "K") > 0 Then
                                        .Stra = "Postfach"
                                        bPostfachErtragen = True
                                        If Len(.Postfach_Nr) > 0 Then
                                            .Stra = .Stra & " " & .Postfach_Nr
                                        End If
                                    End If

                                    If InStr(RARuntime.Instance.RADat(173), "K") > 0 Then
                                        sPostfachOrt = .Postfach_PLZ & " " & .Postfach_Ort

                                        ' Alkz vorhanden, dann der Ort um die Alkz erweitert 
                                        If Len(.Alkz) > 0 Then
                                            sPostfachOrt = .Alkz & "-" & sPostfachOrt
                                        End If

                                        .Ort = sPostfachOrt
                                    End If
                                End If

                            Else
                                ' Outside that range the PO box replaces the street only with "K"
                                ' in RADat(173). No dialog is ever shown on this path.
                                If InStr(RARuntime.Instance.RADat(173), "K") > 0 Then
                                    ' Postfach ausgeben immer
                                    ' Ist immer bei Organisationen der Fall (auch bei Briefversandprogrammen)
                                    If Len(.Postfach_Nr) > 0 Then
                                        If Asc(UCase(.Postfach_Nr)) <> 71 Then
                                            .Stra = "Postfach " & .Postfach_Nr
                                            bPostfachErtragen = True
                                        Else
                                            .Stra = String.Empty
                                        End If
                                    Else
                                        .Stra = "Postfach " & .Postfach_Nr
                                        bPostfachErtragen = True
                                    End If

                                    sPostfachOrt = .Postfach_PLZ & " " & .Postfach_Ort

                                    ' Alkz vorhanden, dann der Ort um die Alkz erweitert 
                                    If Len(.Alkz) > 0 Then
                                        sPostfachOrt = .Alkz & "-" & sPostfachOrt
                                    End If

                                    .Ort = sPostfachOrt
                                End If
                            End If
                        End If
                    End With
                End If
            ElseIf SonderfunktionAus Then
                ' Adresse holen
                If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.konvAdresssenvertrag) And mbLesenSQLAdressenAbschalten = False And bTemporäreAdressnummerÜberprüfen = False Then

                    Dim addressSqlAccessor As MSSQLAdressen = MSSQLAddressAccess
                    addressSqlAccessor.GetrennteAusgabedesNamens = mbAkaAdelUndNachnameVor ' glLight.eRaAusgabeAktNameAdName = NameNachname
                    addressSqlAccessor.bNurRufnameAusgeben = Not (mbKeineAustausch)

                    tblAdresse = addressSqlAccessor.GetAdresseMSSQL(sAdressNr, ExceptionHandling, sPath, sDatei, True, True)
                    msAdresszeile1Merker = addressSqlAccessor.sAdresszeile1Merker
                Else
                    'Adresse normal holen, Antwort wird als true angenommen da es nur Doku anzeigen muss.
                    GetAdresse_Alt(sAdressNr, tblAdresse, sPath, sDatei, True, ExceptionHandling)
                End If

                'Rufnamen austauschen nur wenn 'Aufnahme als Rufname' gewollt ist
                '27.01.22 MDE#15013 : tblAdresseDoku_OhneFragePostfachErtragen = tblAdresse in If verschoben, da außerhalb gibt es immer wieder einen Fehler, dass tblAdresseDoku_OhneFragePostfachErtragen im No-PIA-Build nicht gesetzt werden kann.
                If Not mbKeineAustausch Then

                    With tblAdresse
                        tblAdresseDoku_OhneFragePostfachErtragen = tblAdresse
                        ' Prüfen ob Adresse Postfach hat 
                        bMitPostfach = tblAdresse.Postfach_Ort.Trim().Length > 0 And tblAdresse.Postfach_PLZ.Trim().Length > 0
                        bMitStraße = tblAdresse.Stra.Trim().Length > 0 And tblAdresse.Ort.Trim().Length > 0

                        ' Straße wegen Postfach ersetzen, wenn nur Postfach vorhanden
                        If bMitPostfach And Not bMitStraße Then
                            ' This branch has no "G" exception: the label is always "Postfach "
                            ' plus the number, even an empty one.
                            .Stra = ("Postfach " & .Postfach_Nr)
                            bPostfachErtragen = True

                            sPostfachOrt = .Postfach_PLZ & " " & .Postfach_Ort

                            ' Alkz vorhanden, dann der Ort um die Alkz erweitert 
                            If .Alkz.Length > 0 Then sPostfachOrt = .Alkz & "-" & sPostfachOrt

                            .Ort = sPostfachOrt

                            If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.konvAdresssenvertrag) Then
                                ' 03.02.09 Immer zusätzlich ex. Felder Postfach_Ort und Postfach_PLZ der tblAdresse oder RA_Fremdadressen auch in Ortnam und PLZ übertragen
                                ' Wichtig: Manche Programme steigen auf die Felder mit dem Kennzeichen Postfach_ aufgrund von Verschlüsselung nicht zu, daher immer
                                .OrtNam = .Postfach_Ort
                                .PLZ = .Postfach_PLZ
                            End If
                        End If
                    End With
                End If
            End If

            ' bPostfachErtragen is True only where Stra was set to start with "Postfach", so the
            ' cut at the ninth character never hits ordinary street text.
            If InStr(RARuntime.Instance.RADat(283), "V5.09") > 0 And bPostfachErtragen Then
                Select Case tblAdresse.Alkz
                    Case "F"
                        ' Mid(..., 9) keeps everything after the eight letters of "Postfach", so
                        ' "Postfach 123" with Alkz "F" becomes "case postale 123". Other Alkz
                        ' values keep the German label.
                        tblAdresse.Stra = "case postale" & Mid(tblAdresse.Stra, 9)
                    Case "GB"
                        tblAdresse.Stra = "post-office box" & Mid(tblAdresse.Stra, 9)
                    Case "I"
                        tblAdresse.Stra = "casella postale" & Mid(tblAdresse.Stra, 9)
                    Case "NL"
                        tblAdresse.Stra = "Postbus" & Mid(tblAdresse.Stra, 9)
                End Select
            End If

            'Ortsnetzkennzahl entfernen, wenn die Einstellung es vorsieht und diese nicht benötigt wird (siehe Projektkommando 5280)

            If _OrtsnetzKennzahlEntfernen AndAlso Not String.IsNullOrEmpty(tblAdresse.Tel) Then
                If String.IsNullOrEmpty(tblAdresse.Alkz) OrElse tblAdresse.Alkz = "D" Then
                    If _OrtsnetzKennzahlen.Contains(tblAdresse.Tel) Then tblAdresse.Tel = String.Empty
                End If
            End If

            ' Ergebnis übergeben
            AdrStruktur = tblAdresse
            ' Reset only after a successful read; a caught error leaves it unchanged.
            bAdressstrukturInternBestückt = False


        Catch ex As Exception
            LogDatei(ex.ToString, LogDateien.Stammdaten, AktionLog.Kopieren, StatusLog.Fehler, Nothing)
            ' The error is always logged first. ThrowException and any other value rethrow.
            ' CatchWithDisplayingErrorMsg shows the message and returns with AdrStruktur empty.
            Select Case ExceptionHandling
                Case Enums.ExceptionHandling.ThrowException
                    Throw
                Case Enums.ExceptionHandling.CatchWithDisplayingErrorMsg
                    MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Function getadresse")
                Case Else
                    Throw
            End Select
        End Try
    End Sub

    ''' <summary>
    ''' Setzt das Lese Objekt um, das sicherstellt das erwirkte Objekt gleichen Pfades haben.
    ''' </summary>
    ''' <param name="addressSqlAccessor">Veranlasst die SQL Datenbank.</param>
    Private Sub EnsureSameAlternatePoolPath(ByVal addressSqlAccessor As MSSQLAdressen)

        If addressSqlAccessor Is Nothing Then Return

        ' If neither path is set, there is nothing to align.
        If String.IsNullOrEmpty(addressSqlAccessor.sAlternativerDatenpool) _
        AndAlso String.IsNullOrEmpty(AdressDLL_NeuerDatenPath) Then Return

        'Hintergrund: Wird ein Massen-Adress-Lese-Objekt mehrfach in unterschiedlichen Pools genutzt, kann es passieren, dst eine Adresse
        '             gelesen werden muss, welche darauf aus älterem Pool-Kontext stammt. Und gleichzeitig im Versand wieder im aktuellen
        '             Pool-Kontext.
        If Not String.Equals(addressSqlAccessor.sAlternativerDatenpool?.TrimEnd("\"c), AdressDLL_NeuerDatenPath?.TrimEnd("\"c), StringComparison.OrdinalIgnoreCase) Then
            addressSqlAccessor.AlternativerDatenpool(AdressDLL_NeuerDatenPath)
        End If
    End Sub

    Public Function GetAdressen(ByVal adressTyp As AdressTyp) As IList(Of Adresse)
        ' The reader is created on the first call and reused afterwards.
        Return _adressenMassenLeser.Value.GetAdressen(adressTyp)
    End Function

    ''' <summary>
    ''' Function Adresse_SonderanpassungWennPostfach, eigene Funktion für Adresse aufbereiten
    ''' </summary>
    ''' <param name="Adreß">Adreß</param>
    ''' <param name="mbKeineAustausch"></param>
    ''' <returns>True wenn "Postfach" vom Benutzer ausgewählt wurde. False falls "Straße" oder gar kein Eintrag in der TextBox bereit steht.</returns>
    ''' <remarks>Wird bei Openroll auftauchende Probleme in Open oder Entwurf als Methode implementiert da es ansonsten in vier Klassen Dopplung entstehen würde.</remarks>
    ''' <history>16.01.10 Nachteil der Funktion (Als Function) Keine Möglichkeit die veränderte Adresse aufgrund von Übergabewerten zu suchen (zu finden), viel besser als Funktion.
    ''' 19.06.2018 Anpassungen bezüglich Utf8
    ''' </history>
    Public Shared Function AdresseSonderanpassungWennPostfach(ByVal Adreß As Adresse, mbKeineAustausch As Boolean) As Boolean
        Dim bMitPostfach, bMitStraße, bKopfmenge, bPostfachErtragen As Boolean
        Dim lAdrNr As Integer
        Dim sPostfachOrt As String

        bMitPostfach = False
        bMitStraße = False
        bPostfachErtragen = False

        With Adreß
            'Explizite Prüfung ob nicht nur da ist, sondern auch mit Inhalt gefüllt.
            If Len(.Postfach_Ort) > 0 And Len(.Postfach_PLZ) > 0 Then
                bMitPostfach = True
            Else
                bMitPostfach = False
            End If

            If Len(.Stra) > 0 And Len(.Ort) > 0 Then
                bMitStraße = True
            Else
                bMitStraße = False
            End If

            ' Kopfmenge testen
            If InStr(RARuntime.Instance.RADat(173), "K") > 0 Then
                bKopfmenge = True
            Else
                bKopfmenge = False
            End If

            lAdrNr = Val(.Nr)
            ' Abfrage ob Straße oder Postfach:
            ' RegDat(InfoRegister_allgemein (606) & "R", MitMitteilungen (28))
            ' sowie
            ' RArstru.Stufe(145) = “P” And AdrNr > 89000 And AdrNr < 100000 Or AdrNr >= 200000
            If bMitPostfach And bMitStraße Then
                ' This is the negation of the dialog condition in GetAdresse. Where GetAdresse
                ' would ask, this function leaves street and Ort untouched, and it never shows a
                ' dialog itself.
                If Not ((InStr(RARuntime.Instance.RADat(606), "R") > 0 And ((bKopfmenge And lAdrNr < 89001) Or (lAdrNr >= 200000) Or (InStr(RARuntime.Instance.RADat(145), "P") = 0) And (lAdrNr > 89000 And lAdrNr < 100000))) _
                Or (InStr(RARuntime.Instance.RADat(606), "R") = 0 And bKopfmenge)) _
                Then
                    If InStr(RARuntime.Instance.RADat(145), "P") > 0 Then
                        ' Straße wegen Postfach ersetzen (wenn vorhanden)
                        ' 15.10.08 ergänzt: "G" für Geschäftsstelle soll nicht ausgegeben werden
                        If Mid(.Postfach_Nr, 1, 1) = "G" Then
                            .Stra = ""
                        Else
                            .Stra = "Postfach"
                            bPostfachErtragen = True

                            ' Postfach ausgeben immer
                            ' Ist immer bei Organisationen der Fall (auch bei Briefversandprogrammen)
                            If Len(.Postfach_Nr) > 0 Then
                                .Stra = .Stra & " " & .Postfach_Nr
                            End If
                        End If

                        sPostfachOrt = .Postfach_PLZ & " " & .Postfach_Ort

                        ' Alkz vorhanden, dann der Ort um die Alkz erweitert 
                        If Len(.Alkz) > 0 Then
                            sPostfachOrt = .Alkz & "-" & sPostfachOrt
                        End If

                        .Ort = sPostfachOrt
                    End If
                End If
            ElseIf bMitPostfach And Not bMitStraße And Not mbKeineAustausch Then
                ' 03.01.05 Ergänzung: Kopfmenge testen, in Deutsch oder Fremdsprache (InStr(RADat(36), "9") = 0

                ' 04.05.11 Auch beim Postfach immer die Postfach Nr. anzeigen und Nur wenn 1.Zeichen = "G" Zeile ohne Inhalt
                If Len(.Postfach_Nr) > 0 Then
                    If Asc(UCase(.Postfach_Nr)) <> 71 Then
                        ' Bei Kostenstelle darf Postfach nicht angezeigt werden (435 statt GB435)
                        .Stra = "Postfach " & .Postfach_Nr
                        bPostfachErtragen = True
                    Else
                        .Stra = String.Empty
                    End If
                Else
                    .Stra = "Postfach " & .Postfach_Nr
                    bPostfachErtragen = True
                End If

                sPostfachOrt = .Postfach_PLZ & " " & .Postfach_Ort

                ' Alkz vorhanden, dann der Ort um die Alkz erweitert 
                If Len(.Alkz) > 0 Then
                    sPostfachOrt = .Alkz & "-" & sPostfachOrt
                End If

                .Ort = sPostfachOrt

                If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.konvAdresssenvertrag) Then
                    ' 03.02.09 Immer zusätzlich ex. Felder Postfach_Ort und Postfach_PLZ der tblAdresse oder RA_Fremdadressen auch in Ortnam und PLZ übertragen
                    ' Wichtig: Manche Programme steigen auf die Felder mit dem Kennzeichen Postfach_ aufgrund von Verschlüsselung nicht zu, daher immer
                    .OrtNam = .Postfach_Ort
                    .PLZ = .Postfach_PLZ
                End If
            End If
        End With
        ' True only when a "Postfach" street line was written; "G" numbers and unchanged addresses
        ' give False.
        Return bPostfachErtragen
    End Function

    ''' <summary>Ermittelt zu einer Adresse mit Postfach die Postfachstruktur Postfach, Postfach-OrtPlz, Ort.</summary>
    ''' <param name="ADR">Übergabeparameter gefüllt mit Adressdaten.</param>
    ''' <remarks>Wird benötigt bei der Übergabe von Adressen aus z.B. SECCS</remarks>
    Public Sub PostfachadresseHolen(ByRef ADR As Adresse)
        Dim lPosPostfach, lPosKomma, lPosSemikolon As Integer
        Dim sTemp As String = String.Empty

        ' Errors are swallowed; fields already assigned before the error keep their new values.
        Try
            With ADR
                ' Bem is parsed only when all three PO box fields are empty, so existing PO box
                ' data is never overwritten. The search runs on lowercase text and tries
                ' "postschließfach" before "postfach" and "psf". Bem must also contain a comma,
                ' otherwise nothing changes.
                If Not (Len(.Postfach_Nr) > 0 Or Len(.Postfach_Ort) > 0 Or Len(.Postfach_PLZ) > 0) Then
                    lPosPostfach = InStr(LCase(.Bem), "postschließfach")
                    If lPosPostfach = 0 Then
                        lPosPostfach = InStr(LCase(.Bem), "postfach")
                    End If
                    If lPosPostfach = 0 Then
                        lPosPostfach = InStr(LCase(.Bem), "psf")
                    End If

                    lPosKomma = InStr(.Bem, ",")
                    If lPosPostfach > 0 And lPosKomma > 0 Then
                        ' From here lPosPostfach points at the first space after the keyword, and
                        ' the number is the text between that space and the first comma in Bem.
                        lPosPostfach = InStr(lPosPostfach, .Bem, " ")

                        ' Example: Bem "Postfach 1234, 80331 München; Tel ab 9" gives Postfach_Nr
                        ' "1234", Postfach_PLZ "80331", Postfach_Ort "München", and Bem becomes
                        ' "Tel ab 9".
                        .Postfach_Nr = Mid(.Bem, lPosPostfach + 1, lPosKomma - lPosPostfach - 1).Trim
                        ' Val reads only the leading digits after the comma, and Format pads them
                        ' to five places, so " 1067 Dresden" gives "01067".
                        .Postfach_PLZ = Format(Val(Mid(.Bem, lPosKomma + 1).Trim), "00000")
                        sTemp = Trim(Mid(.Bem, lPosKomma + 1))

                        lPosSemikolon = InStr(sTemp, ";")
                        'Wenn es noch dahinter geht, das Postfach Ort noch bis zum Semikolon suchen, sonst bis ans Feldende
                        If lPosSemikolon > 0 Then
                            ' Len(.Postfach_PLZ) is 5 after the Format above, so the place name
                            ' starts at the sixth character of sTemp and runs to the semicolon.
                            .Postfach_Ort = Trim(Mid(sTemp, Len(.Postfach_PLZ) + 1, lPosSemikolon - Len(.Postfach_PLZ) - 1))
                            sTemp = Mid(sTemp, lPosSemikolon + 1).Trim
                        Else
                            .Postfach_Ort = Mid(sTemp, Len(.Postfach_PLZ) + 1).Trim
                            sTemp = String.Empty
                        End If

                        ' The keyword is searched again because lPosPostfach now points at the
                        ' space; this finds where the PO box text starts in Bem.
                        lPosPostfach = InStr(LCase(.Bem), "postschließfach")
                        If lPosPostfach = 0 Then
                            lPosPostfach = InStr(LCase(.Bem), "postfach")
                        End If
                        If lPosPostfach = 0 Then
                            lPosPostfach = InStr(LCase(.Bem), "psf")
                        End If

                        If lPosPostfach > 0 Then
                            ' Keeps the text before the keyword and appends what followed the
                            ' semicolon; the PO box part itself is dropped from Bem.
                            .Bem = Mid(.Bem, 1, lPosPostfach - 1)
                            If Len(ADR.Bem) > 0 Then
                                .Bem = .Bem + "; " + sTemp
                            Else
                                .Bem = sTemp
                            End If
                        End If
                    End If
                End If
            End With

        Catch ex As Exception

        End Try
    End Sub
End Class
