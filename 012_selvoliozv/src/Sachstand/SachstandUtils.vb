Imports Selvolio.ZV.Sachstand
Imports Selvolio.ZV.Sachstand.Akten
Imports Selvolio.ZV.Sachstand.Creditreform
Imports selvolio.zv.Foko
Imports selvolio.zv.Akten
Imports selvolio.zv.Adressen
Imports galvolin.common.ramain
Imports galvolin.stm

Namespace Sachstand
''' <summary>
''' Stellt Funktionen zur Verification des zu schreibenden Sachstands zur Verfügung
''' </summary>
Public Class SachstandUtils

    ''' <summary>
    ''' Definiert die unterstützen ZVA Arten für Sachstandseinträge
    ''' </summary>
    Public Enum ZvAuftragsArtEnum
        ZvaWest
        ZvaTeilbetrag
        ZvaKombiniert
        ErlassDesHaftbefehls
        VerhaftungDesSchuldners
        Vermögensauskunft
    End Enum

    ''' <summary>
    ''' Action key for free-text "Sonstiges" entries. The text overload of CreateVcSachstand uses
    ''' it.
    ''' </summary>
    Private Const SONSTIGE_MITTEILUNG As Integer = 8990

    ''' <summary>
    ''' The runtime singleton is captured once, when the class is first used.
    ''' </summary>
    Private Shared _raMain As RARuntime = RARuntime.Instance

    ''' <summary>
    ''' Schreibt den Sachstand ins Creditreform-Portal
    ''' </summary>
    Public Shared Function SchreibeVcSachstandZvAuftrag(
                        ByVal foko As Forderungskonto,
                        schuldnerIndizes As IList(Of Integer),
                        ByVal zvAuftragsart As ZvAuftragsArtEnum,
                        ByRef errorText As String) As Boolean

        ' Cleared first so that on every early exit the caller sees an empty error text.
        errorText = String.Empty

        ' A case that is not a VC case counts as success here. True is returned and nothing is
        ' written.
        If CheckVcAkte(foko.Akte) = False Then
            Return True
        End If

        ' Que Akte als VC-Akte: Aktennummer und Unterkonto prüfen:

        If CheckZvAktennummer(foko.ZvAktennummer) = False Then
            ' Sub-cases and sub-accounts that setting 667 excludes are also skipped, and True is
            ' returned.
            Return True
        End If

        Dim aktion As Sachstandsaktion = GetZvaAktionKey(zvAuftragsart)

        ' CreateVcSachstandIntern removes indices below 1 from schuldnerIndizes, so the caller's
        ' list is changed in place.
        Dim sachstände = CreateVcSachstand(foko, schuldnerIndizes, aktion)
        Return SchreibeVcSachstand(foko, sachstände, errorText)

    End Function

    ''' <summary>
    ''' Überprüft, ob die Unteraktennummer und das Unterkonto leer sind. Beide Werte dürfen nur
    ''' bei bestimmten Einstellungen beschrieben sein.
    ''' </summary>
    ''' <param name="zvakte">Zu prüfende ZV-Aktennummer</param>
    ''' <returns><c>True</c> Unteraktennummer und Unterkonto sind leer bzw 0, <c>False</c> Wert(e) sind gesetzt</returns>
    Public Shared Function CheckZvAktennummer(ByVal zvakte As ZvAktennummer) As Boolean

        ' When setting 667 contains "I", entries may only go to the main case: no sub-account and
        ' a sub-case number of 0.
        If KeinSachstandFürUnterakteOderUnterkonto() Then  'RANP-2144

            ' Que Nur Sachstand in Hauptakte schreiben
            If String.IsNullOrEmpty(zvakte.Unterkonto) = False Then

                Return False
            End If
            If zvakte.Unteraktennummer > 0 Then
                Return False
            End If

        End If

        Return True

    End Function


    Private Shared Function KeinSachstandFürUnterakteOderUnterkonto() As Boolean

        '------------------------------------------------------------------------------------------------------
        'Sachstandseinträge werden nicht ausgelöst in Unterakten und für Unterkonten, wenn in Registrierdatei:
        'Keyword 667 gesetzt ist.
        '------------------------------------------------------------------------------------------------------

        Const KEYWORD_667 As Integer = 667

        ' The setting is read from the runtime on every call and is not cached.
        Dim keySetting667 As String = _raMain.RADat(KEYWORD_667)

        ' A missing or empty setting allows entries for sub-cases and sub-accounts.
        If String.IsNullOrEmpty(keySetting667) Then
            Return False
        End If

        ' String.Contains is ordinal and case-sensitive, so a lowercase "i" does not count.
        If keySetting667.Contains("I") Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Any value not listed here falls back to the default action, ZvaWest included.
    ''' </summary>
    Private Shared Function GetZvaAktionKey(zvauftragsart As ZvAuftragsArtEnum) As Sachstandsaktion

        If zvauftragsart = ZvAuftragsArtEnum.ZvaKombiniert Then
            Return Sachstandsaktion.GetAction(8800)
        End If
        If zvauftragsart = ZvAuftragsArtEnum.ZvaTeilbetrag Then
            Return Sachstandsaktion.GetAction(8640)
        End If
        If zvauftragsart = ZvAuftragsArtEnum.ErlassDesHaftbefehls Then
            Return Sachstandsaktion.GetAction(8486)
        End If
        If zvauftragsart = ZvAuftragsArtEnum.VerhaftungDesSchuldners Then
            Return Sachstandsaktion.GetAction(8470)
        End If
        If zvauftragsart = ZvAuftragsArtEnum.Vermögensauskunft Then
            Return Sachstandsaktion.GetAction(8460)
        End If

        ' Standardaktion: 8440

        Return Sachstandsaktion.GetAction(8440)

    End Function


    '----------------------------------------------------------------------------------------------------
    ' Funktionswerte:
    '     Rückgabewert = FALSE  ==> Kein Sachstand geschrieben, weil Akte nicht
    '                               als VC-Akte erkannt wurde, keine Hauptakte ist
    '                               oder bei Schreibfehlern
    '
    '    Rückgabewert = TRUE   ==> Sachstand geschrieben.
    '----------------------------------------------------------------------------------------------------

    Public Shared Function SchreibeVcSachstand(
                                foko As Forderungskonto,
                                sachstände As IList(Of SachstandItem),
                                ByRef errorText As String) As Boolean

        errorText = String.Empty

        ' Unlike SchreibeVcSachstandZvAuftrag, a case that is not a VC case returns False here.
        ' errorText stays empty, and that empty text is the only thing that tells this case apart
        ' from a write error.
        If (CheckVcAkte(foko.Akte) = False) Then Return False

        ' Prüfen ob's wirklich die Hauptakte ist.

        If CheckAktennummer(foko) = False Then
            Return False
        End If

        errorText = String.Empty

        Try
            ' The whole list is handed over in a single call.
            SachstandIO.AppendSachstandItems(sachstände)
            Return True
        Catch exc As Exception
            ' Only the exception message is passed back, and the exception is not rethrown.
            errorText = exc.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Stellt fest, ob die Akte des Forderungskontos eine VC-Akte (Creditreform) ist.
    ''' </summary>
    Public Shared Function CheckVcAkte(akte As clsAkte) As Boolean
        Return akte.IsVcAkte()
    End Function

    ''' <summary>
    ''' Erzeugt Objekte der Klasse <see cref="SachstandItem"/> 
    ''' </summary>
    ''' <param name="foko">Überweisende Forderungskonto</param>
    ''' <param name="schuldnerIndizes">
    ''' Optional: Angabe, bei welchen Schuldnern ein Sachstand geschrieben werden soll
    ''' </param>
    ''' <param name="aktion">Sachstandsaktion</param>
    ''' <returns>Liste von <see cref="SachstandItem"/> Objekten</returns>
    Public Shared Function CreateVcSachstand(
        foko As Forderungskonto,
        schuldnerIndizes As IList(Of Integer),
        aktion As Sachstandsaktion) As IList(Of SachstandItem)
        ' No payment information and no free text, so the payment and text fields stay unset.
        Return CreateVcSachstandIntern(foko, schuldnerIndizes, aktion, Nothing, String.Empty)
    End Function

    ''' <summary>
    ''' Erzeugt Objekte der Klasse <see cref="SachstandItem"/> 
    ''' </summary>
    ''' <param name="foko">Überweisende Forderungskonto</param>
    ''' <param name="schuldnerIndizes">
    ''' Optional: Angabe, bei welchen Schuldnern ein Sachstand geschrieben werden soll
    ''' </param>
    ''' <param name="aktion">Sachstandsaktion</param>
    ''' <param name="zi">Zahlungsinformationen</param>
    ''' <returns>Liste von <see cref="SachstandItem"/> Objekten</returns>
    Public Shared Function CreateVcSachstand(
        foko As Forderungskonto,
        schuldnerIndizes As IList(Of Integer),
        aktion As Sachstandsaktion,
        zi As Zahlungsinfo) As IList(Of SachstandItem)
        Return CreateVcSachstandIntern(foko, schuldnerIndizes, aktion, zi, String.Empty)
    End Function

    ''' <summary>
    ''' Erzeugt Objekte der Klasse <see cref="SachstandItem"/> 
    ''' </summary>
    ''' <param name="foko">Überweisende Forderungskonto</param>
    ''' <param name="schuldnerIndizes">
    ''' Optional: Angabe, bei welchen Schuldnern ein Sachstand geschrieben werden soll
    ''' </param>
    ''' <param name="sonstigeMitteilung">Mitteilungstext für Aktion "Sonstiges"</param>
    ''' <returns>Liste von <see cref="SachstandItem"/> Objekten</returns>
    Public Shared Function CreateVcSachstand(
        foko As Forderungskonto,
        schuldnerIndizes As IList(Of Integer),
        sonstigeMitteilung As String) As IList(Of SachstandItem)
        ' The text is applied only when this action reports IsSonstiges.
        Return CreateVcSachstandIntern(foko, schuldnerIndizes, Sachstandsaktion.GetAction(SONSTIGE_MITTEILUNG), Nothing, sonstigeMitteilung)
    End Function

    ''' <summary>
    ''' HAUPTFUNKTION!
    ''' Erzeugt Objekte der Klasse <see cref="SachstandItem"/> , mit denen dann
    ''' anschließend der VC-Sachstand geschrieben werden kann. Je nach Übergabe-
    ''' Parametern werden hier verschiedene Felder der <see cref="SachstandItem"/> populated.
    ''' </summary>
    ''' <param name="foko">Überweisende Forderungskonto</param>
    ''' <param name="schuldnerIndizes">
    ''' Optional: Angabe, bei welchen Schuldnern ein Sachstand geschrieben werden soll
    ''' </param>
    ''' <param name="aktion">Sachstandsaktion</param>
    ''' <param name="zi">Zahlungsinformationen</param>
    ''' <param name="sonstigeMitteilung">Mitteilungstext für Aktion "Sonstiges"</param>
    ''' <returns>Liste von <see cref="SachstandItem"/> Objekten</returns>
    Private Shared Function CreateVcSachstandIntern(
                                foko As Forderungskonto,
                                schuldnerIndizes As IList(Of Integer),
                                aktion As Sachstandsaktion,
                                zi As Zahlungsinfo,
                                sonstigeMitteilung As String) As IList(Of SachstandItem)

        Dim sachstände As New List(Of SachstandItem)

        Dim mehrereExemplare As Boolean = True

        ' Only the first creditor is loaded, and its name goes into every entry.
        Dim glaeubiger As Adresse = AdressenUtils.LoadAdresse(foko.Stammdaten.Gläubiger(0).Adressnummer)
        Dim zahler As Adresse = Nothing
        Dim totalZahler As Integer
        Dim glaeubigerName As String = glaeubiger.Vor_Nachname.Trim

        If schuldnerIndizes IsNot Nothing Then
            ' The loop runs backwards so that RemoveAt does not shift indices that have not been
            ' visited yet.
            For i As Integer = schuldnerIndizes.Count - 1 To 0 Step -1
                ' Immer erster oder alle --> indizes müssen  >= 1 sein
                If schuldnerIndizes(i) < 1 Then
                    ' Indices below 1 are dropped from the caller's list itself.
                    schuldnerIndizes.RemoveAt(i)
                End If
            Next

            ' If every index was dropped, this falls back to a single entry for the first debtor,
            ' the same as when Nothing is passed.
            If schuldnerIndizes.Count = 0 Then
                mehrereExemplare = True
                totalZahler = 1
            Else
                ' One entry per remaining index. Example: {0, 2, 3} becomes {2, 3}, which gives
                ' two entries.
                mehrereExemplare = False
                totalZahler = schuldnerIndizes.Count
            End If
        Else
            mehrereExemplare = True
            totalZahler = 1
        End If

        ' In the single-entry case the body runs once and leaves through Exit For.
        For z As Integer = 1 To totalZahler
            Dim sachstand As New SachstandItem
            Dim aktenNo As String = ""
            Dim mitgliedsnummer As String = ""
            sachstand.Programm = 1

            foko.Akte.GetVcAkteData(aktenNo, mitgliedsnummer)

            sachstand.AktennummerVC = aktenNo
            sachstand.MitgliedsnummerVC = mitgliedsnummer
            sachstand.Sachbearbeiter = _raMain.RABenutzer.sName
            sachstand.Aktennummer = foko.ZvAktennummer.AsAktennummer
            sachstand.Aktionsnummer = aktion
            ' Sachstandstext is set only for a "Sonstiges" action with non-empty text. Otherwise
            ' it keeps its default.
            If aktion.IsSonstiges AndAlso Not String.IsNullOrEmpty(sonstigeMitteilung) Then
                sachstand.Sachstandstext = sonstigeMitteilung
            End If
            ' The entry is dated with today's local date, not with any date from the payment
            ' information.
            sachstand.DatumSachstand = Date.Today
            sachstand.NameGlaeubiger = glaeubigerName

            If mehrereExemplare Then
                ' Schuldner(0) is used here, while the indexed path below starts at Schuldner(1).
                zahler = AdressenUtils.LoadAdresse(foko.Stammdaten.Schuldner(0).Adressnummer)
                sachstand.NameSchuldner = zahler.Vor_Nachname
                ' For payments the payer name is set even when zi is Nothing. In that case the
                ' amounts keep their defaults.
                If aktion.IsZahlung Then
                    If zi IsNot Nothing Then
                        sachstand.ZahlungsbetragVC = Convert.ToDouble(zi.ZahlungsbetragCreditreform)
                        sachstand.ZahlungsbetragGesamt = Convert.ToDouble(zi.ZahlungsbetragGesamt)
                        sachstand.Restforderung = Convert.ToDouble(zi.BetragRestforderung)
                    End If
                    sachstand.NameEinzahler = sachstand.NameSchuldner
                End If
                sachstände.Add(sachstand)
                ' Es wird dann immer nur ein Exemplar geschrieben..
                Exit For
            Else
                ' The debtor is picked by the loop counter z, which runs from 1 to the count of
                ' remaining indices.
                zahler = AdressenUtils.LoadAdresse(foko.Stammdaten.Schuldner(z).Adressnummer)
                sachstand.NameSchuldner = zahler.Vor_Nachname
                ' Amounts and payer name are written only when there is exactly one debtor entry.
                ' With several entries none of them carries a payment.
                If aktion.IsZahlung AndAlso totalZahler = 1 Then
                    If zi IsNot Nothing Then
                        sachstand.ZahlungsbetragVC = Convert.ToDouble(zi.ZahlungsbetragCreditreform)
                        sachstand.ZahlungsbetragGesamt = Convert.ToDouble(zi.ZahlungsbetragGesamt)
                        sachstand.Restforderung = Convert.ToDouble(zi.BetragRestforderung)
                    End If
                    sachstand.NameEinzahler = sachstand.NameSchuldner
                End If
                sachstände.Add(sachstand)
            End If
        Next z

        Return sachstände

    End Function

    ''' <summary>
    ''' Same rule as CheckZvAktennummer, applied to foko.ZvAktennummer, but with the sub-case number
    ''' checked first.
    ''' </summary>
    Private Shared Function CheckAktennummer(foko As Forderungskonto) As Boolean

        If SachstandNurFürHauptakte() Then
            ' Que Nur Sachstand in Hauptakte schreiben, Unteraktennummer immer = 0.
            If foko.ZvAktennummer.Unteraktennummer > 0 Then
                Return False
            End If
            If String.IsNullOrEmpty(foko.ZvAktennummer.Unterkonto) = False Then
                Return False
            End If
        End If

        Return True

    End Function

    Private Shared Function SachstandNurFürHauptakte() As Boolean

        ' Same setting 667 and the same "I" test as KeinSachstandFürUnterakteOderUnterkonto.
        Dim bf2 As String = _raMain.RADat(667)

        Return bf2.IndexOf("I") >= 0
    End Function

End Class

End Namespace
