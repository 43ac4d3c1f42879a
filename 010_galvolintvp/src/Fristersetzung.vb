' Turns deadline placeholders in text into concrete dates and moves dates off weekends and public
' holidays. Ersetze_Frist finds each marker followed by a day count, and
' Frist_durch_Datum_ersetzen replaces it with today plus that many days, passed through
' VerschiebeWochenendeFeiertag and then formatted by the shared date formatter. The shifting reads
' a holiday bitmask and a Saturday setting from the pool's global ini file. It then alternates
' weekend and holiday moves until it lands on an accepted day. IstFeiertag covers fixed-date
' holidays, Easter-based ones through Easter, and Buß- und Bettag through BussUndBettag, while
' Option_WV_verschieben reads which shift direction the global settings ask for.
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.DateAndTime
Imports galvolin.common
Imports galvolin.common.ramain
Imports galvolin.common.contracts
Imports galvolin.bu
Imports System

#If Not UNDER_CONSTRUCTION Then
Public Class Fristersetzung

    ''' <summary>
    ''' Shift mode for a follow-up date that falls on a non-working day; Option_WV_verschieben only
    ''' ever returns KEIN, VORAUS or ZURUECK, never NICHTBESTIMMT.
    ''' </summary>
    Public Enum VerschiebenWV
        ''' <summary>
        ''' Noch nicht bestimmt
        ''' </summary>
        NICHTBESTIMMT = -1

        ''' <summary>
        ''' Kein Vortrag von nicht-Werktag
        ''' </summary>
        KEIN = 0

        ''' <summary>
        ''' Vortrag aufs Folgewerktag
        ''' </summary>
        VORAUS = 1

        ''' <summary>
        ''' Vortrag vor-vor-Werktag
        ''' </summary>
        ZURUECK = 2

    End Enum

    ''' <summary>
    ''' The SAMSTAG and SONNTAG values double as the number of days to the next Monday, which
    ''' VerschiebeWochenendeFeiertag adds directly when shifting forward, so changing them changes
    ''' that move.
    ''' </summary>
    Private Enum TagDerWoche
        SAMSTAG = 2
        SONNTAG = 1
        WOCHENTAG = 0
    End Enum

    Public Shared Sub Ersetze_Frist(ByRef sS As String, ByVal sofort_flag As Boolean, ByVal sDatum As String)
        Ersetze_Frist(sS, sofort_flag)
    End Sub
    ''' <summary>
    ''' Replaces each "!Frist" marker (sofort_flag set) or "^Frist" marker (flag clear) in sS. Each
    ''' pass rewrites the first match, so the loop ends once none is left. The work is done on a
    ''' copy and any exception restores the original, so sS is never left half-replaced.
    ''' </summary>
    Public Shared Sub Ersetze_Frist(ByRef sS As String, ByVal sofort_flag As Boolean)
        Dim n As Integer
        Dim sText As String = sS

        Try
            Do
                n = InStr(sText, IIf(sofort_flag, "!", "^").ToString & "Frist")
                If n > 0 Then
                    Frist_durch_Datum_ersetzen(sText, n)
                End If
            Loop Until n = 0
        Catch ex As Exception
            sText = sS
        End Try

        sS = sText
    End Sub

    ''' <summary>
    ''' Public entry to the weekend and holiday shift: Vorverlegen True moves back to an earlier
    ''' accepted day, False moves forward.
    ''' </summary>
    Public Shared Function KorrigiereDatum(ByVal wvdatum As DateTime, ByVal Vorverlegen As Boolean) As DateTime
        Return VerschiebeWochenendeFeiertag(wvdatum, Vorverlegen)
    End Function

    ''' <summary>
    ''' DatumSoLassen defaults to true, so with no settings the result is KEIN. The two direction
    ''' keys are read only when it is false, and VortragAufWerktag wins if both are set.
    ''' </summary>
    Public Shared Function Option_WV_verschieben() As VerschiebenWV
        Dim eRetvalis As VerschiebenWV = VerschiebenWV.KEIN
        Dim sIniFile As String = RARuntime.Instance.RAPrepareIniNameEx(IniDateien.Global)

        If Not RARuntime.Instance.RAGetProfileBoolean("Wiedervorlagen", "DatumSoLassen", True, sIniFile) Then
            If RARuntime.Instance.RAGetProfileBoolean("Wiedervorlagen", "VortragAufWerktag", False, sIniFile) Then
                eRetvalis = VerschiebenWV.VORAUS
            ElseIf RARuntime.Instance.RAGetProfileBoolean("Wiedervorlagen", "VortragAufVorWerktag", False, sIniFile) Then
                eRetvalis = VerschiebenWV.ZURUECK
            Else
                'macht nichts...
            End If
        End If

        Return eRetvalis
    End Function

    ''' <summary>
    ''' stelle is the 1-based position of the six-character marker, so the day count starts at
    ''' stelle + 6. Example: in "bis !Frist14 ok" stelle is 5 and the digits "14" give iFristlen 2;
    ''' the date becomes today plus 14 days, shifted off weekends and holidays, and the text becomes
    ''' "bis " &amp; date &amp; " ok". With no digits Val gives 0, so today's shifted date is
    ''' inserted.
    ''' </summary>
    Private Shared Sub Frist_durch_Datum_ersetzen(ByRef sText As String, ByVal stelle As Integer)
        Const FirstNumberDay As Integer = 6
        Dim iFristlen As Integer = 0
        Dim sDate As String

        For iI As Integer = stelle + FirstNumberDay To Len(sText)
            If Not IsNumeric(Mid(sText, iI, 1)) Then Exit For
            iFristlen += 1
        Next

        ' Starts from today's date with the time of day dropped, so only whole calendar days are
        ' added.
        sDate = galvolin.bu.wdm.RADatumsformat. _
                FormatiertesDatum( _
                    VerschiebeWochenendeFeiertag( _
                        VerschiebeDatum( _
                            New Date(Now.Year, Now.Month, Now.Day), _
                            Val(Mid(sText, stelle + FirstNumberDay, iFristlen)))))

        ' The cut skips the marker plus its digits, which is why the caller's InStr loop no longer
        ' finds this occurrence.
        sText = Left(sText, stelle - 1) & sDate _
            & Mid(sText, stelle + iFristlen + FirstNumberDay)


    End Sub

    ''' <summary>
    ''' Sunday is never accepted; Saturday is accepted only when bSamstagZulaessig is true.
    ''' </summary>
    Private Shared Function IstWochentag(ByVal eTag As TagDerWoche, ByVal bSamstagZulaessig As Boolean) _
        As Boolean

        Select Case eTag
            Case TagDerWoche.SAMSTAG
                Return bSamstagZulaessig
            Case TagDerWoche.SONNTAG
                Return False
            Case Else
                Return True
        End Select
    End Function

    ''' <summary>
    ''' Alternates a weekend step with one-day steps past holidays, then checks the weekday again,
    ''' since a holiday step can land on a weekend and a weekend step on a holiday. Forward,
    ''' Saturday gains 2 days and Sunday 1, both reaching Monday. Backward, Saturday goes back 1 to
    ''' Friday; Sunday goes back 2, or back 1 when Saturday is accepted. Example, forward from Good
    ''' Friday: it is a holiday, so Saturday; Saturday +2 is Easter Monday, also a holiday, so the
    ''' result is Tuesday.
    ''' </summary>
    Private Shared Function VerschiebeWochenendeFeiertag(ByVal Datum As Date, _
                                                     Optional ByVal Vorverlegen As Boolean = False) As Date

        Dim lRuntime As RARuntime = RARuntime.Instance
        Dim wvdatum As Date
        Dim tageswochentag As TagDerWoche
        Dim fcode As Integer
        Dim samstag_auch_frei As Boolean
        Dim inifile As String

        inifile = lRuntime.RAAddBackSlash(lRuntime.RAPlatz.sPoolPath) & "Benutzer\Global.ini"
        ' FCODE is the bitmask of optional holidays for IstFeiertag, and a missing key gives 0,
        ' which leaves only the always-on dates. FristenSamstag true makes Saturday an accepted
        ' day.
        fcode = Val(lRuntime.RAGetProfile("SELVOLIO Windows Terminverwaltung", "FCODE", "0", inifile))
        samstag_auch_frei = lRuntime.RAGetProfileBoolean("SELVOLIO Windows Terminverwaltung", "FristenSamstag", False, inifile)

        wvdatum = Datum
        tageswochentag = WTag(wvdatum)

        Do
            If Not IstWochentag(tageswochentag, samstag_auch_frei) Then
                If Vorverlegen Then
                    If tageswochentag = TagDerWoche.SAMSTAG Or samstag_auch_frei Then wvdatum = VerschiebeDatum(wvdatum, -1) Else wvdatum = VerschiebeDatum(wvdatum, -2)
                Else
                    wvdatum = VerschiebeDatum(wvdatum, tageswochentag)
                End If
            End If
            Do While IstFeiertag(wvdatum, fcode)
                wvdatum = VerschiebeDatum(wvdatum, IIf(Vorverlegen, -1, 1))
            Loop
            tageswochentag = WTag(wvdatum)
        Loop While Not IstWochentag(tageswochentag, samstag_auch_frei)

        VerschiebeWochenendeFeiertag = wvdatum

    End Function

    ''' <summary>
    ''' Checks fixed dates by month and day, and checks Easter-relative dates only from March to
    ''' June, a window that holds every offset from Easter minus 2 to Easter plus 60. fcode bits
    ''' switch on the optional days: 1 Jan 6, 2 Corpus Christi, 4 Aug 15, 8 Oct 31, 16 Nov 1, 32
    ''' Buß- und Bettag, 64 Mar 8, 128 Sep 20, 256 May 8. For example, fcode 6 adds Corpus Christi
    ''' and Aug 15.
    ''' </summary>
    Private Shared Function IstFeiertag(ByVal Datum As DateTime, ByVal fcode As Int32) As Boolean
        Dim Tag As Integer
        Dim Monat As Integer
        Dim feiertag As Boolean = False

        Tag = Datum.Day
        Monat = Datum.Month
        Select Case Monat
            Case 1 : ' Januar
                Select Case Tag
                    Case 1 : ' Neujahr
                        feiertag = True
                    Case 6 : ' ... Dreikönigstag
                        feiertag = (fcode And 1) = 1
                    Case Else ' do nothing
                End Select
            Case 3 : ' März
                Select Case Tag
                    Case 8 : ' ... Frauentag
                        feiertag = (fcode And 64) = 64
                    Case Else ' do nothing
                End Select
            Case 5 : ' Mai
                Select Case Tag
                    Case 1 : ' Tag der Arbeit
                        feiertag = True
                    Case 8 : ' ... Siegestag
                        feiertag = (fcode And 256) = 256
                    Case Else ' do nothing
                End Select
            Case 8 : ' August
                feiertag = Tag = 15 AndAlso (fcode And 4) = 4 ' Mariä Himmelfahrt
            Case 9 : ' September
                Select Case Tag
                    Case 20 : ' ... Weltkindertag
                        feiertag = (fcode And 128) = 128
                    Case Else ' do nothing
                End Select
            Case 10 : ' Oktober
                Select Case Tag
                    Case 3 : ' Tag der Deutschen Einheit
                        feiertag = True
                    Case 31 : ' ... Tag der Reformation
                        feiertag = (fcode And 8) = 8
                    Case Else ' do nothing
                End Select
            Case 11 : ' November
                Select Case Tag
                    Case 1 : ' ... Allerheiligen
                        feiertag = (fcode And 16) = 16
                    Case Else
                        ' Only November days other than the 1st reach this point, so comparing the
                        ' day number with that year's Buß- und Bettag is enough.
                        If (fcode And 32) = 32 Then
                            feiertag = Tag = BussUndBettag(Datum.Year).Day ' ... Buß- und Bettag
                        End If
                End Select
            Case 12 : ' Dezember
                Select Case Tag
                    Case 25, 26 : ' 1. und 2. Weihnachtstag
                        feiertag = True
                    Case Else ' do nothing
                End Select
            Case Else ' do nothing
        End Select

        If Not feiertag Then
            If Monat > 2 AndAlso Monat < 7 Then
                ' Signed whole days from Easter Sunday, for example -2 for Good Friday and 1 for
                ' Easter Monday.
                Dim OstersontagDifferenz As Long = DateDiff(DateInterval.Day, Easter(Datum.Year), Datum)

                Select Case OstersontagDifferenz
                    Case -2, 0 To 1, 39, 49 ' Karfreitag, Ostersonntag, Ostermontag, Christi Himmelfahrt, Pfingstsonntag
                        feiertag = True
                    Case 50 ' Pfingstmontag
                        feiertag = True
                    Case 60 ' Fronleichnam
                        feiertag = (fcode And 2) = 2
                    Case Else ' do nothing
                End Select
            End If
        End If

        IstFeiertag = feiertag

    End Function

    ''' <summary>
    ''' Gregorian Easter by the epact method: the golden number and century corrections give the
    ''' epact, and 44 minus the epact gives the paschal full moon as a day count from 1 March, where
    ''' days past 31 spill into April. Adding 1 to 7 days then reaches the following Sunday, so
    ''' Easter falls strictly after that day even when it is itself a Sunday. A final count of 35,
    ''' for example, becomes 4 April.
    ''' </summary>
    Private Shared Function Easter(ByVal year As Integer) As DateTime

        Dim golden As Integer = ((year Mod 19) + 1)
        Dim century As Integer = ((year \ 100) + 1)
        Dim skippedLeap As Integer = ((3 * century) \ 4) - 12
        Dim moonAdjust As Integer = (((8 * century) + 5) \ 25) - 5
        Dim sunday As Integer = ((5 * year) \ 4) - skippedLeap - 10

        Dim epact As Integer = ((((11 * golden) + 20) + moonAdjust) - skippedLeap) Mod 30
        ' VB Mod keeps the sign of the dividend, so a negative remainder is moved into 0..29.
        If epact < 0 Then
            epact += 30
        End If
        If (epact = 25 AndAlso golden > 11) OrElse epact = 24 Then
            epact += 1
        End If
        Dim paschalFullMoon As Integer = (44 - epact)
        If paschalFullMoon < 21 Then
            paschalFullMoon += 30
        End If
        paschalFullMoon += (7 - ((sunday + paschalFullMoon) Mod 7))
        Dim month As Integer
        Dim day As Integer
        If paschalFullMoon > 31 Then
            month = 4
            day = paschalFullMoon - 31
        Else
            month = 3
            day = paschalFullMoon
        End If
        Return New DateTime(year, month, day)

    End Function

    ''' <summary>
    ''' Returns the Wednesday that lies 32 + (weekday of 24 December - 1) days before 24 December,
    ''' which is always between 16 and 22 November. Example: if 24 December is a Tuesday, Weekday
    ''' gives 3, the offset is 34 and the result is 20 November, a Wednesday.
    ''' </summary>
    Private Shared Function BussUndBettag(ByVal iJahr As Integer) As Date

        ' Rückwärts vom 22. Nov bis Mittwoch zählen, falls
        ' der 22. Nov kein Mittwoch sein sollte

        Dim Tagoffset As Integer
        Dim retDate As Date

        retDate = New Date(iJahr, 12, 24)
        Tagoffset = 32 + (Weekday(retDate, FirstDayOfWeek.Sunday) - 1)
        retDate = DateAdd(DateInterval.Day, -1 * Tagoffset, retDate)

        BussUndBettag = retDate

    End Function

    ''' <summary>
    ''' Negative Zeitraum moves the date backward; callers pass whole day counts.
    ''' </summary>
    Private Shared Function VerschiebeDatum(ByVal Datum As Date, _
                                                ByVal Zeitraum As Double) As Date

        VerschiebeDatum = DateAdd(DateInterval.Day, Zeitraum, Datum)

    End Function

    ''' <summary>
    ''' With Sunday as the first day, Weekday returns 1 for Sunday and 7 for Saturday; every other
    ''' day maps to WOCHENTAG.
    ''' </summary>
    Private Shared Function WTag(ByVal Datum As DateTime) As TagDerWoche

        Select Case Weekday(Datum, FirstDayOfWeek.Sunday)
            Case 1
                WTag = TagDerWoche.SONNTAG
            Case 7
                WTag = TagDerWoche.SAMSTAG
            Case Else
                WTag = TagDerWoche.WOCHENTAG
        End Select
    End Function

End Class
#End If
