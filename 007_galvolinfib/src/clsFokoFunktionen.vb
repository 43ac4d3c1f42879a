' Bridges string file numbers to the receivables account manager: it reads an account's total
' claim, lists debtors and sub-accounts, and books a transfer record into the account. Each public
' routine asks LibFactory for a manager on the current data store and either parses the number
' into a ZvAktennummer or loads a Forderungskonto. ForderungskontoBuchen and GetSchuldner first
' rewrite the number with wandelZVAktennummer, which is the reverse of the sub-account text built
' by GetForderungsUnterkonten.
Imports Selvolio.ZV
Imports Selvolio.ZV.Akten
Imports Selvolio.ZV.Core
Imports Selvolio.ZV.Core.ZvTypes
Imports galvolin.common.ramain


Public Class clsFokoFunktionen
  ''' <summary>
  ''' The manager's Double total is widened to Decimal on return, and its message text is discarded.
  ''' </summary>
  Public Function GetFokoStand(Aktennummer As String) As Decimal
    Dim Aktenstand As Double
    Dim mngr = LibFactory.GetFokoManager(ZvDatenSpeicherOrtEnum.Aktuell)
    Dim aktenNummerZv As New ZvAktennummer(Akten.Aktennummer.ParseSave(Aktennummer))
    Dim message As String = ""
    Aktenstand = mngr.ErmittleFokoGesamtforderung(aktenNummerZv, message)
    Return Aktenstand
  End Function

  ''' <summary>
  ''' Example: "123/05 Ukto.-2" becomes "123/05U2", then "123/05-2"; a hyphen already in the main
  ''' number turns into "+", and any other "U" in the input also becomes "-".
  ''' </summary>
  Friend Shared Function wandelZVAktennummer(ZVAktennummer As String) As String
    Return ZVAktennummer.Replace(" Ukto.-", "U").Replace("-", "+").Replace("U", "-")
  End Function

  ''' <summary>
  ''' Returns False only when the account cannot be loaded; after that it returns True whatever the
  ''' save calls report.
  ''' </summary>
  Public Shared Function ForderungskontoBuchen(ZVBuchen As clsZVBuchung, Honorarauslagenbuchung As Boolean) As Boolean
    Dim mngr = LibFactory.GetFokoManager(ZvDatenSpeicherOrtEnum.Aktuell)
    Dim forderungskonto As New Selvolio.ZV.Foko.Forderungskonto(wandelZVAktennummer(ZVBuchen.ZVAktennummer))
    Dim Message As String = String.Empty
    Dim Buchung As ClsFokoBuchung
    Dim BetragMWST As Decimal
    Dim dBetragNetto As Decimal
    If Not mngr.Load(wandelZVAktennummer(ZVBuchen.ZVAktennummer), forderungskonto, Message) Then Return False
    If ZVBuchen.Vorsteuerabzug = True And (ZVBuchen.buchSchlZV = 20 Or ZVBuchen.buchSchlZV = 90) Then
      'ist vorsteuerabzugsberechtigt und bucht Forderung oder Auslagen
      '---------------------------------------------------------------
      '19% auf Forderung bei Berechtigung auf Vorsteuerabzug
      '-----------------------------------------------------
      If ZVBuchen.MwstsatzZV.Length > 0 Then
        'wenn MWST mitbelegt ist, wird dieser genommen
        BetragMWST = dBetragNetto * Val(ZVBuchen.MwstsatzZV) / (100 + Val(ZVBuchen.MwstsatzZV))
      Else
        ' Without a given rate the booking year picks the fraction, 19/119 for later years and
        ' 16/116 for earlier ones, so 119.00 gross splits into 19.00 tax and 100.00 net.
        If ZVBuchen.dtBuchungsdatumZV.Year > 2006 Then
          BetragMWST = dBetragNetto * 19 / 119
        Else
          BetragMWST = dBetragNetto * 16 / 116
        End If
      End If
      BetragMWST = System.Math.Round(BetragMWST, 2)
      dBetragNetto = dBetragNetto - BetragMWST
    ElseIf ZVBuchen.Vorsteuerabzug = True And ZVBuchen.buchSchlZV = 30 And Honorarauslagenbuchung = True Then
    ElseIf ZVBuchen.Vorsteuerabzug = False And ZVBuchen.buchSchlZV = 30 And Honorarauslagenbuchung = True Then
      If RARuntime.Instance.RADat(607).Contains("J") = True Then
      End If
    End If
    Buchung = New ClsFokoBuchung
    With Buchung
      .Buchungsdatum = ZVBuchen.dtBuchungsdatumZV
      .Betrag = ZVBuchen.BuchungsbetragZV
      .Buchungstext = ZVBuchen.ZVBuchungstext
      .EuroBuchung = True
      .HfNummer = 0
      .SchuldnerZuordnung = ZVBuchen.WelcherSchuldner
      .Status = BuchungsstatusEnum.Ok
      ' Codes not listed here leave Buchungsart and Berechnungsgrundlage at their defaults.
      Select Case ZVBuchen.buchSchlZV
        Case 5
          ' The target adds onto 50, so buchwohinzv 2 maps to enum value 52 and also to
          ' Zahlungsverteilung 2.
          .Buchungsart = CType(50 + ZVBuchen.buchwohinzv, BuchungsartEnum)
          .Zahlungsverteilung = CType(ZVBuchen.buchwohinzv, Core.Zahlungsverteilung)
        Case 3
          .Buchungsart = BuchungsartEnum.Forderung
          Select Case ZVBuchen.buchwohinzv
            Case 1
              .Buchungsart = BuchungsartEnum.Forderung_kosten_neutral
            Case 2
              .Berechnungsgrundlage = BerechnungsartEnum.Honorar_MWST7
          End Select
        Case 9
          .Buchungsart = BuchungsartEnum.Auslagen
          .Berechnungsgrundlage = BerechnungsartEnum.StandardAuslagen100
      End Select
    End With
    forderungskonto.Buchungen.InsertBuchung(Buchung)
    mngr.Save(forderungskonto, Message)
    ' The fee reuses the same booking object, overwriting amount, text, kind and basis; date,
    ' debtor and status carry over from the first booking.
    If ZVBuchen.BetragHebegebühr <> Decimal.Zero Then
      'wenn Hebegebühr mitgebucht werden muss
      dBetragNetto = Math.Abs(ZVBuchen.BetragHebegebühr)
      If ZVBuchen.Vorsteuerabzug = True Then
        If ZVBuchen.MwstsatzZV.Length > 0 Then
          'wenn MWST mitbelegt ist, wird dieser genommen
          BetragMWST = dBetragNetto * Val(ZVBuchen.MwstsatzZV) / (100 + Val(ZVBuchen.MwstsatzZV))
        Else
          If ZVBuchen.dtBuchungsdatumZV.Year > 2006 Then
            BetragMWST = dBetragNetto * 19 / 119
          Else
            BetragMWST = dBetragNetto * 16 / 116
          End If
        End If
        BetragMWST = System.Math.Round(BetragMWST, 2)
        dBetragNetto = dBetragNetto - BetragMWST
      End If
      Buchung.Betrag = dBetragNetto
      Buchung.Buchungstext = "Hebegebühr"
      Buchung.Buchungsart = BuchungsartEnum.Auslagen
      Buchung.Berechnungsgrundlage = BerechnungsartEnum.StandardAuslagen100
      forderungskonto.Buchungen.InsertBuchung(Buchung)
      mngr.Save(forderungskonto, Message)
    End If
    Return True
  End Function

  ''' <summary>
  ''' Entry 0 stands for all debtors, and entries 1 to n follow the order of Stammdaten.Schuldner.
  ''' If loading fails, the list comes back empty without even the entry 0.
  ''' </summary>
  Public Function GetSchuldner(zvAktennummer As String) As List(Of String)
    zvAktennummer = wandelZVAktennummer(zvAktennummer)
    Dim schuldnerListe As New List(Of String)
    Dim adressListe As IList(Of Int32) = New List(Of Int32)
    Dim mngrIO = LibFactory.GetFokoManager(ZvDatenSpeicherOrtEnum.Aktuell)
    Dim Forderungskonto As New Foko.Forderungskonto(zvAktennummer)
    Dim Message As String = String.Empty
    Dim adressklasse As stm.Adresse
    Dim adressenklasse As stm.AdressenClass
    Dim laufendeNummer As Integer
    If Not mngrIO.Load(zvAktennummer, Forderungskonto, Message) Then Return schuldnerListe
    adressklasse = New stm.Adresse
    adressenklasse = New stm.AdressenClass
    laufendeNummer = 1
    schuldnerListe.Add("0 - alle Schuldner")
    For Each schuldner In Forderungskonto.Stammdaten.Schuldner
      adressListe.Add(schuldner.Adressnummer)
      ' Fills the one shared Adresse object again for each debtor, so the name has to be read
      ' right after this call.
      adressenklasse.GetAdresse(schuldner.Adressnummer.ToString, adressklasse, "", "", True, False)
      schuldnerListe.Add(laufendeNummer.ToString & " - " & adressklasse.Vor_Nachname)
      laufendeNummer = laufendeNummer + 1
    Next
    Return schuldnerListe
  End Function

  Public Function ForderungshauptkontoExist(ByVal Aktennummer As String) As Boolean
    Dim mngrFoko = LibFactory.GetFokoManager(ZvDatenSpeicherOrtEnum.Aktuell)

    Dim foAktennummer As ZvAktennummer = New ZvAktennummer(Akten.Aktennummer.Parse(Aktennummer))

    Return mngrFoko.Exists(foAktennummer)
  End Function
  ''' <summary>
  ''' The main account comes first, and only if it exists. Each sub-account is then added as "number
  ''' Ukto.-suffix", the form that wandelZVAktennummer turns back into the manager's notation.
  ''' </summary>
  Public Function GetForderungsUnterkonten(aktennummer As String) As List(Of String)
    Dim unterkonten As IList(Of String) = LibFactory.GetFokoManager(Core.ZvTypes.ZvDatenSpeicherOrtEnum.Aktuell).GetUnterkonten(New ZvAktennummer(Akten.Aktennummer.ParseSave(aktennummer)))
    Dim unterkontenListe As New List(Of String)
    If Me.ForderungshauptkontoExist(aktennummer) = True Then unterkontenListe.Add(aktennummer)
    For i As Integer = 0 To unterkonten.Count - 1
      unterkontenListe.Add(aktennummer & " Ukto.-" & unterkonten(i).ToString)
    Next
    Return unterkontenListe
  End Function
End Class
