' Declares data containers and two small helpers. clsZVRegistry reads and writes one per-user
' string through galvolin.common.ramain.RAclsRegistry, using identical company, product, section
' and key names in both methods, so what RALetztes_Unterkonto_schreiben writes is what
' RALetztes_Unterkonto_holen reads. ClsVorsteuerKonto and clsZVUser are public-field records with
' no logic, and clsZVUser is marked Obsolete with a pointer to Configuration.Settings.
' ColFokoEinzelkostenSchuldner and ColFokoBeteiligte extend Core.BaseCollection with AddNew
' factories that build an item from arguments, store it and return it.
' ColFokoEinzelkostenSchuldner can also zero amounts on its existing entries.
Imports rasaWS7
Imports Microsoft.Win32
Imports Selvolio.Data.Entity.Legacy
Imports Selvolio.Data.Entity.Legacy.Model
Imports RAStYWS7
Imports selvolio.zv.rvg
Imports selvolio.zv.Entities
Imports galvolin.stm.model
Imports galvolin.stm

''' <summary>
''' Public-field record in which no member is computed from another. Values such as SumRAGeb,
''' MwStBetrag or GerKosten must be set consistently by the caller, and Datum is stored as text
''' without parsing.
''' </summary>
Public Class ClsVorsteuerKonto
    Public Aktennummer As String
    Public Kennzeichen As String
    Public Datum As String
    Public Gegenstandswert As Double
    Public Gebsatz As Double
    Public GebBez As String
    Public RAGeb As Double
    Public TZVGebSatz As Double
    Public TZVGebBez As String
    Public TZVBeGeb As Double
    Public TZVBeSatz As Double
    Public TZVRAGeb As Double
    Public SumRAGeb As Double
    Public Auslagen As Double
    Public manuelleEingabe As Boolean
    Public MwStSatz As Double
    Public MwStBetrag As Double
    Public GerKosten As Double
    Public TeilBetrag As Boolean
    Public RechNr As String
End Class

Public Class clsZVRegistry
    ''' <summary>
    ''' Returns String.Empty without touching the registry when sKontonummer is Nothing or empty,
    ''' because Len returns 0 for both. The account number serves only as this guard: any non-empty
    ''' value reads the same "Global" / "letztes Unterkonto" entry, so the stored value is not kept
    ''' per account.
    ''' </summary>
    Public Function RALetztes_Unterkonto_holen(ByVal sKontonummer As String) As String
        Dim sUnterKonto As String
        ' Starting from String.Empty gives the result a defined value when the guard skips the
        ' registry query.
        sUnterKonto = String.Empty
        If Len(sKontonummer) > 0 Then
            With New galvolin.common.ramain.RAclsRegistry
                .Company = "SELVOLIO"
                .ProductName = "SELVOLIO"
                ' sUnterKonto is handed to QueryUserInformationString to receive the stored value,
                ' and the call's own return value is not used.
                .QueryUserInformationString("Global", "letztes Unterkonto", sUnterKonto)
            End With
        End If
        ' Assigning to the function name sets its return value.
        RALetztes_Unterkonto_holen = sUnterKonto
    End Function
    ''' <summary>
    ''' Writes sUnterKonto without checking it, so an empty string is stored as is and is what a
    ''' later RALetztes_Unterkonto_holen with a non-empty account number returns. The company,
    ''' product, section and key names must stay identical to the reader's, or the value written
    ''' here is not the one read back.
    ''' </summary>
    Public Sub RALetztes_Unterkonto_schreiben(ByVal sUnterKonto As String)
        ' A fresh RAclsRegistry is created per call, and Company and ProductName are set inside
        ' the With block before the write, so the entry goes under the names the reader also sets.
        With New galvolin.common.ramain.RAclsRegistry
            .Company = "SELVOLIO"
            .ProductName = "SELVOLIO"
            .WriteUserInformationString("Global", "letztes Unterkonto", sUnterKonto)
        End With
    End Sub
End Class
''' <summary>
''' Settings bag of public fields with no logic. Every Boolean starts False, every number 0 and
''' every String Nothing until assigned, and the Obsolete message points new code to
''' Configuration.Settings.
''' </summary>
<Obsolete("Benutze Configuration.Settings")>
Public Class clsZVUser
#Region "MB-Berechnung"
    Public BankenZins As Boolean
    Public bKostenGetrennt As Boolean
    Public bZahlungsVerteilungAnzeigen As Boolean
    Public bSpaltenBreiteAutomatisch As Boolean
    Public FokoAlternativ As Boolean
    Public bFocusAutomatischWeiter As Boolean
    Public bWVAufWerktag As Boolean
    Public bWVAufVorWerktag As Boolean
    Public bBagatellGrenzeMB As Boolean
    ''' <summary>
    ''' Each bBagatellGrenze flag has a matching dbl amount for MB, MS and ZVA. Nothing here links
    ''' them, so an amount keeps its value even while its flag is False.
    ''' </summary>
    Public dblBagatellGrenzeMB As Double
    Public bBagatellGrenzeMS As Boolean
    Public dblBagatellGrenzeMS As Double
    Public bBagatellGrenzeZVA As Boolean
    Public dblBagatellGrenzeZVA As Double

    Public bMassnahmenplanerAnzeigen As Boolean
    Public bTagesZinsen As Boolean
    Public bErsteAdressZeile As Boolean
    Public bTelefonSchuldner As Boolean
    Public bAktuelleWerteInFoko As Boolean
    Public bZinsDatumAnzeigen As Boolean

    Public bGesamtforderungEineZeile As Boolean
    Public bDMAusweisen As Boolean
    Public bZPOHinweisVBH As Boolean
    Public bZPOHinweisVBA As Boolean

    Public lVorschlagHFZinsArt As Integer
    Public bPostfachMahngericht As Boolean

    Public bTesteMBErstellung As Boolean
    Public bAGMBLaserFormular As Boolean
    Public bAGMBDruckUmkehr As Boolean
    Public bAGMBHalbiert As Boolean
    Public bZVDuplexDruck As Boolean
    Public bNeueBeteiligte As Boolean
    Public bRechnungZeilenAbstand15 As Boolean
    Public bRechnungSummendarstFett As Boolean
    Public bDruckVorschau As Boolean

    Public bMBAnschreiben As Boolean
    Public bMBUESAmitKoNo As Boolean
    Public bBevollmächtigterFett As Boolean
    Public bSchuldnerFett As Boolean
    Public bGläubigerFett As Boolean
    Public bFokoProtokoll As Boolean
    Public iFokoProtokollJahre As Integer
    Public bMahnSchreibenMitFoko As Boolean
    Public bBezeichnungAusTextZeile As Boolean
    Public bAutoMBinEloAkte As Boolean

    Public bVerbraucherKreditKosten As Boolean

