' Parses a case file number string into a running number, a year, an optional sub-file number and
' an optional participant letter with its number. It also accepts a "*A" prefix that carries an
' address number or name instead of a case number. The constructor normalises the input, matches
' it against one of two regular expressions chosen by G.IsSql, and records the outcome in OK and
' HauptaktenNummerOK. The Get methods rebuild the text from the parsed parts, gated by OK and by
' the two flags fixed at construction, and istAktenNummer classifies the result. Instances sort by
' year, then running number, then sub-file number.
Imports System.Text.RegularExpressions
Imports galvolin.stm.ui

Public Class clsAktennummer
    Implements IComparable(Of clsAktennummer)
#Region "Member"
    ' ----------------------------------------------------------------------------
    ' Member
    ' ----------------------------------------------------------------------------
    ''' <summary>
    ''' laufende Nummer der Akte
    ''' </summary>
    Public LaufendeNummer As Integer
    ''' <summary>
    ''' Jahrgang (4-stelllig)
    ''' </summary>
    Public Jahrgang As Integer
    ''' <summary>
    ''' Unterakten-Nummer
    ''' </summary>
    Public UnteraktenNummer As Integer
    ''' <summary>
    ''' Kürzel der Beteiligtenart, der der Korrespondenzsachbuchstabe zugeordnet ist
    ''' Die Beteiligtennummer kann in diesem Fall auch oberhalb der Grenze "maxBeteiligtenNummer"
    ''' liegen. Im Allgemeinen ist die Beteiligtennummer der Aktennummer aber der "Hauptbeteiligte".
    ''' </summary>
    Public BeteiligtenArt As String
    ''' <summary>
    ''' Nummer des Beteiligten, dem der Buchstabe zugeordnet ist
    ''' </summary>
    Public BeteiligtenNummer As Integer
    ''' <summary>
    ''' Adressnummer des Beteiligten (nur relevant, wenn BeteiligtenNummer gesetzt ist)
    ''' </summary>
    Public Adressnummer As Integer
    ''' <summary>
    ''' Adressname des Beteiligten (nur relevant, wenn BeteiligtenNummer gesetzt ist)
    ''' </summary>
    Public Adressname As String
    ''' <summary>
    ''' Hauptaktennummer OK
    ''' </summary>
    Public HauptaktenNummerOK As Boolean = False

    ''' <summary>
    ''' Flag, ob alle geparsten Werte der Aktennummer OK sind (Hauptaktennummer, Unteraktennummer, Korrespondenzbuchstabe)
    ''' </summary>
    Public OK As Boolean = False

    ' interne Member
    Dim _mitUnterakten As Boolean = False
    ''' <summary>
    ''' These two flags are set in the constructor and copied by Assign. They decide whether a
    ''' parsed suffix is stored or makes OK False, and whether the Get methods append it.
    ''' </summary>
    Dim _mitKorrespondenzBuchstabe As Boolean = False
#End Region

#Region "Member Aktennummer(n)"
    ' ----------------------------------------------------------------------------
    ' Member von Aktennummer / Aktennummern
    ' ----------------------------------------------------------------------------
    Private Shared regexAktennr As New Regex("^(?<LaufendeNummer>\d{1,5})(\/)?(?<Jahrgang>(\d{1,2}|\d{4}))(-(?<UnteraktenNummer>\d{1})?)?((?<BeteiligtenArt>[A-Z])(?<BeteiligtenNummer>\d{1,2})?)?$")
    ''' <summary>
    ''' Unlike the pattern above, this one allows two-digit sub-file numbers and participant numbers
    ''' of up to three digits. It takes the running-number digit count from G once, when the shared
    ''' field is initialised, so later changes to that count do not affect it.
    ''' </summary>
    Private Shared regexAktennrSql As New Regex("^(?<LaufendeNummer>\d{1," & G.GetNumberOfDigitsCaseFileRecordNr().ToString() & "})(\/)?(?<Jahrgang>(\d{1,2}|\d{4}))(-(?<UnteraktenNummer>\d{1,2})?)?((?<BeteiligtenArt>[A-Z])(?<BeteiligtenNummer>\d{1,3})?)?$")
