''' <summary>
''' Holds one claim line built from a ClsFokoBuchung: the constructor resets every field through
''' Clear, then copies the booking and derives the interest start, the Werktag offset and the
''' interest date from it. Assign copies values between two instances, and Clone combines both by
''' building from the shared reference booking and then overwriting with Assign. The Is* predicates
''' sort the line either by the fixed numbers LfdHfNummer and LfdHfSollstellung or by Zinskennung
''' together with Zinssatz. IsVerzinslich(d) and IsOffeneZyklischeForderung test a given day against
''' the stored date ranges.
''' </summary>
Public Class ClsFokoHfSatz
  Implements ICloneable

#Region "Eigenschaften"

  Public Property Betrag As Double
  Public Property Datum As Date?
  Public Property EndDatum As Date?
  Public Property Zinsart As String
  Public Property Zinskennung As Selvolio.ZV.Core.Zinsart
  Public Property Zinssatz As Double
  Public Property Zinsdatum As Date?
  Public Property Zinsende As Date?
  Public Property ZinstagPlus As Byte
  Public Property ErlassInfo As selvolio.zv.Foko.ErlassInfo
  'Bes.#90492
  Public Property IsBestritten As Boolean
  Public Property EuroBuchung As Boolean
  Public Property LfdBuchungsnummer As Integer
  Public Property LfdNummer As Integer
  Public Property LfdHfSollstellung As Integer
  Public Property LfdHfNummer As Integer
  Public Property Maximalzins As Double
  Public Property MbZinsbetrag As Double
  Public Property Mindestzins As Double
  ''' <summary>
  ''' Created on first read if the field is Nothing. Since Clear always assigns a fresh booking,
  ''' after construction this holds either the booking passed to New or an empty one.
  ''' </summary>
  Friend ReadOnly Property Referenzbuchung As ClsFokoBuchung
    Get
      If _Referenzbuchung Is Nothing Then
        _Referenzbuchung = New ClsFokoBuchung
      End If
      Return _Referenzbuchung
    End Get
  End Property
  Private _Referenzbuchung As ClsFokoBuchung
  Public Property TextZwischenZeileFuerMb As String
  Public Property Werktag As Byte '0=Fall, 1= Fall+1, 2=Fall-1 22.07.22 Werktagorsetzung
  Public Property FokoBuchungstext As String
  Public Property SchuldnerZuordnung As Integer
  Public Property Zinsbeginn As Selvolio.ZV.Core.Zinsbeginn
#End Region

#Region "Abgeleitete Eigenschaften"
  Public ReadOnly Property HasOffenenBetrag As Boolean
    Get
      ' The threshold sits just under half a cent, so amounts that round to 0.00 do not count as
      ' open: 0.004 gives False, 0.005 gives True. A positive amount in either Betrag or
      ' MbZinsbetrag is enough.
      Return Me.Betrag > 0.004999999999999 OrElse Me.MbZinsbetrag > 0.004999999999999
    End Get
  End Property

  Public ReadOnly Property IsEmpty As Boolean
    Get
      Return Not HasOffenenBetrag
    End Get
  End Property
#End Region

#Region "New"
  Public Sub New(ByVal buchung As ClsFokoBuchung)
    ' Clear runs first so that fields AssignFokobuchung never sets (ErlassInfo, Zinskennung,
    ' LfdNummer, LfdHfNummer, LfdHfSollstellung, MbZinsbetrag, ZinstagPlus) start from their
    ' defaults. With Nothing the instance stays cleared.
    Clear()

    If buchung IsNot Nothing Then
      _Referenzbuchung = buchung
      AssignFokobuchung(buchung)
    End If

  End Sub
#End Region

#Region "Clear"
  Public Sub Clear()

    _Referenzbuchung = New ClsFokoBuchung

    Betrag = 0.0#
    Datum = Nothing
    EndDatum = Nothing
    ErlassInfo = Nothing
    Zinsart = String.Empty
    Zinskennung = Selvolio.ZV.Core.Zinsart.Undefiniert
    Zinssatz = 0
    Zinsdatum = Nothing
    Zinsende = Nothing
    Mindestzins = 0.0#
    Maximalzins = 0.0#
    ZinstagPlus = 0
    LfdBuchungsnummer = 0
    LfdNummer = 0
    LfdHfSollstellung = 0
    LfdHfNummer = 0
    MbZinsbetrag = 0.0#
    ' Unlike the other flags, EuroBuchung defaults to True after Clear.
    EuroBuchung = True
    TextZwischenZeileFuerMb = String.Empty
    Werktag = 0
    FokoBuchungstext = String.Empty
    SchuldnerZuordnung = 0
    Zinsbeginn = Selvolio.ZV.Core.Zinsbeginn.Keiner
    IsBestritten = False

  End Sub
#End Region

  Private Sub AssignFokobuchung(ByVal buchung As ClsFokoBuchung)
    Betrag = buchung.Betrag
    Datum = buchung.Buchungsdatum
    EndDatum = buchung.Enddatum
    EuroBuchung = buchung.EuroBuchung
    FokoBuchungstext = buchung.Buchungstext
    LfdBuchungsnummer = buchung.LaufendeNummer
    Maximalzins = buchung.Maximalzins
    Mindestzins = buchung.Mindestzins
    SchuldnerZuordnung = buchung.SchuldnerZuordnung
    Zinsart = buchung.Zinsart
    IsBestritten = buchung.IsBestritten


    ' With no booking date, Zinsbeginn is forced to Buchungsdatum and Zinsdatum takes the empty
    ' booking date, so it ends up Nothing. Buchungsdatum and Folgetag_Datum keep the booking's own
    ' Zinsdatum with Werktag 0. Every other Zinsbeginn becomes Tag_Datum, keeps the booking's
    ' Werktag and falls back to the booking date when the booking has no Zinsdatum.
    If (Not buchung.Buchungsdatum.HasValue) Then
      Zinsbeginn = Selvolio.ZV.Core.Zinsbeginn.Buchungsdatum
      Werktag = 0
      Zinsdatum = buchung.Buchungsdatum
    Else
      If buchung.Zinsbeginn = Selvolio.ZV.Core.Zinsbeginn.Buchungsdatum Then
        Zinsbeginn = buchung.Zinsbeginn
        Werktag = 0
        Zinsdatum = buchung.Zinsdatum
      ElseIf buchung.Zinsbeginn = Selvolio.ZV.Core.Zinsbeginn.Folgetag_Datum Then
        Zinsbeginn = buchung.Zinsbeginn
        Werktag = 0
        Zinsdatum = buchung.Zinsdatum
      Else
        If buchung.Zinsdatum.HasValue() Then
          Zinsbeginn = Selvolio.ZV.Core.Zinsbeginn.Tag_Datum
          Werktag = buchung.Werktag
          Zinsdatum = buchung.Zinsdatum
        Else
          Zinsbeginn = Selvolio.ZV.Core.Zinsbeginn.Tag_Datum
          Werktag = buchung.Werktag
          Zinsdatum = buchung.Buchungsdatum
        End If
      End If
    End If

    ' Zinsende and EndDatum both take the booking's Enddatum.
    Zinsende = buchung.Enddatum
    Zinssatz = buchung.Zinssatz
  End Sub

#Region "Clone"
  'Implementierung des ICloneable-Interfaces
  Public Function Clone() As Object Implements System.ICloneable.Clone
    Dim temp As ClsFokoHfSatz

    ' The constructor first re-derives all values from the same Referenzbuchung object, so the
    ' clone shares that reference. Assign then overwrites the derived values with this instance's
    ' current ones, including fields the booking does not carry.
    temp = New ClsFokoHfSatz(Me.Referenzbuchung)
    temp.Assign(Me)

    Return temp

  End Function
#End Region

#Region "Assign"
  Public Sub Assign(ByVal quelle As ClsFokoHfSatz)

    Me.Betrag = quelle.Betrag
    Me.Datum = quelle.Datum
    Me.EndDatum = quelle.EndDatum
    Me.EuroBuchung = quelle.EuroBuchung
    ' ErlassInfo is not swapped by reference. The target's existing object receives the source's
    ' values, or it is cleared when the source has none. Assign never touches Referenzbuchung.
    If quelle.ErlassInfo IsNot Nothing Then
      Me.ErlassInfo.Assign(quelle.ErlassInfo)
    ElseIf Not Me.ErlassInfo Is Nothing Then
      Me.ErlassInfo.Clear()
    End If
    Me.FokoBuchungstext = quelle.FokoBuchungstext
    Me.SchuldnerZuordnung = quelle.SchuldnerZuordnung
    Me.LfdHfNummer = quelle.LfdHfNummer
    Me.LfdNummer = quelle.LfdNummer
    Me.LfdBuchungsnummer = quelle.LfdBuchungsnummer
    Me.LfdHfSollstellung = quelle.LfdHfSollstellung
    Me.Maximalzins = quelle.Maximalzins
    Me.MbZinsbetrag = quelle.MbZinsbetrag
    Me.Mindestzins = quelle.Mindestzins
    Me.TextZwischenZeileFuerMb = quelle.TextZwischenZeileFuerMb
    Me.Werktag = quelle.Werktag
    Me.Zinsart = quelle.Zinsart
    Me.Zinsdatum = quelle.Zinsdatum
    Me.Zinsende = quelle.Zinsende
    Me.Zinskennung = quelle.Zinskennung
    Me.Zinssatz = quelle.Zinssatz
    Me.ZinstagPlus = quelle.ZinstagPlus
    Me.Zinsbeginn = quelle.Zinsbeginn
    Me.IsBestritten = quelle.IsBestritten

  End Sub
#End Region

#Region "ToString"
  Public Overrides Function ToString() As String
    ' Uses LfdNummer, not LfdHfNummer, as the displayed number. When Datum is Nothing the date
    ' slot stays empty.
    Return String.Format("Hf-Nr.: {0} vom {1:dd.MM.yyyy}" + vbCrLf + "Betrag: {2:n}" + vbCrLf + "Buchungstext: {3}",
                         LfdNummer, Datum, Betrag, FokoBuchungstext)
  End Function
#End Region

#Region "IsDynamischeZinsforderung"
  Public Function IsDynamischeZinsforderung() As Boolean
    Return Me.LfdHfNummer = 60 'Oblezo: dynzinsf
  End Function
#End Region

#Region "IsFestgesetzteKosten"
  Public Function IsFestgesetzteKosten() As Boolean
    Return Me.LfdHfNummer = 7 'Oblezo: sfkoste
  End Function
#End Region

#Region "IsGebühr"
  Public Function IsGebühr() As Boolean
    Return Core.Extensions.BuchungsartExtensions.IsGebuehr(LfdHfNummer)
  End Function
#End Region

#Region "IsAuslage"
  Public Function IsAuslage() As Boolean
    Return (Me.LfdHfNummer = 3) 'Oblezo: auslagen 
  End Function
#End Region

#Region "IsVorgerichtlicheKosten"
  Public Function IsVorgerichtlicheKosten() As Boolean
    If Me.LfdHfNummer = 4 Then Return True 'vorger
    ' Number 9 counts as pre-court cost only when the booking text maps to kaAuskunft through
    ' GetKostenart.
    If Me.LfdHfNummer = 9 AndAlso ClsFokoBuchung.GetKostenart(Me.FokoBuchungstext) = Selvolio.ZV.Core.KostenartEnum.kaAuskunft Then
      Return True 'auskunft
    End If

    Return False
  End Function
#End Region

#Region "IsMbKosten"
  Public Function IsMbKosten() As Boolean
    Return Core.Extensions.BerechnungsartExtensions.IsMahnbescheidGebuehr(Me.LfdHfSollstellung)
  End Function
#End Region

#Region "IsVbKosten"
  Public Function IsVbKosten() As Boolean
    Return Core.Extensions.BerechnungsartExtensions.IsVollstreckungsbescheidGebuehr(Me.LfdHfSollstellung)
  End Function
#End Region

#Region "IsVerzinslich"
  Public Function IsVerzinslich() As Boolean
    Dim result As Boolean

    ' The two interpolated base-rate kinds are interest-bearing whatever the rate.
    ' InterpolierterBasissatzInProzent, Keine and fest_nur_ungerade_Monate need a rate above 0.
    ' Any Zinskennung not listed returns False.
    Select Case Me.Zinskennung
      Case Core.Zinsart.InterpolierterBasissatzPlus5
        result = True
      Case Core.Zinsart.InterpoliererBasissatz
        result = True
      Case Core.Zinsart.InterpolierterBasissatzInProzent
        result = Me.Zinssatz > 0
      Case Core.Zinsart.Keine
        result = Me.Zinssatz > 0
      Case Core.Zinsart.fest_nur_ungerade_Monate
        result = Me.Zinssatz > 0
      Case Else
        result = False

    End Select

    Return result

  End Function
#End Region

#Region "IsBasisVerzinslich"
  Public Function IsBasisVerzinslich() As Boolean
    Dim result As Boolean = False

    ' Only InterpolierterBasissatzPlus5 sets True; the other listed cases are empty and keep the
    ' initial False.
    Select Case Me.Zinskennung
      Case Core.Zinsart.InterpolierterBasissatzPlus5
        result = True
      Case Core.Zinsart.InterpoliererBasissatz
      Case Core.Zinsart.InterpolierterBasissatzInProzent
      Case Core.Zinsart.Keine
      Case Core.Zinsart.fest_nur_ungerade_Monate
    End Select

    Return result

  End Function
#End Region

#Region "IsFestverzinslich"
  Public Function IsFestverzinslich() As Boolean
    Dim result As Boolean

    Select Case Me.Zinskennung
      Case Core.Zinsart.Keine
        ' The cut-off is 0.001 rather than 0, so a rate of 0.0005 with Keine is not fixed here,
        ' though IsVerzinslich() returns True for it.
        result = Me.Zinssatz > 0.001
      Case Core.Zinsart.fest_nur_ungerade_Monate
        result = Me.Zinssatz > 0.001
      Case Core.Zinsart.InterpolierterBasissatzInProzent
        result = Me.Zinssatz > 0.001
      Case Else
        result = False
    End Select

    Return result

  End Function
#End Region

#Region "IsZyklischeForderung"
  Public Function IsZyklischeForderung() As Boolean
    Return Core.ZvUtils.IsZinsartLaufenderForderung(Me.Zinsart)
  End Function
#End Region

#Region "IsVerzinslich(d)"
  Public Function IsVerzinslich(ByVal d As Date) As Boolean
    ' The claim is active from Zinsdatum to Zinsende, both days inclusive. Zinsende is open when
    ' it is missing. A missing Datum or Zinsdatum makes the claim inactive.
    If Not IsVerzinslich() Then Return False

    If Not Datum.HasValue Then Return False

    'wenn ein Tag nach dem letzten Verzinsungstag liegt, dann ist die Forderung nicht mehr als verzinslich aktiv!
    If Not Me.Zinsdatum.HasValue Then Return False
    ' DateDiff(d, Zinsdatum) is positive only when interest starts after d. With Zinsdatum on day
    ' 5, d on day 5 gives 0 and passes, while d on day 4 gives 1 and returns False.
    If DateDiff(DateInterval.Day, d, Me.Zinsdatum.Value) > 0 Then Return False

    If Me.Zinsende.HasValue Then
      ' With Zinsende on day 10, d on day 11 gives 1 and returns False, while d on day 10 gives 0
      ' and stays active.
      If DateDiff(DateInterval.Day, Me.Zinsende.Value, d) > 0 Then Return False
    End If

    Return True

  End Function
#End Region

#Region "IsOffeneZyklischeForderung()"
  Public Function IsOffeneZyklischeForderung(ByVal d As Date, ByVal nullZulässig As Boolean) As Boolean

    ' When nullZulässig is True, zero or near-zero amounts pass. Otherwise the same half-cent
    ' threshold as HasOffenenBetrag applies, but only to Betrag.
    If Not nullZulässig AndAlso Betrag < 0.004999999999999 Then Return False

    If Not Me.IsZyklischeForderung Then Return False
    ' Datum must have a value once the line is cyclic. Both the start date and EndDatum are
    ' inclusive, so d equal to EndDatum still counts as open.
    If d < Datum.Value Then Return False

    If Not EndDatum.HasValue Then
      Return True
    Else
      Return EndDatum.Value >= d
    End If

  End Function
#End Region

  ''' <summary>Fixed rate.</summary>
  Public Function IsFestVerzinst() As Boolean
    Return Zinskennung = Selvolio.ZV.Core.Zinsart.Verzinst
  End Function

  ''' <summary>Rate fixed to the base rate (Diskont/Basiszins).</summary>
  Public Function IsFestgesetzt() As Boolean
    Return Zinskennung = Selvolio.ZV.Core.Zinsart.Diskont
  End Function

  Public Function IsVerzinst() As Boolean
    ' Unlike IsVerzinslich, this checks only the two Zinskennung values and ignores Zinssatz.
    Return IsFestVerzinst() OrElse IsFestgesetzt()
  End Function

  Public Function IsUnverzinst() As Boolean
    Return Zinskennung = Selvolio.ZV.Core.Zinsart.Unverzinst
  End Function

  Public Function IsMisch() As Boolean
    Return Zinskennung = Selvolio.ZV.Core.Zinsart.Misch
  End Function

End Class
