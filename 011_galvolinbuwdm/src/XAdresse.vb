' Loads one address record by ID through AdressenClass and exposes its data as flat read-only
' properties, a 1-based list of contact-person strings and a preset delivery-channel label.
' Callers set the write-only flags UseAlleVornamen, UseVertreter and UseAnsprechpartner first,
' because the AdressID setter reads them while it loads. Setting AdressID then fills the cached
' fields in one pass; an empty or "0" ID clears them instead. Contact strings come from
' GetAnsprechpartnerString, marked first names are reduced by GibVornameNurRufname, and the
' delivery label comes from GetPresetEVersand with GetKryptingMethod. VornameAlle can hold a "-"
' marker that a later read resolves through a second lookup in GibAlleVornamen.
Imports galvolin.stm
Imports galvolin.common.ramain

Friend Class XAdresse

    ''' <summary>
    ''' Resets the three load flags so a fresh instance loads without representative following,
    ''' without contact persons and with AdressDLL_KeinAustausch switched off during the lookup.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        xUseAnsprechpartner = False
        xUseVertreter = False
        xUseAlleVornamen = False
    End Sub

    ''' <summary>
    ''' Erzeugt eine Kopie der aktuellen XADresse
    ''' </summary>
    Public Function Clone() As XAdresse
        ' MemberwiseClone makes a shallow copy, so the contact array and the
        ' AnsprechpartnerAusAkte list are shared with the original until one side assigns a new
        ' one. Setting AdressID on the copy ReDims a new array and clears the list only for the
        ' copy.
        Return DirectCast(Me.MemberwiseClone(), XAdresse)
    End Function
    Public Sub New()
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Cleared to Nothing every time AdressID is set, in both the found and the empty-ID branch, so
    ''' any list assigned before a reload is lost.
    ''' </summary>
    Public Property AnsprechpartnerAusAkte As List(Of Integer) = Nothing
    Public Property Betreffzeile1 As String = Nothing
    Public Property Betreffzeile2 As String = Nothing
    Public Property Betreffzeile3 As String = Nothing
    Dim xUseAlleVornamen As Boolean
    ''' <summary>
    ''' Must be set before AdressID; its value is passed to AdressDLL_KeinAustausch during the
    ''' lookup and decides whether VornameAlle is taken directly from the loaded record.
    ''' </summary>
    WriteOnly Property UseAlleVornamen As Boolean
        Set(ByVal vlAllNames As Boolean)
            xUseAlleVornamen = vlAllNames
        End Set
    End Property
    Dim xUseVertreter As Boolean
    ''' <summary>
    ''' Must be set before AdressID; when True the setter follows the representative chain of the
    ''' loaded address and ends on the last address reached.
    ''' </summary>
    WriteOnly Property UseVertreter As Boolean
        Set(ByVal vlUse As Boolean)
            xUseVertreter = vlUse
        End Set
    End Property
    Dim xUseAnsprechpartner As Boolean
    ''' <summary>
    ''' Must be set before AdressID; when False the setter leaves AnzahlAnsprechpartner at 0 and
    ''' fills no contact entries.
    ''' </summary>
    WriteOnly Property UseAnsprechpartner As Boolean
        Set(ByVal vlUse As Boolean)
            xUseAnsprechpartner = vlUse
        End Set
    End Property

    ''' <summary>
    ''' Holds the ID that was finally loaded, which can differ from the ID passed in when the
    ''' representative chain is followed, and holds "0" after an empty or "0" input.
    ''' </summary>
    Private xAdressID As String
    Property AdressID As String
        Get
            Return xAdressID
        End Get
        Set(ByVal vlIdString As String)
            Dim oRaPltAdr As Adresse = Nothing
            Dim oRaAdr As AdressenClass
            Dim vbRafast As Boolean = False
            Dim vbAltesAustauschkrit As Boolean = False

            ' Any runtime error in this setter is skipped and execution resumes at the next
            ' statement, so a field whose source read fails keeps whatever value it had before.
            On Error Resume Next
            ' A Nothing argument compares equal to String.Empty in Visual Basic, so Nothing, ""
            ' and "0" all take the reset branch.
            If vlIdString <> String.Empty And vlIdString <> "0" Then
                oRaAdr = New AdressenClass
                ' The previous AdressDLL_KeinAustausch and rufnameflag values are saved here and
                ' restored after the lookup, so the temporary settings only apply to the
                ' GetAdresse calls in between.
                vbAltesAustauschkrit = oRaAdr.AdressDLL_KeinAustausch
                oRaAdr.AdressDLL_KeinAustausch = xUseAlleVornamen
                vbRafast = oRaAdr.rufnameflag
                oRaAdr.rufnameflag = True
                ' Loads the record into oRaPltAdr; every field assignment below reads from this
                ' object, or from the last address reached in the representative loop.
                oRaAdr.GetAdresse(vlIdString, oRaPltAdr, "", "", True, False)
                If xUseVertreter Then
                    ' Visited IDs are kept as a "#"-delimited string, starting with the requested
                    ' ID, so a repeated ID can be found with InStr. Example: starting at 12 and
                    ' following to 34 gives "#12#34#".
                    Dim vsBereitsVerwendeteIDs = "#" & vlIdString & "#"
                    Do
                        ' Only a Ver value starting with "A" is followed; a purely numeric Ver
                        ' makes Val greater than 0 but ends the loop in the inner Else, as does an
                        ' empty Ver.
                        If Val(oRaPltAdr.Ver) > 0 Or Left(oRaPltAdr.Ver, 1) = "A" Then
                            If Left(oRaPltAdr.Ver, 1) = "A" Then
                                ' Val of a value such as "A34" is 0, so the leading "A" is cut off
                                ' and Ver becomes "34" before it is used as the next ID.
                                If Val(oRaPltAdr.Ver) = 0 And Len(oRaPltAdr.Ver) > 1 Then oRaPltAdr.Ver = Mid(oRaPltAdr.Ver, 2)
                                ' The ID is new when "#34#" does not occur in the visited list; it
                                ' is then appended and loaded, and the loop checks that address's
                                ' Ver in turn.
                                If InStr(vsBereitsVerwendeteIDs, "#" & oRaPltAdr.Ver & "#") = 0 Then
                                    Dim vsNeueID As String
                                    vsBereitsVerwendeteIDs = vsBereitsVerwendeteIDs & oRaPltAdr.Ver & "#"
                                    vsNeueID = oRaPltAdr.Ver
                                    vlIdString = vsNeueID
                                    oRaAdr.GetAdresse(vlIdString, oRaPltAdr, "", "", True, False)
                                Else
                                    ' On a repeated ID the loop stops and vlIdString is reset to
                                    ' the first visited ID. Example: "#12#34#" gives InStr(2, ...,
                                    ' "#") = 4, so Mid(..., 2, 2) returns "12".
                                    vlIdString = Mid(vsBereitsVerwendeteIDs, 2, InStr(2, vsBereitsVerwendeteIDs, "#") - 2)
                                    Exit Do
                                End If
                            Else
                                Exit Do
                            End If
                        Else
                            Exit Do
                        End If
                    Loop
                End If

                ' Restores the saved settings on this AdressenClass instance before the reference
                ' is dropped.
                oRaAdr.rufnameflag = vbRafast
                oRaAdr.AdressDLL_KeinAustausch = vbAltesAustauschkrit
                oRaAdr = Nothing
                ' Formats the loaded remark additions with BE_Lib; the result is exposed through
                ' sVermerkeZusaetze.
                xsVermerkZsatz = BE_Lib.FormatVermerkZusaetze(oRaPltAdr.sVermerkeZusaetze)

                xAdressID = vlIdString
                xAdressZeile1 = Trim(oRaPltAdr.Adr1)
                xAuslandsKennzeichen = oRaPltAdr.Alkz
                ' Val reads only a leading number, so a key with no leading digits becomes 0.
                xAnredeSchlüssel = CInt(Val(oRaPltAdr.AnrSchl))
                xBeruf = oRaPltAdr.Ber
                ' Bankdaten aus Objekt RAAdresse herauslesen
                Dim i As Integer = oRaPltAdr.colBankverbindung.Count
                ' Only the first bank connection (index 0) is used; when the collection is empty
                ' all bank fields are reset to String.Empty so values from an earlier load do not
                ' remain.
                If i > 0 Then
                    With oRaPltAdr.colBankverbindung(0)
                        xBankleitzahl = .sBankleitzahl
                        xBankName = .sBankname
                        xBankOrt = .sBankOrt
                        xBankIBAN = .sIBAN
                        xBankBIC = .sBIC
                        xBankInhaber = .sKontoinhaber
                        xKonto = .sKontonummer
                    End With
                Else
                    xBankleitzahl = String.Empty
                    xBankName = String.Empty
                    xBankOrt = String.Empty
                    xBankBIC = String.Empty
                    xBankIBAN = String.Empty
                    xBankInhaber = String.Empty
                    xKonto = String.Empty
                End If

                ' The runtime setting RADat(642) decides the salutation source: when it contains
                ' "P" the address code is used, otherwise the first address line.
                ' GetAnsprechpartnerString applies the same switch.
                If RARuntime.Instance.RADat(642).Contains("P") Then
                    xAnredeCode = oRaPltAdr.Code
                Else
                    xAnredeCode = oRaPltAdr.sErsteAdressZeile
                End If
                xFax = oRaPltAdr.fax
                xGeburtsDatum = oRaPltAdr.GDat
                xGeburtsName = oRaPltAdr.GNam
                xGeburtsOrt = oRaPltAdr.sGeburtsOrt
                xStaatsangeh = oRaPltAdr.sStaatangehörigkeit
                xHRNummer = oRaPltAdr.HandelRegisterNr
                xRegistergericht = oRaPltAdr.Registergericht
                xHomePage = oRaPltAdr.HomePage
                xIndivAnrede = oRaPltAdr.IAnr
                xMail = oRaPltAdr.MAIL
                xNachVorName = oRaPltAdr.Nach_Vorname
                xName = oRaPltAdr.Nam
                ' Notiz carries "J" or "N" from bVorsteuerabzug only for addresses whose Sel is
                ' "M"; for every other selection it is empty.
                If oRaPltAdr.Sel = "M" Then
                    xNotiz = IIf(oRaPltAdr.bVorsteuerabzug, "J", "N")
                Else
                    xNotiz = String.Empty
                End If
                xNummer = oRaPltAdr.Nr
                xOrt = oRaPltAdr.Ort
                xOrtName = oRaPltAdr.OrtNam
                xPLZ = oRaPltAdr.PLZ
                xBestimmungsland = oRaPltAdr.sLänderName
                xPostfachNummer = oRaPltAdr.Postfach_Nr
                xPostfachOrt = oRaPltAdr.Postfach_Ort
                xPostfachPLZ = oRaPltAdr.Postfach_PLZ
                ' Joins the three selection fields with "|", so three empty values give "||"; the
                ' Selection getter relies on this format.
                xSelection = oRaPltAdr.Sel & "|" & oRaPltAdr.Selektion2 & "|" & oRaPltAdr.sKennzeichen3
                xStraße = oRaPltAdr.Stra
                xTelefon1 = oRaPltAdr.Tel
                xTelefon2 = oRaPltAdr.Tel_2
                xTelMobil = oRaPltAdr.sMobilTelefon
                xVertreter = oRaPltAdr.Ver
                'ID 908813   
                xVorname = oRaPltAdr.Vor
                ' Without UseAlleVornamen, VornameAlle is empty for an empty first name, "-" when
                ' conversion state Stand_17 is reached, and otherwise a copy of Vorname. The "-"
                ' is resolved later by the VornameAlle getter through GibAlleVornamen.
                If Not xUseAlleVornamen Then
                    If Len(xVorname) = 0 Then
                        xVornameAlle = String.Empty
                    Else
                        If RARuntime.Instance.RAbWelcherKonvertierungsStand(common.contracts.Konvertierungsstand.Stand_17) Then
                            xVornameAlle = "-"      'nur um zu kennzeichnen Hack um festzustellen, dass das Rufnamefeld genutzt und deswegen hier ein Prob kommen kann
                        Else
                            xVornameAlle = xVorname
                        End If

                    End If
                Else
                    xVornameAlle = oRaPltAdr.Vor
                End If
                xVorNachName = oRaPltAdr.Vor_Nachname
                'TFS 7579 Sonderzeichenexport < in der Korrespondenz 
                If Not String.IsNullOrEmpty(xVorname) AndAlso (xVorname.Contains(Chr(183)) Or xVorname.Contains(Chr(193))) Then
                    xVornameAlle = xVorname.Replace(Chr(183), String.Empty).Replace(Chr(193), String.Empty)
                    ' LTrim removes the leading space that remains when the academic title is
                    ' empty.
                    xVorname = LTrim(oRaPltAdr.sAkademischerTitel & " " & GibVornameNurRufname(xVorname))
                    xVorNachName = Trim(xVorname & " " & xName)
                    If xName.Length > 0 Then
                        ' With a surname the result is "Name, Vorname"; without one it is only the
                        ' reduced Vorname, with no stray comma.
                        xNachVorName = Trim(xName & ", " & xVorname)
                    Else
                        xNachVorName = xVorname
                    End If
                End If
                '*** Bug: 746 - vorname und nachname wurde falsch nur mit vorname zusammengesetzt hier dem auch xName zufügen
                xAdressZusatz = oRaPltAdr.Zus
                xSteuerID = oRaPltAdr.sSteuernummer
                ' Falls back to the VAT ID number when the tax number is empty or Nothing.
                If String.IsNullOrEmpty(xSteuerID) Then xSteuerID = oRaPltAdr.sUSt_ID_Nummer

                ' Ansprechpartner
                If xUseAnsprechpartner Then
                    xAnzahlAnsprechpartner = oRaPltAdr.colAnsprechpartner.Count
                    ' An Integer condition is True for any non-zero count, so the array is built
                    ' only when the collection has entries.
                    If xAnzahlAnsprechpartner Then
                        i = 0
                        ' ReDim to the count yields indices 0 to count; slot 0 stays unused
                        ' because entries are stored from index 1, matching the 1-based checks in
                        ' ImGueltigenBereich.
                        ReDim xarrAnsprechp(xAnzahlAnsprechpartner)
                        For Each oAnsp As clsAnsprechpartner In oRaPltAdr.colAnsprechpartner
                            ' Nothing entries are skipped without taking a slot, so i can end
                            ' below the collection count.
                            If oAnsp IsNot Nothing Then
                                With oAnsp
                                    i += 1
                                    ' The ByRef arguments let GetAnsprechpartnerString fill the
                                    ' letter salutation, e-mail and fax of this array entry
                                    ' directly while it returns the display string.
                                    xarrAnsprechp(i).sAnredeName = GetAnsprechpartnerString(oAnsp, xarrAnsprechp(i).sBriefanrede, xarrAnsprechp(i).sEMail, xarrAnsprechp(i).sFax)
                                    'Bug 366, Leider haben wir fr8her nur Herr statt Herrn benutzt was sich nun 
                                    'bei dem Ansprechpartner nicht ndert
                                    xarrAnsprechp(i).sAnredeName = xarrAnsprechp(i).sAnredeName.Replace("Herr ", "Herrn ")
                                    ' Len used as a condition is True for a non-empty department,
                                    ' giving "Abteilung/Name"; the department is read from the
                                    ' contact itself, not from the optional output of
                                    ' GetAnsprechpartnerString.
                                    If Len(.sAbteilung) Then xarrAnsprechp(i).sAnredeName = .sAbteilung & "/" & xarrAnsprechp(i).sAnredeName
                                    ' Stores the contact's own number so
                                    ' APGibInternenAusEchtemIndex can map it back to this array
                                    ' position.
                                    xarrAnsprechp(i).lIndex = .lAnsprechpartnerNr
                                End With
                            End If
                        Next
                        ' Replaces the raw collection count with the number of entries actually
                        ' stored, which is the upper bound every indexed getter checks against.
                        xAnzahlAnsprechpartner = i
                    End If
                Else
                    xAnzahlAnsprechpartner = 0
                End If

                xsEVersand = GetPresetEVersand(oRaPltAdr)
            Else
                ' The empty-ID branch stores "0" as the ID and empties the fields; Selection is
                ' set to "||" to keep its three-part format.
                xAdressID = "0"
                xAdressZeile1 = String.Empty
                xAuslandsKennzeichen = String.Empty
                xAnredeSchlüssel = 0
                xBeruf = String.Empty
                xBankleitzahl = String.Empty
                xBankName = String.Empty
                xBankOrt = String.Empty
                xBankIBAN = String.Empty
                xBankBIC = String.Empty
                xBankIBAN = String.Empty
                xBankInhaber = String.Empty
                xAnredeCode = String.Empty
                xFax = String.Empty
                xGeburtsDatum = String.Empty
                xGeburtsName = String.Empty
                xGeburtsOrt = String.Empty
                xStaatsangeh = String.Empty
                xHRNummer = String.Empty
                xRegistergericht = String.Empty
                xHomePage = String.Empty
                xIndivAnrede = String.Empty
                xKonto = String.Empty
                xMail = String.Empty
                xNachVorName = String.Empty
                xName = String.Empty
                xNotiz = String.Empty
                xNummer = String.Empty
                xOrt = String.Empty
                xOrtName = String.Empty
                xPLZ = String.Empty
                xBestimmungsland = String.Empty
                xPostfachNummer = String.Empty
                xPostfachOrt = String.Empty
                xPostfachPLZ = String.Empty
                xSelection = "||"
                xStraße = String.Empty
                xTelefon1 = String.Empty
                xTelefon2 = String.Empty
                xTelMobil = String.Empty
                xVertreter = String.Empty
                xVorname = String.Empty
                xVornameAlle = String.Empty
                xVorNachName = String.Empty
                xAdressZusatz = String.Empty
                xAnzahlAnsprechpartner = 0
                xsEVersand = String.Empty
            End If
            ' Runs after both branches, so every assignment of AdressID drops the previous
            ' AnsprechpartnerAusAkte list.
            AnsprechpartnerAusAkte = Nothing
        End Set
    End Property

    ''' <summary>
    ''' Holds the tax number, or the VAT ID number when no tax number was loaded.
    ''' </summary>
    Private xSteuerID As String
    ReadOnly Property SteuerID As String
        Get
            Return xSteuerID
        End Get
    End Property

    ''' <summary>
    ''' Number of contacts stored in xarrAnsprechp from index 1; 0 when UseAnsprechpartner was off
    ''' or none were loaded.
    ''' </summary>
    Private xAnzahlAnsprechpartner As Integer
    ''' <summary>
    ''' 1-based contact entries; index 0 is allocated but never filled.
    ''' </summary>
    Private xarrAnsprechp() As PLHalter.AnsprechpartnerData
    ''' <summary>
    ''' Accepts 1 to xAnzahlAnsprechpartner only. Example: with 3 contacts, 0 and 4 are rejected and
    ''' 1, 2, 3 are accepted.
    ''' </summary>
    Private Function ImGueltigenBereich(ByVal iIndex As Integer) As Boolean
        Return iIndex > 0 AndAlso iIndex <= xAnzahlAnsprechpartner
    End Function
    ''' <summary>
    ''' As the default property, obj(1) returns the first contact's display string; an index out of
    ''' range or any error returns String.Empty instead of throwing.
    ''' </summary>
    Default ReadOnly Property Ansprechpartner(ByVal vlIndex As Integer) As String
        Get

            Dim vsStr As String = String.Empty
            Try
                If Me.ImGueltigenBereich(vlIndex) Then
                    vsStr = xarrAnsprechp(vlIndex).sAnredeName
                End If
            Catch
            End Try

            Return vsStr
        End Get
    End Property
    ''' <summary>
    ''' Same range check and empty-string fallback as the default property, returning the stored
    ''' letter salutation.
    ''' </summary>
    ReadOnly Property APBriefanrede(ByVal vlIndex As Integer) As String
        Get

            Dim vsStr As String = String.Empty
            Try
                If Me.ImGueltigenBereich(vlIndex) Then
                    vsStr = xarrAnsprechp(vlIndex).sBriefanrede
                End If
            Catch
            End Try

            Return vsStr
        End Get
    End Property
    ''' <summary>
    ''' Same range check and empty-string fallback, returning the contact's e-mail taken from the
    ''' linked address or from the contact itself.
    ''' </summary>
    ReadOnly Property APEmail(ByVal vlIndex As Integer) As String
        Get

            Dim vsStr As String = String.Empty
            Try
                If Me.ImGueltigenBereich(vlIndex) Then
                    vsStr = xarrAnsprechp(vlIndex).sEMail
                End If
            Catch
            End Try

            Return vsStr
        End Get
    End Property
    ''' <summary>
    ''' Same range check and empty-string fallback, returning the contact's fax.
    ''' </summary>
    ReadOnly Property APFax(ByVal vlIndex As Integer) As String
        Get

            Dim vsStr As String = String.Empty
            Try
                If Me.ImGueltigenBereich(vlIndex) Then
                    vsStr = xarrAnsprechp(vlIndex).sFax
                End If
            Catch
            End Try

            Return vsStr
        End Get
    End Property
    ''' <remarks>Fix 1024535 - Korr. über Pfadausgabe nicht mehr verfügbar </remarks>
    ReadOnly Property AnzahlAnsprechpartner As Integer
        Get
            Return xAnzahlAnsprechpartner
        End Get
    End Property

    Private xBestimmungsland As String
    ReadOnly Property Bestimmungsland As String
        Get
           Return  xBestimmungsland
        End Get
    End Property
    Private xAdressZeile1 As String
    ReadOnly Property AdressZeile1() As String
        Get

            ' GetValueOrEmpty turns Nothing into String.Empty, so this getter never returns
            ' Nothing even before AdressID is set; getters that return their field directly can.
            Return Me.GetValueOrEmpty(xAdressZeile1)
        End Get
    End Property
    Private xAuslandsKennzeichen As String
    ReadOnly Property AuslandsKennzeichen() As String
        Get
            Return xAuslandsKennzeichen
        End Get
    End Property
    Private xAnredeSchlüssel As Integer
    ReadOnly Property AnredeSchlüssel() As Integer
        Get
            Return xAnredeSchlüssel
        End Get
    End Property
    Private xBeruf As String
    ReadOnly Property Beruf() As String
        Get
            Return xBeruf
        End Get
    End Property
    Private xBankleitzahl As String
    ReadOnly Property Bankleitzahl() As String
        Get
            Return xBankleitzahl
        End Get
    End Property
    Private xBankName As String
    ReadOnly Property BankName() As String
        Get
            Return xBankName
        End Get
    End Property
    Private xBankOrt As String
    ReadOnly Property BankOrt() As String
        Get
            Return xBankOrt
        End Get
    End Property
    Private xBankBIC As String
    ReadOnly Property BankBIC() As String
        Get
            Return Me.GetValueOrEmpty(xBankBIC)
        End Get
    End Property
    Private xBankIBAN As String
    ReadOnly Property BankIBAN() As String
        Get
            Return xBankIBAN
        End Get
    End Property
    Private xBankInhaber As String
    ReadOnly Property KontoInhaber() As String
        Get
            Return xBankInhaber
        End Get
    End Property

    Private xAnredeCode As String
    ReadOnly Property AnredeCode() As String
        Get
            Return xAnredeCode
        End Get
    End Property
    Private xFax As String
    ReadOnly Property Fax() As String
        Get
            Return xFax
        End Get
    End Property
    Private xGeburtsDatum As String
    ReadOnly Property GeburtsDatum() As String
        Get
            Return xGeburtsDatum
        End Get
    End Property
    Private xGeburtsName As String
    ReadOnly Property GeburtsName() As String
        Get
            Return Me.GetValueOrEmpty(xGeburtsName)
        End Get
    End Property
    Private xGeburtsOrt As String
    ReadOnly Property GeburtsOrt() As String
        Get
            Return xGeburtsOrt
        End Get
    End Property
    Private xStaatsangeh As String
    ReadOnly Property Staatsangehoerigkeit() As String
        Get
            Return xStaatsangeh
        End Get
    End Property
    Private xHRNummer As String
    ReadOnly Property HRNummer() As String
        Get
            Return xHRNummer
        End Get
    End Property
    Private xRegistergericht As String
    ReadOnly Property Registergericht() As String
        Get
            Return xRegistergericht
        End Get
    End Property
    Private xHomePage As String
    ReadOnly Property HomePage() As String
        Get
            Return xHomePage
        End Get
    End Property
    Private xIndivAnrede As String
    ReadOnly Property IndivAnrede() As String
        Get
            Return xIndivAnrede
        End Get
    End Property
    Private xKonto As String
    ReadOnly Property Konto() As String
        Get
            Return Me.GetValueOrEmpty(xKonto)
        End Get
    End Property
    Private xMail As String
    ReadOnly Property Mail() As String
        Get
            Return xMail
        End Get
    End Property
    Private xNachVorName As String
    ReadOnly Property NachVorName() As String
        Get
            Return xNachVorName
        End Get
    End Property
    Private xName As String
    ReadOnly Property Name() As String
        Get
            Return xName
        End Get
    End Property
    Private xNotiz As String
    ReadOnly Property Notiz() As String
        Get
            Return xNotiz
        End Get
    End Property
    Private xNummer As String
    ReadOnly Property nummer() As String
        Get
            Return xNummer
        End Get
    End Property
    Private xOrt As String
    ReadOnly Property Ort() As String
        Get
            Return xOrt
        End Get
    End Property
    Private xOrtName As String
    ReadOnly Property OrtName() As String
        Get
            Return xOrtName
        End Get
    End Property
    Private xPLZ As String
    ReadOnly Property PLZ() As String
        Get
            Return xPLZ
        End Get
    End Property
    Private xPostfachNummer As String
    ReadOnly Property PostfachNummer() As String
        Get
            Return xPostfachNummer
        End Get
    End Property
    Private xPostfachOrt As String
    ReadOnly Property PostfachOrt() As String
        Get
            Return xPostfachOrt
        End Get
    End Property
    Private xSelection As String
    ReadOnly Property Selection() As String
        Get
            ' Len of Nothing is 0, so before any load, or with a one-character value, the getter
            ' returns "||" and callers always get three parts when splitting on "|".
            If Len(xSelection) > 1 Then
                Return xSelection
            Else
                Return "||"
            End If
        End Get
    End Property
    Private xStraße As String
    ReadOnly Property Straße() As String
        Get
            Return xStraße
        End Get
    End Property
    Private xTelefon1 As String
    ReadOnly Property Telefon1() As String
        Get
            Return Me.GetValueOrEmpty(xTelefon1)
        End Get
    End Property
    Private xTelefon2 As String
    ReadOnly Property Telefon2() As String
        Get
            Return Me.GetValueOrEmpty(xTelefon2)
        End Get
    End Property
    Private xTelMobil As String
    ReadOnly Property TelMobil() As String
        Get
            Return xTelMobil
        End Get
    End Property
    Private xVertreter As String
    ''' <summary>
    ''' Settable after loading; a Nothing value is stored as String.Empty and the getter also maps
    ''' Nothing to empty.
    ''' </summary>
    Property Vertreter() As String
        Get
            Return Me.GetValueOrEmpty(xVertreter)
        End Get
        Set(value As String)
            If value Is Nothing Then
                xVertreter = String.Empty
            Else
                xVertreter = value
            End If
        End Set
    End Property

    Private xVornameAlle As String
    ReadOnly Property VornameAlle() As String
        Get
            ' The "-" marker set by the AdressID setter triggers a second lookup on the first
            ' read, and the result is cached in the field. If that lookup yields an empty string,
            ' it is cached too and no further lookup happens.
            If Not String.IsNullOrEmpty(xVornameAlle) Then
                If xVornameAlle = "-" Then
                    xVornameAlle = GibAlleVornamen()
                End If
            End If
            Return xVornameAlle
        End Get
    End Property


    ''' <summary>
    ''' Reloads the address by the stored ID with AdressDLL_KeinAustausch switched on and returns
    ''' the first name with both marker characters removed. Returns empty when the ID is not a
    ''' positive number or any error occurs.
    ''' </summary>
    Private Function GibAlleVornamen() As String
        Dim vsRes As String = String.Empty
        Try
            If Val(xAdressID) > 0 Then
                Dim oAdr As Adresse = Nothing
                With New AdressenClass
                    ' The flag is set only around this GetAdresse call on a throwaway instance and
                    ' then set back to False.
                    .AdressDLL_KeinAustausch = True
                    .GetAdresse(xAdressID, oAdr, "", "", True, False)
                    .AdressDLL_KeinAustausch = False
                End With
                With oAdr
                    If Not String.IsNullOrEmpty(.Vor) Then
                        vsRes = .Vor.Replace(Chr(183), String.Empty).Replace(Chr(193), String.Empty)
                    Else
                        vsRes = String.Empty
                    End If
                End With
            End If
        Catch ex As Exception
            'passiert
        End Try

        Return vsRes
    End Function

    Private xVorname As String
    ReadOnly Property Vorname() As String
        Get
            Return xVorname
        End Get
    End Property
    Private xVorNachName As String
    ReadOnly Property VorNachName() As String
        Get
            Return xVorNachName
        End Get
    End Property
    Private xAdressZusatz As String
    ReadOnly Property AdressZusatz() As String
        Get
            Return xAdressZusatz
        End Get
    End Property
    Private xPostfachPLZ As String
    ReadOnly Property PostfachPLZ() As String
        Get
            Return xPostfachPLZ
        End Get
    End Property
    Private xsVermerkZsatz As String
    ReadOnly Property sVermerkeZusaetze As String
        Get
            Return xsVermerkZsatz
        End Get
    End Property

    Private xsEVersand As String = Nothing
    ReadOnly Property EVersandVorgabe As String
        Get
            Return xsEVersand
        End Get
    End Property


    ''' <summary>
    ''' Maps a contact's own number to its 1-based array position by linear search. Example:
    ''' contacts numbered 7 and 12 stored at positions 1 and 2 give 2 for input 12. An input of 0,
    ''' or a number not found, returns the default 0.
    ''' </summary>
    Function APGibInternenAusEchtemIndex(ByVal vlIndex As Integer) As Integer
        Dim i As Integer
        If vlIndex Then
            For i = 1 To xAnzahlAnsprechpartner
                If xarrAnsprechp(i).lIndex = vlIndex Then
                    APGibInternenAusEchtemIndex = i
                    Exit For
                End If
            Next
        End If
    End Function

    ''' <summary>
    ''' Builds the display string for one contact and fills the ByRef outputs. A contact linked to
    ''' an address number is built from that loaded address as "Anrede Vor_Nachname"; otherwise it
    ''' is assembled from the contact's own fields. Any error leaves the string built so far,
    ''' possibly empty.
    ''' </summary>
    Private Function GetAnsprechpartnerString(ByVal clsAnsp As clsAnsprechpartner,
                                                ByRef vsBriefanrede As String,
                                                ByRef vsEMail As String,
                                                ByRef vsFax As String,
                                                Optional ByRef vsAbteilung As String = "") As String
        Dim vsPartnerString As String = String.Empty
        Dim vlAddressNummerInt As Integer = 0

        Try
            If Not clsAnsp Is Nothing Then
                With clsAnsp
                    ' A failing read of lAdressnummer leaves the number at 0, which sends the
                    ' contact to the field-based path below.
                    Try
                        vlAddressNummerInt = .lAdressnummer
                    Catch
                    End Try

                    If (vlAddressNummerInt > 0) Then
                        Dim oTmpRaAdr As Adresse = Nothing

                        With New AdressenClass
                            ' The linked address is loaded with different last two arguments than
                            ' the main lookup in the AdressID setter.
                            .GetAdresse(vlAddressNummerInt.ToString(), oTmpRaAdr, "", "", False, True)
                        End With

                        ' If the linked address cannot be loaded or has no Vor_Nachname, the ByRef
                        ' outputs are not touched and keep the caller's values.
                        If Not oTmpRaAdr Is Nothing Then
                            vsPartnerString = oTmpRaAdr.Vor_Nachname
                            If vsPartnerString.Length > 0 Then
                                Dim vsAnrede = oTmpRaAdr.Adr1
                                ' When the first address line is empty, the salutation falls back
                                ' on the same RADat(642) switch used by the AdressID setter.
                                If String.IsNullOrEmpty(vsAnrede) Then
                                    If RARuntime.Instance.RADat(642).Contains("P") Then
                                        vsAnrede = oTmpRaAdr.Code
                                    Else
                                        vsAnrede = oTmpRaAdr.sErsteAdressZeile
                                    End If
                                End If
                                If Not String.IsNullOrEmpty(vsAnrede) Then
                                    ' Only an exact "Herrn" is shortened; the caller converts
                                    ' "Herr " back to "Herrn " afterwards.
                                    If vsAnrede = ("Herrn") Then
                                        vsAnrede = ("Herr")
                                    End If
                                    vsPartnerString = vsAnrede & " " & vsPartnerString
                                End If

                                vsEMail = oTmpRaAdr.MAIL
                                vsFax = oTmpRaAdr.fax
                                vsAbteilung = String.Empty
                                vsBriefanrede = oTmpRaAdr.IAnr

                            End If

                            oTmpRaAdr = Nothing
                        End If
                    Else
                        vsBriefanrede = .sBriefanrede
                        vsEMail = .E_Mail
                        vsFax = .sFax
                        vsAbteilung = .sAbteilung

                        ' Empty parts leave double spaces, which the loop collapses. Example:
                        ' Anrede "Frau", empty title, Vorname "A", empty predicate, Nachname "B"
                        ' gives "Frau  A  B", reduced to "Frau A B".
                        vsPartnerString = Trim(.sAnrede & " " & .sTitel & " " & .sVorname & " " & .sAdelspraedikat & " " & .sNachname)
                        While InStr(vsPartnerString, "  ") > 0
                            vsPartnerString = Replace(vsPartnerString, "  ", " ")
                        End While
                    End If
                End With
            End If
        Catch

        End Try
        ' The parameter is passed ByVal, so this only clears the local reference; the caller's
        ' contact object is unaffected.
        clsAnsp = Nothing
        Return vsPartnerString
    End Function

    ''' <summary>
    ''' Normalizes Nothing and "" to String.Empty so getters using it never hand back Nothing.
    ''' </summary>
    Private Function GetValueOrEmpty(ByVal sValue As String) As String
        If String.IsNullOrEmpty(sValue) Then
            Return String.Empty
        Else
            Return sValue
        End If
    End Function

    ''' <summary>
    ''' Returns the text between the first and second occurrence of Chr(183), or of Chr(193) if
    ''' Chr(183) is absent. For "Anna", marker, "Maria", marker, "Luise" the result is "Maria". With
    ''' no closing marker, no marker at all, or nothing between the markers, the whole input is
    ''' returned unchanged.
    ''' </summary>
    Private Function GibVornameNurRufname(ByVal vsVorname As String) As String
        Dim liPos As Integer
        Dim vsErg As String

        liPos = InStr(vsVorname, Chr(183))
        If liPos > 0 Then
            vsErg = Mid(vsVorname, liPos + 1)
            liPos = InStr(vsErg, Chr(183))
            If liPos > 0 Then
                vsErg = Left(vsErg, liPos - 1)
            Else
                vsErg = String.Empty
            End If
        Else
            liPos = InStr(vsVorname, Chr(193))
            If liPos > 0 Then
                vsErg = Mid(vsVorname, liPos + 1)
                liPos = InStr(vsErg, Chr(193))
                If liPos > 0 Then
                    vsErg = Left(vsErg, liPos - 1)
                Else
                    vsErg = String.Empty
                End If
            Else
                vsErg = String.Empty
            End If
        End If
        If Len(vsErg) > 0 Then
            Return vsErg
        Else
            Return vsVorname
        End If

    End Function

    ''' <summary>
    ''' Derives a preset delivery label from the Zustellung bit flags, checked in priority order:
    ''' encrypted individual e-letter, client app for Sel "M", client e-letter, client e-mail
    ''' without the RA app bit, RA app. If none applies, beA with a non-empty BeaId, then web file
    ''' for Sel "M". A zero Zustellung gives an empty string; an exception returns its message as
    ''' the label.
    ''' </summary>
    Private Function GetPresetEVersand(ByRef oAdresse As Adresse) As String
        Dim sPresetVerschlüsselungsIconName As String = String.Empty

        Try
            Dim lTmp = oAdresse.Zustellung

            ' A non-zero flag value counts as True; with no delivery flags set, no branch runs and
            ' the label stays empty.
            If lTmp Then
                If (lTmp And AdressenClass.RAADRZUSTELLUNG.RAADRIND_EBRIEF_ENC) = AdressenClass.RAADRZUSTELLUNG.RAADRIND_EBRIEF_ENC Then
                    sPresetVerschlüsselungsIconName = "E-Brief verschlüsselt (individuell)"
                ElseIf ((lTmp And AdressenClass.RAADRZUSTELLUNG.RAADRIND_MANAPP) = AdressenClass.RAADRZUSTELLUNG.RAADRIND_MANAPP) AndAlso oAdresse.Sel = "M" Then
                    sPresetVerschlüsselungsIconName = "MANDANT APP"
                Else
                    If ((lTmp And AdressenClass.RAADRZUSTELLUNG.RAADRIND_EBRIEF_CLI) = AdressenClass.RAADRZUSTELLUNG.RAADRIND_EBRIEF_CLI) Then
                        Dim lTmpVerschlüsselung = oAdresse.Zustellungsverschluesselung
                        If (lTmpVerschlüsselung = AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG.RAZUSTELLUNGVERSCHLUESSELUNG_OHNE) Then
                            sPresetVerschlüsselungsIconName = "E-Brief unverschlüsselt"
                        Else
                            ' The encryption suffix is appended to the channel name, e.g.
                            ' "E-Brief" plus " verschlüsselt (Standard)" gives "E-Brief
                            ' verschlüsselt (Standard)".
                            sPresetVerschlüsselungsIconName = "E-Brief" & GetKryptingMethod(lTmpVerschlüsselung)
                        End If
                    ElseIf ((lTmp And AdressenClass.RAADRZUSTELLUNG.RAADRIND_EMAIL_CLI) = AdressenClass.RAADRZUSTELLUNG.RAADRIND_EMAIL_CLI) AndAlso (lTmp And AdressenClass.RAADRZUSTELLUNG.RAADRIND_RAAPP) <> AdressenClass.RAADRZUSTELLUNG.RAADRIND_RAAPP Then
                        Dim lTmpVerschlüsselung = oAdresse.Zustellungsverschluesselung
                        If (lTmpVerschlüsselung = AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG.RAZUSTELLUNGVERSCHLUESSELUNG_OHNE) Then
                            sPresetVerschlüsselungsIconName = "E-Mail unverschlüsselt"
                        Else
                            sPresetVerschlüsselungsIconName = "E-Mail" & GetKryptingMethod(lTmpVerschlüsselung)
                        End If
                    ElseIf (lTmp And AdressenClass.RAADRZUSTELLUNG.RAADRIND_RAAPP) = AdressenClass.RAADRZUSTELLUNG.RAADRIND_RAAPP Then
                        Dim lTmpAnrede = CInt(Val(oAdresse.AnrSchl))
                        ' The RA app label is only chosen for salutation keys 5 to 7; for other
                        ' keys the label stays empty and the beA and web file checks below still
                        ' run.
                        If lTmpAnrede >= 5 And lTmpAnrede <= 7 Then
                            sPresetVerschlüsselungsIconName = "RA APP"
                        End If
                    End If
                End If
                ' beA and web file are only fallbacks, considered when no channel above produced a
                ' label.
                If String.IsNullOrEmpty(sPresetVerschlüsselungsIconName) Then
                    If (lTmp And AdressenClass.RAADRZUSTELLUNG.RAADRIND_BEA) = AdressenClass.RAADRZUSTELLUNG.RAADRIND_BEA AndAlso Not String.IsNullOrEmpty(oAdresse.BeaId) Then
                        sPresetVerschlüsselungsIconName = "beA"
                    End If
                    If String.IsNullOrEmpty(sPresetVerschlüsselungsIconName) Then
                        If (lTmp And AdressenClass.RAADRZUSTELLUNG.RAADRIND_WEB) = AdressenClass.RAADRZUSTELLUNG.RAADRIND_WEB AndAlso oAdresse.Sel = "M" Then
                            sPresetVerschlüsselungsIconName = "WebAkte"
                        End If
                    End If
                End If

            End If

        Catch Ex As Exception
            'wei nicht 
            sPresetVerschlüsselungsIconName = Ex.Message
        End Try

        Return sPresetVerschlüsselungsIconName
    End Function

    ''' <summary>
    ''' Tests the encryption flags in a fixed order, standard, then individual, then Adobe PDF, and
    ''' returns the first match as a suffix beginning with a space. A value with none of these bits
    ''' returns " (unbekannt:" followed by the value and ")".
    ''' </summary>
    Private Function GetKryptingMethod(lValue As AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG) As String
        Dim Res As String
        If (lValue And AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG.RAZUSTELLUNGVERSCHLUESSELUNG_DEFSTD) = AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG.RAZUSTELLUNGVERSCHLUESSELUNG_DEFSTD Then
            Res = " verschlüsselt (Standard)"
        ElseIf (lValue And AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG.RAZUSTELLUNGVERSCHLUESSELUNG_INDIV) = AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG.RAZUSTELLUNGVERSCHLUESSELUNG_INDIV Then
            Res = " verschlüsselt (individuell)"
        ElseIf (lValue And AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG.RAZUSTELLUNGVERSCHLUESSELUNG_ADOBE) = AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG.RAZUSTELLUNGVERSCHLUESSELUNG_ADOBE Then
            Res = " PDF verschlüsselt (Adobe)"
        Else
            'Nie erwartet
            Res = " (unbekannt:" & lValue & ")"
        End If
        Return Res
    End Function
End Class