#End Region
#Region "Wiedervorlagen-Erstellung"
    Public bWVFuerAktenSB As Boolean

    ''' <summary>
    ''' Each WV block below follows the same shape of a Boolean, two Integers and two Strings. Only
    ''' the field types tie these blocks together here; no code checks or combines them.
    ''' </summary>
    Public bWVMBerlassen As Boolean
    Public lWVMBGrund As Integer
    Public lWVMBZeitraum As Integer
    Public sWVMBZyklus As String
    Public sWVMBSB As String

    Public bWVVBerlassen As Boolean
    Public lWVVBGrund As Integer
    Public lWVVBZeitraum As Integer
    Public sWVVBZyklus As String
    Public sWVVBSB As String

    Public bWVZVerlassen As Boolean
    Public lWVZVGrund As Integer
    Public lWVZVZeitraum As Integer
    Public sWVZVZyklus As String
    Public sWVZVSB As String

    Public bFristNachZV As Boolean
    Public sFristNachZVGrund As String
    Public lFristNachZVZeitraum As Integer
    Public sFristNachZVZyklus As String
    Public sFristNachZVSB As String
    Public lVorfristNachZVZeitraum As Integer
    Public sVorfristNachZVZyklus As String
#End Region
#Region "Gebührenanfrage"
    Public bZwischensummeGebPos As Boolean
    Public bMahnschreibenMitForderung As Boolean
    Public bInkassoMitKostennote As Boolean
    Public sInkassoVergütung As String
    Public InkassoKosten_mit_RVG_Bezeichnung As Boolean
#End Region
#Region "Deckungsprüfung"
    Public bUeberweisungGerko As Boolean
    Public bUeberweisungÜSAZVM As Boolean
    Public bUeberweisungÜSAMB As Boolean
    Public lVorschlagVerrechnung As Integer
