' Holds one debtor's totals as Double amounts: main claims, payments, interest and three kinds of
' costs, plus five parallel ZA_ amounts. ToString turns the seven non-ZA amounts into a short
' readable summary. Assign copies all twelve amounts from another instance, and Clone builds a new
' instance and fills it through Assign.
Imports System.Text

Public Class ClsFokoEinzelkostenSchuldner
  Implements ICloneable

  Public Property Hauptforderungen() As Double

  Public Property Hebungen() As Double

  Public Property HfZinsen() As Double

  Public Property Basiskosten() As Double

  Public Property UnverzinslicheKosten() As Double

  Public Property VerzinslicheKosten() As Double

  Public Property VerzinslicheKostenzinsen() As Double

  Public Property ZA_Hauptforderungen() As Double

  Public Property ZA_HFZinsen() As Double

  Public Property ZA_UnverzKosten() As Double

  Public Property ZA_VerzKosten() As Double

  Public Property ZA_VerzKoZins() As Double

  ''' <summary>
  ''' Each part is written with a leading ", " and the first two characters are cut off at the end,
  ''' so the result has no leading separator. For example, HF 100 and payments 20 give "HF 100,
  ''' Zahlungen 20". Zero or negative amounts and every ZA_ amount are left out.
  ''' </summary>
  Public Overrides Function ToString() As String
    Dim sb = New StringBuilder()
    If Hauptforderungen > 0 Then sb.AppendFormat(", HF {0}", Hauptforderungen)
    If HfZinsen > 0 Then sb.AppendFormat(", HF-Zinsen {0}", HfZinsen)
    If Hebungen > 0 Then sb.AppendFormat(", Zahlungen {0}", Hebungen)
    If Basiskosten > 0 Then sb.AppendFormat(", Basiskosten {0}", Basiskosten)
    If UnverzinslicheKosten > 0 Then sb.AppendFormat(", Unverz. Kosten {0}", UnverzinslicheKosten)
    If VerzinslicheKosten > 0 Then sb.AppendFormat(", Verz. Kosten {0}", VerzinslicheKosten)
    If VerzinslicheKostenzinsen > 0 Then sb.AppendFormat(", Verz. Kostenzinsen {0}", VerzinslicheKostenzinsen)
    ' With nothing appended, the ", Leer" fallback keeps Substring(2) from failing on an empty
    ' string and makes the result "Leer".
    If sb.Length = 0 Then sb.Append(", Leer")
    Return sb.ToString().Substring(2)
  End Function

  Public Sub Assign(quelle As ClsFokoEinzelkostenSchuldner)
    Basiskosten = quelle.Basiskosten
    Hauptforderungen = quelle.Hauptforderungen
    Hebungen = quelle.Hebungen
    HfZinsen = quelle.HfZinsen
    UnverzinslicheKosten = quelle.UnverzinslicheKosten
    VerzinslicheKosten = quelle.VerzinslicheKosten
    VerzinslicheKostenzinsen = quelle.VerzinslicheKostenzinsen
    ZA_Hauptforderungen = quelle.ZA_Hauptforderungen
    ZA_HFZinsen = quelle.ZA_HFZinsen
    ZA_UnverzKosten = quelle.ZA_UnverzKosten
    ZA_VerzKosten = quelle.ZA_VerzKosten
    ZA_VerzKoZins = quelle.ZA_VerzKoZins

  End Sub

  ''' <summary>
  ''' All fields are Double values, so the clone shares no state with the source.
  ''' </summary>
  Public Function Clone() As Object Implements ICloneable.Clone
    Dim clo = New ClsFokoEinzelkostenSchuldner
    clo.Assign(Me)
    Return clo
  End Function
End Class