#End Region


#Region "Helper"
    ' ----------------------------------------------------------------------------
    ' Methoden
    ' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Gibt die erste Position einer aktennummernfremden Eingabe zurück.
    ''' Kommt ein Slash "/" oder Minus "-" vor, kann das als Verkettung
    ''' einer Adressnummer interpretiert werden.
    ''' </summary>
    ''' <param name="sEingabe"></param>
    ''' <returns></returns>
    Friend Function EnthältBuchstaben(ByVal sEingabe As String) As Integer

        Dim l As Integer
        Dim ll As Integer
        Dim i As Integer

        ' Returns the index of the first character that is not a digit, '/' or '-' (ASCII 45 and
        ' 47 to 57, so '.' falls outside). If there is none, it returns the string length, so both
        ' "12323A1" and "12323" give 5.
        For ll = 0 To sEingabe.Length - 1
            i = Asc(sEingabe.Substring(ll, 1))
            If ((i < Asc("/")) Or (i > Asc("9"))) And (i <> Asc("-")) Then
                l = ll
                Return l
            End If
        Next ll
        l = ll

        Return l

    End Function
#End Region

#Region "Parser"
    Public Sub New(ByVal strAktennummer As String,
                       ByVal MitUnterakten As Boolean,
                       Optional ByVal MitKorrespondenzBuchstabe As Boolean = False)
        ' The flags decide later whether sub-file and participant suffixes are kept or make the
        ' number invalid.
        _mitUnterakten = MitUnterakten
        _mitKorrespondenzBuchstabe = MitKorrespondenzBuchstabe

        Try
            ' Clear resets only the parsed number parts, while Adressnummer, Adressname and both
            ' OK flags keep their field defaults here.
            Me.Clear()
            If String.IsNullOrEmpty(strAktennummer) Then
                Me.OK = False
            Else

                ' 03.02.11: *A
                If strAktennummer.Length > 2 AndAlso strAktennummer.StartsWith("*A") Then
                    Dim strRest As String = strAktennummer.Substring(2)
                    Dim intAdressnummer As Integer = -1
                    If Integer.TryParse(strRest, intAdressnummer) Then
                        Me.Adressnummer = intAdressnummer
                    Else
                        Me.Adressname = strRest
                    End If
                    Me.OK = True

                Else

                    Dim lngSchrägstrich As Integer
                    Dim match As Match
                    Dim intMenge, p As Integer

                    lngSchrägstrich = InStr(strAktennummer, "/")
                    intMenge = strAktennummer.Length

                    If lngSchrägstrich < 1 Then
                        If strAktennummer.Length > 2 Then
                            ' Without a slash, the two characters before the first foreign
                            ' character become the year and a slash is inserted. For "12323A1",
                            ' p=5, Val("123") and Mid from position 4 give "123/23A1". Val drops
                            ' leading zeros, so "00523" becomes "5/23". A leading letter makes p-2
                            ' negative, Substring throws, and the Catch sets OK to False.
                            p = EnthältBuchstaben(strAktennummer)
                            strAktennummer = Val(strAktennummer.Substring(0, p - 2)) & "/" & Mid(strAktennummer, p - 1)
                        End If
                    ElseIf lngSchrägstrich > 0 Then
                        ' InStr is one-based, so this holds when exactly one character follows the
                        ' slash. That single year digit is padded with a zero, so "12/5" becomes
                        ' "12/05".
                        If lngSchrägstrich = Len(strAktennummer) - 1 Then
                            strAktennummer = strAktennummer.Substring(0, strAktennummer.Length - 2) & "/0" & strAktennummer.Substring(strAktennummer.Length - 1)
                        End If
                    End If

                    If G.IsSql Then
                        match = regexAktennrSql.Match(strAktennummer)
                    Else
                        match = regexAktennr.Match(strAktennummer)
                    End If

                    ' OK starts True and each failed check below clears it. HauptaktenNummerOK
                    ' becomes True only when both number and year matched and nothing failed
                    ' before the year check.
                    Me.OK = True
                    HauptaktenNummerOK = False  ' wird auf true gesetzt, wenn LaufendeNummer, Jahrgang vollständig geprüft wurden.

                    If match.Success Then

                        If match.Groups("LaufendeNummer").Success Then
                            Me.LaufendeNummer = Integer.Parse(match.Groups("LaufendeNummer").Value)
                        Else
                            Me.OK = False
                        End If

                        If match.Groups("Jahrgang").Success Then
                            ' getFullYear widens a two-digit year, so "123/23" stores 2023, which
                            ' GetAktennummerHauptakte later prints as 23 again.
                            Me.Jahrgang = getFullYear(Integer.Parse(match.Groups("Jahrgang").Value))
                            If Me.OK Then
                                HauptaktenNummerOK = True
                            End If
                        Else
                            Me.OK = False
                        End If

                        ' A matched sub-file number is stored only when sub-files are enabled.
                        ' Otherwise its presence makes OK False but leaves HauptaktenNummerOK set.
                        ' A bare trailing '-' matches without the group, so it passes either way.
                        If _mitUnterakten Then
                            If match.Groups("UnteraktenNummer").Success Then
                                Me.UnteraktenNummer = Integer.Parse(match.Groups("UnteraktenNummer").Value)
                            End If
                        ElseIf match.Groups("UnteraktenNummer").Success Then
                            Me.OK = False
                        End If

                        ' The same rule applies to the participant letter. Only the letter is
                        ' checked when the flag is off, since the pattern allows the number only
                        ' after a letter.
                        If _mitKorrespondenzBuchstabe Then
                            If match.Groups("BeteiligtenArt").Success Then
                                Me.BeteiligtenArt = match.Groups("BeteiligtenArt").Value
                            End If
                            If match.Groups("BeteiligtenNummer").Success Then
                                Me.BeteiligtenNummer = Integer.Parse(match.Groups("BeteiligtenNummer").Value)
                            End If
                        ElseIf match.Groups("BeteiligtenArt").Success Then
                            Me.OK = False
                        End If

                    Else
                        Me.OK = False
                    End If
                End If
            End If
        Catch ex As System.Exception
            Me.OK = False
        End Try
    End Sub

    Public Sub New(aktennummer As String)
        ' With both flags off, any sub-file number or participant letter in the input makes OK
        ' False.
        Me.New(aktennummer, False, False)
    End Sub

    Public Sub Clear()
        Me.LaufendeNummer = 0
        Me.Jahrgang = 0
        Me.UnteraktenNummer = 0
        Me.BeteiligtenArt = ""
        Me.BeteiligtenNummer = 0
    End Sub

    Public Function GetAktennummerHauptakte() As String
        Dim res As String = ""
        ' Returns an empty string unless OK is set and the running number is above 0. The year is
        ' cut to two digits with a leading zero, so number 5 with year 2005 gives "5/05".
        If Me.OK AndAlso Me.LaufendeNummer > 0 Then
            res = Me.LaufendeNummer.ToString() & "/" & (Me.Jahrgang Mod 100).ToString("00")
        End If
        Return res
    End Function

    Public Function GetAktennummerMitUnterakte() As String
        Dim res As String = Me.GetAktennummerHauptakte()
        If Me.OK AndAlso _mitUnterakten AndAlso Me.UnteraktenNummer > 0 Then
            res = res & "-" & Me.UnteraktenNummer.ToString()
        End If
        Return res
    End Function

    Public Function GetAktennummerFull() As String
        Dim res As String = Me.GetAktennummerMitUnterakte()
        ' The suffix is appended only when both letter and number are set, so "123/23A" parsed
        ' with the flag yields just "123/23" here.
        If Me.OK AndAlso _mitKorrespondenzBuchstabe AndAlso Not String.IsNullOrEmpty(Me.BeteiligtenArt) AndAlso Me.BeteiligtenNummer > 0 Then
            res = res & Me.BeteiligtenArt & Me.BeteiligtenNummer.ToString()
        End If
        Return res
    End Function

    Public Function CompareAktennummerParts(parts As clsAktennummer) As Integer

        ' Orders by year first, then running number, then sub-file number, so two numbers
        ' differing only in participant letter or number compare equal. Years are held with four
        ' digits, so 1/99 (1999) sorts before 1/23 (2023).
        Dim res As Integer
        If Me.Jahrgang < parts.Jahrgang Then
            res = -1
        ElseIf Me.Jahrgang > parts.Jahrgang Then
            res = 1
        ElseIf Me.LaufendeNummer < parts.LaufendeNummer Then
            res = -1
        ElseIf Me.LaufendeNummer > parts.LaufendeNummer Then
            res = 1
        ElseIf Me.UnteraktenNummer < parts.UnteraktenNummer Then
            res = -1
        ElseIf Me.UnteraktenNummer > parts.UnteraktenNummer Then
            res = 1
        Else
            res = 0
        End If
        Return res

    End Function

    ''' <summary>
    ''' Gibt den vierstelligen Jahrgang zurück (Aktennummern werden nur noch mit 2stelligem Jahrgang in der Datenbank gespeichert)
    ''' </summary>
    ''' <param name="jahrgang"></param>
    ''' <returns></returns>
    Private Shared Function getFullYear(jahrgang As Integer) As Integer
        ' Values below 50 map to 20xx, 50 to 100 map to 19xx, and larger values are taken as
        ' four-digit years: 23 gives 2023, 87 gives 1987, and 2023 stays 2023.
        Try
            If jahrgang < 50 Then
                Return jahrgang + 2000
            ElseIf jahrgang > 100 Then
                Return jahrgang
            Else
                Return jahrgang + 1900
            End If
        Catch ex As Exception
            Return -1
        End Try
    End Function

    Public Sub Assign(source As clsAktennummer)

        ' Copies every field including the private flags, so the target's Get methods then behave
        ' as the source's do.
        LaufendeNummer = source.LaufendeNummer
        Jahrgang = source.Jahrgang
        UnteraktenNummer = source.UnteraktenNummer
        BeteiligtenArt = source.BeteiligtenArt
        BeteiligtenNummer = source.BeteiligtenNummer
        Adressnummer = source.Adressnummer
        Adressname = source.Adressname
        HauptaktenNummerOK = source.HauptaktenNummerOK
        OK = source.OK
        _mitUnterakten = source._mitUnterakten
        _mitKorrespondenzBuchstabe = source._mitKorrespondenzBuchstabe

    End Sub

    Friend Function istAktenNummer() As galvolin.stm.ui.PruefungEnum

        ' Relies on HauptaktenNummerOK, not OK, so a number whose suffix made OK False can still
        ' be reported as a case number.
        If Not HauptaktenNummerOK Then
            Return PruefungEnum.KeineAktennummer
        End If

        ' Outside SQL mode, sub-file numbers above 9 are rejected, matching the one-digit limit of
        ' the non-SQL pattern.
        If Not G.IsSql Then
            If UnteraktenNummer > 9 Then
                Return PruefungEnum.KeineAktennummer
            End If
        End If

        ' A participant letter takes priority over a sub-file number when both are present.
        If Not String.IsNullOrEmpty(BeteiligtenArt) Then
            Return PruefungEnum.KorrekteAktennummerMitBeteiligtenZeichen
        End If

        If UnteraktenNummer > 0 Then
            Return PruefungEnum.KorrekteAktennummerMitUnterakte
        End If

        Return PruefungEnum.KorrekteAktennummer
    End Function

#End Region

    Public Function CompareTo(other As clsAktennummer) As Integer Implements IComparable(Of clsAktennummer).CompareTo
        ' Delegates to CompareAktennummerParts, so sorting uses the same year-first order.
        Return CompareAktennummerParts(other)
    End Function
End Class