#End Region
    Public bBGBAuswahlHF As Boolean

    Public iBriefkopfMahnschreiben As Integer
    Public iBriefkopfTeilzahlungsvereinbarung As Integer
    Public bRechnungUeberschriftFett As Boolean
    Public bRechnungUeberschriftKursiv As Boolean
    Public bRechnungUeberschriftUnterstrichen As Boolean
    Public sAdressKennzeichenDrittschuldner As String

    Public bZVAktenNummerKennzeichnen As Boolean
    Public bBucheInkassoVerguetungAlsAuslagen As Boolean

    Public Feb_30 As Boolean
    Public Zins_Zeilenw As Boolean
    Public ZinstagZus As Boolean
    Public Betr_Kum As Boolean
    Public ZustellGVAdr As Integer
    Public AuslFibuKo As String
    Public Ü_Druck_MS As Boolean
    Public AktBetr As Boolean
    Public Soll_Monatl As Boolean
    Public ZB_v_Gut As Boolean
    Public Iso_Buch As Boolean
    Public NoZusBetreff As Boolean
    Public SchGebDatum As Boolean
    Public SchGebName As Boolean
    Public SchKonto As Boolean
    Public USt_MwSt As Boolean
    Public FokoNewPage As Boolean
    Public KorrentName As String
    Public SonderZinsName As String
    Public AntrStreit As Boolean
    Public ZinsBer4MB As Boolean
    Public ZinsrueckstandinMB As Boolean
    Public BezAusFoKo As Boolean
    Public HF_Fett As Boolean
    Public Druckumkehr As Boolean
    Public Halbiertes As Boolean
    Public OhneZusatz As Boolean
    Public MBFormTyp As Integer
    Public Auslagen_ASt As String
    Public Auslagen_Bez As String
    Public MBKennziffer As String
    Public FormularDruck As Boolean
    Public AktenexemplarMB As Boolean
    Public GlauBevAdr As Integer
    Public GlauBevBez As String
    Public MahnGericht As String
    Public DruBev As Integer
    Public HMB_Typ As Integer
    Public Duplexdruck As Boolean
    Public Printer_A_MB As String
    Public Schacht_A_MB As String
    Public Printer_A_MB_V As String
    Public Schacht_A_MB_v As String
    Public Printer_A_VB As String
    Public Schacht_A_VB As String
    Public Printer_A_Anl As String
    Public Schacht_A_Anl As String
    Public Printer_A_Akte As String
    Public Schacht_A_Akte As String
    Public Printer_H_MB As String
    Public Schacht_H_MB As String
    Public Printer_H_VB As String
    Public Schacht_H_VB As String
    Public Printer_Anl As String
    Public Schacht_Anl As String
    Public A_MB_Font As String
    Public A_MB_FontSize As Integer
    Public H_MB_Font As String
    Public H_MB_FontSize As Integer

    'Formular:
    Public Printer_A_MB_Rand_L As String
    ''' <summary>
    ''' These margin values are kept as String rather than numbers, and no conversion happens in
    ''' this class.
    ''' </summary>
    Public Printer_A_MB_Rand_L_v As String
    Public Printer_A_MB_Rand2_L As String
    Public Printer_A_MB_Rand_O As String
    Public Printer_A_MB_Rand_O_v As String
    Public Printer_A_MB_Rand2_O As String
    Public Printer_H_MB_Rand_L As String
    Public Printer_H_MB_Rand_O As String
    Public Printer_VBA_Rand_L As String
    Public Printer_VBA_Rand_O As String
    Public Printer_AG_MB_Rand_L As String
    Public Printer_AG_MB_Rand_O As String

    'Varia:
    Public ZVDrucker As String
    Public ZVSchacht1 As String
    Public ZVSchacht2 As String
    Public ZVFont As String
    Public ZVFontSize As Integer
    Public FontSizeFoko As Single
    Public FontSizeMaßnahme As Single
    Public ZVBriefkopf As Integer
    Public ZVAnzKopien As Integer
    Public ZVAnzUebersendAnschr As Integer
    ''' <summary>
    ''' Unlike the printer margin strings above, the ZV margins are Integers.
    ''' </summary>
    Public ZVRandLinks As Integer
    Public ZVRandRechts As Integer
    Public ZVRandOben As Integer
    Public ZVRandUnten As Integer

    'Buchen:
    Public ZVinDatei As Boolean
    Public ZVRaKobuchen As Boolean
    Public ZVAktKobuchen As Boolean
    Public ZVRaKoKurz As Boolean
    Public ZVGerKobuchen As Boolean
    Public ZVGerKoberech As Boolean
    Public ZVGerKokurz As Boolean
    Public ZVSonstMitKoNo As Boolean
    Public ZVÜSanschreib As Boolean
    Public ZVÜSmitKoNo As Boolean
    Public ZVOPListbuchen As Boolean
    Public ZVZahlverbot As Boolean
    Public ZVZustAuftGV As Boolean

    Public MBAktBuGebuehr As Boolean
    Public MBAktBuGerko As Boolean
    Public MBFokBuGebuehr As Boolean
    Public MBFokBuGerko As Boolean
    Public MwSt As Integer
    Public Inkasso As Boolean
    Public RegInkasso As Boolean
    Public Kreditinst As Boolean
    Public Mahnfrist As Integer
    Public NeueLänder As Boolean
    Public Kurz10proz As Boolean
    Public AuslNoKurz As Boolean
    Public kumuliertUntereinander As Boolean
    Public HFNebeneinander As Boolean
    Public HFUntereinander As Boolean
    Public ZahlungenAusfuehrlich As Boolean
    Public ZahlungenKumuliert As Boolean
End Class

''' <summary>
''' Typed collection over Core.BaseCollection. All twelve AddNew parameters are Double, and their
''' order differs from the order the body assigns them in, so swapping two arguments compiles
''' silently and stores amounts in the wrong members. Passing the arguments by name avoids this.
''' </summary>
Public Class ColFokoEinzelkostenSchuldner
    Inherits Core.BaseCollection(Of ClsFokoEinzelkostenSchuldner)

    ''' <summary>
    ''' Example: AddNew(1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12) sets UnverzinslicheKosten 1,
    ''' ZA_UnverzKosten 2, VerzinslicheKosten 3, Basiskosten 4, ZA_VerzKosten 5,
    ''' VerzinslicheKostenzinsen 6, ZA_VerzKoZins 7, Hebungen 8, Hauptforderungen 9,
    ''' ZA_Hauptforderungen 10, HfZinsen 11 and ZA_HFZinsen 12.
    ''' </summary>
    Public Function AddNew(ByVal unverzinslicheKosten As Double, ByVal ZA_UnverzinslicheKosten As Double,
                          ByVal verzinslicheKosten As Double, ByVal basiskosten As Double, ByVal ZA_VerzinslicheKosten As Double,
        ByVal verzinslicheKostenzinsen As Double, ByVal ZA_VerzinslicheKostenzinsen As Double, ByVal hebungen As Double,
        ByVal hauptforderungen As Double, ByVal ZA_Hauptforderungen As Double, ByVal hfZinsen As Double,
                           ByVal ZA_HfZinsen As Double) As ClsFokoEinzelkostenSchuldner
        Dim oclsFokoEinzelKo As New ClsFokoEinzelkostenSchuldner
        With oclsFokoEinzelKo
            .Basiskosten = basiskosten
            .Hebungen = hebungen
            .Hauptforderungen = hauptforderungen
            .HfZinsen = hfZinsen
            .UnverzinslicheKosten = unverzinslicheKosten
            .VerzinslicheKosten = verzinslicheKosten
            .VerzinslicheKostenzinsen = verzinslicheKostenzinsen
            .ZA_Hauptforderungen = ZA_Hauptforderungen
            .ZA_HFZinsen = ZA_HfZinsen
            .ZA_UnverzKosten = ZA_UnverzinslicheKosten
            .ZA_VerzKosten = ZA_VerzinslicheKosten
            .ZA_VerzKoZins = ZA_VerzinslicheKostenzinsen
        End With
        ' The item is added through Me.Add before it is returned, so the returned reference is the
        ' stored entry and later changes to it show in the collection.
        Me.Add(oclsFokoEinzelKo)
        Return oclsFokoEinzelKo
    End Function
    ''' <summary>
    ''' Zeroes amounts on the existing entries in place rather than removing them, so the count
    ''' stays the same and references held elsewhere see the zeros. An empty collection simply skips
    ''' the loop.
    ''' </summary>
    Public Sub ResetValues()
        Dim oclsFokoEinzel As ClsFokoEinzelkostenSchuldner
        For Each oclsFokoEinzel In Me
            With oclsFokoEinzel
                .Basiskosten = 0
                .Hebungen = 0
                .UnverzinslicheKosten = 0
                .VerzinslicheKosten = 0
                .VerzinslicheKostenzinsen = 0
                .Hauptforderungen = 0
                .HfZinsen = 0
                .ZA_UnverzKosten = 0
                .ZA_VerzKosten = 0
                .ZA_VerzKoZins = 0
            End With
        Next
    End Sub
End Class

Public Class ColFokoBeteiligte
    Inherits Core.BaseCollection(Of ClsFokoBeteiligter)

    ''' <summary>
    ''' Sets only Adressnummer and FokoBeteiligtenart, stores the new entry directly in the base
    ''' class's _collection, then returns it. No search for an existing entry with the same address
    ''' number is made, so two calls with the same arguments produce two entries.
    ''' </summary>
    Public Function AddNew(ByVal adressnummer As Integer, ByVal beteiligtenArt As ZV.Core.FokoBeteiligtenart) As ClsFokoBeteiligter
        Dim beteiligter As New ClsFokoBeteiligter
        beteiligter.Adressnummer = adressnummer
        beteiligter.FokoBeteiligtenart = beteiligtenArt
        _collection.Add(beteiligter)
        Return beteiligter
    End Function
End Class
