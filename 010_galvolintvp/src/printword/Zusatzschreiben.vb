' Gathers what is needed to print additional letters for an Akte: fixed letter settings plus the
' Akte's participants. The constructor first reads the settings from clsIniPrepare and the runtime
' profile. It then loads the participants, sorting them into Mandanten for copies and
' Zustellanwaelte, and picks a court name and court file reference. Callers read the properties
' and then walk both lists with GetNextMandant and GetNextChosenAnwalt. Both of those methods
' consume state, so counts and selections should be read before iterating. Loading another Akte
' through either GibAlleAnwaelteUndMandantenZurAkte overload replaces both lists.
Option Explicit On
Imports System.Collections.Generic
Imports galvolin.common.ramain
Imports galvolin.common
Imports galvolin.common.contracts
Imports System.ComponentModel

Namespace printword
#Region "Zusatzschreiben"
'---------------------------------------------------------
Public Class Zustellanwalt
    ''' <summary>
    ''' One lawyer found among the Akte's participants. ID is a 1-based running number given in load
    ''' order. Chosen starts True and is cleared by GetNextChosenAnwalt.
    ''' </summary>
    Public AName As String
    Public Adressnummer As Integer
    Public Beteiligtenindex As Integer
    ''' <summary>
    ''' True only for entries taken from a Nebenintervenient participant marked "S"; False for
    ''' entries from Gegnerischer_Beteiligtenvertreter.
    ''' </summary>
    Public KeinBevollmaechtigter As Boolean
    Public ID As Integer
    Public Chosen As Boolean
End Class
'---------------------------------------------------------
Public Class MandantFuerAbschrift
    ''' <summary>
    ''' One Mandant participant. The loader always leaves MName empty, so only Adressnummer and
    ''' Beteiligtenindex (from lRangfolge) carry data.
    ''' </summary>
    Public MName As String
    Public Adressnummer As Integer
    Public Beteiligtenindex As Integer
