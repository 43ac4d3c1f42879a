' Builds a fixed catalogue of text-block placeholders, grouped by topic, for use through the
' ITextbausteine interface. Init fills a list of seven clsTBSListe groups: one general file-data
' group, then six party groups. Each group holds clsTBS entries made from code and label pairs.
' The general group comes straight from the oAllgAktendaten table. The six party tables are first
' generated from the single oBetMuster pattern by InitPlatzhalter, so it must run before any
' InitBeteiligten call. A shared lazily created instance serves most callers, while the public
' constructor builds a separate catalogue with its own separator choice.
Imports talrevik.central.user.[interface].components

Namespace Textbausteine
    Public NotInheritable Class clsTBSStammdaten
        Implements IDisposable
        Implements ITextbausteine

#Region ""

        ''' <summary>
        ''' Shared singleton behind Instance; Dispose on any instance clears it, so the next
        ''' Instance call builds a fresh catalogue.
        ''' </summary>
        Private Shared oInstance As clsTBSStammdaten
        ''' <summary>
        ''' Read by GibDieBezeichnung to decide whether labels starting with "!" are kept; Init
        ''' always sets it to True before building the groups.
        ''' </summary>
        Private bNeue As Boolean

        ''' <summary>
        ''' Seven groups in fixed order: index 0 is the general file data, and indexes 1 to 6 are
        ''' the parties in the order Init adds them. It is Nothing only after Dispose.
        ''' </summary>
        Private oTBSListe As List(Of clsTBSListe) = Nothing

        ''' <summary>
        ''' Returns Nothing instead of failing when the list is gone after Dispose or the index is
        ''' at or past the group count. For example, index 7 gives Nothing.
        ''' </summary>
        Public ReadOnly Property TBSListe(iIndex As Integer) As clsTBSListe Implements ITextbausteine.TBSListe
            Get
                Dim oListe As clsTBSListe = Nothing

                If oTBSListe IsNot Nothing Then
                    If iIndex < oTBSListe.Count Then
                        oListe = oTBSListe.Item(iIndex)
                    End If
                End If

                Return oListe
            End Get
        End Property

        ''' <summary>
        ''' Gives 0 after Dispose, so a caller looping up to this count never touches a cleared
        ''' list.
        ''' </summary>
        Public ReadOnly Property TBSListCount() As Integer Implements ITextbausteine.TBSListCount
            Get
                If oTBSListe IsNot Nothing Then
                    Return oTBSListe.Count
                Else
                    Return 0
                End If
            End Get
        End Property

        ''' <summary>
        ''' Creates the instance on first access through the private constructor, which always uses
        ''' False for the tab-separator flag.
        ''' </summary>
        Public Shared ReadOnly Property Instance() As clsTBSStammdaten
            Get
                If oInstance Is Nothing Then
                    oInstance = New clsTBSStammdaten
                End If
                Return oInstance
            End Get
        End Property

        Private Sub New()
            Init(False)
        End Sub

        ''' <summary>
        ''' Builds an independent catalogue that is not stored in oInstance, so its separator
        ''' setting does not affect the shared one.
        ''' </summary>
        Public Sub New(bTrennerIstTab As Boolean)
            Init(bTrennerIstTab)
        End Sub

        ''' <summary>
        ''' Can be called again on a live instance to rebuild everything with another separator
        ''' setting. It replaces the whole list rather than appending to it.
        ''' </summary>
        Public Sub Init(bTrennerIstTab As Boolean)
            oTBSListe = New List(Of clsTBSListe)
            bNeue = True

            ' Must come first, because the six party arrays stay Nothing until this fills them and
            ' InitBeteiligten reads their Length.
            InitPlatzhalter()

            ' Adding order fixes the indexes used by TBSListe, so moving these lines changes which
            ' group a caller gets for a given index.
            oTBSListe.Add(InitAllgemeineAktendaten(bTrennerIstTab))
            oTBSListe.Add(InitBeteiligten("Auftraggeber/1. Beteiligter", oAuftrag1Beteil, bTrennerIstTab))
            oTBSListe.Add(InitBeteiligten("Bevollmächtigter (Adressnummer 1)", oBevollmächtigter, bTrennerIstTab))
            oTBSListe.Add(InitBeteiligten("Gegner/3. Beteiligter", oGegner1Beteiligter, bTrennerIstTab))
            oTBSListe.Add(InitBeteiligten("Bevollmächtigter/Gegner 2/2. Beteiligter", oBevollmächtigerGegner2, bTrennerIstTab))
            oTBSListe.Add(InitBeteiligten("Streitverkündeter", oStreitverk, bTrennerIstTab))
            oTBSListe.Add(InitBeteiligten("Streitverkündeter Bevollmächtigter", oStreitverkBev, bTrennerIstTab))

        End Sub

        ''' <summary>
        ''' Rows of placeholder code and label for the general group, used as they stand without "!"
        ''' or "|" handling. The {"", ""} row is not Nothing, so it still becomes an entry with an
        ''' empty code and label.
        ''' </summary>
        Private oAllgAktendaten(,) As String = {
                                            {"$1", "Betreffzeile 1 aus Korrespondenzadresse"},
                                            {"$2", "Betreffzeile 2 aus Korrespondenzadresse"},
                                            {"$3", "Betreffzeile 3 aus Korrespondenzadresse"},
                                            {"$4", "Aktenkurzbezeichnung"},
                                            {"$5", "Aktenkurzbezeichnung gedreht"},
                                            {"$6", "Aktennummer"},
                                            {"$7", "Aktenlangbezeichnung"},
                                            {"$7s", "Aktenlangbezeichnung (lang)"},
                                            {"$8", "Aktenkurzbezeichnung"},
                                            {"$8s", "Aktenkurzbezeichnung (lang)"},
                                            {"$9", "Anzahl Auftraggeber"},
                                            {"$10", "Gegenstandswert"},
                                            {"$56", "Aktuelles Datum"},
                                            {"$57", "Aktennummer mit Aktensachbearbeiter, Referat und Aktenkennzeichen"},
                                            {"$58", "Diktatzeichen (aktueller Benutzer)"},
                                            {"$69", "Aktensachbearbeiter"},
                                            {"$69b", "beA SAFE-ID des Aktensachbearbeiters"},
                                            {"$70", "Vorsteuerabzug Mandant zur Akte"},
                                            {"$71", "Ablagenummer"},
                                            {"$72", "Ablagedatum"},
                                            {"$73", "Aktenkennzeichen"},
                                            {"$74", "Aktenbemerkung (Bemerkung Aktenvorblatt)"},
                                            {"$75", "Anlagedatum"},
                                            {"$76", "Aufbewahrungsdauer"},
                                            {"$77", "Status Prüfung GwG"},
                                            {"", ""},
                                            {"$B+", "Block beginnen"},
                                            {"$B-", "Block beenden"},
                                            {"(#)", "Nummerierung (innerhalb Block)"}
                                            }

        ''' <summary>
        ''' Placeholder suffixes shared by every party. A "|" separates two label variants, of which
        ''' only the part after it is shown, and a leading "!" marks a label that GibDieBezeichnung
        ''' may hide.
        ''' </summary>
        Private oBetMuster(,) As String = {
                                               {"1", "Anrede"},
                                               {"1a1", "Adresskennzeichen 1"},
                                               {"1a2", "Adresskennzeichen 2"},
                                               {"1a3", "Adresskennzeichen 3"},
                                               {"1n", "Anrede Nominativ"},
                                               {"1r", "Anrede Rechtsanwalt"},
                                               {"2", "Adresszusatz und ggf. Vertreter"},
                                               {"2v", "Vertreter"},
                                               {"2v1", "Vertreter 2-zeilig 1.Zeile"},
                                               {"2v2", "Vertreter 2-zeilig 2.Zeile"},
                                               {"3", "Vor- und Nachname"},
                                               {"3a", "Nur Vorname (alle)"},
                                               {"3n", "Nur Nachname"},
                                               {"3v", "Nur Vorname (Rufname)"},
                                               {"3x", "Nachname, Vorname"},
                                               {"4", "Nachname"},
                                               {"4b1", "!Betreffzeile 1"},
                                               {"4b2", "!Betreffzeile 2"},
                                               {"4b3", "!Betreffzeile 3"},
                                               {"5", "Straße"},
                                               {"6", "Ort"},
                                               {"7", "Telefon und Fax|Telefon 1 und Fax"},
                                               {"7e", "E-Mail"},
                                               {"7f", "Nur Telefaxnummer"},
                                               {"7h", "Homepage"},
                                               {"7m", "Nur Mobil"},
                                               {"7t", "Alle Telefonnummern ohne Fax|Nur Telefonnummer 1"},
                                               {"7u", "Nur Telefonnummer 2"},
                                               {"8", "Bank"},
                                               {"8a", "Bank: Nur Name Ort BLZ"},
                                               {"8b", "Bank: Nur Kontonummer"},
                                               {"8c", "Bank: Nur BIC"},
                                               {"8d", "Bank: Nur IBAN"},
                                               {"9", "Geburtsdatum oder Handelsregisternummer"},
                                               {"9b", "Geburtsort oder Registergericht"},
                                               {"9n", "Staatsangehörigkeit"},
                                               {"9u", "Steuer-ID"},
                                               {"0", "Geburtsname und Vertretungsverhältnis"},
                                               {"0a", "Nur Vertretungsverhältnis"},
                                               {"0b", "Nur Geburtsname"},
                                               {"0c", "Ansprechpartner"},
                                               {"0d1", "Adresse 2-zeilig 1.Zeile"},
                                               {"0d2", "Adresse 2-zeilig 2.Zeile"},
                                               {"0e", "E-Versand aus Adressfenster"},
                                               {"0g", "Geburtsdaten (geb. am, Name, Ort)"},
                                               {"0s", "Steuer-ID"},
                                               {"0v", "Vorsteuerabzug"}
                                           }

        ''' <summary>
        ''' Per-party copies of oBetMuster with full codes in column 0. They are created by
        ''' InitPlatzhalter, not by field initialisers.
        ''' </summary>
        Private oAuftrag1Beteil(,) As String
        Private oBevollmächtigter(,) As String
        Private oGegner1Beteiligter(,) As String
        Private oBevollmächtigerGegner2(,) As String
        Private oStreitverk(,) As String
        Private oStreitverkBev(,) As String

        Private Sub InitPlatzhalter()
            Const sPresse As String = "$"
            Dim i As Integer
            Dim bNull As Boolean
            Dim iMax As Integer

            ' Highest row index of the pattern; each party array gets that many rows plus one,
            ' with two columns.
            iMax = UBound(oBetMuster, 1)

            ReDim oAuftrag1Beteil(iMax, 1)
            ReDim oBevollmächtigter(iMax, 1)
            ReDim oGegner1Beteiligter(iMax, 1)
            ReDim oBevollmächtigerGegner2(iMax, 1)
            ReDim oStreitverk(iMax, 1)
            ReDim oStreitverkBev(iMax, 1)

            For i = 0 To iMax
                ' Suffixes starting with "0" get the party digit one higher. With the normal
                ' digit, the Auftraggeber code would begin "$10", the same text as the
                ' Gegenstandswert code in oAllgAktendaten.
                bNull = oBetMuster(i, 0).StartsWith("0")
                ' Code is "$", then the party digit, then the suffix. For example, "1n" gives
                ' "$11n" here, while "0a" gives "$20a". IIf returns Object, hence the ToString.
                oAuftrag1Beteil(i, 0) = sPresse + IIf(bNull, "2", "1").ToString + oBetMuster(i, 0)
                oAuftrag1Beteil(i, 1) = oBetMuster(i, 1)
                oBevollmächtigter(i, 0) = sPresse + IIf(bNull, "3", "2").ToString + oBetMuster(i, 0)
                oBevollmächtigter(i, 1) = oBetMuster(i, 1)
                oGegner1Beteiligter(i, 0) = sPresse + IIf(bNull, "4", "3").ToString + oBetMuster(i, 0)
                oGegner1Beteiligter(i, 1) = oBetMuster(i, 1)
                oBevollmächtigerGegner2(i, 0) = sPresse + IIf(bNull, "5", "4").ToString + oBetMuster(i, 0)
                oBevollmächtigerGegner2(i, 1) = oBetMuster(i, 1)
                oStreitverk(i, 0) = sPresse + IIf(bNull, "9", "8").ToString + oBetMuster(i, 0)
                oStreitverk(i, 1) = oBetMuster(i, 1)
                oStreitverkBev(i, 0) = sPresse + IIf(bNull, "10", "9").ToString + oBetMuster(i, 0)
                oStreitverkBev(i, 1) = oBetMuster(i, 1)
            Next
        End Sub


        ''' <summary>
        ''' Copies every row of oAllgAktendaten into one group named "Allgemeine Aktendaten",
        ''' passing the separator flag to each clsTBS.
        ''' </summary>
        Private Function InitAllgemeineAktendaten(bTabIstTrenner As Boolean) As clsTBSListe
            Dim oListe As clsTBSListe
            Dim i As Integer
            Dim sBez As String
            Dim sName As String
            Dim oTBS As clsTBS

            oListe = New clsTBSListe("Allgemeine Aktendaten")

            ' Length counts every cell of the two-column array, so halving it gives the row count;
            ' for 29 rows, Length is 58 and i runs from 0 to 28.
            For i = 0 To CInt(oAllgAktendaten.Length / 2) - 1 Step 1
                sBez = oAllgAktendaten(i, 1)
                ' Only a Nothing label would skip a row, and the table as written has none, so
                ' every row is added.
                If sBez IsNot Nothing Then
                    sName = oAllgAktendaten(i, 0)

                    oTBS = New clsTBS(sName, sBez, bTabIstTrenner)
                    oListe.Add(oTBS)
                End If
            Next

            Return oListe

        End Function

        ''' <summary>
        ''' Turns a pattern label into the displayed one, or returns Nothing to drop the entry. The
        ''' code is needed because one exception depends on the generated placeholder code.
        ''' </summary>
        Private Function GibDieBezeichnung(sBez As String, sName As String) As String
            Dim sReturn As String
            Dim iPos As Integer

            ' "!" labels are dropped entirely when bNeue is False. Otherwise they are kept without
            ' the "!", except for codes starting "$24b". Those come only from the Bevollmächtigter
            ' group, as in "$2" plus "4b1", so its three Betreffzeile entries are left out.
            If sBez.StartsWith("!") Then
                If bNeue Then
                    If sName.StartsWith("$24b") Then
                        sReturn = Nothing
                    Else
                        sReturn = sBez.Substring(1)
                    End If
                Else
                    sReturn = Nothing
                End If
            Else
                ' Only the first "|" counts. "Telefon und Fax|Telefon 1 und Fax" becomes "Telefon
                ' 1 und Fax", and a label without "|" is returned unchanged.
                iPos = sBez.IndexOf("|")
                If iPos > -1 Then
                    sReturn = sBez.Substring(iPos + 1)
                Else
                    sReturn = sBez
                End If

            End If

            Return sReturn
        End Function

        ''' <summary>
        ''' Builds one party group from a generated array. It filters and reshapes labels through
        ''' GibDieBezeichnung, so a party group can hold fewer entries than oBetMuster has rows.
        ''' </summary>
        Private Function InitBeteiligten(sGroupName As String, oGroup(,) As String, bTabIstTrenner As Boolean) As clsTBSListe
            Dim oListe As clsTBSListe
            Dim i As Integer
            Dim sBez As String
            Dim sName As String
            Dim oTBS As clsTBS

            oListe = New clsTBSListe(sGroupName)
            ' Same row-count rule as the general group: Length halved, because every array has two
            ' columns.
            For i = 0 To CInt(oGroup.Length / 2) - 1 Step 1
                sName = oGroup(i, 0)
                sBez = GibDieBezeichnung(oGroup(i, 1), sName)
                ' Entries whose label resolved to Nothing are skipped, leaving no gap in the list.
                If sBez IsNot Nothing Then
                    oTBS = New clsTBS(sName, sBez, bTabIstTrenner)
                    oListe.Add(oTBS)
                End If
            Next

            Return oListe

        End Function

        ' IDisposable
        Private disposedValue As Boolean ' Störende Redundanzen erkennen

        ' IDisposable
        Protected Sub Dispose(disposing As Boolean)
            ' A second call does no cleanup, whether it comes through Dispose or not.
            If Not Me.disposedValue Then
                If disposing Then
                    If oTBSListe IsNot Nothing Then
                        oTBSListe.Clear()
                        oTBSListe = Nothing
                    End If
                    ' Clears the shared singleton even when the disposed object is a separately
                    ' constructed instance, so Instance will rebuild on next use.
                    oInstance = Nothing
                    GC.Collect()
                End If
            End If
            ' Set outside the disposing check, so a call with False also marks the object as
            ' disposed without releasing the list.
            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode oben in die Dispose(disposing As Boolean)-Funktion ein.
            Dispose(True)
            ' The class declares no finalizer, so this call only has effect through one inherited
            ' from Object.
            GC.SuppressFinalize(Me)
        End Sub

#End Region

    End Class

End Namespace
