' Holds one address from the galvolin.stm address store as flat public string fields, plus a
' 1-based list of its contact persons, so callers can read them without touching the store
' objects. Assigning AdressID drives everything: _AdressID either fills the fields from a
' tab-separated record or looks the number up through AdressenClass.GetAdresse, and an empty value
' clears them. The contact list is only loaded if UseAnsprechpartner is already true when AdressID
' is assigned, so that flag must be set first. The indexed AP properties, APEchterIndex and
' GetAPeigenerIndex all read the array filled there, with xAnzahlAnsprechpartner as the upper
' bound.
Imports galvolin.stm

Friend Class yADRESSE

    ''' <summary>
    ''' One prepared contact person; sAnredeName is the display text without department,
    ''' sAuswahlAnzeige the same text with " (department)" appended, and lIndex the contact number
    ''' from the store.
    ''' </summary>
    Public Structure AnsprechpartnerData
        Public sAnredeName As String
        Public sBriefanrede As String
        Public sEmail As String
        Public sFax As String
        Public sAuswahlAnzeige As String
        Public lIndex As Integer
        Public sAbteilung As String
    End Structure


    ''' <summary>
    ''' Written only by _AdressID, so reading AdressID returns the number actually loaded
    ''' (objAdre.Nr in the lookup branch), not necessarily the raw string that was assigned.
    ''' </summary>
    Private xAdressID As String
    Public AdressZeile1 As String
    Public AuslandsKennzeichen As String
    Public AnredeSchlüssel As String
    Public Bemerkung As String
    Public Beruf As String
    Public Bankleitzahl As String
    Public BankName As String
    Public BankOrt As String
    Public BankIBAN As String
    Public BankBIC As String
    Public BankInhaber As String
    Public AnredeCode As String
    Public Fax As String
    Public GeburtsDatum As String
    Public GeburtsName As String
    Public GeburtsOrt As String
    Public Staatsangeh As String
    Public HRNummer As String
    Public Registergericht As String
    Public HomePage As String
    Public IndivAnrede As String
    Public Konto As String
    Public Mail As String
    Public NachVorName As String
    Public Name As String
    Public Notiz As String
    Public Nummer As String
    Public Ort As String
    Public OrtName As String
    Public PLZ As String
    Public PostfachNummer As String
    Public PostfachOrt As String
    Public PostfachPLZ As String
    Public RechtsschutzAdresse As String
    Public Selection As String 'Textverarbeitung
    Public Selection2 As String 'Rechtsgrund
    Public Selection3 As String  'Aktenzeichen 2
    Public Straße As String
    Public Telefon1 As String
    Public Telefon2 As String
    Public Vertreter As String
    Public Vorname As String
    Public VorNachName As String
    Public AdressZusatz As String
    Public Bestimmungsland As String
    Public Mobil As String
    Public AkademischerTitel As String

    ''' <summary>
    ''' Read by _AdressID at load time; changing it afterwards does not load or drop contacts until
    ''' AdressID is assigned again.
    ''' </summary>
    Private xUseAnsprechpartner As Boolean

    'Ansprechpartner-relevant
    Private xAnzahlAnsprechpartner As Integer
    ''' <summary>
    ''' Sized to count + 1 by ReDim, so slot 0 stays unused and valid entries run from 1 to
    ''' xAnzahlAnsprechpartner.
    ''' </summary>
    Private xarrAnsprechp() As AnsprechpartnerData
    ''' <summary>
    ''' Stays 0 until a valid selection is made, because the setter refuses anything outside
    ''' 1..count.
    ''' </summary>
    Private xAnsprechpIndex As Integer
    Public Property UseAnsprechpartner() As Boolean
        Get
            Return xUseAnsprechpartner
        End Get
        Set(value As Boolean)
            xUseAnsprechpartner = value
        End Set
    End Property
    ''' <summary>
    ''' Assigning this property triggers the whole load in _AdressID; the getter just returns the
    ''' stored number.
    ''' </summary>
    Public Property AdressID() As String
        Get
            Return xAdressID
        End Get
        Set(Value As String)
            _AdressID(Value)
        End Set
    End Property
    Public Property APIndexAusgewaehlt() As Integer
        Get
            Return xAnsprechpIndex
        End Get
        Set(value As Integer)
            ' Out-of-range values are ignored silently, so the previous selection is kept; e.g.
            ' with 3 contacts, setting 4 or 0 leaves the index unchanged.
            If value > 0 And value <= xAnzahlAnsprechpartner Then
                xAnsprechpIndex = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Default property, so an instance can be indexed directly (obj(2)) to get the dropdown text
    ''' of contact 2; indexes outside 1..count yield an empty string.
    ''' </summary>
    Default Public ReadOnly Property APAnzeige(ByVal vlIndex As Integer) As String
        Get
            Dim sReturn As String = String.Empty
            Try

                ' The bound check together with the empty Catch means any failure also ends in
                ' String.Empty rather than an exception.
                If vlIndex > 0 And vlIndex <= xAnzahlAnsprechpartner Then
                    sReturn = xarrAnsprechp(vlIndex).sAuswahlAnzeige
                End If
            Catch
            End Try
            Return sReturn
        End Get
    End Property
    ''' <summary>
    ''' Returns the contact text without the department suffix, unlike APAnzeige.
    ''' </summary>
    Public ReadOnly Property Ansprechpartner(ByVal vlIndex As Integer) As String
        Get
            Dim sReturn As String = String.Empty
            Try
                If vlIndex > 0 And vlIndex <= xAnzahlAnsprechpartner Then

                    sReturn = xarrAnsprechp(vlIndex).sAnredeName
                End If
            Catch
            End Try
            Return sReturn
        End Get
    End Property
    Public ReadOnly Property APBriefanrede(ByVal vlIndex As Integer) As String
        Get
            Dim sReturn As String = String.Empty
            Try

                If vlIndex > 0 And vlIndex <= xAnzahlAnsprechpartner Then
                    sReturn = xarrAnsprechp(vlIndex).sBriefanrede
                End If
            Catch
            End Try
            Return sReturn
        End Get
    End Property
    Public ReadOnly Property APEmail(ByVal vlIndex As Integer) As String
        Get
            Dim sReturn As String = String.Empty
            Try

                If vlIndex > 0 And vlIndex <= xAnzahlAnsprechpartner Then
                    sReturn = xarrAnsprechp(vlIndex).sEmail
                End If
            Catch
            End Try
            Return sReturn
        End Get
    End Property
    Public ReadOnly Property APFax(ByVal vlIndex As Integer) As String
        Get
            Dim sReturn As String = String.Empty
            Try

                If vlIndex > 0 And vlIndex <= xAnzahlAnsprechpartner Then
                    sReturn = xarrAnsprechp(vlIndex).sFax
                End If
            Catch
            End Try
            Return sReturn
        End Get
    End Property
    Public ReadOnly Property APAbteilung(ByVal vlIndex As Integer) As String
        Get
            Dim sReturn As String = String.Empty
            Try

                If vlIndex > 0 And vlIndex <= xAnzahlAnsprechpartner Then
                    sReturn = xarrAnsprechp(vlIndex).sAbteilung
                End If
            Catch
            End Try
            Return sReturn
        End Get
    End Property
    ''' <summary>
    ''' Translates the position chosen in the contact dropdown into the contact number stored in the
    ''' address data.
    ''' </summary>
    Public ReadOnly Property APEchterIndex(ByVal vlIndex As Integer) As Integer
        Get
            Dim iReturn As Integer
            'ByVal vlIndex As Integer  = eigener Index, der im AP-Dropdown ausgewählt wurde
            'Return: Integer: echter Index aus dem Stammdaten-Arry-Listindex;
            Try
                ' 255 is passed through unchanged and never looked up in the array.
                If vlIndex = 255 Then
                    iReturn = vlIndex
                Else
                    ' For a valid position the stored lIndex is returned; e.g. position 2 whose
                    ' contact has number 7 returns 7.
                    If vlIndex > 0 And vlIndex <= xAnzahlAnsprechpartner Then
                        iReturn = xarrAnsprechp(vlIndex).lIndex
                    Else
                        ' -1 maps to the first contact; if no array was ever filled the resulting
                        ' exception is swallowed and 0 is returned, as it is for every other
                        ' unmatched index.
                        If vlIndex = -1 Then
                            iReturn = xarrAnsprechp(1).lIndex
                        End If
                    End If
                End If

            Catch
            End Try
            Return iReturn
        End Get
    End Property
    ''' <summary>
    ''' Counts only the non-null contacts actually copied into the array during the last load.
    ''' </summary>
    Public ReadOnly Property AnzahlAnsprechpartner() As Integer
        Get
            Dim iReturn As Integer
            iReturn = xAnzahlAnsprechpartner
            Return iReturn
        End Get
    End Property
    ''' <summary>
    ''' Parses or looks up the address for the assigned value and overwrites the public fields;
    ''' three paths exist: empty input, tab-separated record, and plain address number.
    ''' </summary>
    Private Sub _AdressID(ByVal vNewValue As String)

        Dim objAdre As galvolin.stm.Adresse = Nothing
        Dim sInfoArray() As String
        Dim sAlkz As String = String.Empty
        Dim lCounter As Integer
        Dim clsAdre As galvolin.stm.AdressenClass
        Dim clsAP As galvolin.stm.clsAnsprechpartner
        Dim iBankccount As Integer
        Dim sAnsprechpartner As String

        If vNewValue <> String.Empty Then
            ' A tab marks a complete record passed in as text; its first element is the address
            ' number used for the lookup below.
            If InStr(vNewValue, vbTab) > 0 Then
                sInfoArray = Split(vNewValue, vbTab)
                vNewValue = sInfoArray(0)
            Else
                ' Array, wenn nur Nummer gesetzt wird
                ReDim sInfoArray(0)
                ' A placeholder first element, so that a plain number without tabs does not equal
                ' sInfoArray(0) and falls through to the full lookup branch.
                sInfoArray(0) = "kein Notar"
            End If
            clsAdre = New galvolin.stm.AdressenClass
            ' The lookup also runs for tab records; its result is used there only to compare first
            ' and last name.
            clsAdre.GetAdresse(vNewValue, objAdre, "", "", True, False)

            ' True whenever the input contained a tab, because vNewValue was just set to
            ' sInfoArray(0).
            If vNewValue = sInfoArray(0) Then
                'Adresse gibt es nicht, nur String zerlegt
                Vertreter = String.Empty
                ' Fields that the tab record does not carry are reset so nothing from a previously
                ' loaded address remains.
                Bemerkung = String.Empty
                Beruf = String.Empty
                Bankleitzahl = String.Empty
                BankName = String.Empty
                BankOrt = String.Empty
                BankBIC = String.Empty
                BankIBAN = String.Empty
                BankInhaber = String.Empty
                Telefon2 = String.Empty
                Mobil = String.Empty
                GeburtsDatum = String.Empty
                GeburtsName = String.Empty
                GeburtsOrt = String.Empty
                Staatsangeh = String.Empty
                HRNummer = String.Empty
                Registergericht = String.Empty
                HomePage = String.Empty
                Konto = String.Empty
                Mail = String.Empty
                Notiz = String.Empty
                RechtsschutzAdresse = String.Empty
                Selection = String.Empty
                Selection2 = String.Empty
                AdressZusatz = String.Empty
                AkademischerTitel = String.Empty
                ' Tab records never have contact persons, so the count is zeroed regardless of
                ' UseAnsprechpartner.
                xAnzahlAnsprechpartner = 0
                Nummer = vNewValue
                xAdressID = vNewValue
                ' Elements 1 to 10 are read unconditionally, so a tab record needs at least 11
                ' elements or an IndexOutOfRangeException escapes.
                Vorname = sInfoArray(1)
                Name = sInfoArray(2)
                ' Only a record of exactly 14 elements (UBound 13) supplies country code, first
                ' address line and individual salutation in elements 11 to 13.
                If UBound(sInfoArray) = 13 Then
                    AuslandsKennzeichen = sInfoArray(11)
                    AdressZeile1 = sInfoArray(12)
                    IndivAnrede = sInfoArray(13)
                Else
                    AuslandsKennzeichen = String.Empty
                    AdressZeile1 = String.Empty
                    IndivAnrede = String.Empty
                End If

                ' The salutation key and code are taken from the stored address only if first and
                ' last name in the record match it exactly; otherwise both stay empty.
                If Vorname = objAdre.Vor And Name = objAdre.Nam Then
                    AnredeSchlüssel = objAdre.AnrSchl
                    ' The runtime setting RADat(642) chooses the source: if it contains "P" the
                    ' address code is used, otherwise the first address line.
                    If InStr(galvolin.common.ramain.RARuntime.Instance.RADat(642), "P") <> 0 Then
                        AnredeCode = objAdre.Code
                    Else
                        AnredeCode = objAdre.sErsteAdressZeile
                    End If
                Else
                    AnredeSchlüssel = String.Empty
                    AnredeCode = String.Empty
                End If

                ' E.g. Name "Meier", Vorname "Anna" gives "Meier, Anna"; without a first name only
                ' the last name is used, avoiding a trailing comma.
                If Vorname <> String.Empty Then
                    NachVorName = LTrim(Name & ", " & Vorname)
                Else
                    NachVorName = Name
                End If
                ' LTrim removes the leading space when Vorname is empty, so " Meier" becomes
                ' "Meier".
                VorNachName = LTrim(Vorname & " " & Name)
                Straße = sInfoArray(3)
                PLZ = sInfoArray(4)
                OrtName = sInfoArray(5)
                ' The country code is joined with a dash as a prefix to the postal code.
                If AuslandsKennzeichen <> String.Empty Then
                    sAlkz = AuslandsKennzeichen & "-"
                End If
                ' E.g. code "A", PLZ "1010", OrtName "Wien" gives "A-1010 Wien"; with an empty PLZ
                ' the result is "A-??Wien", with no space after the question marks.
                If PLZ <> String.Empty Then
                    Ort = sAlkz & PLZ & " " & OrtName
                Else
                    Ort = sAlkz & "??" & OrtName
                End If
                ' Elements 6 to 10 are phone, fax and the three post box fields, in this order.
                Telefon1 = sInfoArray(6)
                Fax = sInfoArray(7)
                PostfachNummer = sInfoArray(8)
                PostfachPLZ = sInfoArray(9)
                PostfachOrt = sInfoArray(10)
                ' Leaves the sub here, so none of the lookup-based assignments below run for a tab
                ' record.
                Exit Sub
            End If
            ' PostfachAnzeigeArt is set before a second GetAdresse call, so the fields below come
            ' from this second result rather than the first one.
            clsAdre.PostfachAnzeigeArt = 1
            clsAdre.GetAdresse(vNewValue, objAdre, "", "", True, False)
            xAdressID = objAdre.Nr
            AdressZeile1 = objAdre.Adr1
            AuslandsKennzeichen = objAdre.Alkz
            AnredeSchlüssel = objAdre.AnrSchl
            Bemerkung = objAdre.Bem
            Beruf = objAdre.Ber

            ' Only the first bank connection in colBankverbindung is copied; with none, all bank
            ' fields are cleared.
            iBankccount = objAdre.colBankverbindung.Count
            If iBankccount > 0 Then
                Bankleitzahl = objAdre.colBankverbindung(0).sBankleitzahl
                BankName = objAdre.colBankverbindung(0).sBankname
                BankOrt = objAdre.colBankverbindung(0).sBankOrt
                BankIBAN = objAdre.colBankverbindung(0).sIBAN
                BankBIC = objAdre.colBankverbindung(0).sBIC
                BankInhaber = objAdre.colBankverbindung(0).sKontoinhaber
                Konto = objAdre.colBankverbindung(0).sKontonummer
            Else
                Bankleitzahl = String.Empty
                BankName = String.Empty
                BankOrt = String.Empty
                BankBIC = String.Empty
                BankIBAN = String.Empty
                BankInhaber = String.Empty
                Konto = String.Empty
            End If

            ' Same RADat(642) switch as in the tab branch, applied without the name comparison.
            If InStr(galvolin.common.ramain.RARuntime.Instance.RADat(642), "P") <> 0 Then
                AnredeCode = objAdre.Code
            Else
                AnredeCode = objAdre.sErsteAdressZeile
            End If
            Fax = objAdre.fax
            GeburtsDatum = objAdre.GDat
            GeburtsName = objAdre.GNam
            GeburtsOrt = objAdre.sGeburtsOrt
            Staatsangeh = objAdre.sStaatangehörigkeit
            HRNummer = objAdre.HandelRegisterNr
            Registergericht = objAdre.Registergericht
            HomePage = objAdre.HomePage
            IndivAnrede = objAdre.IAnr
            Mail = objAdre.MAIL
            NachVorName = objAdre.Nach_Vorname
            Name = objAdre.Nam
            AkademischerTitel = objAdre.sAkademischerTitel
            Notiz = objAdre.Notiz
            Nummer = objAdre.Nr
            OrtName = objAdre.OrtNam
            PLZ = objAdre.PLZ
            Bestimmungsland = objAdre.sLänderName 'Bestimmungsland
            ' The stored Ort is preferred; it is only rebuilt when empty.
            Ort = objAdre.Ort
            If Len(Ort) = 0 Then
                If Len(AuslandsKennzeichen) <> 0 Then Ort = AuslandsKennzeichen & "-"
                Ort = Ort & PLZ & " " & OrtName
                ' Removes the dash left behind when PLZ is empty; e.g. code "D", PLZ "", OrtName
                ' "Berlin" gives "D- Berlin", then "D Berlin". Trim then strips the leading space
                ' when country code and PLZ are both empty.
                Ort = Ort.Replace("- ", " ")
                Ort = Ort.Trim
            End If
            PostfachNummer = objAdre.Postfach_Nr
            PostfachOrt = objAdre.Postfach_Ort
            PostfachPLZ = objAdre.Postfach_PLZ
            RechtsschutzAdresse = objAdre.RSV
            Selection = objAdre.Sel 'Textverarbeitung
            Selection2 = objAdre.Selektion2 'Rechtsgrund
            Selection3 = objAdre.sKennzeichen3
            Straße = objAdre.Stra
            Telefon1 = objAdre.Tel
            Telefon2 = objAdre.Tel_2
            Mobil = objAdre.sMobilTelefon
            Vertreter = objAdre.Ver
            Vorname = objAdre.Vor
            VorNachName = objAdre.Vor_Nachname
            AdressZusatz = objAdre.Zus
            ' Contacts are only read when the flag was set before AdressID; otherwise the count is
            ' zeroed and the array is left as it was.
            If Me.UseAnsprechpartner = True Then
                xAnzahlAnsprechpartner = objAdre.colAnsprechpartner.Count
                If xAnzahlAnsprechpartner <> 0 Then
                    lCounter = 0
                    ' Allocated for the full collection size even though null entries are skipped,
                    ' so some trailing slots may stay unused.
                    ReDim xarrAnsprechp(xAnzahlAnsprechpartner)
                    For Each clsAP In objAdre.colAnsprechpartner
                        ' Null entries are skipped and not counted, so positions 1..lCounter
                        ' remain contiguous.
                        If clsAP IsNot Nothing Then
                            With clsAP
                                lCounter = lCounter + 1
                                ' The text from the helper has "Herrn " turned into "Herr " on the
                                ' next line, so the dropdown shows the nominative form.
                                sAnsprechpartner = Helper.GetAnsprechpartnerString(clsAP, True)
                                sAnsprechpartner = Replace(sAnsprechpartner, "Herrn ", "Herr ")
                                xarrAnsprechp(lCounter).sAuswahlAnzeige = sAnsprechpartner
                                ' A non-empty department is appended in parentheses, e.g.
                                ' department "Einkauf" yields "... (Einkauf)", only in the
                                ' selection text.
                                If Len(.sAbteilung) <> 0 Then
                                    xarrAnsprechp(lCounter).sAuswahlAnzeige = xarrAnsprechp(lCounter).sAuswahlAnzeige & " (" & .sAbteilung & ")"

                                End If
                                xarrAnsprechp(lCounter).sAnredeName = sAnsprechpartner
                                xarrAnsprechp(lCounter).sBriefanrede = .sBriefanrede
                                xarrAnsprechp(lCounter).sEmail = .E_Mail
                                xarrAnsprechp(lCounter).sFax = .sFax
                                ' lAnsprechpartnerNr is kept so APEchterIndex and
                                ' GetAPeigenerIndex can translate between dropdown position and
                                ' store number.
                                xarrAnsprechp(lCounter).lIndex = .lAnsprechpartnerNr
                                xarrAnsprechp(lCounter).sAbteilung = .sAbteilung
                            End With
                        End If
                    Next
                    ' The count is reduced to the number of non-null contacts actually stored,
                    ' which all bounds checks rely on.
                    xAnzahlAnsprechpartner = lCounter
                End If
            Else
                xAnzahlAnsprechpartner = 0

            End If
        Else
            ' An empty value clears every field and the contact count, so all indexed AP
            ' properties return empty values afterwards.
            xAdressID = String.Empty
            AdressZeile1 = String.Empty
            AuslandsKennzeichen = String.Empty
            AnredeSchlüssel = String.Empty
            Bemerkung = String.Empty
            Beruf = String.Empty
            Bankleitzahl = String.Empty
            BankName = String.Empty
            BankOrt = String.Empty
            BankBIC = String.Empty
            BankIBAN = String.Empty
            BankInhaber = String.Empty
            AnredeCode = String.Empty
            Fax = String.Empty
            GeburtsDatum = String.Empty
            GeburtsName = String.Empty
            GeburtsOrt = String.Empty
            Staatsangeh = String.Empty
            HRNummer = String.Empty
            Registergericht = String.Empty
            HomePage = String.Empty
            IndivAnrede = String.Empty
            Konto = String.Empty
            Mail = String.Empty
            NachVorName = String.Empty
            AkademischerTitel = String.Empty
            Name = String.Empty
            Notiz = String.Empty
            Nummer = String.Empty
            Ort = String.Empty
            Bestimmungsland = String.Empty
            OrtName = String.Empty
            PLZ = String.Empty
            PostfachNummer = String.Empty
            PostfachOrt = String.Empty
            PostfachPLZ = String.Empty
            RechtsschutzAdresse = String.Empty
            Selection = String.Empty
            Selection2 = String.Empty
            Straße = String.Empty
            Telefon1 = String.Empty
            Telefon2 = String.Empty
            Mobil = String.Empty
            Vertreter = String.Empty
            Vorname = String.Empty
            VorNachName = String.Empty
            AdressZusatz = String.Empty
            xAnzahlAnsprechpartner = 0

        End If
    End Sub

    ''' <summary>
    ''' Reverse of APEchterIndex: scans positions 1..count for the given contact number.
    ''' </summary>
    Public Function GetAPeigenerIndex(ByVal vlEchterIndex As Integer) As Integer
        'Input:     vlEchterIndex: echter stm-Index
        'Output:    eigener Index Ansprechpartner (2, 3, ...)
        Dim iReturn As Integer
        Dim iCnt As Integer
        Try

            ' The loop does not stop at a match, so with duplicate numbers the last matching
            ' position wins; without a match, or with no contacts, 0 is returned.
            For iCnt = 1 To xAnzahlAnsprechpartner
                If xarrAnsprechp(iCnt).lIndex = vlEchterIndex Then
                    iReturn = iCnt
                End If
            Next
        Catch
        End Try
        Return iReturn

    End Function
    ''' <summary>
    ''' Maps a participant type to its German display label for the user interface.
    ''' </summary>
    Public Function BeteiligtenartToString(ByVal Beteiligtenart As RABeteiligtenArt) As String
        Dim sBeteiligtenart As String

        sBeteiligtenart = Nothing
        ' Any value without a Case here, such as a type added to the enum later, returns Nothing.
        Select Case Beteiligtenart
            Case RABeteiligtenArt.All : sBeteiligtenart = "Alle"
            Case RABeteiligtenArt.BeschwerdeGericht : sBeteiligtenart = "Beschwerdegericht"
            Case RABeteiligtenArt.BeteiligtenVertreter : sBeteiligtenart = "Beteiligtenvertreter"
            Case RABeteiligtenArt.Gegner : sBeteiligtenart = "Gegner"
            Case RABeteiligtenArt.GegnerBevollmächtigter : sBeteiligtenart = "Gegnerbevollmächtigter"
            Case RABeteiligtenArt.GegnerHaftPlichtVersicherung : sBeteiligtenart = "Gegnerhaftplichtversicherung"
            Case RABeteiligtenArt.GegnerRechtsschutzVers : sBeteiligtenart = "Gegnerrechtsschutzversicherung"
            Case RABeteiligtenArt.Gericht2 : sBeteiligtenart = "Gericht 2. Instanz"
            Case RABeteiligtenArt.Gericht3 : sBeteiligtenart = "Gericht 3. Instanz"
            Case RABeteiligtenArt.Gericht4 : sBeteiligtenart = "Gericht 4. Instanz"
            Case RABeteiligtenArt.Gläubiger : sBeteiligtenart = "Gläubiger"
            Case RABeteiligtenArt.IGericht : sBeteiligtenart = "Insolvenzgericht"
            Case RABeteiligtenArt.Korrespondenz : sBeteiligtenart = "Korrespondenz"
            Case RABeteiligtenArt.KorrespondenzAnwalt : sBeteiligtenart = "Korrespondenzanwalt"
            Case RABeteiligtenArt.Mandant : sBeteiligtenart = "Mandant"
            Case RABeteiligtenArt.MandantenHaftplichtVerischerung : sBeteiligtenart = "Mandantenhaftpflichtversicherung"
            Case RABeteiligtenArt.MandantenPrivat : sBeteiligtenart = "Mandant privat"
            Case RABeteiligtenArt.Rechtsschutz : sBeteiligtenart = "Rechtsschutzversicherung"
            Case RABeteiligtenArt.WeitererBeteiligter : sBeteiligtenart = "weiterer Beteiligter"
        End Select

        Return sBeteiligtenart

    End Function
    ''' <summary>
    ''' Builds a shortened name from first name, last name and academic title via
    ''' Helper.GetNameGekuerzt.
    ''' </summary>
    Public Function NameAbgekuerzt() As String
        Dim sName As String
        sName = Helper.GetNameGekuerzt(Vorname, Name, AkademischerTitel)
        ' Falls back to the full "first last" name when the helper returns nothing, since Len of
        ' an empty or Nothing string is 0.
        If Len(sName) = 0 Then sName = VorNachName
        Return sName
    End Function


End Class
