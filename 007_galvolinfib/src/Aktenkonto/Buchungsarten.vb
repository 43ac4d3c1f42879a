Namespace Aktenkonto
''' <summary>
''' Explicit values with gaps at 2, 9, 13 and 20. Keine is -1, so an unset field is 0, which is
''' Zahlung_Auftraggeber.
''' </summary>
Public Enum Buchungsarten

    Keine = -1
    ' Zahlung eines Auftraggebers auf Fremdgeld, auf Auslagen oder auf Gebührenkonto
    Zahlung_Auftraggeber = 0

    ' Spesenbuchung (Zahlung eines Dritten)
    Zahlung_Dritter = 1

    ' Korrekturbuchung auf Akte, Gebührenkonto oder Auslagenkonto (Buchung auf Gegenkonto)
    Korrektur_Buchung = 3
    ''' <summary>
    ''' Value numbers carry the meaning, so existing members must keep their numbers.
    ''' </summary>
    Umbuchung_Akte = 4
    ' Auszahlung eines Fremdbetrages
    Fremdgeld_Auszahlung = 5

    Gebühren_Rueckzahlung = 6
    Auslagen = 7
    ' Honorarabrechnung
    RA_Kosten = 8

    ' Kontoabgleich-Akte
    Kontoabgleich_Akte = 10

    Vorschuss = 11


    Hebegebühr = 12

    ' Abschreibung Auslagen
    Abschreibung_Auslagen = 14

    ' Stornobuchung Fotokopien
    Fotokopien = 15

    Storno_Gebühren = 16

    Kostenzinsen = 17

    ' Fotokopien auf Aufwand, nicht abgerechnete Fotokopien
    Fotokopien_Nicht = 18
    ' Speziell für die Zahlung auf eine VR
    Zahlung_RS = 19
    Honorarauslagen = 21

    'Notarkosten auf ein (Rechtsschutz-)Verrechnungskonto
    Notarkosten = 22

    Saldobuchung = 23

    Textzwischenzeile = 24

    ' Neue Zahlungsarten
    Zahlung_KFB = 25
    Zahlung_Nur_Fremdgeld = 26
    Zahlung_Nur_Auslagen = 27

    ' Vorschussrechnung
    Vorschussrechnung = 28
    ''' <summary>
    ''' Payment on a Vorschussrechnung (28). Storno_VR (30) and Rueckzahlung_VR (32) belong to the
    ''' same group.
    ''' </summary>
    Zahlung_VR = 29

    ' Stornos
    Storno_VR = 30
    Storno_Honorarauslagen = 31

    ' Rückzahlung auf Fremdgeldkonto
    ' Bei der Buchhaltungsautomatik wirkt diese Rückzahlung wie eine Vorschusszahlung
    Rueckzahlung_VR = 32

    ' Abrechnungskonten
    AbrechnungAkto = 33
    AbrechnungAktoMwSt = 34

End Enum
End Namespace
