' Builds the date format used in documents from program settings read through
' RARuntime.Instance.RADat. GibRAdatumsformat turns setting 650 into a flag value, tests its bits
' in a fixed priority, and returns either a placeholder token or a format string. GibRAdatum
' applies that format to a date and, when both the setting and the caller allow it, prefixes the
' town of address number 1 taken from GibOrtVonAdrNrEins.
Option Strict Off
Option Explicit On
Imports galvolin.common.ramain
Imports galvolin.stm

Module modRADatumF
    'Holen des Datumsformat´s mit
    'Berücksichtung der Ortsangabe
    Friend Function GibRAdatumsformat(bNurPlatzhalter As Boolean, ByRef MitOrt As Boolean) As String
        Dim lDateiFmt As Integer
        Dim sDatum As String
        Dim sJahr As String

        ' The setting is tested as text first. Only the literal "&H10" or "&H20" turns on the town
        ' prefix; any other value is read numerically with Val and never adds a town.
        If RARuntime.Instance.RADat(650).Contains("&H10") Then
            lDateiFmt = &H10
            MitOrt = True
        ElseIf RARuntime.Instance.RADat(650).Contains("&H20") Then
            lDateiFmt = &H20
            MitOrt = True
        Else
            ' Val of a non-numeric setting gives 0, which falls through to the last branch in both
            ' the placeholder and the format-string case.
            lDateiFmt = Val(RARuntime.Instance.RADat(650))
            MitOrt = False
        End If

        ' Bits are tested from &H20 down to 2 and the first one set wins. For example, a value of
        ' 12 (8+4) takes the branch for bit 8.
        If bNurPlatzhalter Then
            If CBool(lDateiFmt And &H20) Then
                '2.Eingabetaste
                sDatum = "^OTGDatum"
            ElseIf CBool(lDateiFmt And &H10) Then
                '1.Eingabetaste
                sDatum = "^OTgDatum"
            ElseIf CBool(lDateiFmt And 8) Then
                '8.Eingabetaste
                sDatum = "^WTGDatum"
            ElseIf CBool(lDateiFmt And 4) Then
                '5.Eingabetaste
                sDatum = "^WTgDatum"
            ElseIf CBool(lDateiFmt And 2) Then
                '6.Eingabetaste
                sDatum = "^TGDatum"
            Else
                sDatum = "^TgDatum"
            End If
        Else
            ' Setting 185 containing "100" selects a four-digit year; otherwise the year has two
            ' digits.
            If RARuntime.Instance.RADat(185).Contains("100") Then
                sJahr = "yyyy"
            Else
                sJahr = "yy"
            End If
            'Auswertung nach 1.Eingabetaste
            If CBool(lDateiFmt And &H20) Then
                '2.Eingabetaste
                sDatum = GibTagFormatiert() & ". MMMM " & sJahr
            ElseIf CBool(lDateiFmt And &H10) Then
                '1.Eingabetaste
                sDatum = "dd.MM." & sJahr
            ElseIf CBool(lDateiFmt And 8) Then
                '4.Eingabetaste
                sDatum = "dddd, " & GibTagFormatiert() & ". MMMM " & sJahr
            ElseIf CBool(lDateiFmt And 4) Then
                '2.Eingabetaste
                sDatum = "dddd, dd.MM." & sJahr
            ElseIf CBool(lDateiFmt And 2) Then
                '5.Eingabetaste
                sDatum = GibTagFormatiert() & ". MMMM " & sJahr
            ElseIf RARuntime.Instance.RADat(9).Contains("i") Then '9.Konfigurationsseite
                sDatum = sJahr & "-MM-dd"
            Else
                'Standardformat
                sDatum = "dd.MM." & sJahr
            End If
        End If
        Return sDatum
    End Function

    ''' <summary>
    ''' Gibt ein Windows-Format um ein Datum nach dem RA zu formatieren.
    ''' </summary>
    ''' <param name="dtDatum"></param>
    ''' <param name="GgfMitOrtsangabe">Wenn true wird der Firmen-Ort vor das Datum gehängt (1. Mandant)</param>
    ''' <returns></returns>
    Friend Function GibRAdatum(dtDatum As Date, GgfMitOrtsangabe As Boolean) As String
        Dim sDatum As String
        Dim bMitOrt As Boolean = False
        Try
            ' Format interprets the returned string as a date pattern, so bNurPlatzhalter must be
            ' False here; a placeholder token would be printed as literal letters.
            sDatum = Format(dtDatum, GibRAdatumsformat(False, bMitOrt))
            ' The town is added only when setting 650 asked for it (bMitOrt) and the caller allows
            ' it.
            If bMitOrt And GgfMitOrtsangabe Then
                sDatum = GibOrtVonAdrNrEins() & sDatum
            End If
        Catch ex As Exception
            ' Errors are returned as text instead of being thrown, so callers always receive a
            ' string.
            sDatum = "FEHLER " & Err.Number & ":" & Err.Description
        End Try
        Return sDatum
    End Function

    Friend Function GibTagFormatiert() As String
        ' "d" gives the day without a leading zero, so the long formats show single-digit days as
        ' one digit.
        Return "d"
    End Function

    Private Function GibOrtVonAdrNrEins() As String
        Dim mandant As Adresse
        Dim ort As String = String.Empty
        Dim dt As AdressenClass
        Try
            dt = New AdressenClass
            mandant = New Adresse
            ' Reads address number 1 into mandant.
            dt.GetAdresse(1, mandant, "", "", True, False)
            ort = Trim(mandant.OrtNam)
            ' The separator is appended only when a town exists, so an empty town gives no prefix
            ' at all.
            If ort.Length > 0 Then ort &= ", den "
        Catch
            'Es soll halt nur kein Ort angehängt werden
        End Try
        Return ort
    End Function

End Module
