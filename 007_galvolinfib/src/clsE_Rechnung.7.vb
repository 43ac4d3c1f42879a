' Builds two account tables of the report, teil9 and teil10, from the ledger journal up to a
' cut-off date, and passes progress events from clsFunk on to this class's own listeners. Each
' builder clears its table and takes the caller's account list, or reloads the accounts for the
' cut-off year when RADat(9) contains "b". It then sums journal inflows and outflows per account
' and writes one row for each account that has movement or an opening balance. Group rows ending
' in "G1" or "G" are written but left out of the closing totals row.
Imports System.Drawing
Imports galvolin.common
Imports galvolin.common.ramain
Imports galvolin.business.fib
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Serialization
Imports System.Text.RegularExpressions

Partial Public Class clsEÜRechnung
#Region "Variables"
#Region "private"

#End Region

#Region "standard variables"
#End Region

#End Region
    ''' <summary>
    ''' teil9 covers the reloaded accounts 1 to 9999. Accounts outside the 1000–1300 string range
    ''' use the grouped journal sums, while accounts inside it are summed directly in brutto.
    ''' </summary>
    Private Function erstelle_teil9(ByVal Kontenliste As List(Of KontenZeile), ByVal datumBis As Date) As Boolean

        ' Clearing first means a repeated call rebuilds the table instead of appending to it.
        teil9.Clear()

        ' The totals start at zero and only collect plain account rows.
        Dim AB_ges, Zg_ges, Ag_ges As Decimal
        Dim Kontenliste_RGV As List(Of KontenZeile) = Nothing

        If RARuntime.Instance.RADat(9).Contains("b") Then
            Kontenliste_RGV = cFibu.holesachkonten(fibuds, datumBis.Year.ToString, True, RARuntime.Instance.RADat(111).Contains("N"), 1, 9999, False, True)
        Else
            Kontenliste_RGV = Kontenliste
        End If

        ' Only entries with DatumVon on or before the cut-off count, so each sum runs from the
        ' start of the journal up to datumBis.
        Dim Query1 = From s In fibuds.JournalTab Where s.DatumVon <= datumBis Order By s.Sako

        Dim Query2 = From s In Query1
                     Group By konto = s.Sako
                         Into ZugangBrutto = Sum(s.EinnahmeBrutto), AbgangBrutto = Sum(s.Ausgabebrutto), ZugangNetto = Sum(s.Einnahmenetto), AbgangNetto = Sum(s.Ausgabenetto)

        ' The grouping is materialized once into a list, so each account lookup below searches in
        ' memory instead of regrouping the journal.
        Dim Query3 = (From s In Query2 Select New With {.konto = s.konto, .ZugangBrutto = s.ZugangBrutto, .AbgangBrutto = s.AbgangBrutto, .ZugangNetto = s.ZugangNetto, .AbgangNetto = s.AbgangNetto}).ToList

        For index = 0 To Kontenliste_RGV.Count - 1

            Dim kto = Kontenliste_RGV(index).sKontonummer
            Dim zugang As Decimal = 0
            Dim abgang As Decimal = 0

            ' Group rows skip the journal, so their zugang and abgang stay 0.
            If Not Right(Kontenliste_RGV(index).sSortier, 2) = ("G1") And Not Right(Kontenliste_RGV(index).sSortier, 1) = ("G") Then
                ' kto is a string, so these comparisons go character by character. "1200" falls
                ' inside the range, and so does "12000", because it sorts between "1000" and
                ' "1300"; both take the else branch.
                If (kto < ("1000")) Or (kto > ("1300")) Then
                    ' An account without journal entries finds nothing here and keeps zero
                    ' movement.
                    Dim starkAdress = Query3.FindAll(Function(a) a.konto = kto)

                    If starkAdress.Count > 0 Then

                        With starkAdress.Item(0)
                            ' RADat(111) containing "N" selects the net sums; otherwise the gross
                            ' sums are used.
                            If RARuntime.Instance.RADat(111).Contains("N") Then

                                zugang = .ZugangNetto
                                abgang = .AbgangNetto

                            Else

                                zugang = .ZugangBrutto
                                abgang = .AbgangBrutto

                            End If
                        End With

                    End If


                Else
                    ' Inside the range, the brutto columns are summed straight from the journal
                    ' whatever RADat(111) says.
                    Dim Query4 = From s In fibuds.JournalTab Where s.DatumVon <= datumBis And s.Sako = kto
                    zugang = Query4.Select(Function(p) p.EinnahmeBrutto).Sum

                    Dim Query5 = From s In fibuds.JournalTab Where s.DatumVon <= datumBis And s.Sako = kto
                    abgang = Query5.Select(Function(p) p.Ausgabebrutto).Sum

                End If

            End If

            ' A row is written when the account moved or has an opening balance, or when
            ' RADat(145) contains "C", which lets zero accounts through as well. Group rows are
            ' always written.
            If (Not zugang = 0) Or (Not abgang = (0)) Or (Not Kontenliste_RGV(index).dAnfang = 0) Or RARuntime.Instance.RADat(145).Contains("C") Or Right(Kontenliste_RGV(index).sSortier, 2) = ("G1") Or Right(Kontenliste_RGV(index).sSortier, 1) = ("G") Then

                ' Group rows take their figures from the account list itself rather than the
                ' journal and are kept out of the totals.
                If Right(Kontenliste_RGV(index).sSortier, 2) = ("G1") Then
                    addiereZeileTeil(teil9)
                ElseIf Right(Kontenliste_RGV(index).sSortier, 1) = ("G") Then
                    addiereZeileTeil(teil9, Kontenliste_RGV(index).sKontonummer, Kontenliste_RGV(index).sBezeichnung, Kontenliste_RGV(index).dAnfang, Kontenliste_RGV(index).dZugang, Kontenliste_RGV(index).dAbgang, Kontenliste_RGV(index).dAnfang + Kontenliste_RGV(index).dZugang - Kontenliste_RGV(index).dAbgang)
                Else
                    ' End balance is opening plus inflow minus outflow, for example 500 + 200 - 50
                    ' = 650.
                    addiereZeileTeil(teil9, Kontenliste_RGV(index).sKontonummer, Kontenliste_RGV(index).sBezeichnung, Kontenliste_RGV(index).dAnfang, zugang, abgang, Kontenliste_RGV(index).dAnfang + zugang - abgang)
                    Ag_ges = Ag_ges + abgang
                    AB_ges = AB_ges + Kontenliste_RGV(index).dAnfang
                    Zg_ges = Zg_ges + zugang
                End If

            End If
        Next


        ' The closing row reads "Summen (netto):" or "Summen (brutto):" and derives its end
        ' balance from the totals the same way.
        addiereZeileTeil(teil9, "", "Summen (" & If(RARuntime.Instance.RADat(111).Contains("N"), "ne", "bru") & "tto):", AB_ges, Zg_ges, Ag_ges, AB_ges + Zg_ges - Ag_ges)


    End Function

    ''' <summary>
    ''' Works like teil9 but for accounts 1000 to 1300. Only 1000–1099 and 1300 get journal sums, so
    ''' any other account appears only through a nonzero opening balance.
    ''' </summary>
    Private Function erstelle_teil10(ByVal Kontenliste As List(Of KontenZeile), ByVal datumBis As Date) As Boolean
        teil10.Clear()

        Dim Zg_ges, Ag_ges, AB_ges As Decimal

        Dim Kontenliste_RGV As List(Of KontenZeile) = Nothing

        If RARuntime.Instance.RADat(9).Contains("b") Then
            Kontenliste_RGV = cFibu.holesachkonten(fibuds, datumBis.Year.ToString, True, RARuntime.Instance.RADat(111).Contains("N"), 1000, 1300, False, True)
        Else
            Kontenliste_RGV = Kontenliste
        End If

        Dim Query1 = From s In fibuds.JournalTab Where s.DatumVon <= datumBis Order By s.Sako

        Dim Query2 = From s In Query1
                     Group By konto = s.Sako
                     Into ZugangBrutto = Sum(s.EinnahmeBrutto), AbgangBrutto = Sum(s.Ausgabebrutto), ZugangNetto = Sum(s.Einnahmenetto), AbgangNetto = Sum(s.Ausgabenetto)

        Dim Query3 = (From s In Query2 Select New With {.konto = s.konto, .ZugangBrutto = s.ZugangBrutto, .AbgangBrutto = s.AbgangBrutto, .ZugangNetto = s.ZugangNetto, .AbgangNetto = s.AbgangNetto}).ToList


        For index = 0 To Kontenliste_RGV.Count - 1

            Dim kto = Kontenliste_RGV(index).sKontonummer
            Dim zugang As Decimal = 0
            Dim abgang As Decimal = 0

            If Not Right(Kontenliste_RGV(index).sSortier, 2) = ("G1") And Not Right(Kontenliste_RGV(index).sSortier, 1) = ("G") Then

                ' This is also a string comparison, so "1050" qualifies, while "1100" to "1299" do
                ' not and keep zero movement.
                If ((kto >= "1000") And (kto <= "1099")) Or kto = "1300" Then

                    ' Always summed in brutto, even when RADat(111) makes the totals label say
                    ' netto.
                    Dim Query4 = From s In fibuds.JournalTab Where s.DatumVon <= datumBis And s.Sako = kto
                    zugang = Query4.Select(Function(p) p.EinnahmeBrutto).Sum

                    Dim Query5 = From s In fibuds.JournalTab Where s.DatumVon <= datumBis And s.Sako = kto
                    abgang = Query5.Select(Function(p) p.Ausgabebrutto).Sum

                End If

            End If

            ' Unlike teil9, there is no RADat(145) override here, so plain accounts with no
            ' movement and no opening balance are always dropped.
            If (Not zugang = 0) Or (Not abgang = 0) Or (Not Kontenliste_RGV(index).dAnfang = 0) Or Right(Kontenliste_RGV(index).sSortier, 2) = ("G1") Or Right(Kontenliste_RGV(index).sSortier, 1) = ("G") Then

                If Right(Kontenliste_RGV(index).sSortier, 2) = ("G1") Then
                    addiereZeileTeil(teil10)
                ElseIf Right(Kontenliste_RGV(index).sSortier, 1) = ("G") Then
                    addiereZeileTeil(teil10, Kontenliste_RGV(index).sKontonummer, Kontenliste_RGV(index).sBezeichnung, Kontenliste_RGV(index).dAnfang, Kontenliste_RGV(index).dZugang, Kontenliste_RGV(index).dAbgang, Kontenliste_RGV(index).dAnfang + Kontenliste_RGV(index).dZugang - Kontenliste_RGV(index).dAbgang)
                Else
                    addiereZeileTeil(teil10, Kontenliste_RGV(index).sKontonummer, Kontenliste_RGV(index).sBezeichnung, Kontenliste_RGV(index).dAnfang, zugang, abgang, Kontenliste_RGV(index).dAnfang + zugang - abgang)
                    AB_ges = AB_ges + Kontenliste_RGV(index).dAnfang
                    Zg_ges = Zg_ges + zugang
                    Ag_ges = Ag_ges + abgang
                End If

            End If
        Next

        addiereZeileTeil(teil10, "", "Summen (" & If(RARuntime.Instance.RADat(111).Contains("N"), "ne", "bru") & "tto):", AB_ges, Zg_ges, Ag_ges, AB_ges + Zg_ges - Ag_ges)

    End Function

    ''' <summary>
    ''' These handlers re-raise clsFunk's progress events unchanged, so code listening to this class
    ''' sees the progress of work done inside clsFunk.
    ''' </summary>
    Private Sub clsFunk_beendeProgress() Handles clsFunk.beendeProgress
        RaiseEvent beendeProgress()
    End Sub

    Private Sub clsFunk_starteProgress(ByVal progMin As Integer, ByVal progMax As Integer, ByVal progValue As Integer) Handles clsFunk.starteProgress
        RaiseEvent starteProgress(progMin, progMax, progValue)
    End Sub

    Private Sub clsFunk_ZeigeProgress(ByVal progValue As Integer) Handles clsFunk.ZeigeProgress
        RaiseEvent ZeigeProgress(progValue)
    End Sub
End Class
