' Defines the columns of a balance-list table for SaldenlisteEntry rows. The constructor registers
' one column per key, each with a text-formatting function, a header and an alignment. Some
' columns also get a second function that returns the raw value. The two shared key lists let
' callers choose columns: only the print list includes the running number.
Imports Selvolio.ZV.UI
Imports Selvolio.ZV.Core


Namespace Salden
Public Class SaldenlisteEntryTableFill
  Inherits TableFillBase(Of SaldenlisteEntry)

  Private Const _keyLaufendeNummer As String = "keyNr"
  Private Const _keyFoko As String = "keyFoko"
  Private Const _keyRef As String = "keyRef"
  Private Const _keyAktenkurzbezeichnung As String = "keyAktenkurzbezeichnung"
  Private Const _keyLetzteBuchung As String = "keyLetzteBuchung"
  Private Const _keyGesamtforderung As String = "keyGesamtforderung"
  Private Const _keyZahlungen As String = "keyZahlungen"
  Private Const _keyRAKosten As String = "keyRAKosten"

  ''' <summary>
  ''' Both lists are built once per type from the constants. Constants are compile-time values, so
  ''' they are already set when these shared initializers run.
  ''' </summary>
  Private Shared ReadOnly _keysForDisplay As IEnumerable(Of String) = GetKeysForDisplay()
  Private Shared ReadOnly _keysForPrint As IEnumerable(Of String) = GetKeysForPrint()

  Public ReadOnly Property KeyFoko As String
    Get
      Return _keyFoko
    End Get
  End Property

  Public ReadOnly Property KeyRef As String
    Get
      Return _keyRef
    End Get
  End Property

  Public ReadOnly Property KeyAktenkurzbezeichnung As String
    Get
      Return _keyAktenkurzbezeichnung
    End Get
  End Property

  Public ReadOnly Property KeyLetzteBuchung As String
    Get
      Return _keyLetzteBuchung
    End Get
  End Property

  Public ReadOnly Property KeyGesamtforderung As String
    Get
      Return _keyGesamtforderung
    End Get
  End Property

  Public ReadOnly Property KeyZahlungen As String
    Get
      Return _keyZahlungen
    End Get
  End Property

  Public ReadOnly Property KeyRAKosten As String
    Get
      Return _keyRAKosten
    End Get
  End Property

  Public ReadOnly Property KeysForDisplay As IEnumerable(Of String)
    Get
      Return _keysForDisplay
    End Get
  End Property

  Public ReadOnly Property KeysForPrint As IEnumerable(Of String)
    Get
      Return _keysForPrint
    End Get
  End Property

  Public Sub New()
    ' This running-number column is registered here, but only the print key list names it.
    AddEntry(_keyLaufendeNummer, Function(entry) entry.LaufendeNummer.ToString(), "Nr", Alignment.Center)

    AddEntry(
      KeyFoko,
      Function(entry)
        ' A blank or whitespace Aktenart shows the number alone. Otherwise a non-breaking space,
        ' ChrW(160), joins the number and the Aktenart so a line break cannot split them.
        Return If(String.IsNullOrWhiteSpace(entry.Aktenart),
                  entry.ZvAktennummer.AsAnzeige,
                  $"{entry.ZvAktennummer.AsAnzeige}{ChrW(160)}{entry.Aktenart}")
      End Function,
      "Foko", Alignment.Right)

    ' The "00" format pads to two digits, so 7 shows as "07". The second function passes the
    ' unpadded Referat along with the text.
    AddEntry(KeyRef, Function(entry) entry.Referat.ToString("00"), Function(entry) entry.Referat, "Ref", Alignment.Left)
    AddEntry(KeyAktenkurzbezeichnung, Function(entry) entry.Aktenkurzbezeichnung, "Aktenkurzbezeichnung", Alignment.Center)
    AddEntry(KeyLetzteBuchung, Function(entry)
                                 If entry.LetztesBuchungsDatum.HasValue Then
                                   ' The date is shown as dd.MM.yyyy followed by the text. TrimEnd
                                   ' drops the trailing space left when the text is empty or
                                   ' Nothing, so only the date remains.
                                   Return $"{entry.LetztesBuchungsDatum.Value:dd.MM.yyyy} {entry.LetzterBuchungsText}".TrimEnd()
                                 End If

                                 ' Without a date, the text is trimmed, and a Nothing text becomes
                                 ' an empty string.
                                 Return If(entry.LetzterBuchungsText?.Trim(), "")
                               End Function, "Letzte Buchung", Alignment.Center)

    ' "#,0.00" gives group separators and two decimals in the current culture, so 1234.5 shows as
    ' 1,234.50 under an English culture. The second function keeps the Double.
    AddEntry(
      KeyGesamtforderung,
      Function(entry) entry.Gesamtforderung.ToString("#,0.00"),
      Function(entry) entry.Gesamtforderung,
      "Gesamtforderung", Alignment.Right)
    AddEntry(
      KeyZahlungen,
      Function(entry) entry.Zahlungen.ToString("#,0.00"),
      Function(entry) entry.Zahlungen,
      "Zahlungen", Alignment.Right)
    AddEntry(
      KeyRAKosten,
      Function(entry) entry.RAKosten.ToString("#,0.00"),
      Function(entry) entry.RAKosten,
      "RA-Kosten", Alignment.Right)
  End Sub

  Private Shared Function GetKeysForDisplay() As IEnumerable(Of String)
    Return New List(Of String) From {_keyFoko, _keyRef, _keyAktenkurzbezeichnung, _keyLetzteBuchung,
                                     _keyGesamtforderung, _keyZahlungen, _keyRAKosten}
  End Function

  Private Shared Function GetKeysForPrint() As IEnumerable(Of String)
    Return New List(Of String) From {_keyLaufendeNummer, _keyFoko, _keyRef, _keyAktenkurzbezeichnung, _keyLetzteBuchung,
                                     _keyGesamtforderung, _keyZahlungen, _keyRAKosten}
  End Function
End Class
End Namespace
