' Builds a German interest clause, for example "nebst Zinsen in Höhe von 5%−Punkten über dem
' Basiszins", from rate, interest type, limits, dates and start rule. GetZinstext does the work in
' three stages: the rate phrase chosen by sign and type, then the optional amount and payment
' interval, then the start and end text. GetZinstextBuchung and GetZinstextHf map their record
' objects onto its parameters, always with asRubrumString True. The Korrent label comes from
' ZvSettings and is cached in a shared field.
Namespace Core
Public Class ZinstextHelper
    ''' <summary>
    ''' ChrW(8722) is the Unicode minus sign, used as the joiner in ProzentPunkte; ChrW(160) keeps
    ''' amount and currency on one line.
    ''' </summary>
    Private Const NonBreakingWS As Char = ChrW(160), NonBreakingHyphen As Char = ChrW(8722)

    Private Shared ReadOnly ProzentPunkte As String = $"%{NonBreakingHyphen}Punkte"

    ''' <summary>
    ''' Read once, when the class is first used, and shared by all calls.
    ''' </summary>
    Private Shared ReadOnly _ZvSettings As Selvolio.ZV.Settings.ZvSettings = Selvolio.ZV.Settings.Factory.LibFactory.GetZvSettings()

    Private Shared _korrentName As String

    ''' <summary>
    ''' Re-reads the setting while the cache is null or blank and falls back to "Korrent" when the
    ''' setting is blank, so the label is never empty.
    ''' </summary>
    Private Shared ReadOnly Property KorrentName As String
        Get
            If String.IsNullOrWhiteSpace(_korrentName) Then
                Dim einstellung As String = _ZvSettings.Values.FokoZinsenKorrentname
                _korrentName = If(String.IsNullOrWhiteSpace(einstellung), "Korrent", einstellung)
            End If
            Return _korrentName
        End Get
    End Property

    Public Shared Function GetZinstext(betrag As Double,
                                       zinskennung As Zinsart,
                                       zinsartString As String,
                                       zinssatz As Double,
                                       mindestzins As Double,
                                       maximalzins As Double,
                                       zinsdatum As Date?,
                                       zinsende As Date?,
                                       enddatum As Date?,
                                       beginnVerzinsung As Zinsbeginn,
                                       werktag As Byte,
                                       währung As String,
                                       bBetragUndDatum As Boolean,
                                       mitZusatzNebst As Boolean,
                                       asRubrumString As Boolean) As String
        Dim BasisZins As String = "Basiszins"
        Dim punkteText As String = ProzentPunkte
        Dim seit As String = " seit "

        ' Rubrum text always uses " seit ". Otherwise a start date of today or later reads " ab ",
        ' comparing only the date part.
        If Not asRubrumString AndAlso zinsdatum IsNot Nothing Then
            If (zinsdatum.Value.Date >= Today) Then
                seit = " ab "       'Sowas gibt es tatsächlich
            End If
        End If

        ' The nebst form takes the dative: "Punkte" becomes "Punkten", and "dem Basiszins" is used
        ' only when amount and date follow.
        If mitZusatzNebst Then
            punkteText &= "n"
            If bBetragUndDatum Then
                BasisZins = "dem " & BasisZins
            End If
        End If


        Dim zinssatz_ausgabe As String = String.Empty
        Dim abweichend_bezeichnung As String = String.Empty

        ' Only Basiszins and Korrent get a reference label; for every other type it stays empty.
        Select Case zinskennung

            Case Zinsart.Basiszins
                abweichend_bezeichnung = BasisZins

            Case Zinsart.Korrent
                abweichend_bezeichnung = KorrentName
        End Select


        Dim nebst As String = String.Empty

        ' With rate 5, Basiszins, and both mitZusatzNebst and bBetragUndDatum set, the phrase is
        ' "nebst Zinsen in Höhe von 5%−Punkten über dem Basiszins". Without mitZusatzNebst, nebst
        ' is empty and the phrase starts with the rate.
        If zinssatz > 0 Then
            If mitZusatzNebst Then
                If bBetragUndDatum Then
                    nebst = "nebst Zinsen in Höhe von "
                Else
                    nebst = "nebst "
                End If
            End If

            Select Case zinskennung

                Case Zinsart.Basiszins, Zinsart.Korrent
                    zinssatz_ausgabe = String.Format("{0}{1}{2} über {3}", nebst, FormatSonderzins(zinssatz), punkteText, abweichend_bezeichnung)

                    ' A minimum above zero takes precedence over a maximum, and a maximum of 1000
                    ' or more adds no cap text.
                    If mindestzins > 0 Then
                        zinssatz_ausgabe &= String.Format(" mind. {0}% Zinsen", ZvUtils.FormatSonderzins(mindestzins))
                    Else
                        If maximalzins < 1000 Then
                            zinssatz_ausgabe &= String.Format(" max. {0}% Zinsen", ZvUtils.FormatSonderzins(maximalzins))
                        End If
                    End If

                ' Fixed-rate types always start with "nebst " whatever mitZusatzNebst says. A type
                ' with no case below leaves just "nebst" and the number.
                Case Else
                    zinssatz_ausgabe = String.Format("nebst {0}", FormatSonderzins(zinssatz))
                    Select Case zinskennung
                        Case Zinsart.p_Tagesform
                            zinssatz_ausgabe &= " Promille Tageszinsen"

                        Case Zinsart.Normalform
                            zinssatz_ausgabe &= "% Zinsen"

                        Case Zinsart.Monatsform
                            zinssatz_ausgabe &= "% Zinsen (p.m.)"

                        Case Else
                    End Select
            End Select

        ElseIf zinssatz < 0 Then
            ' For negative rates nebst is set regardless of mitZusatzNebst, and only Basiszins and
            ' Korrent produce the "unter" phrase. FormatSonderzins keeps the sign of the rate.
            If bBetragUndDatum Then
                nebst = "nebst Zinsen in Höhe von "
            Else
                nebst = "nebst "
            End If

            Select Case zinskennung

                Case Zinsart.Basiszins, Zinsart.Korrent
                    zinssatz_ausgabe = nebst & FormatSonderzins(zinssatz) & punkteText & " unter " & abweichend_bezeichnung
            End Select

            If mindestzins > 0 Then
                zinssatz_ausgabe &= String.Format(" mind. {0}% Zinsen", ZvUtils.FormatSonderzins(mindestzins))
            ElseIf maximalzins < 1000 Then
                zinssatz_ausgabe &= String.Format(" max. {0}% Zinsen", ZvUtils.FormatSonderzins(maximalzins))
            End If

        Else    'Zins = 0

            ' With a zero rate only Basiszins and Korrent produce text; for any other type the
            ' result stays empty, so every suffix below is skipped.
            Select Case zinskennung

                Case Zinsart.Basiszins, Zinsart.Korrent
                    zinssatz_ausgabe = $"Zinsen gemäß {abweichend_bezeichnung}"
            End Select
        End If

        Dim sZinsdatum As String = String.Empty
        Dim sEnddatum As String = String.Empty

        ' Rubrum text shows the day and the full month name in the current culture; other text
        ' uses the two-digit numeric date.
        If asRubrumString Then
            If zinsdatum IsNot Nothing Then sZinsdatum = String.Format("{0:d. MMMM yyyy}", zinsdatum)
            If zinsende IsNot Nothing Then sEnddatum = String.Format(" bis einschließlich zum {0:d. MMMM yyyy}", zinsende)
        Else
            If zinsdatum IsNot Nothing Then sZinsdatum = String.Format("{0:dd.MM.yyyy}", zinsdatum)
            If zinsende IsNot Nothing Then sEnddatum = String.Format(" bis {0:dd.MM.yyyy}", zinsende)
        End If

        ' Suffixes are added only to a non-empty rate phrase.
        If zinssatz_ausgabe.Length > 0 Then
            If bBetragUndDatum Then
                zinssatz_ausgabe &= $" aus {betrag.ToString("#,###,##0.00")}{NonBreakingWS}{währung}"

                ' The letters are checked in this order and the first match wins, so a string
                ' holding both L and J reads " monatlich"; the match is case-sensitive.
                If zinsartString.Contains("L") Then
                    zinssatz_ausgabe &= " monatlich"
                ElseIf zinsartString.Contains("W") Then
                    zinssatz_ausgabe &= " wöchentlich"
                ElseIf zinsartString.Contains("V") Then
                    zinssatz_ausgabe &= " vierteljährlich"
                ElseIf zinsartString.Contains("H") Then
                    zinssatz_ausgabe &= " halbjährlich"
                ElseIf zinsartString.Contains("J") Then
                    zinssatz_ausgabe &= " jährlich"
                End If

                ' A start of Zustellung or MB-Antrag replaces all date text, including the end
                ' date.
                If beginnVerzinsung = Zinsbeginn.ab_Zustellung Then
                    zinssatz_ausgabe &= " ab Zustellung"

                ElseIf beginnVerzinsung = Zinsbeginn.ab_MB_Antrag Then
                    zinssatz_ausgabe &= " ab MB-Antrag"

                ElseIf zinsartString.Contains("L") Then
                    ' Monthly text needs zinsdatum to have a value, because .Value on an empty
                    ' Nullable throws. Werktag 3 gives "dem 3. Werktag eines Monats vom" followed
                    ' by the date, while werktag 0 uses the day of zinsdatum.
                    zinssatz_ausgabe &= $"{seit}dem "
                    If werktag > 0 Then
                        zinssatz_ausgabe &= werktag & ". Werktag "
                    Else
                        zinssatz_ausgabe &= zinsdatum.Value.Day & ". "
                    End If
                    zinssatz_ausgabe &= String.Format("eines Monats vom {0:dd.MM.yyyy}", zinsdatum.Value)

                    ' enddatum is shown as month and year only; GetZinstextBuchung always passes
                    ' Nothing here.
                    If enddatum.HasValue Then
                        zinssatz_ausgabe &= " bis einschließlich " & enddatum.Value.ToString("MMMM yyyy")
                    End If
                Else
                    zinssatz_ausgabe &= $"{seit} {sZinsdatum}"

                    If zinsende IsNot Nothing Then
                        zinssatz_ausgabe &= sEnddatum
                    End If
                End If
            Else    'Nur Datum
                ' Without the amount, no interval is printed. If zinsdatum is Nothing and no
                ' special start applies, nothing is appended.
                If beginnVerzinsung = Zinsbeginn.ab_Zustellung Then
                    zinssatz_ausgabe &= " ab Zustellung"

                ElseIf beginnVerzinsung = Zinsbeginn.ab_MB_Antrag Then
                    zinssatz_ausgabe &= " ab MB-Antrag"

                ElseIf zinsdatum IsNot Nothing Then
                    zinssatz_ausgabe &= $"{seit}dem {sZinsdatum}"

                    If zinsende IsNot Nothing Then
                        zinssatz_ausgabe &= sEnddatum
                    End If
                End If
            End If
        End If

        Return zinssatz_ausgabe
    End Function

    Private Shared Function FormatSonderzins(Zinssatz As Double) As String
        Dim zinssatzFormatiert As String
        ' Rates with at most three decimals use the default ToString. Longer ones are rounded to
        ' three, so 5.12345 gives 5.123 with the culture's decimal mark.
        If Zinssatz = Math.Round(Zinssatz, 3) Then
            zinssatzFormatiert = Zinssatz.ToString
        Else
            zinssatzFormatiert = Zinssatz.ToString("#0.0##")
        End If
        Return zinssatzFormatiert
    End Function


    Public Shared Function GetZinstextBuchung(fokobuchung As ClsFokoBuchung, währung As String,
                                              bBetragUndDatum As Boolean, mitZusatzNebst As Boolean) As String

        ' ZvUtils derives the type enum from the booking's Zinsart string, and the string itself
        ' still supplies the interval letters and the "L" check.
        Dim zinskennung As Zinsart = ZvUtils.GetZinskennungFromZinsart(fokobuchung.Zinsart)

        Return GetZinstext(fokobuchung.Betrag, zinskennung, fokobuchung.Zinsart, fokobuchung.Zinssatz,
                           fokobuchung.Mindestzins, fokobuchung.Maximalzins, fokobuchung.Zinsdatum,
                           fokobuchung.Enddatum, Nothing, fokobuchung.Zinsbeginn, fokobuchung.Werktag,
                           währung, bBetragUndDatum, mitZusatzNebst, True)
    End Function


    Public Shared Function GetZinstextHf(hfSatz As ClsFokoHfSatz, währung As String,
                                         bBetragUndDatum As Boolean, mitZusatzNebst As Boolean) As String

        ' Unlike GetZinstextBuchung, this passes the record's Zinskennung directly and supplies
        ' both Zinsende and EndDatum.
        Return GetZinstext(hfSatz.Betrag, hfSatz.Zinskennung, hfSatz.Zinsart, hfSatz.Zinssatz, hfSatz.Mindestzins,
                           hfSatz.Maximalzins, hfSatz.Zinsdatum, hfSatz.Zinsende, hfSatz.EndDatum, hfSatz.Zinsbeginn,
                           hfSatz.Werktag, währung, bBetragUndDatum, mitZusatzNebst, True)
    End Function
End Class

End Namespace
