' Builds the display data for an income-surplus calculation as ten separate AnzeigeDataset parts,
' taken from the journal and account data for the year of the filter's start date. getEÜRechnung
' drives the whole run. It loads the journal into fibuds once per year, optionally adds further
' pool journals and reconciles balances, fetches the account list and then calls erstelle_teil1 to
' erstelle_teil10 in a fixed order. Parts 1 to 4 are chained, so each runs only when the one
' before returned True and no cancel was requested. Parts 5 to 10 depend on filter options; when
' an option is off, that part gets a single "Nicht ausgewertet" row. Every part writes its rows
' through the addiereZeileTeil overloads, which turn decimals into text with toStringN2 and fill
' unused columns with empty strings. SetFilter must be assigned before getEÜRechnung is called.
#Region " Imports "

Imports talrevik.common
Imports System.Windows.Forms

Imports talrevik.nativefibu
Imports talrevik.basedataset
Imports talrevik.fibu
Imports talrevik.business.fib.Rechnungen
Imports galvolin.fib.Fibu
Imports galvolin.common


#End Region

Partial Public Class clsEÜRechnung

#Region " Member "
    ''' <summary>
    ''' Helper that reads the Sozien data into the journal view. Setting the cancel property also
    ''' raises the cancel flag on this helper.
    ''' </summary>
    Private WithEvents clsFunk As New clsFunktionen

    ''' <summary>
    ''' Shared journal dataset. It is handed to JournalDaten before loading, replaced by the loaded
    ''' copy, and then read for the account list, the Sozien view and every part.
    ''' </summary>
    Private fibuds As New FibuDataset

    ' Objekte
    Dim Teil1 As New AnzeigeDataset ' Betriebseinnahmen
    ''' <summary>
    ''' Each part is its own dataset, returned by its holeTeil property. addiereZeileTeil appends
    ''' rows to that part's EUERechnungTab table.
    ''' </summary>
    Dim Teil2 As New AnzeigeDataset  'Umsatzsteuer
    Dim Teil3 As New AnzeigeDataset 'Geleistete Vorauszahlungen
    Dim Teil4 As New AnzeigeDataset ' Arbeitnehmeranteil Sozialversicherung
    Dim Teil5 As New AnzeigeDataset ' UVA
    Dim teil6 As New AnzeigeDataset ' Fibu
    Dim teil7 As New AnzeigeDataset ' Vermögensstatus
    Dim teil8 As New AnzeigeDataset ' Sozien
    Dim teil9 As New AnzeigeDataset ' Nicht abgestimmte Konten
    Dim teil10 As New AnzeigeDataset ' Finanzkontostände


    ''' <summary>
    ''' Both helpers are bound to the current pool path in New. getEÜRechnung replaces cJour with a
    ''' fresh instance whenever the evaluated year changes.
    ''' </summary>
    Private cFibu As KontenDaten
    Private cJour As JournalDaten

    ''' <summary>
    ''' Exposed read-only through bTeil1_Spalte2Sichtbar.
    ''' </summary>
    Private m_bTeil_I_Spalte2sichtbar As Boolean
    ''' <summary>
    ''' Must be assigned through SetFilter before getEÜRechnung runs. That method dereferences it at
    ''' once for dtDatum and Optionen, so a missing filter raises a NullReferenceException.
    ''' </summary>
    Private m_filter As Fibu.clsFilter
    ''' <summary>
    ''' Year of the journal last loaded into fibuds. It starts as Nothing, which compares unequal to
    ''' any year string, so the first call always loads.
    ''' </summary>
    Private m_smerkjahr As String

    ''' <summary>
    ''' getEÜRechnung raises only zeigeStatustext, once before reading data and once before each
    ''' part.
    ''' </summary>
    Public Event starteProgress As starteProgressEventHandler
    Public Event ZeigeProgress As ZeigeProgressEventHandler
    Public Event beendeProgress As beendeProgressEventHandler
    Public Event zeigeStatustext As zeigeStatustextEventHandler
    ' Kennziffern vom Formular einstellen (Felder mit schattierten Right corners)

    ' Kennziffer für die 2. Seite (Dual 1 Steuerpflichtige) der E/Ü-Rechnung

    Private m_bAbbruch As Boolean

#End Region
#Region " Properties "
    ''' <summary>
    ''' getEÜRechnung checks m_bAbbruch after every completed part and returns False once it is set.
    ''' getEÜRechnung never resets it, so later calls on the same instance also end with False.
    ''' </summary>
    Public WriteOnly Property bAbbruch() As Boolean
        Set(ByVal Value As Boolean)
            m_bAbbruch = Value
            clsFunk.bAbbruch = True
        End Set
    End Property
    ''' <summary>
    ''' Stores the reference without copying it. Its date range von/bis and its Optionen flags
    ''' decide which parts are built and over which period.
    ''' </summary>
    Public WriteOnly Property SetFilter() As Fibu.clsFilter
        Set(ByVal Value As Fibu.clsFilter)
            m_filter = Value
        End Set
    End Property

    Public ReadOnly Property bTeil1_Spalte2Sichtbar() As Boolean
        Get
            bTeil1_Spalte2Sichtbar = m_bTeil_I_Spalte2sichtbar
        End Get
    End Property
    ''' <summary>
    ''' Each holeTeil property returns the live dataset instance, so a caller holding it sees rows
    ''' added by later runs.
    ''' </summary>
    Public ReadOnly Property holeTeil1() As AnzeigeDataset
        Get
            Return Teil1
        End Get
    End Property

    Public ReadOnly Property holeTeil2() As AnzeigeDataset
        Get
            Return Teil2
        End Get
    End Property

    Public ReadOnly Property holeTeil3() As AnzeigeDataset
        Get
            Return Teil3
        End Get
    End Property

    Public ReadOnly Property holeTeil4() As AnzeigeDataset
        Get
            Return Teil4
        End Get
    End Property
    Public ReadOnly Property holeTeil5() As AnzeigeDataset
        Get
            Return Teil5
        End Get
    End Property
    Public ReadOnly Property holeTeil6() As AnzeigeDataset
        Get
            Return teil6
        End Get
    End Property
    Public ReadOnly Property holeTeil7() As AnzeigeDataset
        Get
            Return teil7
        End Get
    End Property
    Public ReadOnly Property holeTeil8() As AnzeigeDataset
        Get
            Return teil8
        End Get
    End Property

    Public ReadOnly Property holeTeil9() As AnzeigeDataset
        Get
            Return teil9
        End Get
    End Property
    Public ReadOnly Property holeTeil10() As AnzeigeDataset
        Get
            Return teil10
        End Get
    End Property
    ''' <summary>
    ''' The Kennziffer properties are write-only. Each one only stores the value in its m_Kennziffer
    ''' field, so these values can be read only inside the class.
    ''' </summary>
    Public WriteOnly Property Kennziffer60() As Decimal
        Set(ByVal Value As Decimal)
            m_Kennziffer60 = Value
        End Set
    End Property
    Public WriteOnly Property Kennziffer46() As Decimal
        Set(ByVal Value As Decimal)
            m_Kennziffer46 = Value
        End Set
    End Property
    Public WriteOnly Property Kennziffer47() As Decimal
        Set(ByVal Value As Decimal)
            m_Kennziffer47 = Value
        End Set
    End Property
    Public WriteOnly Property Kennziffer52() As Decimal
        Set(ByVal Value As Decimal)
            m_Kennziffer52 = Value
        End Set
    End Property
    Public WriteOnly Property Kennziffer53() As Decimal
        Set(ByVal Value As Decimal)
            m_Kennziffer53 = Value
        End Set
    End Property
    Public WriteOnly Property Kennziffer73() As Decimal
        Set(ByVal Value As Decimal)
            m_Kennziffer73 = Value
        End Set
    End Property
    Public WriteOnly Property Kennziffer74() As Decimal
        Set(ByVal Value As Decimal)
            m_Kennziffer74 = Value
        End Set
    End Property
    Public WriteOnly Property Kennziffer84() As Decimal
        Set(ByVal Value As Decimal)
            m_Kennziffer84 = Value
        End Set
    End Property
    Public WriteOnly Property Kennziffer85() As Decimal
        Set(ByVal Value As Decimal)
            m_Kennziffer85 = Value
        End Set
    End Property
    ''' <summary>
    ''' Write-only like the Kennziffer setters; stores the value in m_Sondervorauszahlung.
    ''' </summary>
    Public WriteOnly Property Sondervorauszahlung() As Decimal
        Set(ByVal Value As Decimal)
            m_Sondervorauszahlung = Value
        End Set
    End Property

    Public WriteOnly Property Kennziffer78() As Decimal
        Set(ByVal Value As Decimal)
            m_Kennziffer78 = Value
        End Set
    End Property
    Public WriteOnly Property Kennziffer79() As Decimal
        Set(ByVal Value As Decimal)
            m_Kennziffer79 = Value
        End Set
    End Property

