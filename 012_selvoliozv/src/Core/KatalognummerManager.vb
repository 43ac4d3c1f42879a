' Holds a catalogue that maps claim numbers to German claim descriptions and answers rule
' questions about those numbers. The static constructor builds a shared default catalogue once;
' the parameterless constructor reuses that same dictionary object, while the Boolean constructor
' builds a separate one whose content depends on the flag. IsValid and IsKatalogisierbarerAnspruch
' consult the instance's catalogue, whereas the description and group lookups use fixed number
' lists and answer the same in either mode. Number 99 marks a claim outside the catalogue and 43
' is the default number.
Imports System.Collections.Generic


Namespace Core


    Public Class KatalognummerManager

        ''' <summary>
        ''' Present as a key only in catalogues built with the flag off, and also counted among the
        ''' cheque/bill numbers below.
        ''' </summary>
        Private Const KatalognummerSonstigerAnspruch As Integer = 99
        ''' <summary>
        ''' Key 43 exists in both catalogue variants.
        ''' </summary>
        Private Const DefaultKatalognummer As Integer = 43
        ''' <summary>
        ''' Built once with the flag off and shared by every instance made with the parameterless
        ''' constructor, so a change made through Katalog on one such instance shows in all of them.
        ''' </summary>
        Private Shared ReadOnly _defaultKatalog As IDictionary(Of Integer, String)
        Private ReadOnly _katalog As IDictionary(Of Integer, String)


        ''' <summary>
        ''' Runs before the type is first used; because CreateKatalogIntern uses Dictionary.Add, a
        ''' repeated key there would make this fail and leave the type unusable.
        ''' </summary>
        Shared Sub New()

            _defaultKatalog = CreateKatalogIntern(False)

        End Sub

        Public Sub New()

            _katalog = _defaultKatalog

        End Sub


        ''' <summary>
        ''' With mbModus True the catalogue gains placeholder key 0 and loses key 99; with False it
        ''' has the default content but is a separate dictionary.
        ''' </summary>
        Public Sub New(ByVal mbModus As Boolean)

            _katalog = CreateKatalogIntern(mbModus)

        End Sub


        ''' <summary>
        ''' Returns the live dictionary, not a copy.
        ''' </summary>
        Public ReadOnly Property Katalog As IDictionary(Of Integer, String)
            Get
                Return _katalog
            End Get
        End Property


        ''' <summary>
        ''' Keys are not contiguous: 51, 87 to 89, 91 to 94 and 96 to 98 are never added, so IsValid
        ''' is False for them. Each number may appear only once because Add throws on a repeated
        ''' key, although texts may repeat (4 and 52 share one).
        ''' </summary>
        Private Shared Function CreateKatalogIntern(ByVal mbModus As Boolean) As IDictionary(Of Integer, String)


            Dim liste As New Dictionary(Of Integer, String)

            ' Key 0 is a not-yet-chosen entry for selection lists; IsValid still rejects it
            ' through its greater-than-zero check.
            If mbModus Then liste.Add(0, "- Nicht festgelegt -")

            liste.Add(1, "Anzeigen in Zeitungen u.a.")
            liste.Add(2, "Ärztliche oder zahnärztliche Leistung")
            liste.Add(3, "Bürgschaft")
            liste.Add(4, "Darlehensrückzahlung")

            liste.Add(5, "Dienstleistungsvertrag")
            liste.Add(6, "Frachtkosten")
            liste.Add(7, "Geschäftsbesorgung durch Selbständige")
            liste.Add(8, "Handwerkerleistung")
            liste.Add(9, "Heimunterbringung")
            liste.Add(10, "Hotelkosten")
            liste.Add(11, "Kaufvertrag")
            liste.Add(12, "Kontokorrentabrechnung")
            liste.Add(13, "Krankenhauskosten")
            liste.Add(14, "Lagerkosten")
            liste.Add(15, "Leasing/Mietkauf")
            liste.Add(16, "Lehrgangs-/Unterrichtskosten")
            liste.Add(17, "Miete für Geschäftsraum einschl. Nebenkosten")
            liste.Add(18, "Miete für Kraftfahrzeug")
            liste.Add(19, "Miete für Wohnraum einschl. Nebenkosten")
            liste.Add(20, "Mietnebenkosten")
            liste.Add(21, "Miete (sonstige)")
            liste.Add(22, "Mitgliedsbeitrag")
            liste.Add(23, "Pacht")
            liste.Add(24, "Rechtsanwalts-/Rechtsbeistandshonorar")
            liste.Add(25, "Rentenrückstände")
            liste.Add(26, "Reparaturleistung")
            liste.Add(27, "Rückgriff aus Versicherungsvertrag wegen Unfall/Vorfall")
            liste.Add(28, "Schadensersatz aus Vertrag")
            liste.Add(29, "Schadensersatz aus Unfall/Vorfall")
            liste.Add(30, "Scheck / Wechsel")
            liste.Add(31, "Scheck-/Wechselprovision")
            liste.Add(32, "Scheck-/Wechselunkosten")
            liste.Add(33, "Schuldanerkenntnis")
            liste.Add(34, "Speditionskosten")
            liste.Add(35, "Tilgungs-/Zinsraten")
            liste.Add(36, "Überziehung des Bankkontos")
            liste.Add(37, "Ungerechtfertigte Bereicherung")
            liste.Add(38, "Unterhaltsrückstände")
            liste.Add(39, "Vergleich, außergerichtlicher")
            liste.Add(40, "Vermittlungs-/Maklerprovision")
            liste.Add(41, "Versicherungsprämie/-beitrag")
            liste.Add(42, "Versorgungsleistung -Strom, Wasser, Gas, Wärme-")
            liste.Add(43, "Warenlieferung")
            liste.Add(44, "Werkvertrag/Werklieferungsvertrag")
            liste.Add(45, "Zeitungs-/Zeitschriftenbezug")
            liste.Add(46, "Zinsrückstände/Verzugszinsen")

            liste.Add(47, "Nicht eingehaltene Abnahmeverpflichtung")
            liste.Add(48, "Fahrgeld/erhöhtes Beförderungsentgelt")
            liste.Add(49, "Erhöhtes Beförderungsentgelt")
            liste.Add(50, "Inkassokosten für außergerichtlichen Vergleich")

            liste.Add(52, "Darlehensrückzahlung")
            liste.Add(53, "Geschäftsgebühr gemäß § 40 VVG")
            liste.Add(54, "Handelsvertreterprovision")
            liste.Add(55, "Zahlung kassierter und nicht abgeführter Inkassogelder")
            liste.Add(56, "Unerlaubte Nutzung urheberrechtlich geschützter Werke")
            liste.Add(57, "Vergütungsanspruch nach § 27 UrhG")
            liste.Add(58, "Fällige Pauschale für die Einräumung urheberrechtlicher Nutzungsrechte")
            liste.Add(59, "Rückzahlung des Familiengründungsdarlehen")
            liste.Add(60, "Versorgungsleistung")
            liste.Add(61, "Wahlleistungen bei stationärer Behandlung")
            liste.Add(62, "Folgebeitrag zur Versicherung")
            liste.Add(63, "Zwischenbeitrag zur Versicherung")
            liste.Add(64, "Beitrag laut Versicherungsschein")
            liste.Add(65, "Nachtrag zur Versicherung")
            liste.Add(66, "Beitragsrückstand zur Versicherung")
            liste.Add(67, "Scheckrücklauf zur Versicherung")
            liste.Add(68, "Restforderung abzüglich Gutschriften")
            liste.Add(69, "Entgeltforderung gemäß Telekom-Rechnung")
            liste.Add(70, "Kindertagesstättenbeitrag")
            liste.Add(71, "Verzugsschaden (nicht anrechenbare RA-Kosten aus vorgerichtl. Tätigkeit)")
            liste.Add(72, "Rückzahlung aus grundpfandrechtlich gesichertem Kreditvertrag")
            liste.Add(73, "Vergütungsanspruch nach § 54 UrhG")
            liste.Add(74, "Kreditkartenvertrag")
            liste.Add(75, "Reisevertrag")
            liste.Add(76, "Telekommunikationsleistungen")
            liste.Add(77, "Krankentransportkosten")
            liste.Add(78, "Tierärztliche Leistung")
            liste.Add(79, "Verpflegungskosten")
            liste.Add(80, "Rückgriff aus Bürgschaft oder Garantie")
            liste.Add(81, "Entschädigung des Sortenschutzinhabers für Nachbau")
            liste.Add(82, "Prämienzuschlag gemäß § 193 Abs.4 VVG")
            liste.Add(83, "Prämienrückstand gemäß § 193 Abs.6 VVG")
            liste.Add(84, "Säumniszuschlag gemäß § 193 Abs.6 VVG")
            liste.Add(85, "Güterrechtlicher Ausgleichsanspruch bei Beendigung des Güterstandes")
            liste.Add(86, "Sonstiger familienrechtlicher Anspruch nach § 112 Ziffer 3 FamFG")
            liste.Add(90, "Wohngeld/Hausgeld für Wohnungseigentümergemeinschaft")
            liste.Add(95, "Beiträge zur privaten Pflegeversicherung")

            ' The two modes are exclusive: a catalogue has either key 0 or key 99, never both.
            If Not mbModus Then liste.Add(KatalognummerSonstigerAnspruch, "Sonstiger Anspruch")

            Return liste

        End Function

        ''' <summary>
        ''' Gives the kind of document the claim rests on, without consulting this instance's
        ''' catalogue. Example: 24 gives "Rechnung", 71 gives "Zahlungsaufforderung", while 4, 17,
        ''' 28 or 99 fall to Case Else and give an empty string.
        ''' </summary>
        Public Function GetAnspruchsbezeichnung(ByVal katalognummer As Integer) As String

            Select Case katalognummer

                ' The numbers from 1 to 46 left out here (3, 4, 12, 17, 19, 22, 25, 28 to 32, 36
                ' to 39) get an empty string.
                Case 1, 2, 5, 6, 7, 8, 9, 10, 11, 13, 14, 15, 16, 18, 20, 21, 23, 24, 26, 27, 33,
                     34, 35, 40, 41, 42, 43, 44, 45, 46

                    Return "Rechnung"

                ' Covers every catalogue key from 47 upward except 71, handled below, and 99.
                Case 47, 48, 49, 50, 52, 53, 54, 55, 56, 57, 58, 59, 60, 61, 62, 63, 64, 65, _
                     66, 67, 68, 69, 70, 72, 73, 74, 75, 76, 77, 78, 79, 80, 81, 82, 83, 84, _
                     85, 86, 90, 95

                    Return "Rechnung"

                Case 71

                    Return "Zahlungsaufforderung"

                Case Else

                    Return String.Empty

            End Select

        End Function

        ''' <summary>
        ''' Key 24 is the lawyer's-fee entry; the return type is Byte, where the other getters
        ''' return Integer.
        ''' </summary>
        Public Function GetKatalognummerAnwaltshonorar() As Byte

            Return 24

        End Function

        Public Function IsValid(ByVal katalognummer As Integer) As Boolean

            ' Key 0 fails even when the catalogue contains it; 99 passes only in a catalogue built
            ' with the flag off.
            Return (katalognummer > 0) AndAlso Me._katalog.ContainsKey(katalognummer)

        End Function


        Public Function IsSonstigerAnspruch(ByVal value As Integer) As Boolean

            ' Compares the number alone and does not look at the catalogue.
            Return value = KatalognummerSonstigerAnspruch

        End Function


        Public Function IsKatalogisierbarerAnspruch(ByVal value As Integer) As Boolean

            ' Example: 43 gives True; 99 gives False in either mode, because it is either excluded
            ' here or absent from the catalogue.
            Return Me.IsValid(value) AndAlso Not Me.IsSonstigerAnspruch(value)

        End Function


        Public Function IsKatalognummerScheckWechsel(ByVal value As Integer) As Boolean

            ' Includes 99 as well as the three cheque/bill numbers, so an uncatalogued claim also
            ' answers True here.
            Return {30, 31, 32, KatalognummerSonstigerAnspruch}.Contains(value)

        End Function

        Public Function IsVkgDatumErforderlich(ByVal katalognummer As Integer) As Boolean

            ' These four are a subset of GetKatalognummernVerbraucherkreditgesetz; 36 is in that
            ' list but needs neither date nor rate.
            Return {4, 12, 15, 72}.Contains(katalognummer)

        End Function

        Public Function IsVkgZinssatzErforderlich(ByVal katalognummer As Integer) As Boolean

            ' The date list without 15, so a claim numbered 15 needs a date but no interest rate.
            Return {4, 12, 72}.Contains(katalognummer)

        End Function


        Public Function GetDefaultKatalognummer() As Integer

            Return DefaultKatalognummer

        End Function


        Public Function GetKatalognummerSonstigerAnspruch() As Integer

            Return KatalognummerSonstigerAnspruch

        End Function


        Public Function GetKatalognummernVerbraucherkreditgesetz() As Integer()

            ' Each call builds a new array, so a caller may change the result without affecting
            ' later calls.
            Return {4, 12, 15, 36, 72} ' Darlehensrückzahlung,Kontokorrentabrechnung,Leasing/Mietkauf,Überziehung Bankkonto,Rückzahlung aus grundpfandrechtlich gesichertem Kreditvertrag

        End Function


        Public Function GetKatalognummernMiete() As Integer()

            ' Union of GetKatalognummernWohnraummiete and GetKatalognummernGewerbemiete.
            Return {17, 19, 20, 90} ' Miete f. Geschäftsraum einsl NK, Miete f. Wohnraum einschl NK, Mietnebenkosten, Wohngeld/Hausgeld für Wohnungseigentümergemeinschaft

        End Function

        Public Function GetKatalognummernWohnraummiete() As Integer()

            Return {19, 20, 90} ' Miete f. Wohnraum einschl NK, Mietnebenkosten, Wohngeld/Hausgeld für Wohnungeigentümergemeinschaft

        End Function


        Public Function GetKatalognummernGewerbemiete() As Integer()

            Return {17} 'Miete f. Geschäftsraum einschl. NK

        End Function


        Public Function GetKatalognummernVertrag() As Integer()

            Return {28} ' Schadensersatz aus Vertrag

        End Function


        Public Function GetKatalognummernUnterhalt() As Integer()

            Return {38} ' Unterhaltsrückstände

        End Function

    End Class


End Namespace
