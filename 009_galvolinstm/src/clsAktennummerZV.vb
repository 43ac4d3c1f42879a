Imports galvolin.common.ramain
Imports galvolin.common.extensions
Imports galvolin.common.contracts

''' <summary>
'''     Klasse zur Überprüfung von Aktennummern sowie Erkennen und Erstellen von
'''     primären Akten-Indizes.
''' </summary>
''' <remarks>
'''     Dient als Nachfolger der Klasse galvolin.business.routinen.clsAktenverw
''' </remarks>
Public Class clsAktennummerZV

#Region "Konstanten, Membervariablen und Eigenschaften"

    ''' <summary>
    ''' Classic pattern: a running number of up to five digits, an optional slash, a year of
    ''' one, two or four digits, an optional one-digit subfile after "-", then an optional
    ''' capital letter with up to two digits. A three-digit year never matches.
    ''' </summary>
    Private Shared regexAktennr As New Text.RegularExpressions.Regex(
     "^(?<LaufendeNummer>\d{1,5})(\/)?(?<Jahrgang>(\d{1,2}|\d{4}))(-(?<UnteraktenNummer>\d{1}))?((?<BeteiligtenArt>[A-Z])(?<BeteiligtenNummer>\d{1,2})?)?$")

    ''' <summary>
    ''' Used once the SQL case number conversion is active. It allows a configurable running
    ''' number length, two-digit subfiles and three-digit participant numbers. Because the field
    ''' is shared, the digit count is read only once, when the class is first used.
    ''' </summary>
    Private Shared regexAktennrSql As New Text.RegularExpressions.Regex(
     "^(?<LaufendeNummer>\d{1," & G.GetNumberOfDigitsCaseFileRecordNr().ToString() & "})(\/)?(?<Jahrgang>(\d{1,2}|\d{4}))(-(?<UnteraktenNummer>\d{1,2}))?((?<BeteiligtenArt>[A-Z])(?<BeteiligtenNummer>\d{1,3})?)?$")
#End Region

#Region "Methoden"

    ''' <summary>
    ''' Copies field by field, so the target keeps its identity. AktenEnumerator relies on this
    ''' in Reset.
    ''' </summary>
    Public Shared Sub Assign(target As clsAktennummer, source As clsAktennummer)
        target.LaufendeNummer = source.LaufendeNummer
        target.Jahrgang = source.Jahrgang
        target.UnteraktenNummer = source.UnteraktenNummer
        target.BeteiligtenArt = source.BeteiligtenArt
        target.BeteiligtenNummer = source.BeteiligtenNummer
        target.Adressnummer = source.Adressnummer
        target.Adressname = source.Adressname
        target.HauptaktenNummerOK = source.HauptaktenNummerOK
        target.OK = source.OK
    End Sub

    ''' <summary>
    '''     Ermittlung des vierstelligen Jahrgangs aus vorgegebenem
    '''     zweistelligem bzw. vierstelligem Jahrgang
    ''' </summary>
    ''' <param name="jahrgang">angegebener, ggf. auf zwei Stellen verkürzter Jahrgang</param>
    ''' <returns>Vierstelliger Jahrgang (Integer)</returns>
    Private Shared Function getFullYear(jahrgang As Int32) As Int32
        ' Examples: 7 gives 2007, 87 gives 1987 and 2015 stays 2015.
        Try
            If (jahrgang < 50) Then
                Return jahrgang + 2000
            ElseIf (jahrgang > 100) Then
                Return jahrgang
            Else
                Return jahrgang + 1900
            End If
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    '''     Überprüft die angegebene Aktennummer auf die richtige Syntax
    '''     und ermittelt die "wesentlichen" Aktennummer-Bestandteile Laufnummer, Jahrgang und Ebenennummer.
    '''     Falls die Aktennummer nicht stimmt, geben alle Parameter "ByRef" den Wert 0 zurück.
    ''' </summary>
    ''' <param name="aktennummer">zu prüfende Aktennummer</param>
    ''' <param name="laufendeNummer">Parameter nimmt die laufende Nummer auf, wenn zurückgegeben wird "True"</param>
    ''' <param name="jahrgang">Parameter nimmt den Jahrgang der Akte auf, wenn zurückgegeben wird "True"</param>
    ''' <param name="unterakte">Parameter nimmt die Unterakte auf, wenn zurückgegeben wird "True"</param>
    ''' <returns>"True", wenn die Aktennr syntaktisch in Ordnung ist, andernfalls "False"</returns>
    Public Shared Function Disassemble(
     aktennummer As String,
     ByRef laufendeNummer As Int32,
     ByRef jahrgang As Int32,
     ByRef unterakte As Int32
    ) As Boolean

        ' Set to 0 first, so a failed match leaves all three at 0.
        laufendeNummer = 0
        jahrgang = 0
        unterakte = 0

        Dim r As Text.RegularExpressions.Regex = regexAktennr

        ' If the conversion state cannot be read, the classic pattern is used.
        Try
            If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.SQL_Aktennummer) Then
                r = regexAktennrSql
            End If
        Catch ex As Exception
        End Try

        Dim m As Text.RegularExpressions.Match = r.Match(aktennummer)

        If (m.Success) Then
            If (m.Groups("LaufendeNummer").Success) Then
                laufendeNummer = Int32.Parse(m.Groups("LaufendeNummer").Value)
            End If

            If (m.Groups("Jahrgang").Success) Then
                jahrgang = getFullYear(Int32.Parse(m.Groups("Jahrgang").Value))
            End If

            If (m.Groups("UnteraktenNummer").Success) Then
                unterakte = Int32.Parse(m.Groups("UnteraktenNummer").Value)
            End If
            ' The participant letter and number are matched but not returned.
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    '''     Erzeugen des primären Indexbegriffs aus der kompletten Aktennummer
    '''     sofern die numerischen Stellungen LaufendeNummer
    '''     und Jahrgang korrekt angegeben sind.
    ''' </summary>
    ''' <param name="aktennummer">Aktenummer</param>
    ''' <returns>primärer Aktenindex oder -1</returns>
    Public Shared Function CreateAktenindex(aktennummer As String) As Int32
        Dim laufendeNummer As Int32 = Nothing
        Dim jahrgang As Int32 = Nothing
        Dim unterakte As Int32 = Nothing
        If (Not Disassemble(aktennummer, laufendeNummer, jahrgang, unterakte)) Then
            Return -1
        Else
            Return CreateAktenindex(laufendeNummer, jahrgang)
        End If
    End Function

    ''' <summary>
    '''     Erzeugen des primären Indexbegriffs aus LaufendeNummer und
    '''     Jahrgang.
    ''' </summary>
    ''' <param name="laufendeNummer">aktuelle, laufende Aktennummer</param>
    ''' <param name="jahrgang">Jahrgang</param>
    ''' <returns>primärer, gültiger Aktenindex</returns>
    Public Shared Function CreateAktenindex(laufendeNummer As Int32, jahrgang As Int32) As Int32
        ' Example: year 2007 and number 123 give 2007000123. A running number of one million
        ' or more would overlap the year part. Four-digit years up to 2146 fit in Int32.
        Return (jahrgang * 1000000 + laufendeNummer)
    End Function

    ''' <summary>
    ''' posit is the position of the separator, and the two characters after it are read, so
    ''' "123/07" with posit 3 gives 2007. Fewer than two following characters throw.
    ''' </summary>
    Public Shared Function AktenJahrgang(Aktennummer As String, posit As Integer) As Integer
        Return getFullYear(Convert.ToInt32(Aktennummer.Substring(posit + 1, 2)))
    End Function

#End Region

End Class
