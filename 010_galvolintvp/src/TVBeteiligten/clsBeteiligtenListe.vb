' Builds display rows for the participants of a clsAkte and turns participant codes into readable
' role labels. FuelleBeteiligtenBox walks the file's participant collection, loads each address
' through AdressenClass, can follow representative links and gather e-mail addresses, and writes
' one string per row into the caller's array. The columns in each row depend on flags that must be
' set through the write-only properties before the call. Role text comes from NBGibBezeichnung and
' its helpers, and unknown codes fall back to lookups in the mask files MASKEK1.TXT and
' MasKorW.msk, searched under the pool path first and then the data path. Both lookup tables are
' cached in instance fields, so each file is read once per instance unless that cache is cleared.
Imports galvolin.common.clsHelper
Imports galvolin.stm.clsAkte
Imports galvolin.stm
Imports galvolin.stm.[global]
Imports galvolin.common
Imports galvolin.common.[global].helper
Imports galvolin.common.ramain
Imports galvolin.spezfunc
Imports galvolin.common.Interfaces
Imports galvolin.common.[global]


Namespace TVBeteiligten
''' <summary>
''' Settings made through the properties stay in effect for every later call on the same instance,
''' because no method resets them.
''' </summary>
Public Class clsBeteiligtenListe

    ''' <summary>
    ''' Lookup table built by LesenMaskenDaten. Element 0 is a string with one character per mask
    ''' line: the code of that line, or a space if the line has none. Element n holds the
    ''' description from line n, so the 1-based InStr position of a code in element 0 is also the
    ''' index of its description.
    ''' </summary>
    Private marrAktenKz() As String
    ''' <summary>
    ''' Load state of marrAktenKz: 0 means not read yet, 1 means read successfully and 2 means
    ''' reading failed. State 2 stops later lookups from trying the file again and showing the error
    ''' box again.
    ''' </summary>
    Private mlAktenKzGelesen As Integer = 0

    ''' <summary>
    ''' Bit flags that can be combined with Or to choose which columns FuelleBeteiligtenBox writes.
    ''' All five together give 31, which is the upper limit accepted by AngezeigteDaten.
    ''' </summary>
    Public Enum Beteiligtendaten As Integer
        BDAdressNr = &H1
        BDKuerzel = &H2
        BDStatus = &H4
        BDEMail = &H8
        BDBetreff = &H10
    End Enum

    ''' <summary>
    ''' Defaults to 1 Or 2 Or 4 = 7, which gives address number, code and status, but no e-mail or
    ''' subject.
    ''' </summary>
    Private ml_WelcheDaten As Integer = Beteiligtendaten.BDAdressNr Or Beteiligtendaten.BDKuerzel Or Beteiligtendaten.BDStatus
    ''' <summary>
    ''' When True, columns are separated by spaces and padded with ErgaenzeSpaces instead of being
    ''' separated by tabs.
    ''' </summary>
    Private mb_OhneTabs As Boolean = False
    ''' <summary>
    ''' Switches FuelleBeteiligtenBox to a mode that writes rows only for Auftraggeber participants,
    ''' and it also forces e-mail addresses to be read.
    ''' </summary>
    Private mb_NurMandanten As Boolean = False
    ''' <summary>
    ''' When True, every contact person's e-mail is collected, not only the one selected for the
    ''' participant.
    ''' </summary>
    Private mb_AlleAnsprechpartner As Boolean = False

    ''' <summary>
    ''' Lookup string in the form "#code|description#code|description#". A value of length 1, such
    ''' as this initial "#", makes GibBeschreibungWeitereBeteiligte return codes unchanged. The file
    ''' is loaded only after this value is set to Nothing or an empty string.
    ''' </summary>
    Private ms_WeitereBeteiligte As String = "#"

    ''' <summary>
    ''' Assigning an empty string makes the next GibBeschreibungWeitereBeteiligte call reload the
    ''' table from MasKorW.msk.
    ''' </summary>
    Public Property sWeitereBeteiligteBeschreibungZuKuerzel() As String
        Get
            sWeitereBeteiligteBeschreibungZuKuerzel = ms_WeitereBeteiligte
        End Get
        Set(ByVal Value As String)
            ms_WeitereBeteiligte = Value
        End Set
    End Property
    Public WriteOnly Property AlleAnsprechpartner() As Boolean
        Set(ByVal Value As Boolean)
            mb_AlleAnsprechpartner = Value
        End Set
    End Property
    Public WriteOnly Property NurMandanten() As Boolean
        Set(ByVal Value As Boolean)
            mb_NurMandanten = Value
        End Set
    End Property
    Public WriteOnly Property OhneTabs() As Boolean
        Set(ByVal Value As Boolean)
            mb_OhneTabs = Value
        End Set
    End Property
    ''' <summary>
    ''' Values outside 1 to 31, including 0, are ignored, and the previous column selection is kept.
    ''' </summary>
    Public WriteOnly Property AngezeigteDaten() As Beteiligtendaten
        Set(ByVal Value As Beteiligtendaten)
            If Value > 0 And Value < 32 Then
                ml_WelcheDaten = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' One e-mail candidate for an output row. It holds the address, a readable contact name, an
    ''' origin text in parentheses shown next to the address, and the letter salutation used in
    ''' Auftraggeber-only mode.
    ''' </summary>
    Private Structure AnsprechPrEMail
        Dim sEmail As String
        Dim sAnsprP As String
        Dim sEmailHerkunft As String
        Dim sAnredeM As String
    End Structure

    ''' <summary>
    ''' Looks up the description for a code in ms_WeitereBeteiligte by finding "#code|" and taking
    ''' the text up to the next "#". Example: for "#AB|Text#" and code "AB", the match is at 1, the
    ''' "|" is at 4 and the closing "#" is at 9, so Mid(…, 5, 4) returns "Text". If nothing is
    ''' found, the code itself is returned, and an empty code returns "N.N.".
    ''' </summary>
    Public Function GibBeschreibungWeitereBeteiligte(ByVal vsKuerzel As String) As String
        Dim lOffset As Integer
        Dim lOffset2 As Integer
        Dim sKuerzel2 As String
        Dim sBeschreibung As String = String.Empty
        If vsKuerzel.Length = 0 Then
            sKuerzel2 = "N.N."
            Return sKuerzel2
        End If
        If String.IsNullOrEmpty(ms_WeitereBeteiligte) Then
            ' Loads the table on first use. LeseMaskeWeitereBet returns at least "#", so the field
            ' is never empty afterwards and the file is not read again.
            ms_WeitereBeteiligte = LeseMaskeWeitereBet()
        End If
        If ms_WeitereBeteiligte.Length > 1 Then
            lOffset = InStr(ms_WeitereBeteiligte, "#" & vsKuerzel & "|")
            If lOffset <> 0 Then
                ' Moves from the "#" of the match to the "|" after the code, so the description
                ' starts at the next character.
                lOffset = InStr(lOffset + 1, ms_WeitereBeteiligte, "|")
                lOffset2 = InStr(lOffset + 1, ms_WeitereBeteiligte, "#")
                If lOffset2 <> 0 Then
                    sBeschreibung = Mid(ms_WeitereBeteiligte, lOffset + 1, lOffset2 - lOffset - 1)
                End If
            End If
        End If
        If sBeschreibung.Length = 0 Then
            sKuerzel2 = vsKuerzel
        Else
            sKuerzel2 = sBeschreibung
        End If
        Return sKuerzel2
    End Function

    ''' <summary>
    ''' Maps a participant code to a label that depends on the case type and, for insolvency files,
    ''' on the status letter. Matching is case-sensitive, so "G" gives the first opposing party and
    ''' "g" the second. Codes not listed here are resolved through MASKEK1.TXT by GibBezZumKuerz,
    ''' which returns the code itself if it finds no description.
    ''' </summary>
    Public Function GibBezZumAktenbet(ByVal vsKuerzel As String, ByVal vlAktentyp As clsAkte.EnumAktentyp, ByVal vsIStatus As String) As String
        GibBezZumAktenbet = String.Empty
        ' Any runtime error leaves the label as the value assigned so far, which is an empty
        ' string unless a branch has already run.
        On Error Resume Next

        Select Case vsKuerzel
            Case "I1"
                If vlAktentyp = clsAkte.EnumAktentyp.Insolvensakte Then
                    GibBezZumAktenbet = "Insolvenzgericht"
                Else
                    GibBezZumAktenbet = "1.Instanz"
                End If
                Exit Function
            Case "I2"
                GibBezZumAktenbet = "2.Instanz"
                Exit Function
            ' An empty code is handled like "M", the main client, and its label depends on the
            ' case type.
            Case "", "M"
                Select Case vlAktentyp
                    Case clsAkte.EnumAktentyp.Notarakte
                        GibBezZumAktenbet = "1.Beteiligter"
                    Case clsAkte.EnumAktentyp.Insolvensakte
                        Select Case vsIStatus
                            Case "S", "T"
                                GibBezZumAktenbet = "Schuldner"
                            Case "G"
                                GibBezZumAktenbet = "Gläubiger"
                            Case Else
                                GibBezZumAktenbet = "Auftraggeber"
                        End Select
                    Case Else
                        GibBezZumAktenbet = "Mandant"
                End Select
            Case "G"
                Select Case vlAktentyp
                    Case clsAkte.EnumAktentyp.Notarakte
                        GibBezZumAktenbet = "2.Beteiligter"
                    Case clsAkte.EnumAktentyp.Insolvensakte
                        GibBezZumAktenbet = "Schuldner"
                    Case Else
                        GibBezZumAktenbet = "Gegner"
                End Select
            Case "g"
                Select Case vlAktentyp
                    Case clsAkte.EnumAktentyp.Notarakte
                        GibBezZumAktenbet = "3.Beteiligter"
                    Case clsAkte.EnumAktentyp.Insolvensakte
                        GibBezZumAktenbet = "Schuldner 2"
                    Case Else
                        GibBezZumAktenbet = "Gegner 2"
                End Select
            Case "R"
                If vlAktentyp = clsAkte.EnumAktentyp.Notarakte Then
                    GibBezZumAktenbet = "Grundbuch/HR"
                Else
                    GibBezZumAktenbet = "Rechtsschutz"
                End If
            Case Else
                GibBezZumAktenbet = GibBezZumKuerz(vsKuerzel)
        End Select
    End Function

    ''' <summary>
    ''' Fills varrBeteiligt from index 1 upward, one row per written participant or per collected
    ''' e-mail address; index 0 stays unused. Returns the highest index filled. Any exception ends
    ''' the loop, and the rows written up to the last completed participant are still counted.
    ''' </summary>
    Public Function FuelleBeteiligtenBox(ByRef myAkte As clsAkte, ByRef varrBeteiligt() As String) As Integer
        Dim I As Integer
        Dim K As Integer

        Dim sSection As String
        Dim sBezeichnung As String
        Dim sBezeichnung2 As String
        Dim sBezeichnungStatus As String
        Dim sAdressTextM As String
        Dim sInsolvenzStatus As String = String.Empty

        Dim lKennz As Integer
        Dim lIndex As Integer
        Dim lIndexMax As Integer
        Dim lAnzL As Integer

        Dim oAktB As clsAktenbeteiligter
        Dim oAnspr As clsAnsprechpartner

        Dim myAdresse As Adresse = Nothing

        Dim lAnzMitTel As Integer
        Dim lAnzGegTel As Integer
        Dim lMitUnterBet As Integer
        Dim lAnzEMail As Integer

        Dim sEMailMand As String
        Dim sEMailMand2 As String
        Dim sBetreffzeile1 As String

        Dim bEMailsMandMerken As Boolean
        Dim bMailObwohlNichtHaupt As Boolean
        Dim bVertreter As Boolean
        Dim bErfasseBeteiligten As Boolean
        Dim bBeteiligtenLesen As Boolean
        Dim bAnsprechpartnerLesen As Boolean

        Dim sEMails() As String
        Dim arrAnsprechVerEMail() As AnsprechPrEMail

        Try
            ' The case type is kept in lKennz so the status column can use case-specific labels,
            ' such as debtor and creditor in insolvency files.
            lKennz = myAkte.lAktenTyp
            If lKennz = clsAkte.EnumAktentyp.Insolvensakte Then
                sInsolvenzStatus = myAkte.sInsolvensverfahrensstatus
            End If
            ' These counts decide whether role labels get a number in front. For example,
            ' "2.Mandant" is used only when there is more than one Auftraggeber.
            lAnzMitTel = myAkte.colAktenbeteiligte.CountBeteiligte(RABeteiligtenArt.Auftraggeber)
            lAnzGegTel = myAkte.colAktenbeteiligte.CountBeteiligte(RABeteiligtenArt.Gegner)

            ' Replaces the caller's array with one sized from the participant count, so any
            ' earlier contents are lost.
            ReDim varrBeteiligt(0 To myAkte.colAktenbeteiligte.Count)

            If mb_OhneTabs Then
                sSection = " "
            Else
                sSection = vbTab
            End If
            ' Without e-mail reading this stays True, so every participant that has an address
            ' gets a row.
            bBeteiligtenLesen = True
            bAnsprechpartnerLesen = (ml_WelcheDaten And Beteiligtendaten.BDEMail) = Beteiligtendaten.BDEMail Or mb_NurMandanten

            ' sEMails records, at the same index as each written row, the e-mail shown in that
            ' row. EMailIstSchonInListe checks it so that an address is not repeated for later
            ' participants. It is only created here, which is why all duplicate checks sit inside
            ' bAnsprechpartnerLesen branches.
            If bAnsprechpartnerLesen Then ReDim sEMails(0 To 1)
            ' In Auftraggeber-only mode with the address-number flag, rows are kept even without
            ' an e-mail and also carry the address number, name and code.
            bEMailsMandMerken = mb_NurMandanten And (ml_WelcheDaten And Beteiligtendaten.BDAdressNr) = Beteiligtendaten.BDAdressNr

            ' The .GetAdresse calls below run on this AdressenClass instance, which is shared for
            ' all participants.
            With New galvolin.stm.AdressenClass

                lIndexMax = myAkte.colAktenbeteiligte.Count

                For I = 0 To lIndexMax
                    oAktB = myAkte.colAktenbeteiligte(I)
                    sAdressTextM = oAktB.lAdressnummer
                    ' The lookup is expected to fill myAdresse. If Nr is empty afterwards, the
                    ' participant is skipped and writes no row.
                    .GetAdresse(sAdressTextM, myAdresse, "", "", True, False)

                    If Len(myAdresse.Nr) Then

                        ' Plain-text e-mail lists show first name then last name; all other
                        ' layouts show last name then first name.
                        If mb_OhneTabs And bAnsprechpartnerLesen Then
                            sBezeichnung2 = myAdresse.Vor_Nachname
                        Else
                            sBezeichnung2 = myAdresse.Nach_Vorname
                        End If
                        If bAnsprechpartnerLesen Then

                            ' sEMailMand collects the numbers of visited representatives as "@n@"
                            ' entries so that a loop of cross-references stops.
                            sEMailMand = "@"
                            bVertreter = False
                            ' An Ver value starting with "A" points to another address number,
                            ' which is followed as a representative. Example: participant 100 with
                            ' Ver "A200", and address 200 with Ver "A100". The first step loads
                            ' 200 and records "@200@". The next step reaches 100, which is the
                            ' participant itself, so the loop stops with the original address
                            ' loaded. If a chain ends at 200 with no further "A", myAdresse stays
                            ' at 200.
                            Do While Left(myAdresse.Ver, 1) = "A" And Not bVertreter
                                ' The leading "A" is removed before the lookup, and this also
                                ' changes the Ver value held in myAdresse.
                                myAdresse.Ver = Mid(myAdresse.Ver, 2)
                                sEMailMand2 = myAdresse.Ver
                                .GetAdresse(sEMailMand2, myAdresse, "", "", True, False)
                                If Val(myAdresse.Nr) Then
                                    If InStr(sEMailMand, "@" & myAdresse.Nr & "@") = 0 _
                                       And myAdresse.Nr <> sAdressTextM Then
                                        sEMailMand = sEMailMand & myAdresse.Nr & "@"
                                    Else
                                        ' A representative seen a second time means a cycle, so
                                        ' the participant's own address is reloaded and the loop
                                        ' ends.
                                        If Not myAdresse.Nr = sAdressTextM Then
                                            .GetAdresse(sAdressTextM, myAdresse, "", "", True, False)
                                        End If
                                        bVertreter = True
                                    End If
                                End If
                            Loop
                            lAnzEMail = 0

                            ' Resets the candidates for this participant. Slot 0 is never used, so
                            ' the first candidate is always in slot 1.
                            ReDim arrAnsprechVerEMail(1)
                            If mb_AlleAnsprechpartner Then
                                bMailObwohlNichtHaupt = True
                            Else
                                ' The value 255 as lAnsprechpartnerNr is treated like "all contact
                                ' persons", but only when no representative replaced the address.
                                bMailObwohlNichtHaupt = myAdresse.Nr = sAdressTextM And oAktB.lAnsprechpartnerNr = 255
                            End If

                            ' Collects the main address e-mail first and then every contact
                            ' person's e-mail, skipping any address that an earlier row already
                            ' shows.
                            If bMailObwohlNichtHaupt Then
                                If Len(myAdresse.MAIL) _
                                   AndAlso Not EMailIstSchonInListe(myAdresse.MAIL, sEMails) Then
                                    lAnzEMail = 1
                                    arrAnsprechVerEMail(1).sEmail = myAdresse.MAIL
                                    If myAdresse.Nr <> sAdressTextM Then
                                        arrAnsprechVerEMail(1).sEmailHerkunft = "(Vertreter: " & _
                                                                                myAdresse.Nach_Vorname & ") "
                                    End If
                                End If
                                ' If the main e-mail was empty or a duplicate, lAnzEMail is still
                                ' 0 here, so the first contact person goes into slot 1 without
                                ' resizing.
                                If myAdresse.colAnsprechpartner.Count Then
                                    oAnspr = New clsAnsprechpartner
                                    For K = 0 To myAdresse.colAnsprechpartner.Count - 1
                                        oAnspr = myAdresse.colAnsprechpartner(K)
                                        If Not oAnspr Is Nothing _
                                           AndAlso Len(oAnspr.E_Mail) _
                                           AndAlso Not EMailIstSchonInListe(oAnspr.E_Mail, sEMails) Then
                                            lAnzEMail = lAnzEMail + 1
                                            ' The array starts with slots 0 and 1, so it only
                                            ' needs to grow from the second candidate onward.
                                            If lAnzEMail > 1 Then
                                                ReDim Preserve arrAnsprechVerEMail(0 To lAnzEMail)
                                            End If
                                            With oAnspr
                                                arrAnsprechVerEMail(lAnzEMail).sEmail = .E_Mail
                                                ' The salutation "Herrn" is turned into "Herr" plus
                                                ' surname; any other salutation is placed before the
                                                ' surname and trimmed.
                                                If .sAnrede = "Herrn" Then
                                                    arrAnsprechVerEMail(lAnzEMail).sAnsprP = "Herr " & .sNachname
                                                Else
                                                    arrAnsprechVerEMail(lAnzEMail).sAnsprP = _
                                                        Trim(.sAnrede & " " & .sNachname)
                                                End If
                                                ' A different Nr means the address loaded belongs to
                                                ' a representative, and the origin text shows that.
                                                If myAdresse.Nr <> sAdressTextM Then
                                                    arrAnsprechVerEMail(lAnzEMail).sEmailHerkunft = _
                                                        "(Ansprechp. d. Vertr.: " & arrAnsprechVerEMail(lAnzEMail).sAnsprP & ") "
                                                Else
                                                    arrAnsprechVerEMail(lAnzEMail).sEmailHerkunft = _
                                                        "(Ansprechpartner: " & arrAnsprechVerEMail(lAnzEMail).sAnsprP & ") "
                                                End If
                                                arrAnsprechVerEMail(lAnzEMail).sAnredeM = .sBriefanrede
                                            End With
                                        End If
                                    Next K
                                    oAnspr = Nothing
                                End If

                            Else
                                ' In single mode, the participant's own address uses the selected
                                ' contact person if lAnsprechpartnerNr is non-zero, and otherwise
                                ' falls back to the main e-mail. A representative's address always
                                ' uses its main e-mail.
                                If myAdresse.Nr = sAdressTextM Then
                                    If oAktB.lAnsprechpartnerNr Then
                                        oAnspr = New clsAnsprechpartner
                                        ' The contact is fetched by its number through item, not
                                        ' by position as in the loop above.
                                        oAnspr = myAdresse.colAnsprechpartner.item(oAktB.lAnsprechpartnerNr)
                                        If Not oAnspr Is Nothing Then
                                            If Len(oAnspr.E_Mail) Then
                                                lAnzEMail = 1
                                                With oAnspr
                                                    arrAnsprechVerEMail(1).sEmail = .E_Mail
                                                    If .sAnrede = "Herrn" Then
                                                        arrAnsprechVerEMail(1).sAnsprP = "Herr " & .sNachname
                                                    Else
                                                        arrAnsprechVerEMail(1).sAnsprP = Trim(.sAnrede & " " & .sNachname)
                                                    End If
                                                    arrAnsprechVerEMail(1).sEmailHerkunft = "(Ansprechpartner: " & _
                                                                        arrAnsprechVerEMail(1).sAnsprP & ") "
                                                    arrAnsprechVerEMail(1).sAnredeM = .sBriefanrede
                                                End With
                                            End If
                                        End If
                                        oAnspr = Nothing
                                    End If
                                    ' This fallback to the main e-mail is used when no contact was
                                    ' selected, the contact was not found, or the contact had no
                                    ' e-mail.
                                    If lAnzEMail = 0 Then
                                        If Len(myAdresse.MAIL) Then
                                            lAnzEMail = 1
                                            arrAnsprechVerEMail(1).sEmail = myAdresse.MAIL
                                        End If
                                    End If
                                Else
                                    If Len(myAdresse.MAIL) Then
                                        lAnzEMail = 1
                                        arrAnsprechVerEMail(1).sEmail = myAdresse.MAIL

                                        arrAnsprechVerEMail(1).sEmailHerkunft = "(Vertreter: " & _
                                            myAdresse.Nach_Vorname & ") "
                                    End If
                                End If
                                ' A duplicate address is cleared rather than dropped. In that case
                                ' the participant is skipped below, unless rows are kept anyway in
                                ' Auftraggeber-only address mode.
                                If lAnzEMail = 1 Then
                                    If (EMailIstSchonInListe(arrAnsprechVerEMail(1).sEmail, sEMails)) Then
                                        arrAnsprechVerEMail(1).sEmail = ""
                                    End If
                                End If
                            End If

                            ' Outside that mode, a participant is written only if its first
                            ' candidate has an e-mail.
                            If bEMailsMandMerken Then
                                bBeteiligtenLesen = True
                            Else
                                bBeteiligtenLesen = Len(arrAnsprechVerEMail(1).sEmail) > 0
                            End If

                        End If

                        If bBeteiligtenLesen Then

                            ' Makes the loop below run once, so a participant with no e-mail still
                            ' gets one row, using the empty slot 1.
                            If lAnzEMail = 0 Then
                                lAnzEMail = 1
                            End If

                            For K = 1 To lAnzEMail
                                bErfasseBeteiligten = False
                                ' Builds the code as a prefix plus rank plus the trimmed
                                ' Kennzeichen. For example, Gegner rank 2 with no Kennzeichen
                                ' gives "g2". Participants that are neither Auftraggeber nor
                                ' Gegner use only their Kennzeichen.
                                Select Case oAktB.lBeteiligtenArt
                                    Case RABeteiligtenArt.Auftraggeber
                                        sBezeichnung = "M" & oAktB.lRangfolge
                                    Case RABeteiligtenArt.Gegner
                                        sBezeichnung = "g" & oAktB.lRangfolge
                                        If mb_NurMandanten Then bErfasseBeteiligten = True
                                    Case Else
                                        sBezeichnung = ""
                                        If mb_NurMandanten Then bErfasseBeteiligten = True
                                End Select
                                sBezeichnung = sBezeichnung & Trim(oAktB.sKennzeichen)
                                ' In Auftraggeber-only mode, every other participant type is
                                ' skipped without using up a row index.
                                If bErfasseBeteiligten = False Then
                                    lIndex = lIndex + 1
                                    If mb_NurMandanten Then

                                        ' If the contact person had no letter salutation, the
                                        ' salutation field from the loaded address (IAnr) is used
                                        ' instead.
                                        If Len(arrAnsprechVerEMail(K).sAnredeM) = 0 Then
                                            arrAnsprechVerEMail(K).sAnredeM = myAdresse.IAnr
                                        End If

                                        ' Auftraggeber-only rows are "e-mail TAB salutation". With
                                        ' bEMailsMandMerken they are wrapped as address number,
                                        ' name, that pair, and the code.
                                        varrBeteiligt(lIndex) = _
                                            arrAnsprechVerEMail(K).sEmail & vbTab & _
                                            arrAnsprechVerEMail(K).sAnredeM

                                        If bEMailsMandMerken Then
                                            varrBeteiligt(lIndex) = _
                                                sAdressTextM & sSection & _
                                                sBezeichnung2 & sSection & _
                                                varrBeteiligt(lIndex) & vbTab & _
                                                sBezeichnung
                                        End If

                                    Else
                                        If (ml_WelcheDaten And Beteiligtendaten.BDAdressNr) = Beteiligtendaten.BDAdressNr Then

                                            ' ErgaenzeSpaces pads on the left here, so address
                                            ' numbers line up to the right in plain-text layout.
                                            If mb_OhneTabs Then
                                                varrBeteiligt(lIndex) = ErgaenzeSpaces(7, sAdressTextM, False) & " "
                                            Else
                                                varrBeteiligt(lIndex) = sAdressTextM & vbTab
                                            End If
                                        End If
                                        If (ml_WelcheDaten And Beteiligtendaten.BDKuerzel) = Beteiligtendaten.BDKuerzel Then
                                            If mb_OhneTabs Then
                                                varrBeteiligt(lIndex) = varrBeteiligt(lIndex) & _
                                                    ErgaenzeSpaces(5, sBezeichnung, True) & "  "
                                            Else
                                                varrBeteiligt(lIndex) = varrBeteiligt(lIndex) & _
                                                    sBezeichnung & vbTab
                                            End If
                                        End If
                                        varrBeteiligt(lIndex) = varrBeteiligt(lIndex) & sBezeichnung2
                                        ' The position passed for numbering is lUnterbeteiligte
                                        ' when it is non-zero, and the rank otherwise.
                                        If (ml_WelcheDaten And Beteiligtendaten.BDStatus) = Beteiligtendaten.BDStatus Then
                                            If oAktB.lUnterbeteiligte Then
                                                lMitUnterBet = oAktB.lUnterbeteiligte
                                            Else
                                                lMitUnterBet = oAktB.lRangfolge
                                            End If
                                            sBezeichnungStatus = _
                                                NBGibBezeichnung(oAktB.lBeteiligtenArt, lKennz, sInsolvenzStatus, sBezeichnung, lAnzMitTel, lAnzGegTel, lMitUnterBet)

                                            ' With e-mails, the row built so far is wrapped as
                                            ' "label (row): e-mail". Without e-mails, the label is
                                            ' appended in parentheses after a separator. An empty
                                            ' label leaves the row unchanged in the first case.
                                            If bAnsprechpartnerLesen Then
                                                If Len(sBezeichnungStatus) Then
                                                    varrBeteiligt(lIndex) = sBezeichnungStatus & " (" & _
                                                        varrBeteiligt(lIndex) & "): " & arrAnsprechVerEMail(K).sEmail
                                                End If
                                            Else
                                                If Len(sBezeichnungStatus) Then
                                                    sBezeichnungStatus = sSection & "(" & sBezeichnungStatus & ")"
                                                End If
                                                varrBeteiligt(lIndex) = varrBeteiligt(lIndex) & sBezeichnungStatus
                                            End If
                                        End If

                                        If bAnsprechpartnerLesen Then
                                            ' sEMails grows with lIndex so that its index always
                                            ' matches the row that showed the address.
                                            If lIndex > UBound(sEMails) Then
                                                ReDim Preserve sEMails(0 To lIndex)
                                            End If
                                            sEMails(lIndex) = arrAnsprechVerEMail(K).sEmail
                                            If Len(arrAnsprechVerEMail(K).sEmail) > 0 Then
                                                ' Plain-text layout puts the origin before the
                                                ' address, and the tab layout puts the address
                                                ' before the origin.
                                                If mb_OhneTabs Then
                                                    varrBeteiligt(lIndex) = varrBeteiligt(lIndex) & _
                                                        sSection & _
                                                        arrAnsprechVerEMail(K).sEmailHerkunft & vbTab & _
                                                        arrAnsprechVerEMail(K).sEmail
                                                Else
                                                    varrBeteiligt(lIndex) = varrBeteiligt(lIndex) & _
                                                        sSection & _
                                                        arrAnsprechVerEMail(K).sEmail & sSection & _
                                                        arrAnsprechVerEMail(K).sEmailHerkunft
                                                End If
                                            End If
                                        End If

                                        If (ml_WelcheDaten And Beteiligtendaten.BDBetreff) = Beteiligtendaten.BDBetreff Then
                                            sBetreffzeile1 = Trim(oAktB.sBetreffzeile1)
                                            If Len(sBetreffzeile1) = 0 OrElse Left(sBetreffzeile1, 1) = "*" Then
                                                sBetreffzeile1 = Trim(oAktB.sBetreffzeile2)
                                                If Len(sBetreffzeile1) = 0 OrElse Left(sBetreffzeile1, 1) = "*" Then
                                                    sBetreffzeile1 = Trim(oAktB.sBetreffzeile3)
                                                    If Left(sBetreffzeile1, 1) = "*" Then
                                                        sBetreffzeile1 = Nothing
                                                    End If
                                                End If
                                            End If
                                            varrBeteiligt(lIndex) = varrBeteiligt(lIndex) & "|" & sBetreffzeile1
                                        End If

                                    End If
                                End If
                            Next K
                        End If 'end bBeteiligtenLesen
                    End If
                    ' Updated after every participant, so an exception in a later participant
                    ' still returns the rows completed so far.
                    lAnzL = lIndex
                Next I

                myAdresse = Nothing

            End With
        Catch
            ' Errors are swallowed here, and the caller sees only a lower row count.
            oAnspr = Nothing
        End Try
        Return lAnzL
    End Function

    ''' <summary>
    ''' Returns the role text for the status column. It depends on the participant type, the case
    ''' type, the insolvency status, the code, and the numbers of Auftraggeber and Gegner. The code
    ''' "Vertreter" is treated as an empty code, and the resulting label is then passed through
    ''' VertrittEinmal. Runtime errors are skipped, and the label built so far is returned.
    ''' </summary>
    Public Function NBGibBezeichnung(ByVal vlBeteilArt As RABeteiligtenArt, ByVal vlAktentyp As clsAkte.EnumAktentyp, _
                                        ByVal vsIStatus As String, ByVal vsKennz As String, ByVal vlAnzM As Integer, _
                                        ByVal vlAnzG As Integer, ByVal vlIndex As Integer) As String

        Dim sBez As String
        Dim bIstVertreter As Boolean = False
        Dim sIndex As String = String.Empty
        On Error Resume Next

        If vsKennz = ("Vertreter") Then
            bIstVertreter = True
            vsKennz = String.Empty
        End If

        Select Case vlBeteilArt
            Case RABeteiligtenArt.weitereBeteiligte
                Select Case vsKennz
                    Case "FA"
                        NBGibBezeichnung = "Finanzamt"
                    Case "GB"
                        NBGibBezeichnung = "Grundbuchamt"
                    Case "HR"
                        NBGibBezeichnung = "Handelsregister"
                    Case vbNullString, String.Empty
                        NBGibBezeichnung = "Behörde/Gericht"
                    Case Else
                        ' Codes like "I3" give "3.Instanz". "I1" gives the court label in
                        ' insolvency files. Any other code is returned unchanged.
                        sBez = Mid(vsKennz, 2)
                        If IsNumeric(sBez) _
                           AndAlso Left(vsKennz, 1) = "I" Then
                            If sBez = "1" And vlAktentyp = clsAkte.EnumAktentyp.Insolvensakte Then
                                NBGibBezeichnung = "Insolvenzgericht"
                            Else
                                NBGibBezeichnung = sBez & ".Instanz"
                            End If
                        Else
                            NBGibBezeichnung = vsKennz
                        End If
                End Select
            Case RABeteiligtenArt.Auftraggeber
                NBGibBezeichnung = GibAuftraggeberBezeichnung( _
                    vlAktentyp, vsIStatus, vlAnzM, vlIndex)
            Case RABeteiligtenArt.Gegner
                NBGibBezeichnung = GibGegnerBezeichnung( _
                    vlAktentyp, vsIStatus, vlAnzG, vlIndex)
            Case RABeteiligtenArt.gegnerischerBevollmächtigter

                ' With several opposing parties the label names which one is represented. For
                ' example, vlAnzG = 3 and vlIndex = 2 in an ordinary file gives "Bevollmächtigter
                ' 2.Gegner".
                If vlAnzG > 1 Then
                    sBez = "Bevollmächtigter " & _
                        GibGegnerBezeichnung( _
                        vlAktentyp, vsIStatus, vlAnzG, vlIndex)
                Else
                    Select Case vlAktentyp
                        Case clsAkte.EnumAktentyp.Notarakte
                            sBez = "Beteiligter"
                        Case clsAkte.EnumAktentyp.Insolvensakte
                            Select Case vsIStatus
                                Case "S", "T"
                                    sBez = "Gläubigerbevollmächtigter"
                                Case "G"
                                    sBez = "Schuldnerbevollmächtigter"
                                Case Else
                                    sBez = "Bevollmächtigter"
                            End Select
                        Case Else
                            sBez = "Gegnerbevollmächtigter"
                    End Select

                End If
                NBGibBezeichnung = sBez
            Case RABeteiligtenArt.VersicherungsNummer
                ' The client label is added only when there are several clients. For example,
                ' vlAnzM = 2 and vlIndex = 1 gives "Rechtsschutz 1.Mandant".
                If vlAnzM > 1 Then
                    sIndex = " " & GibAuftraggeberBezeichnung(vlAktentyp, vsIStatus, vlAnzM, vlIndex)
                End If

                If vlAktentyp = clsAkte.EnumAktentyp.Notarakte Then
                    NBGibBezeichnung = "Grundbuch/HR" & sIndex
                Else
                    NBGibBezeichnung = "Rechtsschutz" & sIndex
                End If

            Case RABeteiligtenArt.weitereBeteiligteName
                NBGibBezeichnung = GibBeschreibungWeitereBeteiligte((vsKennz))
            Case Else
                Select Case vsKennz
                    Case "UBM"
                        NBGibBezeichnung = "Unterbeteiligter " & GibAuftraggeberBezeichnung( _
                            vlAktentyp, vsIStatus, vlAnzM, vlIndex)
                    Case "UBG"
                        NBGibBezeichnung = "Unterbeteiligter " & GibGegnerBezeichnung( _
                            vlAktentyp, vsIStatus, vlAnzG, vlIndex)
                    Case "KOAN"
                        If vlAnzM > 1 Then
                            sIndex = " " & GibAuftraggeberBezeichnung(vlAktentyp, vsIStatus, vlAnzM, vlIndex)
                        End If
                        NBGibBezeichnung = "Korrespondenzanwalt" & sIndex
                    Case Else
                        If Len(vsKennz) = 0 Then
                            vsKennz = "N.N."
                        End If
                        ' For these types the number is added as a suffix when needed. For
                        ' example, code "X" with vlAnzM = 2 and vlIndex = 2 gives "X/M2".
                        If vlBeteilArt = RABeteiligtenArt.Auftraggeber2 Then
                            If vlAnzM > 1 Then
                                sIndex = "/M" & vlIndex
                            End If
                            NBGibBezeichnung = vsKennz & sIndex
                        ElseIf vlBeteilArt = RABeteiligtenArt.Gegner2 Then
                            If vlAnzG > 1 Then
                                sIndex = "/G" & vlIndex
                            End If
                            NBGibBezeichnung = vsKennz & sIndex
                        ElseIf vlBeteilArt = RABeteiligtenArt.Bürge Then
                            NBGibBezeichnung = vsKennz
                        Else
                            NBGibBezeichnung = vsKennz

                        End If
                End Select

        End Select

        If bIstVertreter = True Then
            NBGibBezeichnung = VertrittEinmal(NBGibBezeichnung)
        End If

    End Function

    ''' <summary>
    ''' Linear search that stops at the first exact match. Empty slots in the list hold empty
    ''' strings, so callers check that an address is non-empty before asking.
    ''' </summary>
    Private Function EMailIstSchonInListe(ByVal vsEMail As String, _
                                          ByRef varrEMail() As String) As Boolean
        Dim I As Integer
        Dim bSchonDrin As Boolean = False
        For I = 0 To UBound(varrEMail)
            If varrEMail(I) = vsEMail Then
                bSchonDrin = True
                Exit For
            End If
        Next I
        Return bSchonDrin
    End Function

    ''' <summary>
    ''' Returns the client label for the case type, with the position in front when there is more
    ''' than one client. For example, vlAnzM = 3 and vlIndex = 2 gives "2.Mandant". In insolvency
    ''' files the status letter decides between debtor and creditor.
    ''' </summary>
    Private Function GibAuftraggeberBezeichnung(ByVal vlAktentyp As clsAkte.EnumAktentyp, ByVal vsIStatus As String, _
                                                ByVal vlAnzM As Integer, ByVal vlIndex As Integer) As String
        Dim bez As String

        Select Case vlAktentyp
            Case clsAkte.EnumAktentyp.Notarakte
                bez = "Beteiligter"
            Case clsAkte.EnumAktentyp.Insolvensakte
                Select Case vsIStatus
                    Case "S", "T"
                        bez = "Schuldner"
                    Case "G"
                        bez = "Gläubiger"
                    Case Else
                        bez = "Auftraggeber"
                End Select
            Case Else
                bez = "Mandant"
        End Select
        If vlAnzM > 1 Then
            bez = vlIndex & "." & bez
        End If
        Return bez
    End Function

    ''' <summary>
    ''' Mirrors GibAuftraggeberBezeichnung for the other side. In insolvency files status "G" gives
    ''' "Schuldner" and every other status gives "Gläubiger", with the same numbering rule.
    ''' </summary>
    Private Function GibGegnerBezeichnung(ByVal vlAktentyp As clsAkte.EnumAktentyp, ByVal vsIStatus As String,
                                          ByVal vlAnzG As Long, ByVal vlIndex As Long) As String
        Dim bez As String
        Select Case vlAktentyp
            Case clsAkte.EnumAktentyp.Notarakte
                bez = "Beteiligter"
            Case clsAkte.EnumAktentyp.Insolvensakte
                If vsIStatus <> "G" Then
                    bez = "Gläubiger"
                Else
                    bez = "Schuldner"
                End If
            Case Else
                bez = "Gegner"
        End Select
        If vlAnzG > 1 Then
            bez = vlIndex & "." & bez
        End If
        Return bez
    End Function
    ''' <summary>
    ''' Loads MASKEK1.TXT on the first call and then finds the code's position in element 0.
    ''' Example: lines "Bank ¦ B", a line without a code, and "Post ¦ P" give element 0 "B P", so
    ''' code "P" is found at 3 and marrAktenKz(3) = "Post" is returned. If no description is found,
    ''' the code is returned unchanged, and any exception also keeps the code.
    ''' </summary>
    Private Function GibBezZumKuerz(ByVal vsKuerzel As String) As String
        Dim lOffset As Integer
        Dim sBezeichnung As String = String.Empty
        Dim sErgebnis As String = vsKuerzel
        Try
            ' The load is attempted only while the state is 0. A failure sets state 2, so the file
            ' is never retried.
            If mlAktenKzGelesen = 0 Then
                If LesenMaskenDaten(marrAktenKz) Then
                    mlAktenKzGelesen = 1
                Else
                    mlAktenKzGelesen = 2
                End If
            End If
            If mlAktenKzGelesen = 1 Then
                lOffset = InStr(marrAktenKz(0), vsKuerzel)
                If lOffset Then
                    sBezeichnung = marrAktenKz(lOffset)
                End If
            End If
            If sBezeichnung.Length Then
                sErgebnis = sBezeichnung
            End If
        Catch
        End Try
        Return sErgebnis
    End Function

    ''' <summary>
    ''' Builds the table described for marrAktenKz from MASKEK1.TXT. It returns True only when the
    ''' whole file was processed. A missing file returns False after a message box, and a read error
    ''' also shows a message and returns False.
    ''' </summary>
    Private Function LesenMaskenDaten(ByRef varrKuerz() As String) As Boolean
        Dim lIndex As Integer

        Dim sMaskenName As String
        Dim sMaske As String
        Dim sZeile As String
        Dim lOffset As Integer
        Dim sNeueZeile As String

        Dim arrZeilen() As String

        Dim myFile As System.IO.FileStream = Nothing
        Dim byteArray() As Byte
        Dim bReturn As Boolean = False

        ' Fehlerbehandlung

        Try
            ' Bezeichnungen vom Datenträger einlesen
            ' Umgebung 
            sMaskenName = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) & "mas\" & "MASKEK1.TXT"

            ' Datei vorhanden?
            If RARuntime.Instance.RAFileExist(sMaskenName) = 0 Then
                ' Falls back from the pool path to the data path and gives up only if neither
                ' location has the file.
                sMaskenName = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath) & "mas\" & "MASKEK1.TXT"
                If RARuntime.Instance.RAFileExist(sMaskenName) = 0 Then
                    MsgBox("MASKEK1.TXT nicht vorhanden!", MsgBoxStyle.Exclamation, _
                           "clsBeteiligtenListe - Fehler")
                    GoTo LAB_EXIT
                End If
            End If

            ' Maskendatei lesen:
            myFile = New System.IO.FileStream(sMaskenName, IO.FileMode.Open)
            ' An empty file gives an upper bound of -1, which results in a zero-length array.
            ReDim byteArray(myFile.Length - 1)

            myFile.Read(byteArray, 0, CInt(myFile.Length))
            myFile.Close()

            ' The bytes are decoded with the system default encoding and then passed through
            ' RAToAnsi before being split into lines.
            sMaske = System.Text.Encoding.Default.GetString(byteArray)
            sMaske = RARuntime.Instance.RAToAnsi(sMaske)

            arrZeilen = Split(sMaske, vbNewLine)

            ' Sized one larger than the number of lines, because element 0 holds the code string
            ' and line n is stored at n + 1.
            ReDim varrKuerz(UBound(arrZeilen) + 1)

            For lIndex = 0 To UBound(arrZeilen)
                sZeile = arrZeilen(lIndex)

                ' Only the text after the Chr(166) separator counts as a code, and only if it is
                ' exactly one character long after trimming. Every other line adds a space to
                ' element 0, so each character position still matches its line.
                lOffset = InStr(sZeile, Chr(166))
                If Not lOffset = 0 Then
                    sNeueZeile = Trim(Mid(sZeile, lOffset + 1))

                    If Len(sNeueZeile) = 1 Then
                        varrKuerz(0) = varrKuerz(0) & sNeueZeile
                        varrKuerz(lIndex + 1) = Trim(Mid(sZeile, 1, lOffset - 1))
                    Else
                        varrKuerz(0) = varrKuerz(0) & " "
                    End If

                Else
                    varrKuerz(0) = varrKuerz(0) & " "
                End If

            Next lIndex
            bReturn = True
        Catch
            MsgBox("Fehler (Nr." & Err.Number.ToString & ") beim Lesen der MASKEK1.TXT:" & vbCr & Err.Description, MsgBoxStyle.Exclamation, _
                   "clsBeteiligtenListe - Fehler")
        End Try
' Reached both after a missing file and after normal processing, so the stream is disposed in
' every case.
LAB_EXIT:
        If Not myFile Is Nothing Then
            myFile.Dispose()
        End If
        Return bReturn
    End Function

    ''' <summary>
    ''' Pads vsSource to a column width by adding two spaces for each missing character. With
    ''' bRechts the spaces go after the text, otherwise before it. Example: width 7 and "123" give
    ''' eight spaces plus "123". Strings at or above the width are returned unchanged and are not
    ''' shortened.
    ''' </summary>
    Private Function ErgaenzeSpaces(ByVal vlLenMax As Integer, ByVal vsSource As String, ByVal vbRechts As Boolean) As String
        Dim lLenS As Integer = Len(vsSource)
        If lLenS >= vlLenMax Then
            ErgaenzeSpaces = vsSource
        Else
            If vbRechts Then
                ErgaenzeSpaces = vsSource & Space((vlLenMax - lLenS) * 2)
            Else
                ErgaenzeSpaces = Space((vlLenMax - lLenS) * 2) + vsSource
            End If
        End If
    End Function

    ''' <summary>
    ''' Builds the "#code|description#" string for ms_WeitereBeteiligte from MasKorW.msk. Each
    ''' tab-separated line contributes its first field as the code, if it is 1 to 4 characters long,
    ''' and its second field as the description. A missing file returns "#". A read error returns
    ''' the entries collected so far and shows a message box.
    ''' </summary>
    Private Function LeseMaskeWeitereBet() As String
        Dim sMASDatei As String
        Dim sText As String()
        Dim sZeile As String
        Dim lIndex As Integer
        Dim sKuerzel As String
        Dim sBez As String
        Dim lLenKuerz As Integer
        Dim lOffset As Integer
        Dim myFile As System.IO.FileStream = Nothing
        Dim sErgebnis As String = String.Empty
        ' Fehlerbehandlung
        Try
            ' Starting with "#" gives every entry a leading delimiter, which the "#code|" search
            ' in GibBeschreibungWeitereBeteiligte relies on.
            sErgebnis = "#"

            ' Umgebung
            sMASDatei = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) & "mas\" & "MasKorW.msk"

            ' Datei vorhanden?
            If RARuntime.Instance.RAFileExist(sMASDatei) = 0 Then
                sMASDatei = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath) & "mas\" & "MasKorW.msk"
                If RARuntime.Instance.RAFileExist(sMASDatei) = 0 Then
                    LeseMaskeWeitereBet = sErgebnis
                    GoTo liz_Exit
                End If
            End If

            ' Datei lesen
            myFile = New System.IO.FileStream(sMASDatei, IO.FileMode.Open)
            Dim byteArray() As Byte
            ReDim byteArray(myFile.Length - 1)
            myFile.Read(byteArray, 0, CInt(myFile.Length))
            myFile.Close()
            Dim sHelp As String = System.Text.Encoding.Default.GetString(byteArray)
            sText = Split(sHelp, vbNewLine)

            ' #B#|Bearbeiter|...
            For lIndex = 0 To UBound(sText)
                ' Lines without a tab are skipped. For example, "AB<TAB>Text<TAB>more" adds
                ' "AB|Text#", because anything after the second tab is cut off.
                sZeile = sText(lIndex)
                lOffset = InStr(sZeile, vbTab)
                If lOffset Then

                    sKuerzel = Trim(Left(sZeile, lOffset - 1))
                    lLenKuerz = Len(sKuerzel)
                    If lLenKuerz > 0 And lLenKuerz < 5 Then
                        sBez = Mid(sZeile, lOffset + 1)
                        lOffset = InStr(sBez, vbTab)
                        If lOffset > 0 Then
                            sBez = Left(sBez, InStr(sBez, vbTab) - 1)
                        End If
                        sErgebnis = sErgebnis & sKuerzel & "|" & Trim(sBez) & "#"
                    End If
                End If
            Next
            LeseMaskeWeitereBet = sErgebnis
        Catch
            LeseMaskeWeitereBet = sErgebnis
            MsgBox("Fehler (Nr." & Str(Err.Number) & ") beim Lesen der " & "MasKorW.msk" & _
                    ":" & Chr(13) & Err.Description, MsgBoxStyle.Exclamation)
        End Try
' Reached both when no file is found and after reading, so the stream is disposed in both cases.
liz_Exit:
        If Not myFile Is Nothing Then
            myFile.Dispose()
        End If
    End Function


End Class
End Namespace
