' Provides shared helpers for ledger accounts: packing a string into a fixed-length space-padded
' byte buffer, writing amounts with a dot decimal separator, building sorted KontenZeile lists
' from a FibuDataset's KontoTab, and loading one account for a given year. queryKonten works on a
' dataset the caller has already filled. GetSachkonto_intern fills a new dataset itself through
' KontenDaten before searching it. Exceptions caught inside the try blocks are shown in a message
' box and not rethrown.
Option Strict Off
Option Explicit On
Imports System.Collections.Generic

Imports <xmlns:ns="BMF-Verlautbarung/2005.10.28">

Imports galvolin.common.ramain

Friend Class modSachkonten

    ''' <summary>
    ''' Always returns exactly Anzahl bytes, cutting longer input or padding with spaces (32); for
    ''' example "AB" with 4 gives 65,66,32,32. It returns Nothing only when both the string and
    ''' Anzahl are empty or zero.
    ''' </summary>
    Public Shared Function ConvertString_ToByteArray(Ausdruck As String, Anzahl As Integer) As Byte()

        Dim returnArray() As Byte = Nothing
        Dim nLength As Integer = 0

        nLength = Ausdruck.Length

        If nLength = 0 And Anzahl = 0 Then
            Return Nothing
        End If

        If nLength > Anzahl Then
            nLength = Anzahl
        Else
            ' An empty string is replaced by Anzahl spaces, so the copy loop fills the whole
            ' buffer with blanks.
            If nLength = 0 Then
                nLength = Anzahl
                Ausdruck = Space(Anzahl)
            End If
        End If

        ReDim returnArray(Anzahl - 1)

        Try

            For i = 0 To nLength - 1


                returnArray(i) = Asc(Ausdruck.Substring(i, 1))

            Next

            If (nLength < Anzahl) Then

                For i = nLength To Anzahl - 1

                    returnArray(i) = 32

                Next

            End If

        Catch ex As Exception

            MsgBox(ex.ToString)

        End Try

        Return returnArray


    End Function
    'Gibt den Betrag mit Punkt als Dezimaltrennzeichen zurück, rechts mit Leerzeichen auf 12 Zeichen aufgefüllt
    Public Shared Function FormatiereBetrag(ByVal dBetrag As Decimal) As String

        Dim sBetrag As String

        sBetrag = dBetrag.ToString

        ' ToString follows the current culture, so a comma separator becomes a dot; for example
        ' 1234,5 becomes "1234.5" followed by six spaces.
        sBetrag = sBetrag.Replace(",", ".")
        Return sBetrag.PadRight(12, " "c)

    End Function

    Public Shared Function queryKonten(ByVal fibuDS As FibuDataset, ByVal bMitKontenOhneUmsatz As Boolean, bUStNetto As Boolean, minSachkonto As Integer, maxSachkonto As Integer, Optional bEUERechnung As Boolean = False) As List(Of KontenZeile)

        Try

            ' Filters by the numeric account range and, unless bMitKontenOhneUmsatz is set, drops
            ' accounts whose opening balance, inflow and outflow are all zero. CInt fails on
            ' non-numeric account text, and the catch below then returns Nothing.
            Dim SachkontenNachBuchungKontakte = (From s In fibuDS.KontoTab.ToList
                            Where CInt(s.sSachkonto) >= minSachkonto And
                            CInt(s.sSachkonto) <= maxSachkonto And
                            (s.dAbgang <> 0 Or s.dZugang <> 0 Or s.dAnfang <> 0 Or bMitKontenOhneUmsatz)
                            Order By s.sSachkonto
                            Let konto = Format(CInt(s.sSachkonto), "0000")
                            Let bezeichnung = s.sBezeichnung
                            Let sortfield = konto.Substring(0, 4)
                            Select konto, bezeichnung, anfang = s.dAnfang, zugang = s.dZugang, abgang = s.dAbgang, saldo = s.dSaldo, sortfield, s.sMwSt, iAuszugnummer = s.iAuszugsnummer, s.bMitBlatt, s.iArt).ToList

            ' In gross mode the stored table values are used unchanged.
            If bUStNetto = False Then

                Return (From s In SachkontenNachBuchungKontakte.ToList
                        Select New KontenZeile(s.konto, s.bezeichnung, s.anfang, s.zugang, s.abgang, s.sortfield, s.sMwSt, s.iAuszugnummer, s.bMitBlatt, s.iArt)).ToList


            Else


                ' Each journal entry appears twice, once under Sako and once under Fiko, so both
                ' accounts of a booking receive its amounts.
                Dim summenEinAus = (From j In fibuDS.JournalTab.ToList
                                    Select buchkonto = j.Sako, j.EinnahmeBrutto, j.Ausgabebrutto, j.MwStBetrag).ToList _
                          .Concat(From j In fibuDS.JournalTab.ToList
                                  Select buchkonto = j.Fiko, j.EinnahmeBrutto, j.Ausgabebrutto, j.MwStBetrag).ToList

                ' Net sums are built by subtracting the VAT amount from income on accounts
                ' "8000"–"8999" and from expenses on "4000"–"4999", compared as four-digit text.
                ' For example, an entry on 8400 with EinnahmeBrutto 119 and MwStBetrag 19 adds 100
                ' to ein.
                Dim joined = From s In SachkontenNachBuchungKontakte
                             Group Join j In summenEinAus.ToList On s.sortfield Equals j.buchkonto
                             Into ein = Sum(j.EinnahmeBrutto - If(j.buchkonto >= "8000" And j.buchkonto < "9000", j.MwStBetrag, Decimal.Zero)),
                                  aus = Sum(j.Ausgabebrutto - If(j.buchkonto >= "4000" And j.buchkonto < "5000", j.MwStBetrag, Decimal.Zero))
                             Where bMitKontenOhneUmsatz Or (ein <> 0 Or aus <> 0 Or s.anfang <> 0)
                             Let zugang = If(s.sortfield > "2000", ein, s.zugang)
                             Let abgang = If(s.sortfield > "2000", aus, s.abgang)
                             Select New KontenZeile(s.konto, s.bezeichnung, s.anfang, ein, aus, s.sortfield, s.sMwSt, 0, False, s.iArt)


                ' The EÜR variant keeps gross sums and a separate VAT total, and applies no
                ' further turnover filter beyond the first query.
                If bEUERechnung Then

                    Dim joined3 = From s In SachkontenNachBuchungKontakte
                                  Group Join j In summenEinAus.ToList On s.sortfield Equals j.buchkonto
                                  Into ein = Sum(j.EinnahmeBrutto), aus = Sum(j.Ausgabebrutto), MwSt = Sum(j.MwStBetrag)
                                  Select New KontenZeile(s.konto, s.bezeichnung, s.anfang, ein, aus, s.sortfield, s.sMwSt, MwSt)


                    Return (From t In joined3
                            Order By t.sSortier
                            ).ToList
                Else

                    Return (From t In joined
                            Order By t.sSortier
                            ).ToList

                End If
            End If

        Catch ex As Exception

            ' Callers must handle a Nothing result.
            MsgBox("Kontentabelle: " & vbCrLf & vbCrLf & ex.ToString)

            Return Nothing

        End Try

    End Function

    ''' <summary>
    ''' Two-digit years below 50 map to 20xx and the rest to 19xx; for example "24" becomes 2024 and
    ''' "87" becomes 1987. The method returns True and sets sk only when exactly one account row
    ''' matches.
    ''' </summary>
    Public Shared Function GetSachkonto_intern(ByVal sNr As Integer, ByRef sk As KontenZeile, ByVal sJahr As String) As Boolean
        'Endung aktuelles Jahr anpassen
        Dim iJahr As Integer = Val(sJahr)
        If iJahr < 100 Then

            If iJahr < 50 Then
                iJahr = iJahr + 2000
            Else
                iJahr = iJahr + 1900
            End If
        End If
        sJahr = iJahr.ToString

        Dim kd As New KontenDaten(RARuntime.Instance.RAPlatz.sPoolPath)

        Dim fibuDS As New FibuDataset

        kd.kontenFillBinary(fibuDS, sJahr)

        Try
            Dim viewKonten As DataView = fibuDS.KontoTab.DefaultView

            ' The filter compares against the zero-padded four-digit number, so stored account
            ' numbers must use that same format to be found.
            viewKonten.RowFilter = "sSachkonto='" & sNr.ToString("0000") & "'"

            If viewKonten.Count = 1 Then

                With CType(viewKonten.Item(0).Row, FibuDataset.KontoTabRow)
                    ' The sort field is left empty, the statement number is 0 and the sheet flag
                    ' is False.
                    sk = New KontenZeile(.sSachkonto,
                        .sBezeichnung,
                        .dAnfang,
                        .dZugang,
                        .dAbgang,
                        "",
                        .sMwSt, 0, False, .iArt)

                End With

                Return True

            Else

                Return False

            End If


        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try



    End Function


End Class
