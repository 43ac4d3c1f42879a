' Parses a scanned barcode string of digits into case-file parts and rebuilds the
' "number/yy[-sub]" case number from them. The constructor picks a pattern by length: 8, 12 and 13
' digits, or 16 and more. It then fills the public fields and sets HauptaktenNummerOK when number
' and year were read and OK when the code is complete for its length. GetAktennummer,
' GetAktennummerHauptakte and istAktenNummer read these fields afterwards, so they depend on that
' parse.
Imports System.Text.RegularExpressions

Public Class clsAktennummerBarcode

    ''' <summary>
    ''' Regelex-Muster für EAN8-Barcode erstellen
    ''' </summary>
    ''' <remarks>
    ''' Kodierung für Barcode-Key basierend auf EAN-8:
    ''' ====================================================
    ''' 5-stelliger Aktennummernlaufzähler
    ''' 2-stelliger Jahrgang
    ''' 1-stellige Prüfziffer            
    ''' ====================================================
    ''' 
    ''' Regelex-Progamm WEB:
    ''' http://regexpal.com/
    ''' </remarks>
    Private Shared regexAktennrEAN8 As Regex = New Regex( _
         "^(?<LaufendeNummer>\d{5})" & _
         "(?<Jahrgang>\d{2})" & _
         "(?<Probe>\d{1})?$")

    ''' <summary>
    ''' Regelex-Muster für EAN12-Barcode erstellen
    ''' </summary>
    ''' <remarks>
    ''' Kodierung für Barcode-Key basierend auf EAN-13 (ohne Prüfziffer):
    ''' ====================================================
    ''' 4-stelligem Aktennummernlaufzähler
    ''' 2-stelligem Jahrgang
    ''' 5-stelliger Adressnummer
    ''' 1-stellige Prüfziffer            
    ''' ====================================================
    ''' 
    ''' Regelex-Progamm WEB:
    ''' http://regexpal.com/
    ''' </remarks>
    Private Shared regexAktennrEAN12 As Regex = New Regex( _
         "^(?<LaufendeNummer>\d{4})" & _
         "(?<Jahrgang>\d{2})" & _
         "(?<AdressNummer>\d{5})" & _
         "(?<Probe>\d{1})?$")

   ''' <summary>
   ''' Regelex-Muster für EAN13-Barcode erstellen
   ''' </summary>
   ''' <remarks>
   ''' Kodierung für Barcode-Key basierend auf EAN-13 (ohne Prüfziffer):
   ''' ====================================================
   ''' 5-stelligem Aktennummernlaufzähler
   ''' 2-stelligem Jahrgang
   ''' 5-stelliger Adressnummer
   ''' 1-stellige Prüfziffer            
   ''' ====================================================
   ''' 
   ''' Regelex-Progamm WEB:
   ''' http://regexpal.com/
   ''' </remarks>
    Private Shared regexAktennrEAN13 As Regex = New Regex( _
         "^(?<LaufendeNummer>\d{5})" & _
         "(?<Jahrgang>\d{2})" & _
         "(?<AdressNummer>\d{5})" & _
         "(?<Probe>\d{1})?$")

    ''' <summary>
    ''' Regelex-Muster für EAN16-Barcode erstellen
    ''' </summary>
    ''' <remarks>
    ''' Kodierung für Barcode-Key basierend auf EAN-16 (ohne Prüfziffer):
    ''' ====================================================
    ''' 5-stelliger Aktennummernlaufzähler
    ''' 2-stellige Jahrgang
    ''' 2-stellige Aktennummernunterlaufzähler 
    ''' 5-stelliger Adressnummer
    ''' 2-stellige Ansprechpartner
    ''' ====================================================
    ''' 
    ''' Regelex-Progamm WEB:
    ''' http://regexpal.com/
    ''' </remarks>
    Private Shared regexAktennrBarc16 As Regex = New Regex( _
         "^(?<LaufendeNummer>\d{5})" & _
         "(?<Jahrgang>\d{2})" & _
         "(?<UnterNummer>\d{2})" & _
         "(?<AdressNummer>\d{5})" & _
         "(?<Ansprechpartner>\d{2})" & _
         "(\d{2})*$")

    ''' <summary>
    ''' These public fields are filled by the constructor; a value stays 0 when its group is absent
    ''' from the pattern used.
    ''' </summary>
    Public LaufendeNummer As Integer
    Public Jahrgang As Integer
    Public UnteraktenNummer As Integer = 0
    Public Adressnummer As Integer
    Public Ansprechpartner As Integer = 0
    Public HauptaktenNummerOK As Boolean = False
    Public OK As Boolean = False

    ''' <summary>
    ''' Returns the index of the first character whose code lies outside 47..57, that is anything
    ''' other than "/" or a digit, or the length when there is none. Example: "123a" gives 3, "1234"
    ''' gives 4.
    ''' </summary>
    Friend Function EnthältBuchstaben(sEingabe As String) As Integer
        Dim Gen, i, asc As Integer
        Gen = sEingabe.Length - 1
        For i = 0 To Gen
            asc = Microsoft.VisualBasic.Asc(sEingabe.Substring(i, 1))
            If asc < 47 Or asc > 57 Then
                Return i
            End If
        Next

        Return i
    End Function


    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    Public Sub New(strAktennummer As String)
        Dim matchAktenNummer As Match = Nothing

        Try
            Clear()

            If String.IsNullOrEmpty(strAktennummer) Then
                OK = False
                Return
            End If

            Dim pos As Integer = InStr(strAktennummer, "/")
            Dim len As Integer = strAktennummer.Length
            Dim containCharacters = EnthältBuchstaben(strAktennummer)
            ' Parsing is only tried for strings without "/" whose characters all pass that check,
            ' so in effect digits only.
            If pos < 1 AndAlso containCharacters = len Then
                ' Lengths 9 to 11, 14 and 15 match no case and leave matchAktenNummer Nothing, so
                ' OK stays False.
                Select Case len
                    Case 8
                        matchAktenNummer = regexAktennrEAN8.Match(strAktennummer)

                    Case 12
                        matchAktenNummer = regexAktennrEAN12.Match(strAktennummer)

                    Case 13
                        matchAktenNummer = regexAktennrEAN13.Match(strAktennummer)
                End Select
                ' The 16-digit pattern allows only extra pairs of digits at the end. 18 digits
                ' match, but 17 fail the match.
                If len >= 16 Then
                    matchAktenNummer = regexAktennrBarc16.Match(strAktennummer)
                End If

            End If

            ' Clear leaves both flags untouched, so they are reset here before the groups are
            ' checked.
            OK = False
            HauptaktenNummerOK = False

            ' Alle Aktennummernelemente prüfen, falls vorhanden ...
            If Not matchAktenNummer Is Nothing Then
                If matchAktenNummer.Success Then
                    If matchAktenNummer.Groups("LaufendeNummer").Success Then

                        LaufendeNummer = Integer.Parse(matchAktenNummer.Groups("LaufendeNummer").Value)

                        If matchAktenNummer.Groups("Jahrgang").Success Then

                            ' "16" gives 2016 and "99" gives 1999 through getFullYear.
                            Jahrgang = getFullYear(Integer.Parse(matchAktenNummer.Groups("Jahrgang").Value))
                            HauptaktenNummerOK = True

                            ' An 8-digit code is complete with number and year. Longer codes also
                            ' need the address group for OK to be set.
                            If len > 8 Then
                                If matchAktenNummer.Groups("AdressNummer").Success Then

                                    Adressnummer = Integer.Parse(matchAktenNummer.Groups("AdressNummer").Value)

                                    OK = True
                                End If
                                ' Example: "0012316020004501" gives number 123, year 2016, sub
                                ' number 2, address 45 and contact 1, and GetAktennummer then
                                ' returns "123/16-2".
                                If (len >= 16) Then
                                    If matchAktenNummer.Groups("UnterNummer").Success AndAlso _
                                        matchAktenNummer.Groups("Ansprechpartner").Success Then
                                        UnteraktenNummer = Integer.Parse(matchAktenNummer.Groups("UnterNummer").Value)
                                        Ansprechpartner = Integer.Parse(matchAktenNummer.Groups("Ansprechpartner").Value)
                                    End If
                                End If
                            Else
                                OK = True
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Fields parsed before the exception keep their values, but OK is False, so the Get
            ' functions return an empty string.
            OK = False
        End Try
    End Sub

    ''' <summary>
    ''' Alle Inhalte zurücksetzen
    ''' </summary>
    Public Sub Clear()
        ' Resets only the numeric parts; OK and HauptaktenNummerOK keep their values.
        LaufendeNummer = 0
        Jahrgang = 0
        Adressnummer = 0
        UnteraktenNummer = 0
        Ansprechpartner = 0
    End Sub

    Public Function GetAktennummerHauptakte() As String
        Dim aktenNr As String = ""

        ' The year is cut to two digits with leading zero, so 2005 gives "05"; the sub number is
        ' never appended here.
        If OK AndAlso LaufendeNummer > 0 Then
            'Hauptaktennummer zusammenbauen
            aktenNr = LaufendeNummer.ToString() & "/" & (Jahrgang Mod 100).ToString("00")
        End If

        Return aktenNr

    End Function

    Public Function GetAktennummer() As String
        Dim aktenNr As String = ""

        If OK Then
            If LaufendeNummer > 0 Then
                'Hauptaktennummer zusammenbauen
                aktenNr = LaufendeNummer.ToString() & "/" & (Jahrgang Mod 100).ToString("00")
            End If

            ' The sub number is appended after "-" only when it is above 0. Example: number 123,
            ' year 2016, sub 2 gives "123/16-2".
            If UnteraktenNummer > 0 Then
                aktenNr &= "-" & UnteraktenNummer
            End If
        End If

        Return aktenNr
    End Function

    ''' <summary>
    ''' Wandelt "16" in "2016", bzw. "99" in 1999
    ''' </summary>
    Private Shared Function getFullYear(jahrgang As Integer) As Integer
        Try
            ' Values below 50 map to 20xx and values above 100 are returned unchanged; everything
            ' else maps to 19xx. So 16 gives 2016, 50 gives 1950, and 2016 stays 2016.
            If (jahrgang < 50) Then
                Return jahrgang + 2000
            ElseIf (jahrgang > 100) Then
                Return jahrgang
            End If
            Return jahrgang + 1900
        Catch ex As Exception
            Return -1
        End Try
    End Function

    Public Shared Function AktenJahrgang(Aktennummer As String, posit As Integer) As Integer
        Dim jahrgang As Integer = 0

        ' posit is the zero-based index of the "/", and the two characters after it form the year.
        ' "123/16" with posit 3 gives 16, then 2016. Non-digits, or fewer than two characters
        ' after posit, raise an exception to the caller.
        jahrgang = Convert.ToInt32(Aktennummer.Substring(posit + 1, 2))

        Return getFullYear(jahrgang)

    End Function

    Friend Function istAktenNummer() As ui.PruefungEnum
        ' Both flags must be set, so an 8-digit code needs only number and year, while longer
        ' codes also need their address number.
        If Not (HauptaktenNummerOK) OrElse Not (OK) Then
            Return ui.PruefungEnum.KeineAktennummer
        End If
        Return ui.PruefungEnum.KorrekteAktennummer
    End Function
End Class
