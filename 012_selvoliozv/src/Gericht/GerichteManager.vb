' Determines the address numbers of competent courts for a Forderungskonto or a single address,
' and checks 11-digit court numbers against their check digit. Entry points choose a court kind
' from claim types and amounts. They then pass postal code, place and street to
' ErmittleAdressnummerGerichtAusAdressdaten, which queries an IGerichtsortesuche and picks the
' matching court from its result. The resulting numbers are remapped between branch and main
' courts by fixed tables, partly depending on the Maßnahme property, so that property must be set
' before any lookup it should influence. A result of 0 means no court was found; the per-debtor
' methods map each debtor's address number to a court Adresse and report failures through the
' ByRef errorText.
Option Strict Off
Option Explicit On 
Imports CultureInfo = System.Globalization.CultureInfo
Imports galvolin.stm
Imports System.Linq

Namespace Gericht
  Public Class GerichteManager

    Public Enum Gerichtsart
      Unbekannt = 0
      Amtsgericht = 1
      Landgericht = 2
      LandgerichtKfH = 3
      Familiengericht = 6
      Sozialgericht = 8
      Mahngericht = 9
      Arbeitsgericht = 10
      GvzVerteilerstelle = 11
    End Enum

    ''' <summary>
    ''' Only sums strictly above this select the Landgericht, so 5000.00 stays at the Amtsgericht
    ''' and 5000.01 moves up. It applies to the main-claim sum in GetStreitgerichte and to any
    ''' Streitwert passed to ErmittleAdressnummerGerichtAusAdressdatenUndStreitwert.
    ''' </summary>
    Public Const GRENZE_LANDGERICHT As Double = 5000

    Private ReadOnly _logger As log4net.ILog

    ''' <summary>
    ''' Drives the ZV check inside ErmittleAdressnummerGerichtAusAdressdaten and every
    ''' measure-dependent case in GetZweigstelleFürAmtsgericht. Because it is writable, one instance
    ''' can serve another measure if it is set between calls.
    ''' </summary>
    Public Property Maßnahme As selvolio.zv.Core.ZvTypes.MaßnahmeType

    Public Sub New(mt As selvolio.zv.Core.ZvTypes.MaßnahmeType)
      Maßnahme = mt
      _logger = LibFactory.GetLogger()
    End Sub

    ''' <summary>
    ''' With Unknown, none of the ZV or land-register categories match, so in
    ''' GetZweigstelleFürAmtsgericht only the unconditional else-branch of case 90100 (giving 90124)
    ''' still changes a number.
    ''' </summary>
    Public Sub New()
      Me.New(selvolio.zv.Core.ZvTypes.MaßnahmeType.Unknown)
    End Sub


    ''' <summary>
    ''' Ermittlung der Gerichte im Streitverfahren, abhängig von der Mietart
    ''' </summary>
    ''' <param name="foko">Forderungskonto</param>
    ''' <param name="nurEinStreitgericht">Gibt zurück, ob ein einziges Streitgericht ermittelt werden konnte</param>
    ''' <param name="errorText">Fehlermeldung, sofern keine Ermittlung erfolgen konnte</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetStreitgerichte(foko As Foko.Forderungskonto, ByRef nurEinStreitgericht As Boolean, ByRef errorText As String) _
      As IDictionary(Of Integer, Adresse)

      nurEinStreitgericht = (foko.Stammdaten.Schuldner.Count < 2)
      Dim anzWohnraummietforderungen As Integer = foko.AnzahlWohnraumMietforderungen
      Dim anzGewerbemietforderungen As Integer = foko.AnzahlGewerbeMietforderungen
      ' Commercial rent claims take precedence over residential ones. Both are resolved at the
      ' rented object's location, and the flag is set True because one court then serves all
      ' debtors; the fallback inside may overwrite it.
      If (foko.Stammdaten.Mietobjekt.Length > 0) Then
        If (anzGewerbemietforderungen > 0) Then
          nurEinStreitgericht = True
          Return GetStreitgerichtFuerMietobjekt(foko, True, True, errorText)
        ElseIf (anzWohnraummietforderungen > 0) Then
          nurEinStreitgericht = True
          Return GetStreitgerichtFuerMietobjekt(foko, False, True, errorText)
        End If
      End If

      Dim streitgerichte As New Dictionary(Of Integer, Adresse)
      Dim adressnummerGericht As Integer = 0

      Dim unterhaltsforderungen As Integer = foko.AnzahlUnterhaltsforderungen
      Dim art As Gerichtsart = Gerichtsart.Amtsgericht
      ' Amtsgericht is the default, and the value threshold is consulted only without maintenance
      ' and residential rent claims. For example, 8000 in main claims plus one maintenance claim
      ' still gives Amtsgericht, while 8000 of other claims gives Landgericht.
      If (unterhaltsforderungen + anzWohnraummietforderungen = 0) Then
        art = If(foko.Summe.SummeHauptforderungen > GRENZE_LANDGERICHT,
          Gerichtsart.Landgericht, Gerichtsart.Amtsgericht)
      End If

      ' Wenn Gerichtsstandsvereinbarung aktiv, Gericht aus Akte entnehmen
      If (foko.Stammdaten.Gerichtsstandsvereinbarung) Then
        ' With an agreed venue, the first file participant whose kind matches the chosen court
        ' kind wins. If none matches, the number stays 0 and the per-debtor lookup below runs.
        For Each beteiligter As clsAktenbeteiligter In foko.Akte.colAktenbeteiligte
          If (art = Gerichtsart.Amtsgericht AndAlso beteiligter.lBeteiligtenArt = RABeteiligtenArt.Amtsgericht) Then
            adressnummerGericht = beteiligter.lAdressnummer
            Exit For
          ElseIf (art = Gerichtsart.Landgericht AndAlso beteiligter.lBeteiligtenArt = RABeteiligtenArt.Landgericht) Then
            adressnummerGericht = beteiligter.lAdressnummer
            Exit For
          End If
        Next
      ElseIf (GetGerichtsstandMandant(foko)) Then
        ' The court is located at the first creditor's postal code, place and street instead of
        ' the debtors' addresses, using the court kind chosen above.
        Dim gläubiger As Adresse = Adressen.AdressenUtils.LoadAdresse(foko.Stammdaten.Gläubiger(0).Adressnummer)
        Dim fenstertitel As String = String.Format("Forderungskonto {0}, Gläubiger '{1}'",
                                                       foko.ZvAktennummer.AsAnzeige, gläubiger.Vor_Nachname)
        adressnummerGericht = ErmittleAdressnummerGerichtAusAdressdaten(gläubiger.PLZ, gläubiger.OrtNam, gläubiger.Stra, art, fenstertitel)
      End If

      ' A single court was found for the whole account, so every debtor is mapped to the same
      ' loaded Adresse.
      If (adressnummerGericht > 0) Then
        Dim gericht As Adresse = Adressen.AdressenUtils.LoadAdresse(adressnummerGericht)
        For schuldnerIndex As Integer = 0 To foko.Stammdaten.Schuldner.Count - 1
          ' For the first debtor the key is the address number the PkaSchuldner represents, if
          ' that is set; otherwise each key is the debtor's own address number. Dictionary.Add
          ' throws if two keys coincide.
          If (schuldnerIndex = 0 And foko.Stammdaten.PkaSchuldner.VertrittAdressnummer > 0) Then
            streitgerichte.Add(foko.Stammdaten.PkaSchuldner.VertrittAdressnummer, gericht)
          Else
            streitgerichte.Add(foko.Stammdaten.Schuldner(schuldnerIndex).Adressnummer, gericht)
          End If
        Next
        nurEinStreitgericht = True
        Return streitgerichte

      Else
        ' Without a fixed court, each debtor is located separately, and that lookup also sets
        ' nurEinStreitgericht.
        streitgerichte = GetStreitgerichteFuerSchuldner(foko, art, nurEinStreitgericht, errorText)
        Return streitgerichte
      End If
    End Function

    ''' <summary>
    ''' Ermittlung der Arbeitsgerichte
    ''' </summary>
    ''' <param name="foko">Forderungskonto</param>
    ''' <param name="nurEinStreitgericht">Gibt zurück, ob ein einziges Streitgericht ermittelt werden konnte</param>
    ''' <param name="errorText">Fehlermeldung, sofern keine Ermittlung erfolgen konnte</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetArbeitsgerichte(foko As Foko.Forderungskonto, ByRef nurEinStreitgericht As Boolean, ByRef errorText As String) _
      As IDictionary(Of Integer, Adresse)
      ' Labour courts are located per debtor. Where the search knows no labour court,
      ' ErmittleAdressnummerGerichtAusAdressdaten falls back to the Amtsgericht and its branch
      ' mapping.
      Return GetStreitgerichteFuerSchuldner(foko, Gerichtsart.Arbeitsgericht, nurEinStreitgericht, errorText)
    End Function

    Public Function GetGerichtsstandMandant(foko As Foko.Forderungskonto) As Boolean
      Dim Gerichtsstand As String = foko.Akte.sGerichtsstand
      ' Venue code "M" is compared case-insensitively. Any code other than "G" still counts as the
      ' client's venue when the first creditor is a "WEG", so "G" alone blocks that rule.
      If (StrComp(Gerichtsstand, "M", CompareMethod.Text) = 0) Then
        Return True
      ElseIf (Gerichtsstand.ToUpper() <> "G" AndAlso ErsterGläubigerIstWohnungseigentümergemeinschaft(foko)) Then
        Return True
      End If
      Return False
    End Function

    Private Function ErsterGläubigerIstWohnungseigentümergemeinschaft(foko As Foko.Forderungskonto) As Boolean

      Dim ersterGläubiger As ClsFokoBeteiligter = foko.Stammdaten.Gläubiger(0)
      ' Returns False without loading anything when the first creditor has no address (number 0).
      If (ersterGläubiger.Adressnummer = 0) Then
        Return False
      End If

      Dim gläubigerAdresse As Adresse = Adressen.AdressenUtils.LoadAdresse(ersterGläubiger.Adressnummer)
      ' Name and legal form are joined with a space, and the firm type is derived from that
      ' together with Alkz; only an exact "WEG" result counts.
      Dim name As String = String.Format("{0} {1}", gläubigerAdresse.Vor_Nachname, gläubigerAdresse.sRechtsform)
      Dim firmierung As String = Adressen.AdressenUtils.ErmittleFirmierungAusName(name, gläubigerAdresse.Alkz)
      Return (firmierung = "WEG")
    End Function

    ''' <summary>
    ''' Ermittlung des Mahngerichts
    ''' </summary>
    ''' <param name="foko">Forderungskonto</param>
    ''' <param name="errorText">Fehlermeldung, sofern keine Ermittlung erfolgen konnte</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetMahngericht(foko As Foko.Forderungskonto, ByRef errorText As String) As Adresse
      ' A missing creditor, or one without an address, returns Nothing without touching errorText,
      ' unlike a failed lookup further down.
      If (foko.Stammdaten.Gläubiger.Count = 0) Then
        Return Nothing
      End If

      Dim beteiligter As ClsFokoBeteiligter = foko.Stammdaten.Gläubiger(0)
      If (beteiligter.Adressnummer = 0) Then
        Return Nothing
      End If

      Dim gläubigerAdresse As Adresse = Adressen.AdressenUtils.LoadAdresse(beteiligter.Adressnummer)
      ' A non-empty Alkz other than "D" bypasses the location search and yields one fixed court
      ' address.
      If (Not String.IsNullOrEmpty(gläubigerAdresse.Alkz) AndAlso gläubigerAdresse.Alkz <> "D") Then
        Return Adressen.AdressenUtils.LoadAdresse(91065) ' Montabaur Amtsgericht
      End If

      Dim fenstertitel As String = String.Format("Forderungskonto {0}, Gläubiger '{1}'",
                                                     foko.ZvAktennummer.AsAnzeige, gläubigerAdresse.Vor_Nachname)
      Dim adressnummerGericht As Integer
      ' The Mahngericht kind falls back to the Amtsgericht at the creditor's address when the
      ' search returns no dunning court.
      adressnummerGericht = ErmittleAdressnummerGerichtAusAdressdaten(gläubigerAdresse.PLZ, gläubigerAdresse.OrtNam, gläubigerAdresse.Stra,
                                                                        Gerichtsart.Mahngericht, fenstertitel)
      ' A 0 result is the only failure signal; errorText then names the creditor and its address
      ' number. errorText must not be Nothing, since its Length is read.
      If (adressnummerGericht = 0) Then
        errorText = If(errorText.Length > 0, vbCrLf, String.Empty) & "Mahngericht für Gläubiger '" & gläubigerAdresse.Vor_Nachname & "' (Adressnummer " & gläubigerAdresse.Nr & ") konnte nicht ermittelt werden."
        Return Nothing
      End If
      Return Adressen.AdressenUtils.LoadAdresse(adressnummerGericht)
    End Function

    Public Function GetAdressnummerGvzVerteilerstelle(schuldneradresse As Adresse) As Integer
      Dim fenstertitel As String = String.Format("Schuldner '{0}'", schuldneradresse.Vor_Nachname)
      ' Uses the GVZ office for the debtor's address, or the Amtsgericht when the search knows
      ' none. It then applies the measure-dependent remap of GetZweigstelleFürAmtsgericht, which
      ' passes 0 through unchanged.
      Dim g As Integer =
        ErmittleAdressnummerGerichtAusAdressdaten(schuldneradresse.PLZ,
                                                  schuldneradresse.OrtNam,
                                                  schuldneradresse.Stra,
                                                  Gerichtsart.GvzVerteilerstelle,
                                                  fenstertitel)
      Return GetZweigstelleFürAmtsgericht(g)
    End Function

    Public Function GetAdressnummerStreitgericht(schuldneradresse As Adresse) As Integer
      Dim fenstertitel As String = String.Format("Schuldner '{0}'", schuldneradresse.Vor_Nachname)
      ' The Amtsgericht comes back with branches already folded into their main court and is then
      ' remapped for the current Maßnahme. For example, with Zwangsversteigerung, 90196 becomes
      ' 90185.
      Dim g As Integer =
        ErmittleAdressnummerGerichtAusAdressdaten(schuldneradresse.PLZ,
                                                  schuldneradresse.OrtNam,
                                                  schuldneradresse.Stra,
                                                  Gerichtsart.Amtsgericht,
                                                  fenstertitel)
      Return GetZweigstelleFürAmtsgericht(g)
    End Function

    Private Function GetStreitgerichteFuerSchuldner(foko As Foko.Forderungskonto, _
      art As Gerichtsart, ByRef nurEinStreitgericht As Boolean, ByRef errorText As String) _
      As IDictionary(Of Integer, Adresse)

      Dim streitgerichte As New Dictionary(Of Integer, Adresse)
      Dim adressnummerGericht As Integer
      Dim streitgerichtNummern As IList(Of Integer) = New List(Of Integer)
      ' The flag starts True and can only turn False. streitgerichtNummern keeps every court found
      ' so far, repeats included.
      nurEinStreitgericht = True

      For index As Integer = 0 To foko.Stammdaten.Schuldner.Count - 1
        Dim adressnummerSchuldner As Integer = foko.Stammdaten.Schuldner(index).Adressnummer
        Dim schuldner As Adresse = Adressen.AdressenUtils.LoadAdresse(adressnummerSchuldner)
        ' Alkz is trimmed, so a blank value counts as empty. Any value other than empty or "D"
        ' skips the search for that debtor.
        Dim firmierung As String = schuldner.Alkz.Trim
        If (firmierung <> "" AndAlso firmierung <> "D") Then
          errorText = If(errorText.Length > 0, vbCrLf, String.Empty) & "Streitgericht für Schuldner '" & schuldner.Vor_Nachname & "' (Adressnummer " & schuldner.Nr & ") kann nicht ermittelt werden."
          ' Debtors without a court still get an entry holding an empty Adresse, so every debtor
          ' appears as a key and failures show per debtor.
          streitgerichte.Add(adressnummerSchuldner, New Adresse())
        Else
          Dim fenstertitel As String = String.Format("Forderungskonto {0}, Schuldner '{1}'",
                                                     foko.ZvAktennummer.AsAnzeige, schuldner.Vor_Nachname)
          adressnummerGericht = ErmittleAdressnummerGerichtAusAdressdaten(schuldner.PLZ, schuldner.OrtNam, schuldner.Stra, art, fenstertitel)
          If (adressnummerGericht = 0) Then
            errorText = If(errorText.Length > 0, vbCrLf, String.Empty) & "Streitgericht für Schuldner '" & schuldner.Vor_Nachname & "' (Adressnummer " & schuldner.Nr & ") konnte nicht ermittelt werden."
            streitgerichte.Add(adressnummerSchuldner, New Adresse())
          Else
            Dim g As Adresse = Adressen.AdressenUtils.LoadAdresse(adressnummerGericht)
            streitgerichte.Add(adressnummerSchuldner, g)
            ' Comparison starts with the second court found. With courts A, A, B the flag stays
            ' True after the second debtor and becomes False at the third; debtors without a court
            ' do not affect it.
            If (streitgerichtNummern.Count > 0) Then
              If nurEinStreitgericht Then
                nurEinStreitgericht = streitgerichtNummern.Contains(adressnummerGericht)
              End If
            End If
            streitgerichtNummern.Add(adressnummerGericht)
          End If
        End If
      Next
      Return streitgerichte
    End Function

    Private Function GetStreitgerichtFuerMietobjekt(foko As Foko.Forderungskonto, gewerbemiete As Boolean, ByRef nurEinStreitgericht As Boolean, ByRef errorText As String) _
      As IDictionary(Of Integer, Adresse)

      Dim Strasse As String = String.Empty
      Dim Ort As String = String.Empty
      Dim Ortsteil As String = String.Empty
      Dim Adressnummer As Integer
      Dim art As Gerichtsart = Gerichtsart.Amtsgericht

      ' The object text is split at its first space, e.g. "D-12345 Berlin, Neukölln" gives
      ' "D-12345" and "Berlin, Neukölln". Without any space, the debtors' own addresses are used
      ' instead.
      Dim mietobjekt As String() = Split(foko.Stammdaten.Mietobjekt.Trim, " ", 2)
      If (UBound(mietobjekt) = 0) Then
        errorText = If(errorText.Length > 0, vbCrLf, String.Empty) & "Adressbemerkung der Schuldneradresse enthält unvollständige Angaben zum Mietobjekt. Stellen Sie sicher, dass dort PLZ und Ort eingegeben werden."
        Return GetStreitgerichteFuerSchuldner(foko, art, nurEinStreitgericht, errorText)
      End If

      Strasse = mietobjekt(0)
      ' Everything up to and including the first hyphen is dropped, so "D-12345" becomes "12345".
      ' This token is passed in the postal-code position of the lookup.
      Dim bindestrichPosition As Integer = Strasse.IndexOf("-")
      If (bindestrichPosition > -1) Then
        Strasse = Strasse.Substring(bindestrichPosition + 1)
      End If
      ' The rest is split at its first comma into place and district. The district keeps any
      ' leading space and is passed in the street position.
      mietobjekt = Split(mietobjekt(1), ",", 2)
      Ort = mietobjekt(0)
      If (UBound(mietobjekt) > 0) Then
        Ortsteil = mietobjekt(1)
      End If

      Dim fenstertitel As String = String.Format("Forderungskonto {0}, Mietobjekt '{1}'",
                                                 foko.ZvAktennummer.AsAnzeige, foko.Stammdaten.Mietobjekt.Trim)
      ' Commercial rent picks Amtsgericht or Landgericht by the main-claim sum; residential rent
      ' stays with the Amtsgericht.
      If (gewerbemiete) Then
        Adressnummer = ErmittleAdressnummerGerichtAusAdressdatenUndStreitwert(Strasse, Ort, Ortsteil, foko.Summe.SummeHauptforderungen, fenstertitel)
      Else
        Adressnummer = ErmittleAdressnummerGerichtAusAdressdaten(Strasse, Ort, Ortsteil, art, fenstertitel)
      End If
      ' On failure the method falls back to the per-debtor lookup with the Amtsgericht kind, which
      ' then also sets nurEinStreitgericht.
      If (Adressnummer = 0) Then
        errorText = If(errorText.Length > 0, vbCrLf, String.Empty) & "Für das Mietobjekt '" & foko.Stammdaten.Mietobjekt & "' ist das zuständige Streitgericht nicht ermittelbar."
        Return GetStreitgerichteFuerSchuldner(foko, art, nurEinStreitgericht, errorText)
      End If

      Dim streitgerichte As New Dictionary(Of Integer, Adresse)
      Dim streitgericht As Adresse = Adressen.AdressenUtils.LoadAdresse(Adressnummer)
      ' Every debtor is mapped to the one court at the rented object, keyed by the debtor's own
      ' address number without the PkaSchuldner substitution used in GetStreitgerichte.
      For Each kp As ClsFokoBeteiligter In foko.Stammdaten.Schuldner
        streitgerichte.Add(kp.Adressnummer, streitgericht)
      Next
      Return streitgerichte
    End Function

    Public Function ErmittleAdressnummerGerichtAusAdressdatenUndStreitwert(plz As String, ortsname As String, strasse As String, streitwert As Double, fenstertitel As String) As Integer
      Dim art As Gerichtsart = If(streitwert > GRENZE_LANDGERICHT, Gerichtsart.Landgericht, Gerichtsart.Amtsgericht)
      Return ErmittleAdressnummerGerichtAusAdressdaten(plz, ortsname, strasse, art, fenstertitel)
    End Function

    Public Function ErmittleAdressnummerGerichtAusAdresseUndGesamtforderung(adresse As Adresse, foko As Foko.Forderungskonto) As Integer
      ' Gesamtforderung, rather than SummeHauptforderungen, serves as the Streitwert that decides
      ' between Amtsgericht and Landgericht.
      Dim gesamtforderung As Double = foko.Summe.Gesamtforderung
      Dim plz As String = adresse.PLZ
      Dim ortsname As String = adresse.OrtNam
      Dim strasse As String = adresse.Stra
      Dim fenstertitel As String = String.Format("Forderungskonto {0}, Schuldner '{1}'",
                                                 foko.ZvAktennummer.AsAnzeige, adresse.Vor_Nachname)
      Return ErmittleAdressnummerGerichtAusAdressdatenUndStreitwert(plz, ortsname, strasse, gesamtforderung, fenstertitel)
    End Function

    Public Function ErmittleInstanzGerichtsAdressnummernAusAdressdatenUndStreitwert(plz As String, ortsname As String, strasse As String, streitwert As Double, fenstertitel As String) As IList(Of Integer)
      Dim result As New List(Of Integer)
      Dim instanzsuche As IGerichtsortesuche = GerichtsortesucheFactory.CreateGerichtsortesuche()
      Dim instanzen As Instanzgerichtsadressnummern = instanzsuche.ErmittleInstanzgerichtsadressnummernAusAdressdatenUndStreitwert(
                                                                      plz, ortsname, strasse, streitwert, fenstertitel)
      ' The list holds the first instance before the second and omits whichever is missing; it is
      ' empty when the search finds neither.
      If (instanzen.ErsteInstanz.HasValue) Then
        result.Add(instanzen.ErsteInstanz.Value)
      End If

      If (instanzen.ZweiteInstanz.HasValue) Then
        result.Add(instanzen.ZweiteInstanz.Value)
      End If
      Return result
    End Function

    Public Function ErmittleAdressnummerGerichtAusAdressdaten(plz As String, ortsname As String, strasse As String, art As Gerichtsart, fenstertitel As String) As Integer
      Dim gerichtsuche As IGerichtsortesuche = GerichtsortesucheFactory.CreateGerichtsortesuche()
      ' Branch offices are requested only for Amtsgericht, Landgericht and GvzVerteilerstelle;
      ' every other kind sets ohneZweigstelle to True.
      Dim ohneZweigstelle As Boolean = Not {Gerichtsart.Amtsgericht, Gerichtsart.Landgericht,
                                         Gerichtsart.GvzVerteilerstelle}.Contains(art)
      Dim gefundeneGerichte As Gerichtsadressnummern =
        gerichtsuche.ErmittleGerichtsadressnummernAusAdressdaten(plz, ortsname, strasse, ohneZweigstelle,
                                                                 fenstertitel)

      ' Unbekannt, LandgerichtKfH, Familiengericht and Sozialgericht match no branch below, so the
      ' value stays empty and 0 is returned.
      Dim adressnummerGerichtentstammen As Integer?
      If (art = Gerichtsart.Landgericht) Then
        adressnummerGerichtentstammen = gefundeneGerichte.Landgericht
      ElseIf (art = Gerichtsart.Amtsgericht) Then
        adressnummerGerichtentstammen = gefundeneGerichte.Amtsgericht
      ElseIf (art = Gerichtsart.Mahngericht) Then
        ' The two-argument If takes the dunning court when present, else the Amtsgericht. art
        ' stays Mahngericht, so that fallback skips the branch mapping below.
        adressnummerGerichtentstammen = If(gefundeneGerichte.Mahngericht, gefundeneGerichte.Amtsgericht)
      ElseIf (art = Gerichtsart.Arbeitsgericht) Then
        ' The labour-court and GVZ fallbacks switch art to Amtsgericht, so the fallback number
        ' gets the same post-processing as a direct Amtsgericht result.
        If Not gefundeneGerichte.Arbeitsgericht.HasValue Then
          adressnummerGerichtentstammen = gefundeneGerichte.Amtsgericht
          art = Gerichtsart.Amtsgericht
        Else
          adressnummerGerichtentstammen = gefundeneGerichte.Arbeitsgericht
        End If
      ElseIf (art = Gerichtsart.GvzVerteilerstelle) Then
        If Not gefundeneGerichte.GvzVerteilerstele.HasValue Then
          art = Gerichtsart.Amtsgericht
          adressnummerGerichtentstammen = gefundeneGerichte.Amtsgericht
        Else
          adressnummerGerichtentstammen = gefundeneGerichte.GvzVerteilerstele
        End If
      End If

      ' For Pfüb, ZvAuftrag and Vermögensauskunft, the number 96690 is replaced by the GVZ office
      ' from the same search, or by 0 if none was found. Every other Amtsgericht number is mapped
      ' from branch to main court.
      If ((adressnummerGerichtentstammen.HasValue) AndAlso (art = Gerichtsart.Amtsgericht)) Then
        If adressnummerGerichtentstammen.Value = 96690 AndAlso IsZvAngelegenheit() Then
          Return gefundeneGerichte.GvzVerteilerstele.GetValueOrDefault()
        End If
        Return GetAdressnummerAmtsgerichtFürZweigstelle(adressnummerGerichtentstammen.Value)
      Else
        ' The other kinds return the selected number unchanged, or 0 when the search had none.
        Return adressnummerGerichtentstammen.GetValueOrDefault()
      End If
    End Function

    ''' <summary>
    ''' Reduces a street string to its words plus the digits of the last token. For "Hauptstraße
    ''' 12a", the last token is not numeric, so its digits give "12", then "Hauptstraße " is
    ''' prepended, giving "Hauptstraße 12". Blank input gives an empty string, a single word comes
    ''' back unchanged, and a last token without digits contributes nothing.
    ''' </summary>
    Friend Shared Function KorrigiereHausnummer(straße As String) As String
      Dim tmp As String = String.Empty
      If String.IsNullOrWhiteSpace(straße) Then
        Return tmp
      End If

      Dim tmp2 As String() = straße.Trim.Split(" "c)
      Const HAUSNUMMER As Integer = 0
      Dim zwsumme = tmp2.Length - 1

      If (zwsumme = HAUSNUMMER) Then
        Return straße
      End If

      ' Tokens are walked backwards so each earlier word is prepended; a fully numeric last token
      ' such as "12" is kept as it is.
      For i As Integer = zwsumme To 0 Step -1
        If (i = zwsumme AndAlso Not IsNumeric(tmp2(i))) Then
          ' Die letzte Stelle evtl. Buchstaben => Zahlen herausfiltern
          For y As Integer = 0 To tmp2(i).Length - 1
            Dim c As String = tmp2(i).Substring(y, 1)
            If IsNumeric(c) Then tmp &= c
          Next
        Else
          tmp = tmp2(i) & " " & tmp
        End If
      Next

      If String.IsNullOrEmpty(tmp) Then Return straße

      Return tmp.Trim()
    End Function

    Private Function GetAdressnummerAmtsgerichtFürZweigstelle(adressnummerZweigstelle As Integer) As Integer

      Dim adressnummerGericht As Integer = adressnummerZweigstelle

      ' Maps a few branch-office numbers to their main court; every other number, 0 included,
      ' passes through unchanged.
      Select Case adressnummerZweigstelle
          ' Oschersleben
        Case 96253
          adressnummerGericht = 96250
          ' Arnstadt
        Case 90187
          adressnummerGericht = 90074
          ' Sondershausen
        Case 98744
          adressnummerGericht = 98740
          ' Mühlhausen
        Case 98723
          adressnummerGericht = 98720
          ' Haigerloch
        Case 96603
          adressnummerGericht = 96600
      End Select

      Return adressnummerGericht
    End Function

    Public Function GetZweigstelleFürAmtsgericht(adressnummerAmtsgericht As Integer) As Integer

      Dim adressnummerGericht As Integer = adressnummerAmtsgericht
      Dim sonstigGrundbuchangelegenheit As Boolean = IsSonstigeGrundbuchangelegenheit(Maßnahme)
      Dim zvAngelegenheit As Boolean = IsZvAngelegenheit()

      ' Each case may switch to another number depending on which measure category applies.
      ' Unlisted numbers, and listed ones whose conditions do not hold, return the input.
      Select Case adressnummerAmtsgericht

          ' Berlin-Neukölln
        Case 90100
          If sonstigGrundbuchangelegenheit Then
            adressnummerGericht = 91087
          Else
            adressnummerGericht = 90124
          End If

          ' Berlin-Charlottenburg
        Case 90034
          If (zvAngelegenheit OrElse IsSonstigeZvAngelegenheit(Maßnahme)) Then adressnummerGericht = 90113
          ' GB Neukölln
        Case 91083
          If sonstigGrundbuchangelegenheit Then adressnummerGericht = 90034

          ' Berlin-Schöneberg
        Case 90125
          If (sonstigGrundbuchangelegenheit OrElse
              (Maßnahme = selvolio.zv.Core.ZvTypes.MaßnahmeType.Zwangsverwaltung OrElse
              Maßnahme = selvolio.zv.Core.ZvTypes.MaßnahmeType.Zwangsversteigerung)) Then
            adressnummerGericht = 90004
          End If

          ' Berlin-Spandau
        Case 90183
          If (zvAngelegenheit OrElse IsSonstigeZvAngelegenheit(Maßnahme)) Then
            adressnummerGericht = 90065
          ElseIf (sonstigGrundbuchangelegenheit) Then
            adressnummerGericht = 91073
          End If

          'Berlin-Wedding
        Case 90196
          If Maßnahme = selvolio.zv.Core.ZvTypes.MaßnahmeType.Zwangsversteigerung Then
            adressnummerGericht = 90185
          End If

          ' Helbra
        Case 98500
          ' All three categories lead to the same number for this court.
          If (zvAngelegenheit) Then
            adressnummerGericht = 98503
          ElseIf (sonstigGrundbuchangelegenheit) Then
            adressnummerGericht = 98503
          ElseIf (IsSonstigeZvAngelegenheit(Maßnahme)) Then
            adressnummerGericht = 98503
          End If
          ' Neustadt Orla oder Saalfeld/Saale
        Case 98750, 98755
          ' The early return applies to ZV matters only; other measures keep the input number.
          If (zvAngelegenheit) Then
            Return 90141
          End If
      End Select

      Return adressnummerGericht
    End Function

    Public Shared Function IsSonstigeGrundbuchangelegenheit(mt As selvolio.zv.Core.ZvTypes.MaßnahmeType) As Boolean
      ' Only the two Zwangshypothek types count as other land-register matters.
      Return (mt = selvolio.zv.Core.ZvTypes.MaßnahmeType.Zwangshypothek OrElse
              mt = selvolio.zv.Core.ZvTypes.MaßnahmeType.ZwangshypothekMehrereGrundstücke)
    End Function

    Public Shared Function IsSonstigeZvAngelegenheit(mt As selvolio.zv.Core.ZvTypes.MaßnahmeType) As Boolean
      Dim sonstigZvAngelegenheit As Boolean
      ' Zwangsversteigerung is listed here, so it counts as another ZV matter although
      ' IsZvAngelegenheit excludes it; the two lists share no member.
      Select Case mt
        Case selvolio.zv.Core.ZvTypes.MaßnahmeType.AnfrageSchuldnerverzeichnis,
            selvolio.zv.Core.ZvTypes.MaßnahmeType.Auskunftsanspruch, selvolio.zv.Core.ZvTypes.MaßnahmeType.Durchsuchungsbeschluss,
            selvolio.zv.Core.ZvTypes.MaßnahmeType.Nachtbeschluss, selvolio.zv.Core.ZvTypes.MaßnahmeType.PfübForderungAusUnerlaubterHandlung,
            selvolio.zv.Core.ZvTypes.MaßnahmeType.RäumUndZvAuftrag, selvolio.zv.Core.ZvTypes.MaßnahmeType.Sachstandsanfrage, selvolio.zv.Core.ZvTypes.MaßnahmeType.Unterhaltspfändung,
            selvolio.zv.Core.ZvTypes.MaßnahmeType.VorläufigesZahlungsverbotOhnePfüb, selvolio.zv.Core.ZvTypes.MaßnahmeType.VorläufigesZahlungsverbotMitPfüb,
            selvolio.zv.Core.ZvTypes.MaßnahmeType.Zwangsversteigerung
          sonstigZvAngelegenheit = True
        Case Else
          sonstigZvAngelegenheit = False
      End Select
      Return sonstigZvAngelegenheit
    End Function

    Private Function IsZvAngelegenheit() As Boolean
      Dim zvAngelegenheit As Boolean = False
      ' Only Pfüb, ZvAuftrag and Vermögensauskunft count as ZV matters here.
      Select Case Maßnahme
        Case selvolio.zv.Core.ZvTypes.MaßnahmeType.Pfüb
          zvAngelegenheit = True
        Case selvolio.zv.Core.ZvTypes.MaßnahmeType.ZvAuftrag
          zvAngelegenheit = True
        Case selvolio.zv.Core.ZvTypes.MaßnahmeType.Vermögensauskunft
          zvAngelegenheit = True
      End Select
      Return zvAngelegenheit
    End Function

    Public Shared Function PrüfeGerichtsnummer(ByVal sGerichtsnummer As String) As Boolean
      If String.IsNullOrEmpty(sGerichtsnummer) Then
        Return False
      End If
      ' The last character is read as the check digit. Inputs not of length 11 get -1 from the
      ' calculation, which never equals the Val of one character, so they fail.
      Return (BerechnePrüfzifferFürGerichtsnummer(sGerichtsnummer) = Val(sGerichtsnummer.Substring(sGerichtsnummer.Length - 1)))
    End Function

    Public Shared Function BerechnePrüfzifferFürGerichtsnummer(ByVal sGerichtsnummer As String) As Integer
      If String.IsNullOrEmpty(sGerichtsnummer) Then
        Return -1
      End If

      Dim Länge As Integer = sGerichtsnummer.Length
      If (Länge <> 11) Then
        Return -1
      End If

      Dim iMultiplikatoren() As Integer = New Integer() {1024, 512, 256, 128, 64, 32, 16, 8, 4, 2, 1}
      Dim iZwischensumme As Integer = 0
      Dim iZwsumme As Integer = 0
      Dim iZ2 As Integer = 0
      Dim i As Integer = 0

      ' Ten passes cover the first ten characters: i counts up from 0 while iZ2 counts down from
      ' 9, so each digit is shifted by 10 - i before weighting. Non-digit characters read as 0
      ' through Val.
      For iZ2 = Länge - 2 To 0 Step -1
        ' Example with first digit 3 at i = 0: (3 + 9 + 1) Mod 10 = 3, and 3 × 1024 = 3072. The
        ' repeated digit sum 3+0+7+2 = 12, then 1+2 = 3, is what gets added.
        iZwsumme = (CInt(Val(sGerichtsnummer.Substring(i, 1))) + iZ2 + 1) Mod 10
        iZwsumme = iZwsumme * iMultiplikatoren(i)
        iZwischensumme += GetSumme(iZwsumme)
        i += 1
      Next

      ' The check digit raises the total to the next multiple of ten: a total of 47 gives 10 - 7 =
      ' 3, and a total of 50 gives 10, which becomes 0.
      iZwischensumme = 10 - (iZwischensumme Mod 10)
      If iZwischensumme = 10 Then iZwischensumme = 0

      Return iZwischensumme
    End Function

    Private Shared Function GetSumme(zwsumme As Integer) As Integer
      Dim summe As Integer = 0
      ' Computes the repeated digit sum of a non-negative number: 3072 gives 12, which is fed back
      ' in to give 3, while 0 returns 0 at once.
      Do While zwsumme > 0
        summe += zwsumme Mod 10
        zwsumme \= 10
        If zwsumme = 0 And summe > 9 Then
          zwsumme = summe
          summe = 0
        End If
      Loop
      Return summe
    End Function

  End Class
End Namespace