End Class
'---------------------------------------------------------
Public Class Zusatzschreiben
    Private sTextBekennerschreiben As String
    Private sBK As String
    Private sTextZUST As String
    Private sTextKB As String
    Private sGFAnwalt As String
    Private sGFfuerMandant As String
    Private sZusatztext As String
    ''' <summary>
    ''' Clamped to 0..2 after reading. 0 means not prechecked, 2 is passed on unchanged by
    ''' AutoZustellWert, and 1 maps to 1.
    ''' </summary>
    Private iVoreinAutoZustell As Integer 'bool und optional als Integer
    Private bWieAbschrift As Boolean

    ''' <summary>
    ''' Ini path passed to the constructor; the Anschreiben keys EmfBek and EmfBekD are read from
    ''' it.
    ''' </summary>
    Private sIniFileL As String
    Private sIniFIleG As String 'für Standardfunktionen (Brief wegdrucken & Zustellanwalt anlegen, ggf Abrechnung)
    ''' <summary>
    ''' Both lists are Nothing until an Akte has been loaded, and become Nothing again when loading
    ''' finds no entries. Callers must test for Nothing, not only for a zero count.
    ''' </summary>
    Private lstAnwaelte As Generic.List(Of Zustellanwalt)
    Private lstMandanten As Generic.List(Of MandantFuerAbschrift)
    Private myAkte As stm.clsAkte
    ''' <summary>
    ''' Cursor for GetNextMandant; nothing in this class rewinds it after the constructor sets it to
    ''' 0.
    ''' </summary>
    Private iIndexMandant As Integer
    ''' <summary>
    ''' Stays -1 until an Akte has been loaded and is 0 afterwards. AnwaelteAnzahl returns it while
    ''' the lawyer list is Nothing, so -1 means not read and 0 means read but without lawyers.
    ''' </summary>
    Private iGelesenAberLeer As Integer

    Private oXPTrace As xptrace.XPTrace = Nothing

    Public ReadOnly Property Briefkopf() As String
        Get
            Return sBK
        End Get
    End Property

    Public Property Kurzbrieftextbaustein() As String
        Get
            Return sTextKB
        End Get
        Set(sKBTB As String)
            ' Nothing is stored as an empty string, so after a set the getter never returns
            ' Nothing; the other string setters below follow the same rule.
            If sKBTB Is Nothing Then
                sTextKB = String.Empty
            Else
                sTextKB = sKBTB
            End If
        End Set
    End Property
    Public Property Zusatztext() As String
        Get
            Return sZusatztext
        End Get
        Set(value As String)
            If value Is Nothing Then
                sZusatztext = String.Empty
            Else
                sZusatztext = value
            End If
        End Set
    End Property

    Public ReadOnly Property Zustelltextbaustein() As String
        Get
            Return sTextZUST
        End Get
    End Property

    Public Property GrussformelAnwalt() As String
        Get
            Return sGFAnwalt
        End Get
        Set(sGrAnw As String)
            If sGrAnw Is Nothing Then
                sGFAnwalt = String.Empty
            Else
                sGFAnwalt = sGrAnw
            End If
        End Set
    End Property
    Public Property GrussformelMandant() As String
        Get
            Return sGFfuerMandant
        End Get
        Set(sGrMand As String)
            If sGrMand Is Nothing Then
                sGFfuerMandant = String.Empty
            Else
                sGFfuerMandant = sGrMand
            End If
        End Set
    End Property
    'wenn true: Angaben zum Verteiler als Fußnote etc das Ergebnis dieses Hilfsmittels bitte zwischenspeichern
    Public ReadOnly Property DruckenWieAbschrift() As Boolean
        Get
            Return bWieAbschrift
        End Get
    End Property


    'wenn Feld Gerichtsaktenzeichen gefüllt werden soll:
    Public Property Gerichtsname() As String
    ''' <summary>
    ''' Gerichtsname and this property are assigned together by the Akte loader, and only when a
    ''' court participant yields both a name and a reference. Loading another Akte without such a
    ''' participant leaves both unchanged.
    ''' </summary>
    Public Property Gerichtsaktenzeichen() As String

    Public Property Empfangsbekenntnis() As String
        Get
            Return sTextBekennerschreiben
        End Get
        Set(sOutFile As String)
            If sOutFile Is Nothing Then
                sTextBekennerschreiben = String.Empty
            Else
                sTextBekennerschreiben = sOutFile
            End If
        End Set
    End Property
    Public ReadOnly Property EmpfangsbekenntnisPreChecked() As Boolean
        Get
            ' True only when LiesZustelldaten found an existing file for the configured EmfBek
            ' mode, or when a caller has set a non-empty path.
            Return Not String.IsNullOrEmpty(sTextBekennerschreiben)
        End Get
    End Property

    Public ReadOnly Property AutoZustellPreChecked() As Boolean
        Get
            ' True for the stored values 1 and 2.
            Return iVoreinAutoZustell <> 0
        End Get
    End Property
    Public ReadOnly Property AutoZustellWert() As Integer
        Get
            ' Example: a stored 2 returns 2, while a stored 0 or 1 returns 1, so the value is
            ' usable even when AutoZustellPreChecked is False.
            If iVoreinAutoZustell = 2 Then
                Return 2
            Else
                Return 1
            End If
        End Get
    End Property

    Public ReadOnly Property MandantenAnzahl() As Integer
        Get
            If lstMandanten Is Nothing Then Return 0
            Return lstMandanten.Count
        End Get
    End Property
    Public ReadOnly Property AnwaelteAnzahl() As Integer
        Get
            ' Returns -1 before any Akte was loaded and 0 when one was loaded but held no lawyers.
            If lstAnwaelte Is Nothing Then Return iGelesenAberLeer
            Return lstAnwaelte.Count
        End Get
    End Property

    ''' <summary>
    ''' Returns the list object itself, so changing Chosen through it affects
    ''' GibAnzahlAusgewaehltAnwalt and GetNextChosenAnwalt.
    ''' </summary>
    Public ReadOnly Property Zustellanwaelte() As Generic.List(Of Zustellanwalt)
        Get
            Return lstAnwaelte
        End Get
    End Property

    Public ReadOnly Property Mandanten() As Generic.List(Of MandantFuerAbschrift)
        Get
            Return lstMandanten
        End Get
    End Property

    Public ReadOnly Property Aktenobjekt() As stm.clsAkte
        Get
            Return myAkte
        End Get
    End Property
    Public ReadOnly Property WWDruckIni() As String
        Get
            Return sIniFIleG
        End Get
    End Property

    ''' <summary>
    ''' Counts the entries that still have Chosen set and returns 0 when the list is Nothing.
    ''' Because GetNextChosenAnwalt clears Chosen, the count drops by one for each lawyer fetched.
    ''' </summary>
    Public Function GibAnzahlAusgewaehltAnwalt() As Integer
        Dim iAnz As Integer

        If lstAnwaelte IsNot Nothing Then
            For Each oAnwalt As Zustellanwalt In lstAnwaelte
                If oAnwalt.Chosen Then
                    iAnz += 1
                End If
            Next
        End If
        Return iAnz
    End Function
    ''' <summary>
    ''' Sets Chosen on every entry with the given ID and returns True if at least one matched. IDs
    ''' are unique running numbers from the loader, so this can also re-select an entry already
    ''' consumed by GetNextChosenAnwalt.
    ''' </summary>
    Public Function ChangeChosenForAnwalt(iID As Integer, bChosen As Boolean) As Boolean
        Dim bret As Boolean = False

        If lstAnwaelte IsNot Nothing Then
            For Each oAnwalt As Zustellanwalt In lstAnwaelte
                If oAnwalt.ID = iID Then
                    oAnwalt.Chosen = bChosen
                    bret = True
                End If
            Next
        End If
        Return bret
    End Function

    ''' <summary>
    ''' Returns Mandanten in list order and advances the cursor. Once the end is passed, or when the
    ''' list is Nothing, it returns Nothing.
    ''' </summary>
    Public Function GetNextMandant() As MandantFuerAbschrift
        Dim oMandant As MandantFuerAbschrift = Nothing

        If lstMandanten IsNot Nothing Then
            If iIndexMandant < lstMandanten.Count Then
                oMandant = lstMandanten(iIndexMandant)
                iIndexMandant += 1
            Else
                'nix machen
            End If
        End If

        Return oMandant
    End Function

    ''' <summary>
    ''' Returns the first entry still marked Chosen and clears its flag, so repeated calls yield
    ''' each chosen lawyer once, in list order, then Nothing. Example: with IDs 1, 2 and 3 chosen
    ''' and 2 deselected, the calls return 1, then 3, then Nothing.
    ''' </summary>
    Public Function GetNextChosenAnwalt() As Zustellanwalt
        Dim oAnwalt As Zustellanwalt = Nothing

        If lstAnwaelte IsNot Nothing Then
            For Each oKandidat As Zustellanwalt In lstAnwaelte
                If oKandidat.Chosen Then
                    oKandidat.Chosen = False 'soll pro Abruf der Nachfolger, aber nur einmal als Chosen erkannt werden...
                    oAnwalt = oKandidat
                    Exit For
                End If
            Next
        End If

        Return oAnwalt
    End Function

    ''' <summary>
    ''' oTrace must be stored before LiesZustelldaten runs, because that method logs through it.
    ''' myAkte is reset to Nothing so the loader treats the given Akte as new. An Akte object takes
    ''' precedence over sAktenNr.
    ''' </summary>
    Public Sub New(ByVal sIni As String, ByVal sAktenNr As String, ByRef oTrace As xptrace.XPTrace, Optional oAkte As stm.clsAkte = Nothing)
        oXPTrace = oTrace

        sIniFileL = sIni
        sIniFIleG = Nothing

        sBK = Nothing
        sTextKB = Nothing
        sTextZUST = Nothing
        sGFAnwalt = Nothing
        sGFfuerMandant = Nothing

        bWieAbschrift = False
        myAkte = Nothing
        iGelesenAberLeer = -1

        ' Settings are read before any Akte is loaded; they do not depend on the Akte.
        LiesZustelldaten()
        lstMandanten = Nothing
        lstAnwaelte = Nothing
        iIndexMandant = 0

        If oAkte IsNot Nothing Then
            GibAlleAnwaelteUndMandantenZurAkte(oAkte)
        Else
            GibAlleAnwaelteUndMandantenZurAkte(sAktenNr)
        End If
    End Sub

    ''' <summary>
    ''' Reads the fixed letter settings. clsIniPrepare supplies the letter head number, texts and
    ''' greetings, and the runtime profile decides which Empfangsbekenntnis file to use.
    ''' </summary>
    Private Sub LiesZustelldaten()
        Dim sValue As String

        If oXPTrace.RADebugFlag(0) Then
            oXPTrace.Monitor("Zusatzschreiben", "LiesZustelldaten")
        End If

        ' The ini helper is disposed when this block ends, so every value needed later is copied
        ' into fields here.
        Using oIni As New clsIniPrepare("Zusatzschreiben")
            With oIni
                sIniFIleG = .sWWDRCKiniPfad

                'Zustell-Daten
                .GetDatenZustellanschreiben()

                ' These members are read only after GetDatenZustellanschreiben has filled them.
                iVoreinAutoZustell = .lAnzahlDEF
                ' Example: 5 becomes 2 and -1 becomes 0.
                If iVoreinAutoZustell < 0 Then iVoreinAutoZustell = 0
                If iVoreinAutoZustell > 2 Then iVoreinAutoZustell = 2
                ' A letter head number of zero yields an empty Briefkopf; any other number is
                ' formatted as text with a leading "#".
                If .lBK <> 0 Then
                    sBK = "#" & Format(.lBK, "")
                Else
                    sBK = String.Empty
                End If
                sTextZUST = Trim(.sTextZUST)
                sTextKB = Trim(.sTextKB)
                sGFAnwalt = Trim(.sGFAnwalt)
                sGFfuerMandant = Trim(.sGFfuerMandant)

            End With
        End Using

        ' DruckenWieAbschrift is True when runtime data entry 601 contains "P".
        bWieAbschrift = RARuntime.Instance.RADat(601).Contains("P")
        'Empfangsbekenntnis?
        sValue = RARuntime.Instance.RAGetProfile("Anschreiben", "EmfBek", "", sIniFileL)

        ' A missing key is treated as mode 0. Val of a non-numeric value also gives 0, so both
        ' fall to Case Else.
        If String.IsNullOrEmpty(sValue) Then sValue = "0"
        Select Case Val(sValue)
            Case 1
                ' Mode 1 uses the fixed STANDARD\EB1.RTF below the workstation's data path, after
                ' RAAddBackSlash has been applied to that path.
                sTextBekennerschreiben = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath) & "STANDARD\EB1.RTF"
            Case 2
                ' Mode 2 takes the file path from key EmfBekD of the same ini.
                sTextBekennerschreiben = RARuntime.Instance.RAGetProfile("Anschreiben", "EmfBekD", String.Empty, sIniFileL)
            Case Else
                sTextBekennerschreiben = String.Empty
        End Select

        ' A configured file that RAFileExist reports as 0 is dropped, so
        ' EmpfangsbekenntnisPreChecked stays False.
        If sTextBekennerschreiben.Length > 0 AndAlso RARuntime.Instance.RAFileExist(sTextBekennerschreiben) = 0 Then
            sTextBekennerschreiben = String.Empty
        End If

        If oXPTrace.RADebugFlag(4) Then
            oXPTrace.Monitor("Zusatzschreiben", "LiesZustelldaten")
        End If
    End Sub

    ''' <summary>
    ''' Loads by number. An empty number, or the number of the Akte already held, returns False
    ''' without changes. Otherwise the Akte is fetched with Helper.GetAkte and passed to the object
    ''' overload, whose result is returned.
    ''' </summary>
    Public Function GibAlleAnwaelteUndMandantenZurAkte(ByVal sAktennummer As String) As Boolean
        If oXPTrace.RADebugFlag() Then
            oXPTrace.Monitor("Zusatzschreiben", "GibAlleAnwUndMandZurAkte(2)")
        End If
        If String.IsNullOrEmpty(sAktennummer) Then
            If oXPTrace.RADebugFlag() Then
                oXPTrace.Monitor("Zusatzschreiben", "GibAlleAnwUndMandZurAkte(2)", "keine Akte")
            End If
            Return False
        End If

        If myAkte Is Nothing OrElse myAkte.sAktennummer <> sAktennummer Then
            Return GibAlleAnwaelteUndMandantenZurAkte(Helper.GetAkte(sAktennummer, False))
        End If

        If oXPTrace.RADebugFlag() Then
            oXPTrace.Monitor("Zusatzschreiben", "GibAlleAnwUndMandZurAkte(2)", "Akte unverändert")
        End If
        Return False
    End Function

    ''' <summary>
    ''' Rebuilds both lists from the Akte's participants and returns True. It returns False without
    ''' touching state when oAkte is Nothing or has the same number as the Akte already held.
    ''' Exceptions inside the loop are logged and swallowed, so the lists can be partly filled while
    ''' True is still returned.
    ''' </summary>
    Public Function GibAlleAnwaelteUndMandantenZurAkte(ByRef oAkte As stm.clsAkte) As Boolean
        Dim iAnzAnw As Integer = 0
        Dim oMdt As MandantFuerAbschrift
        Dim oAw As Zustellanwalt
        Dim lAdressnr As Integer
        Dim sAnwalt As String
        Dim iGerichtAnz As Integer
        Dim iGerichtMax As Integer
        Dim sGericht As String
        Dim sBetreff As String

        Try
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Eintritt) Then
                oXPTrace.Monitor("Zusatzschreiben", "GibAlleAnwUndMandZurAkte")
            End If

            If oAkte Is Nothing OrElse (myAkte IsNot Nothing AndAlso oAkte.sAktennummer = myAkte.sAktennummer) Then
                If oXPTrace.RADebugFlag(XPtraceSysDebug.Austritt) Then
                    oXPTrace.Monitor("Zusatzschreiben", "GibAlleAnwUndMandZurAkte", "Akte unverändert oder ohne")
                End If
                Return False
            Else
                ' The new lists and myAkte are set before the loop, so a failure midway still
                ' leaves this Akte recorded as the current one.
                lstAnwaelte = New Generic.List(Of Zustellanwalt)
                lstMandanten = New Generic.List(Of MandantFuerAbschrift)
                myAkte = oAkte

                If myAkte IsNot Nothing Then 'neu: Zusatzschreiben bei Akte & Zusatzschreiben ohne...
                    ' Marks the lawyers as read, so AnwaelteAnzahl reports 0 instead of -1 if none
                    ' are found.
                    iGelesenAberLeer = 0
                    For Each oAktb As stm.clsAktenbeteiligter In myAkte.colAktenbeteiligte
                        If oAktb IsNot Nothing Then
                            With oAktb
                                ' Only four participant kinds are used; every other kind is
                                ' skipped.
                                Select Case .lBeteiligtenArt
                                    Case stm.RABeteiligtenArt.Mandant
                                        oMdt = New MandantFuerAbschrift()
                                        oMdt.Adressnummer = .lAdressnummer
                                        oMdt.MName = String.Empty 'ist egal
                                        ' Mandanten keep their lRangfolge as index and are added
                                        ' in the order of colAktenbeteiligte.
                                        oMdt.Beteiligtenindex = .lRangfolge
                                        If oXPTrace.RADebugFlag Then
                                            oXPTrace.Monitor("GibAlleAnwUndMandZurAkte", "add Mandant")
                                        End If
                                        lstMandanten.Add(oMdt)
                                    Case stm.RABeteiligtenArt.Gegnerischer_Beteiligtenvertreter
                                        lAdressnr = .lAdressnummer
                                        ' The participant counts only when its address resolves to
                                        ' a lawyer name; an empty or Nothing result gives Len 0
                                        ' and skips it.
                                        sAnwalt = StecktHinterAdresseEinAnwalt(lAdressnr.ToString)
                                        If Len(sAnwalt) Then
                                            oAw = New Zustellanwalt
                                            ' IDs run 1, 2, 3 across both lawyer kinds in load
                                            ' order and are the keys for ChangeChosenForAnwalt.
                                            ' Every new lawyer starts as Chosen.
                                            iAnzAnw += 1
                                            oAw.ID = iAnzAnw
                                            oAw.Adressnummer = lAdressnr
                                            ' For this kind the index comes from lUnterbeteiligte,
                                            ' while Nebenintervenient entries use lRangfolge.
                                            oAw.Beteiligtenindex = .lUnterbeteiligte
                                            oAw.KeinBevollmaechtigter = False
                                            oAw.AName = sAnwalt
                                            oAw.Chosen = True
                                            If oXPTrace.RADebugFlag Then
                                                oXPTrace.Monitor("GibAlleAnwUndMandZurAkte", "add GBEV")
                                            End If
                                            lstAnwaelte.Add(oAw)
                                        Else
                                            If oXPTrace.RADebugFlag Then
                                                oXPTrace.Monitor("GibAlleAnwUndMandZurAkte", "GBEV kein Anwalt")
                                            End If
                                        End If
                                    Case stm.RABeteiligtenArt.Nebenintervenient
                                        ' Only participants whose trimmed Kennzeichen is exactly
                                        ' "S" are considered, and they are flagged
                                        ' KeinBevollmaechtigter.
                                        If Not String.IsNullOrEmpty(.sKennzeichen) AndAlso .sKennzeichen.Trim() = "S" Then
                                            lAdressnr = .lAdressnummer
                                            sAnwalt = StecktHinterAdresseEinAnwalt(lAdressnr.ToString)
                                            If Len(sAnwalt) Then
                                                oAw = New Zustellanwalt
                                                iAnzAnw += 1
                                                oAw.ID = iAnzAnw
                                                oAw.Adressnummer = lAdressnr
                                                oAw.Beteiligtenindex = .lRangfolge
                                                oAw.KeinBevollmaechtigter = True 'spezial-typ
                                                oAw.AName = sAnwalt
                                                oAw.Chosen = True
                                                If oXPTrace.RADebugFlag Then
                                                    oXPTrace.Monitor("GibAlleAnwUndMandZurAkte", "add Streithelfer")
                                                End If
                                                lstAnwaelte.Add(oAw)
                                            Else
                                                If oXPTrace.RADebugFlag Then
                                                    oXPTrace.Monitor("GibAlleAnwUndMandZurAkte", "Streithelfer kein Anwalt")
                                                End If
                                            End If

                                        End If
                                    Case stm.RABeteiligtenArt.Sachbearbeiter_Gericht

                                        Dim s As String = .sKennzeichen
                                        If Not String.IsNullOrEmpty(s) Then
                                            s = s.Trim()
                                            ' Kennzeichen must be "I" plus one character, which
                                            ' gives the rank. The highest rank that has a court
                                            ' address and a reference wins, whatever the order.
                                            ' Example: "I1" then "I3" gives rank 3. "I0", "I12" or
                                            ' "IX" never qualify, since the rank must exceed the
                                            ' starting maximum of 0 and the length must be 2.
                                            If s.StartsWith("I") And s.Length = 2 Then
                                                iGerichtAnz = Val(s.Substring(1))
                                                If iGerichtAnz > iGerichtMax Then
                                                    sGericht = GibGericht(.lAdressnummer)
                                                    If Not String.IsNullOrEmpty(sGericht) Then
                                                        sBetreff = oAktb.sBetreffzeile1
                                                        ' The first subject line is used unless it is empty
                                                        ' or starts with "*"; in that case the second line
                                                        ' is used.
                                                        If String.IsNullOrEmpty(sBetreff) OrElse sBetreff.StartsWith("*") Then
                                                            sBetreff = oAktb.sBetreffzeile2
                                                        End If
                                                        If Not String.IsNullOrEmpty(sBetreff) Then
                                                            Gerichtsname = sGericht
                                                            Gerichtsaktenzeichen = sBetreff
                                                            ' The maximum rises only when both a name and a
                                                            ' reference were found, so a lower-ranked court can
                                                            ' still win if a higher one lacks them.
                                                            iGerichtMax = iGerichtAnz
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If

                                    Case Else
                                        'nix
                                End Select
                            End With
                        End If
                    Next
                Else
                    If oXPTrace.RADebugFlag Then
                        oXPTrace.Monitor("GibAlleAnwUndMandZurAkte", "keine Akte, keine Daten")
                    End If
                End If
            End If
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Fehler) Then 'fehler
                oXPTrace.Monitor("Zusatzschreiben", "GibAlleAnwUndMandZurAkte", ex.Message)
            End If
        End Try
        ' Empty lists are turned back into Nothing, matching the state before any load.
        If lstAnwaelte.Count() = 0 Then
            lstAnwaelte = Nothing
        End If
        If lstMandanten.Count() = 0 Then
            lstMandanten = Nothing
        End If

        If oXPTrace.RADebugFlag(XPtraceSysDebug.Austritt) Then
            oXPTrace.Monitor("Zusatzschreiben", "GibAlleAnwUndMandZurAkte")
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns the address name if Helper.HandeltEsSichUmEinGerichtOderSo accepts the name and
    ''' note, otherwise Nothing. Lookup errors are logged and also give Nothing, so the caller skips
    ''' that participant.
    ''' </summary>
    Private Function GibGericht(ByVal iAdressNr As Integer) As String
        Dim sret As String = Nothing
        Dim oAdr As stm.Adresse = Nothing

        Try

            Dim oSAdr As New stm.AdressenClass

            oSAdr.GetAdresse(iAdressNr.ToString, oAdr, , , True, True)


            If Helper.HandeltEsSichUmEinGerichtOderSo(oAdr.Nam, oAdr.Notiz) Then
                sret = oAdr.Nam
                If oXPTrace.RADebugFlag Then
                    oXPTrace.Monitor("Zusatzschreiben", "GibGericht ok:", sret)
                End If
            Else
                If oXPTrace.RADebugFlag Then
                    oXPTrace.Monitor("Zusatzschreiben", "GibGericht false:", oAdr.Nam)
                End If
            End If
        Catch ex As Exception
            If oXPTrace.RADebugFlag(4) Then
                oXPTrace.Monitor("Zusatzschreiben", "GibGericht", ex.Message)
            End If
        End Try

        Return sret
    End Function
    ''' <summary>
    ''' Builds a lawyer salutation followed by the surname text for an address. Returns Nothing when
    ''' the address is not a lawyer, has no Nr, or the number is 0 or not numeric; errors are
    ''' logged, not thrown.
    ''' </summary>
    Private Function StecktHinterAdresseEinAnwalt(ByVal vsAdressNr As String) As String
        Dim oAdr As stm.Adresse = Nothing
        Dim sanm As String = Nothing
        Dim sret As String = Nothing

        Try
            ' Val gives 0 for "0" or a non-numeric string, which converts to False and skips the
            ' lookup.
            If Val(vsAdressNr) Then
                Dim oSAdr As New stm.AdressenClass

                oSAdr.GetAdresse(vsAdressNr, oAdr, , , True, True)
                If Not String.IsNullOrEmpty(oAdr.Nr) Then

                    ' Example: AnrSchl "6" gives "RAe" followed by the surname text. Keys 0 and 9
                    ' fall back to Adr1, which is accepted only if it contains "RA" or
                    ' "Rechtsanw". Key 8 and any unlisted key yield Nothing.
                    Select Case Val(oAdr.AnrSchl)
                        Case 5
                            sanm = "RA"
                        Case 6
                            sanm = "RAe"
                        Case 7
                            sanm = "RAin"
                        Case 0, 9
                            sanm = oAdr.Adr1
                            If Not sanm.Contains("RA") AndAlso Not sanm.Contains("Rechtsanw") Then
                                If oXPTrace.RADebugFlag Then
                                    oXPTrace.Monitor("StecktHinterAdresseEinAnwalt", sanm & " ungültig")
                                End If
                                sanm = Nothing
                            End If
                        Case 8
                            'nix; bei sach(bearbeiter) besser nach RA-name suchen!

                    End Select

                    If Not String.IsNullOrEmpty(sanm) Then
                        ' Trim removes the joining space when the surname text is empty.
                        sret = String.Concat(sanm, " ", oAdr.sNachnameMitAkadUndAdel).Trim
                    End If
                End If
            End If
        Catch ex As Exception
            If oXPTrace.RADebugFlag(4) Then
                oXPTrace.Monitor("Zusatzschreiben", "StecktHinterAdresseEinAnwalt", ex.Message)
            End If
        End Try

        If oXPTrace.RADebugFlag Then
            If sret Is Nothing Then
                oXPTrace.Monitor("Zusatzschreiben", "StecktHinterAdresseEinAnwalt", "falsch")
            Else
                oXPTrace.Monitor("Zusatzschreiben", "StecktHinterAdresseEinAnwalt", sret)
            End If
        End If
        Return sret
    End Function
End Class
'---------------------------------------------------------
#End Region
End Namespace