#End Region
#Region " Methods "
    ''' <summary>
    ''' Creates the table on first use. Hashtable.Add throws ArgumentException for a key that is
    ''' already present, so each key can be set only once per instance.
    ''' </summary>
    Public Sub SetKennziffer(ByVal key As String, ByVal value As Decimal())
        If m_htKennziffer Is Nothing Then Me.m_htKennziffer = New Hashtable
        Me.m_htKennziffer.Add(key, value)
    End Sub
    ''' <summary>
    ''' Returns False when a journal load fails or a cancel is seen after a part. When one of parts
    ''' 1 to 4 returns False, the later parts are skipped, yet the result is still True unless
    ''' cancelled. lsKonto and lskonto1 are used only by part 1, and poolliste only when the pool
    ''' flag is set.
    ''' </summary>
    Public Function getEÜRechnung(ByVal lsKonto As String, ByVal lskonto1 As String, ByVal poolliste As System.Collections.Generic.List(Of String)) As Boolean
        Dim fil As Fibu.clsFilter
        Dim sJahr As String
        Dim dView As DataView
        Dim konten As List(Of KontenZeile) 'Liste der Sachkonten, deren Inhalt in die Auswertung ‚Ermittlung der Einnahmen-/Überschußrechnung‘ einfließen
        Dim wert1, wert2 As Decimal
        fil = m_filter

        ' Only the start date's year is used. A range from 2023-12-01 to 2024-01-31 therefore
        ' reads the 2023 journal.
        sJahr = fil.dtDatum.von.Year.ToString

        ' Repeated calls within the same year reuse the fibuds already loaded, and skip both the
        ' fresh JournalDaten and the journal read.
        If m_smerkjahr <> sJahr Then
            RaiseEvent zeigeStatustext("Daten lesen")

            bIstEÜRechnung = True
            m_smerkjahr = sJahr

            ' The current dataset is passed in and read back after the fill. A False from
            ' journalFillBinary ends the run before any part is built; m_smerkjahr has already
            ' been set at that point.
            cJour = New JournalDaten(ramain.RARuntime.Instance.RAPlatz.sPoolPath)
            cJour.afibuds = Me.fibuds
            If cJour.journalFillBinary(sJahr, True, True, True, clsFunktionen.eJournalGruppensummen.Keine, "") = False Then
                Return False
            End If
            Me.fibuds = cJour.afibuds

        End If
        ' When entry 111 of RADat contains "B", every pool in poolliste is loaded into the same
        ' cJour with False as the second argument, unlike the True used for the main load. This
        ' block runs on every call, not only when the year changed. A Nothing list raises an
        ' exception here.
        If InStr(ramain.RARuntime.Instance.RADat(111), "B") > 0 Then
            For x As Integer = 0 To poolliste.Count - 1
                If Not cJour.journalFillBinary(sJahr, False, True, True, clsFunktionen.eJournalGruppensummen.Keine, poolliste(x)) Then
                    Return False
                End If
            Next
        End If

        ' Reconciliation uses a new KontenDaten made with the parameterless constructor, not
        ' cFibu, and works on the shared fibuds.
        If fil.Optionen.bMitSaldenAbstimmen Then
            Call New KontenDaten().sachkontensaldenlisteabstimmen(sJahr, Me.fibuds)
        End If
        ' The default view of the journal table is what the Sozien reader works on.
        dView = fibuds.JournalTab.DefaultView

        If fil.Optionen.bMitSozienAuswertung Then
            RaiseEvent zeigeStatustext("Sozien lesen")
            clsFunk.leseAktenangaben(dView, clsFunktionen.eAktenAngaben.Keine, Me.fibuds, False, False)
        End If
        ' Fetches the accounts numbered 1 to 9999 for the start year. This one list is passed to
        ' parts 2, 3, 4, 6, 7, 9 and 10.
        konten = cFibu.holesachkonten(Me.fibuds, Year(fil.dtDatum.von).ToString, True, True, 1, 9999, True, False)


        ' Both values start at zero and are passed to part 1 in the order wert2, wert1. wert1 then
        ' goes on to part 2 and wert2 to part 3.
        wert1 = 0
        wert2 = 0
        RaiseEvent zeigeStatustext("Erstelle Teil 1")
        If erstelle_teil1(lsKonto, lskonto1, fil.dtDatum.von, fil.dtDatum.bis, wert2, wert1) Then
            If Me.m_bAbbruch Then Return False
            RaiseEvent zeigeStatustext("Erstelle Teil 2")
            If Me.erstelle_teil2(konten, fil.dtDatum.von, fil.dtDatum.bis, wert1) Then
                If Me.m_bAbbruch Then Return False

                RaiseEvent zeigeStatustext("Erstelle Teil 3")
                If Me.erstelle_teil3(konten, fil.dtDatum.von, fil.dtDatum.bis, wert2) Then
                    If Me.m_bAbbruch Then Return False
                    RaiseEvent zeigeStatustext("Erstelle Teil 4")
                    If erstelle_teil4(konten, fil.dtDatum.von, fil.dtDatum.bis) Then
                        If Me.m_bAbbruch Then Return False
                        ' The UVA part is not part of the success chain, so its result is not
                        ' checked. wert3 and wert4 are local, start at zero and are not used after
                        ' the call.
                        If fil.Optionen.bMitUVAAngaben = True Then
                            Dim wert3, wert4 As Decimal
                            RaiseEvent zeigeStatustext("Erstelle Teil 5")
                            wert3 = 0 : wert4 = 0
                            erstelle_Teil5(fil.dtDatum.von, fil.dtDatum.bis, Me.fibuds, wert3, wert4)
                        Else
                            ' A disabled option still leaves one text row, so the display of that
                            ' part is never empty.
                            addiereZeileTeil(Teil5, "Nicht ausgewertet")
                        End If

                        ' Parts 6 to 10 are independent of each other. Each is guarded by its own
                        ' option and by a cancel check before it starts.
                        If fil.Optionen.bMitFikoBewegung Then ' Mit Fibuaufzeichnungen selektieren
                            If Me.m_bAbbruch Then Return False
                            RaiseEvent zeigeStatustext("Erstelle Teil 6")
                            erstelle_teil6(konten, fil.dtDatum.von, fil.dtDatum.bis)
                        Else
                            addiereZeileTeil(teil6, "Nicht ausgewertet")

                        End If
                        If fil.Optionen.bMitVermögensstatus Then
                            If Me.m_bAbbruch Then Return False
                            RaiseEvent zeigeStatustext("Erstelle Teil 7")
                            Me.erstelle_teil7(konten, fil.dtDatum.von, fil.dtDatum.bis)
                        Else
                            addiereZeileTeil(teil7, "Nicht ausgewertet")
                        End If
                        If fil.Optionen.bMitSozienAuswertung Then
                            If Me.m_bAbbruch Then Return False
                            RaiseEvent zeigeStatustext("Erstelle Teil 8")
                            'Sozien 
                            Me.erstelle_teil8(fil.dtDatum.von, fil.dtDatum.bis)
                        Else
                            addiereZeileTeil(teil8, "Nicht ausgewertet")
                        End If
                        If fil.Optionen.bMitSaldenliste Then
                            If Me.m_bAbbruch Then Return False
                            RaiseEvent zeigeStatustext("Erstelle Teil 9")
                            'Saldenliste
                            Call erstelle_teil9(konten, fil.dtDatum.bis)
                        Else
                            addiereZeileTeil(teil9, "Nicht ausgewertet")
                        End If

                        If fil.Optionen.bMitFinanzkontostände Then
                            If Me.m_bAbbruch Then Return False
                            RaiseEvent zeigeStatustext("Erstelle Teil 10")
                            'Finanzkonten lesen
                            If fil.dtDatum.bis.ToString.EndsWith(Year(Now).ToString) Then
                                erstelle_teil10(konten, Today)
                            Else
                                erstelle_teil10(konten, fil.dtDatum.bis)
                            End If
                        Else
                            addiereZeileTeil(teil10, "Nicht ausgewertet")
                        End If

                    End If
                End If
            End If

        End If
        ' Clears only the local copy; m_filter still holds the filter for the next call.
        fil = Nothing
        If Me.m_bAbbruch Then
            getEÜRechnung = False
        Else
            getEÜRechnung = True
        End If


    End Function
    ''' <summary>
    ''' Reads fixed-width records of 25 characters each from the "steuer\eigenver" file under the
    ''' pool path and appends one Eigenverbrauch to ev per record. Returns the number added, or 0
    ''' when RAFileExist reports 0 for the file. A 50-character file gives two records, x = 0 and 1.
    ''' </summary>
    Private Function GetEigenverbrauch(ByVal ev As System.Collections.Generic.List(Of Eigenverbrauch)) As Integer
        Dim strFile As String
        Dim nanzEV As Integer
        nanzEV = 0
        If ramain.RARuntime.Instance.RAFileExist(String.Format("{0}\steuer\eigenver", ramain.RARuntime.Instance.RAPlatz.sPoolPath)) = 0 Then
            Return 0
        End If
        strFile = Microsoft.VisualBasic.FileIO.FileSystem.ReadAllText(String.Format("{0}\steuer\eigenver", ramain.RARuntime.Instance.RAPlatz.sPoolPath))
        For x As Integer = 0 To (strFile.Length / 25) - 1
            Dim temp As String = strFile.Substring(x * 25, 25)
            ' Characters 1 to 4 hold the number. Records where Val yields 0 or less, including
            ' blank or non-numeric text, are skipped and not counted.
            If Val(temp.Substring(0, 4)) > 0 Then
                ' The two amounts come from characters 10 to 14 and 17 to 21 (Mid is 1-based),
                ' each read with Val.
                Dim e As New Eigenverbrauch(CInt(Val(temp.Substring(0, 4))), CDec(Val(Mid(temp, 10, 5))), CDec(Val(Mid(temp, 17, 5))))
                ev.Add(e)
                nanzEV = nanzEV + 1
            End If
        Next x
        Return nanzEV
    End Function
    ''' <summary>
    ''' Both helpers point at the pool path of the current workstation. cJour may later be replaced
    ''' by getEÜRechnung.
    ''' </summary>
    Public Sub New()
        Me.cFibu = New KontenDaten(ramain.RARuntime.Instance.RAPlatz.sPoolPath)
        Me.cJour = New JournalDaten(ramain.RARuntime.Instance.RAPlatz.sPoolPath)
    End Sub
    ''' <summary>
    ''' The overloads differ only in which of the six columns take a number, formatted with
    ''' toStringN2, and which take text as given. Columns not passed are set to String.Empty. This
    ''' one writes numbers to columns 1 to 5.
    ''' </summary>
    Private Sub addiereZeileTeil(ByRef teil As AnzeigeDataset, ByVal spalte0 As String, ByVal spalte1 As Decimal, ByVal spalte2 As Decimal, ByVal Spalte3 As Decimal, ByVal Spalte4 As Decimal, ByVal Spalte5 As Decimal)
        Dim row As AnzeigeDataset.EUERechnungTabRow = teil.EUERechnungTab.NewEUERechnungTabRow
        row.Spalte0 = spalte0
        row.Spalte1 = modFunktionen.toStringN2(spalte1)
        row.Spalte2 = modFunktionen.toStringN2(spalte2)
        row.Spalte3 = modFunktionen.toStringN2(Spalte3)
        row.Spalte4 = modFunktionen.toStringN2(Spalte4)
        row.Spalte5 = modFunktionen.toStringN2(Spalte5)
        teil.EUERechnungTab.AddEUERechnungTabRow(row)
    End Sub
    Private Sub addiereZeileTeil(ByRef teil As AnzeigeDataset, ByVal spalte0 As String, ByVal spalte1 As String, ByVal Spalte2 As Decimal, ByVal Spalte3 As Decimal, ByVal Spalte4 As Decimal, ByVal Spalte5 As String)
        Dim row As AnzeigeDataset.EUERechnungTabRow = teil.EUERechnungTab.NewEUERechnungTabRow
        row.Spalte0 = spalte0
        row.Spalte1 = spalte1
        row.Spalte2 = modFunktionen.toStringN2(Spalte2)
        row.Spalte3 = modFunktionen.toStringN2(Spalte3)
        row.Spalte4 = modFunktionen.toStringN2(Spalte4)
        row.Spalte5 = String.Empty
        teil.EUERechnungTab.AddEUERechnungTabRow(row)
    End Sub
    ''' <summary>
    ''' Text goes to columns 0 and 1, numbers to columns 3 and 4. Columns 2 and 5 stay empty, so the
    ''' parameter names and not their position mark the target column.
    ''' </summary>
    Private Sub addiereZeileTeil(ByRef teil As AnzeigeDataset, ByVal spalte0 As String, ByVal spalte1 As String, ByVal Spalte3 As Decimal, ByVal Spalte4 As Decimal)
        Dim row As AnzeigeDataset.EUERechnungTabRow = teil.EUERechnungTab.NewEUERechnungTabRow
        row.Spalte0 = spalte0
        row.Spalte1 = spalte1
        row.Spalte2 = String.Empty
        row.Spalte3 = modFunktionen.toStringN2(Spalte3)
        row.Spalte4 = modFunktionen.toStringN2(Spalte4)
        row.Spalte5 = String.Empty
        teil.EUERechnungTab.AddEUERechnungTabRow(row)
    End Sub
    ''' <summary>
    ''' Numbers go to columns 2 and 4, text to columns 3 and 5.
    ''' </summary>
    Private Sub addiereZeileTeil(ByRef teil As AnzeigeDataset, ByVal spalte0 As String, ByVal spalte1 As String, ByVal spalte2 As Decimal, ByVal Spalte3 As String, ByVal Spalte4 As Decimal, ByVal Spalte5 As String)
        Dim row As AnzeigeDataset.EUERechnungTabRow = teil.EUERechnungTab.NewEUERechnungTabRow
        row.Spalte0 = spalte0
        row.Spalte1 = spalte1
        row.Spalte2 = modFunktionen.toStringN2(spalte2)
        row.Spalte3 = Spalte3
        row.Spalte4 = modFunktionen.toStringN2(Spalte4)
        row.Spalte5 = Spalte5
        teil.EUERechnungTab.AddEUERechnungTabRow(row)
    End Sub
    ''' <summary>
    ''' Only column 2 is numeric; all other columns take text unchanged.
    ''' </summary>
    Private Sub addiereZeileTeil(ByRef teil As AnzeigeDataset, ByVal spalte0 As String, ByVal spalte1 As String, ByVal spalte2 As Decimal, ByVal Spalte3 As String, ByVal Spalte4 As String, ByVal Spalte5 As String)
        Dim row As AnzeigeDataset.EUERechnungTabRow = teil.EUERechnungTab.NewEUERechnungTabRow
        row.Spalte0 = spalte0
        row.Spalte1 = spalte1
        row.Spalte2 = modFunktionen.toStringN2(spalte2)
        row.Spalte3 = Spalte3
        row.Spalte4 = Spalte4
        row.Spalte5 = Spalte5
        teil.EUERechnungTab.AddEUERechnungTabRow(row)
    End Sub
    ''' <summary>
    ''' Only column 4 is numeric.
    ''' </summary>
    Private Sub addiereZeileTeil(ByRef teil As AnzeigeDataset, ByVal spalte0 As String, ByVal spalte1 As String, ByVal spalte2 As String, ByVal Spalte3 As String, ByVal Spalte4 As Decimal, ByVal Spalte5 As String)
        Dim row As AnzeigeDataset.EUERechnungTabRow = teil.EUERechnungTab.NewEUERechnungTabRow
        row.Spalte0 = spalte0
        row.Spalte1 = spalte1
        row.Spalte2 = spalte2
        row.Spalte3 = Spalte3
        row.Spalte4 = modFunktionen.toStringN2(Spalte4)
        row.Spalte5 = Spalte5
        teil.EUERechnungTab.AddEUERechnungTabRow(row)
    End Sub
    ''' <summary>
    ''' Text label in columns 0 and 1 followed by four formatted amounts in columns 2 to 5.
    ''' </summary>
    Private Sub addiereZeileTeil(ByRef teil As AnzeigeDataset, ByVal spalte0 As String, ByVal spalte1 As String, ByVal spalte2 As Decimal, ByVal Spalte3 As Decimal, ByVal Spalte4 As Decimal, ByVal Spalte5 As Decimal)
        Dim row As AnzeigeDataset.EUERechnungTabRow = teil.EUERechnungTab.NewEUERechnungTabRow
        row.Spalte0 = spalte0
        row.Spalte1 = spalte1
        row.Spalte2 = modFunktionen.toStringN2(spalte2)
        row.Spalte3 = modFunktionen.toStringN2(Spalte3)
        row.Spalte4 = modFunktionen.toStringN2(Spalte4)
        row.Spalte5 = modFunktionen.toStringN2(Spalte5)
        teil.EUERechnungTab.AddEUERechnungTabRow(row)
    End Sub
    ''' <summary>
    ''' Same as the five-amount version but with four amounts; column 5 stays empty.
    ''' </summary>
    Private Sub addiereZeileTeil(ByRef teil As AnzeigeDataset, ByVal spalte0 As String, ByVal spalte1 As Decimal, ByVal spalte2 As Decimal, ByVal Spalte3 As Decimal, ByVal Spalte4 As Decimal)
        Dim row As AnzeigeDataset.EUERechnungTabRow = teil.EUERechnungTab.NewEUERechnungTabRow
        row.Spalte0 = spalte0
        row.Spalte1 = modFunktionen.toStringN2(spalte1)
        row.Spalte2 = modFunktionen.toStringN2(spalte2)
        row.Spalte3 = modFunktionen.toStringN2(Spalte3)
        row.Spalte4 = modFunktionen.toStringN2(Spalte4)
        row.Spalte5 = String.Empty
        teil.EUERechnungTab.AddEUERechnungTabRow(row)
    End Sub

    ''' <summary>
    ''' Three amounts in columns 1 to 3. It takes the dataset ByVal, which makes no difference here
    ''' because only the referenced table is changed.
    ''' </summary>
    Private Sub addiereZeileTeil(ByVal teil As AnzeigeDataset, ByVal spalte0 As String, ByVal spalte1 As Decimal, ByVal spalte2 As Decimal, ByVal Spalte3 As Decimal)
        Dim row As AnzeigeDataset.EUERechnungTabRow = teil.EUERechnungTab.NewEUERechnungTabRow
        row.Spalte0 = spalte0
        row.Spalte1 = modFunktionen.toStringN2(spalte1)
        row.Spalte2 = modFunktionen.toStringN2(spalte2)
        row.Spalte3 = modFunktionen.toStringN2(Spalte3)
        row.Spalte4 = String.Empty
        row.Spalte5 = String.Empty
        teil.EUERechnungTab.AddEUERechnungTabRow(row)
    End Sub
    ''' <summary>
    ''' Label-only row. getEÜRechnung uses it for the "Nicht ausgewertet" placeholder of disabled
    ''' parts.
    ''' </summary>
    Private Sub addiereZeileTeil(ByRef Teil As AnzeigeDataset, ByVal Spalte0 As String)
        Dim row As AnzeigeDataset.EUERechnungTabRow = Teil.EUERechnungTab.NewEUERechnungTabRow
        row.Spalte0 = Spalte0
        row.Spalte1 = String.Empty
        row.Spalte2 = String.Empty
        row.Spalte3 = String.Empty
        row.Spalte4 = String.Empty
        row.Spalte5 = String.Empty
        Teil.EUERechnungTab.AddEUERechnungTabRow(row)
    End Sub
    ''' <summary>
    ''' Fully blank row, usable as a spacer between blocks.
    ''' </summary>
    Private Sub addiereZeileTeil(ByRef Teil As AnzeigeDataset)
        Dim row As AnzeigeDataset.EUERechnungTabRow = Teil.EUERechnungTab.NewEUERechnungTabRow
        row.Spalte0 = String.Empty
        row.Spalte1 = String.Empty
        row.Spalte2 = String.Empty
        row.Spalte3 = String.Empty
        row.Spalte4 = String.Empty
        row.Spalte5 = String.Empty
        Teil.EUERechnungTab.AddEUERechnungTabRow(row)
    End Sub
    ''' <summary>
    ''' The integer is written with plain ToString, without toStringN2 formatting. An Integer
    ''' argument picks this overload rather than the Decimal one.
    ''' </summary>
    Private Sub addiereZeileTeil(ByRef Teil As AnzeigeDataset, ByVal spalte0 As String, ByVal spalte1 As Integer)
        Dim row As AnzeigeDataset.EUERechnungTabRow = Teil.EUERechnungTab.NewEUERechnungTabRow
        row.Spalte0 = spalte0
        row.Spalte1 = spalte1.ToString
        row.Spalte2 = String.Empty
        row.Spalte3 = String.Empty
        row.Spalte4 = String.Empty
        row.Spalte5 = String.Empty
        Teil.EUERechnungTab.AddEUERechnungTabRow(row)
    End Sub
    ''' <summary>
    ''' Label plus one formatted amount in column 1.
    ''' </summary>
    Private Sub addiereZeileTeil(ByRef Teil As AnzeigeDataset, ByVal spalte0 As String, ByVal spalte1 As Decimal)
        Dim row As AnzeigeDataset.EUERechnungTabRow = Teil.EUERechnungTab.NewEUERechnungTabRow
        row.Spalte0 = spalte0
        row.Spalte1 = modFunktionen.toStringN2(spalte1)
        row.Spalte2 = String.Empty
        row.Spalte3 = String.Empty
        row.Spalte4 = String.Empty
        row.Spalte5 = String.Empty
        Teil.EUERechnungTab.AddEUERechnungTabRow(row)

    End Sub
    ''' <summary>
    ''' Label, one amount in column 1 and free text in column 2.
    ''' </summary>
    Private Sub addiereZeileTeil(ByRef Teil As AnzeigeDataset, ByVal spalte0 As String, ByVal spalte1 As Decimal, ByVal Spalte2 As String)
        Dim row As AnzeigeDataset.EUERechnungTabRow = Teil.EUERechnungTab.NewEUERechnungTabRow
        row.Spalte0 = spalte0
        row.Spalte1 = modFunktionen.toStringN2(spalte1)
        row.Spalte2 = Spalte2
        row.Spalte3 = String.Empty
        row.Spalte4 = String.Empty
        row.Spalte5 = String.Empty
        Teil.EUERechnungTab.AddEUERechnungTabRow(row)
    End Sub
    ''' <summary>
    ''' Amount in column 4 only; columns 2, 3 and 5 stay empty.
    ''' </summary>
    Private Sub addiereZeileTeil(ByRef Teil As AnzeigeDataset, ByVal spalte0 As String, ByVal spalte1 As String, ByVal Spalte4 As Decimal)
        Dim row As AnzeigeDataset.EUERechnungTabRow = Teil.EUERechnungTab.NewEUERechnungTabRow
        row.Spalte0 = spalte0
        row.Spalte1 = spalte1
        row.Spalte2 = String.Empty
        row.Spalte3 = String.Empty
        row.Spalte4 = modFunktionen.toStringN2(Spalte4)
        row.Spalte5 = String.Empty
        Teil.EUERechnungTab.AddEUERechnungTabRow(row)
    End Sub
    ''' <summary>
    ''' Amounts in columns 2 and 4, text in column 5, and column 3 left empty.
    ''' </summary>
    Private Sub addiereZeileTeil(ByRef Teil As AnzeigeDataset, ByVal spalte0 As String, ByVal spalte1 As String, ByVal spalte2 As Decimal, ByVal Spalte4 As Decimal, ByVal spalte5 As String)
        Dim row As AnzeigeDataset.EUERechnungTabRow = Teil.EUERechnungTab.NewEUERechnungTabRow
        row.Spalte0 = spalte0
        row.Spalte1 = spalte1
        row.Spalte2 = modFunktionen.toStringN2(spalte2)
        row.Spalte3 = String.Empty
        row.Spalte4 = modFunktionen.toStringN2(Spalte4)
        row.Spalte5 = spalte5
        Teil.EUERechnungTab.AddEUERechnungTabRow(row)
    End Sub
#End Region
End Class
