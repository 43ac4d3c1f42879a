' Parses and builds invoice numbers made of a year prefix followed by a running number. Split_RgNr
' turns text into a CRgNr, and Build_RgNr produces the short text form from a year and running
' number. The string constructor fills a new instance through Split_RgNr.
Imports galvolin.common.ramain

Namespace OPliste
    Public Class CRgNr

        ''' <summary>
        ''' Copies only Jahr and lfdNr. When parsing fails both keep their current values, which are
        ''' 0 after the string constructor.
        ''' </summary>
        Private Sub Fill_RgNummer(Rgnummer As String)
            Dim rg As CRgNr = Split_RgNr(Rgnummer)
            If rg IsNot Nothing Then
                Me.Jahr = rg.Jahr
                Me.lfdNr = rg.lfdNr
            End If

        End Sub

        ''' <summary>
        ''' Everything from the first space on is dropped. Text of 3 to 7 characters is read as a
        ''' two-digit year plus running number, and RGNummer is rebuilt in the short form. Text of
        ''' 10 characters is read as a four-digit year plus the rest and kept as given. Any other
        ''' length, or an exception from non-numeric text or Nothing, yields Nothing. For example,
        ''' "2100042 x" gives lfdNr 42 and RGNummer "2100042".
        ''' </summary>
        Public Shared Function Split_RgNr(sRgNummer As String) As CRgNr
            Dim oRgNR As New CRgNr

            Try
                If sRgNummer.Contains(" ") Then
                    sRgNummer = sRgNummer.Substring(0, sRgNummer.IndexOf(" "))
                End If
                If sRgNummer.Trim.Length >= 3 And sRgNummer.Trim.Length <= 7 Then 'direkte Nr darf max. 64999 sein
                    oRgNR.Jahr = OPFunktionen.get_Year_4digitNumbers(sRgNummer.Trim.Substring(0, 2))
                    oRgNR.lfdNr = CInt(sRgNummer.Trim.Substring(2, sRgNummer.Trim.Length - 2))
                    ' A running number of 0 becomes 1, because Build_RgNr needs lfdNr > 0 to
                    ' return a number.
                    If oRgNR.lfdNr = 0 Then oRgNR.lfdNr += 1
                    oRgNR.RGNummer = Build_RgNr(oRgNR.Jahr, oRgNR.lfdNr)

                    Return oRgNR
                ElseIf sRgNummer.Trim.Length = 10 Then
                    oRgNR.Jahr = OPFunktionen.get_Year_4digitNumbers(sRgNummer.Trim.Substring(0, 4))
                    oRgNR.lfdNr = CInt(StringExtensions.RASubString(sRgNummer.Trim, 4, sRgNummer.Trim.Length - 4))
                    If oRgNR.lfdNr = 0 Then oRgNR.lfdNr += 1
                    oRgNR.RGNummer = sRgNummer
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                Return Nothing
            End Try

            Return oRgNR
        End Function

        ''' <summary>
        ''' Years outside 1950 to 2998, or lfdNr &lt;= 0, return an empty string. Otherwise lfdNr is
        ''' padded to five digits, e.g. 42 gives "00042", while values above 99999 keep all their
        ''' digits.
        ''' </summary>
        Public Shared Function Build_RgNr(iJahr As Integer, lfdNr As Integer) As String
            Dim ZKeys As String = ""
            'Rechnungsnummer setzt sich aus Jahr und einer lfd. Nummer zusammen
            'die letzten 5 Stellen sind die Positionsnummer
            If iJahr >= 1950 And iJahr < 2999 And lfdNr > 0 Then
                ZKeys = StringExtensions.RASubString(iJahr.ToString, 2) & lfdNr.ToString("00000")
            End If
            Return ZKeys
        End Function
        ''' <summary>
        ''' Defaults to the current year, running number 1 and an empty RGNummer.
        ''' </summary>
        Public Sub New()
            Me.Jahr = Year(Now)
            Me.lfdNr = 1
            RGNummer = ""
        End Sub

        Public Sub New(sRgNummer As String)
            Try
                Fill_RgNummer(sRgNummer)

            Catch ex As Exception
            End Try

        End Sub
        Public RGNummer As String
        Public Jahr As Integer
        Public lfdNr As Integer
    End Class
End Namespace
