' Holds one BWA report as a bindable list of IViewRow rows, all of the row class chosen by the
' view type, and computes their values from the parent's journal. The constructor builds the rows
' from a tab-separated schema file named in the parent filter, or from built-in layouts whose
' account numbers come from KontenFunktionen groups, and then calls Refresh. Refresh zeroes every
' Decimal column, books each journal line into matching account rows and calls Calculate on every
' row, while CalculateSum fills sum, formula and carry-over rows. Inserting or deleting rows
' renumbers them and rewrites Zn references in formulas.
#Region "IMPORTS"

Imports galvolin.fib.BWA
Imports System.ComponentModel
Imports System.Reflection
Imports System.IO
Imports System.Text

#End Region

Namespace BWA

    ''' <summary>
    ''' Implements ITypedList so data binding sees the browsable properties of the concrete row
    ''' class instead of the IViewRow interface; the cached descriptor collection is excluded from
    ''' serialization.
    ''' </summary>
    <Serializable()> Public NotInheritable Class clsView
        Inherits BindingList(Of IViewRow)
        Implements ITypedList

#Region "CONST"

        ''' <summary>
        ''' Display titles returned by Name; the four standard view types share BWA_NAME_STD.
        ''' </summary>
        Public Const BWA_NAME_STD = "Standard-BWA"
        Public Const BWA_NAME_EA = "Einnahmen-Ausgaben-BWA"
        Public Const BWA_NAME_LIQ = "Liquiditätsbeitrag"
#End Region

#Region "VARIABLES"

        ''' <summary>
        ''' Browsable property descriptors of the row class, filled once in the constructor and
        ''' handed out by GetItemProperties; being NonSerialized, it is not restored with the list.
        ''' </summary>
        <NonSerialized()>
        Private properties As PropertyDescriptorCollection
        ''' <summary>
        ''' View type fixed at construction; it selects the row class, the default layout and, for
        ''' vtLiquiditaet, the posting sign rules in Refresh.
        ''' </summary>
        Private _Type As eViewType = eViewType.vtKurzfrist
        ''' <summary>
        ''' Supplies the filter (schema file, period, month) and the journal rows that Refresh
        ''' reads.
        ''' </summary>
        Private _Parent As IData
        ''' <summary>
        ''' Name/value pairs (KeyValuePair of String and Decimal) from the previous view's last row,
        ''' read by carry-over rows; CalculateSum also appends this view's last-row values to the
        ''' same list, creating one if none was given.
        ''' </summary>
        Private _LastRowValues As ArrayList
        ''' <summary>
        ''' Set by the ListChanged handler before delEntries and adjustIndexes read it: the 1-based
        ''' number of a deleted row, or the 0-based list position of an inserted row.
        ''' </summary>
        Private newIndex As Integer = 0
#End Region

#Region "EVENTS"
        ''' <summary>
        ''' Raised by LoadSchemaRows and SaveSchemaRows only after the file was read or written
        ''' without an exception.
        ''' </summary>
        Public Event Loaded(sFileName As String)
        Public Event Saved(sFileName As String)
#End Region

#Region "DELEGATES"
        ''' <summary>
        ''' Allgemeine MessageBox
        ''' </summary>
        ''' <param name="sText">Ausgabetext</param>
        ''' <param name="eButton">Buttons</param>
        ''' <param name="eIcon">Icon</param>
        ''' <param name="res">Result</param>
        ''' <remarks></remarks>
        Public Delegate Sub MessageDelegate(ByVal sText As String, ByVal eButton As MessageBoxButtons, ByVal eIcon As MessageBoxIcon, ByRef res As DialogResult)

#End Region

#Region "CTOR"
        ''' <summary>
        ''' msg receives errors and the question about the default account assignment; its res
        ''' argument is ByRef so the handler can write the user's answer back.
        ''' </summary>
        Public Sub New(eType As eViewType, Parent As IData, arrPreviousViewLastRowValues As ArrayList, ByRef msg As MessageDelegate)
            MyBase.New()

            _Type = eType
            _LastRowValues = arrPreviousViewLastRowValues
            _Parent = Parent

            Try

                ' Throws NotSupportedException for an unknown type, which the Catch below reports
                ' through msg.
                Dim T As Type = getClassTypeFromViewType(eType)
                properties = TypeDescriptor.GetProperties(T, New Attribute() {New BrowsableAttribute(True)})

                ' A non-empty sBeleg names a schema file; the rows then come only from that file,
                ' including their account numbers.
                If Not Parent.Filter.Spezial.sBeleg Is Nothing AndAlso Parent.Filter.Spezial.sBeleg.Length > 0 Then
                    LoadSchemaRows(T, Parent.Filter.Spezial.sBeleg)
                Else
                    InitDefaultRows(T, msg)
                End If

                ' The three-year view labels its columns with years counted back from the end of
                ' the filter period: for an end year Y the headers become Y, Y-1 and Y-2, each
                ' written into its own slot of that column's MyDisplayName attribute.
                If eType = eViewType.vtDreiJahr Then
                    CType(Attribute.GetCustomAttribute(T.GetProperty("dCurrentYear"), GetType(MyDisplayName)), MyDisplayName)(0) = (Parent.Filter.dtDatum.bis.Year - 0).ToString
                    CType(Attribute.GetCustomAttribute(T.GetProperty("dPreviousYear"), GetType(MyDisplayName)), MyDisplayName)(1) = (Parent.Filter.dtDatum.bis.Year - 1).ToString
                    CType(Attribute.GetCustomAttribute(T.GetProperty("dTwoYearsAgo"), GetType(MyDisplayName)), MyDisplayName)(2) = (Parent.Filter.dtDatum.bis.Year - 2).ToString
                End If

                ' Values are computed right away, so the view is already filled when construction
                ' returns.
                Refresh()

            Catch ex As Exception
                ' A failure is only reported: rows added before it stay in the list and no
                ' exception reaches the caller.
                msg(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Error, Nothing)
            End Try

        End Sub
#End Region


#Region "PROPERTIES"

        ''' <summary>
        ''' Looks a row up by its trimmed name with a case-sensitive comparison and returns Nothing
        ''' when none matches; a name carrying the &lt;FEHLER&gt; marker from CalculateSum no longer
        ''' matches its plain name.
        ''' </summary>
        Default Public ReadOnly Property Item(sKey As String) As IViewRow
            Get
                Return Me.Items.FirstOrDefault(Function(x) x.sName.Trim.Equals(sKey))
            End Get
        End Property

        Public ReadOnly Property Type() As eViewType
            Get
                Return _Type
            End Get
        End Property

        ''' <summary>
        ''' Maps the view type to one of the three report titles; an unknown type yields a
        ''' placeholder text instead of throwing.
        ''' </summary>
        Public ReadOnly Property Name() As String
            Get
                Select Case _Type
                    Case eViewType.vtKurzfrist, eViewType.vtVorjahr, eViewType.vtEntwicklung, eViewType.vtDreiJahr
                        Return clsView.BWA_NAME_STD
                    Case eViewType.vtEA
                        Return clsView.BWA_NAME_EA
                    Case eViewType.vtLiquiditaet
                        Return clsView.BWA_NAME_LIQ
                    Case Else
                        Return "<unbekannter BWA-Typ>"
                End Select
            End Get
        End Property

        ''' <summary>
        ''' letzte Zeilenwerte aus der vorherigen BWA übergeben
        ''' </summary>
        ''' <value></value>
        ''' <returns>ArrayList</returns>
        ''' <remarks></remarks>
        Public Property LastRowValues() As ArrayList
            Get
                Return _LastRowValues
            End Get
            Set(Value As ArrayList)
                _LastRowValues = Value
            End Set
        End Property

#End Region

#Region "METHODS"

        ''' <summary>
        ''' Recomputes every value in three passes: reset the sum ranges and zero all Decimal
        ''' columns, book journal lines into account rows, then let each row calculate. The order
        ''' matters because booking writes into the zeroed columns and the calculation pass reads
        ''' the booked values.
        ''' </summary>
        Public Sub Refresh()

            ' Holds the iIndex of the first account or carry-over row since the last range break,
            ' or -1 when none has been seen yet.
            Dim i As Integer = -1

            'Reset
            For Each row As IViewRow In Items
                ' Sum, formula, headline and subtotal rows take the current range start as
                ' iFirstSumIndex, and all of them except subtotals close the range, so a subtotal
                ' leaves it open for the next total. Example with rows 2 account, 3 subtotal, 4
                ' account, 5 total: rows 3 and 5 both get 2, and CalculateSum later skips row 3
                ' when totalling row 5.
                Select Case row.eType
                    Case eRowType.rtSumme, eRowType.rtBerech, eRowType.rtHeadline, eRowType.rtZwischensumme

                        row.iFirstSumIndex = i

                        If row.eType <> eRowType.rtZwischensumme Then
                            i = -1
                        End If

                    Case eRowType.rtKonto, eRowType.rtUebertrag

                        ' Only the first account row of a range sets the start; later ones leave
                        ' it unchanged.
                        If i < 0 Then
                            i = row.iIndex
                        End If

                End Select
                ' Every public readable and writable Decimal or Decimal? property of the concrete
                ' row is set to zero, so values from an earlier Refresh never carry over.
                For Each PropInfo As Reflection.PropertyInfo In row.GetType.GetProperties(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public)
                    If PropInfo.PropertyType Is GetType(Decimal) OrElse PropInfo.PropertyType Is GetType(Decimal?) Then
                        If PropInfo.CanRead AndAlso PropInfo.CanWrite Then
                            PropInfo.SetValue(row, Decimal.Zero, Nothing)
                        End If
                    End If
                    PropInfo = Nothing
                Next
            Next

            Dim Value As Decimal = 0
            Dim datum As Date = Date.MinValue
            Dim sSB As String = String.Empty
            Dim sHS As String = String.Empty
            Dim iSako As Integer = 0

            ' Each journal line is offered to every account row; the inner checks filter by SB and
            ' by account number.
            For Each oRow As FibuDataset.JournalTabRow In _Parent.getJournalData

                For Each rowRowKonto As IViewRow In Items.Where(Function(x) x.eType = eRowType.rtKonto)

                    iSako = CInt(oRow("Sako"))
                    datum = CDate(oRow("Datum"))
                    ' SB and HabenSoll are upper-cased so the comparisons below ignore case.
                    sSB = CStr(oRow("SB")).ToUpper
                    sHS = CStr(oRow("HabenSoll")).ToUpper
                    ' Value starts at zero for every pair, so an account row whose accounts do not
                    ' match still gets a zero passed to setValuePerDate.
                    Value = 0

                    ' An empty SB on the row accepts every journal line; otherwise the line's SB
                    ' must equal the row's SB or one of its semicolon-separated entries, ignoring
                    ' case, e.g. row SB 'A;B' accepts a line with 'b'.
                    If rowRowKonto.sSB.Length = 0 OrElse rowRowKonto.sSB.ToUpper.Equals(sSB) OrElse rowRowKonto.sSB.ToUpper.Split(";"c).Contains(sSB) Then

                        If rowRowKonto.iAccounts.Contains(iSako) Then

                            ' In the Liquiditaet view IsNotValueAddable drops a posting for
                            ' certain row and side combinations; the other views take every
                            ' matching posting.
                            If _Type <> eViewType.vtLiquiditaet OrElse Not IsNotValueAddable(rowRowKonto.iIndex, sHS) Then
                                ' Liquiditaet rows 8, 10 and 11 negate debit (S) postings, and
                                ' rows 3 and 12 to 16 negate credit (H) postings; every other case
                                ' keeps Betragnetto as booked. Example: a credit of 100 on row 12
                                ' gives -100, while a debit of 100 on row 12 gives 100.
                                If _Type = eViewType.vtLiquiditaet AndAlso New Integer() {8, 10, 11}.Contains(rowRowKonto.iIndex) Then
                                    Value = (If(sHS = "S", -1, 1) * CDec(oRow("Betragnetto")))
                                ElseIf _Type = eViewType.vtLiquiditaet AndAlso New Integer() {3, 12, 13, 14, 15, 16}.Contains(rowRowKonto.iIndex) Then
                                    Value = (If(sHS = "H", -1, 1) * CDec(oRow("Betragnetto")))
                                Else
                                    Value = CDec(oRow("Betragnetto"))
                                End If
                            End If

                        End If

                        'MwSt
                        If rowRowKonto.iAccounts.Contains(8000) AndAlso (iSako >= 8000 And iSako <= 8999) OrElse
                            rowRowKonto.iAccounts.Contains(4000) AndAlso (iSako >= 4000 And iSako <= 4999) Then

                            ' This check runs even when the account test above failed: a row
                            ' listing account 8000 takes any journal account from 8000 to 8999,
                            ' and a row listing 4000 takes 4000 to 4999, with the same Liquiditaet
                            ' skip and sign rules. Outside those sign rules it takes MwStBetrag
                            ' instead of Betragnetto, overwriting any value set above.
                            If _Type <> eViewType.vtLiquiditaet OrElse Not IsNotValueAddable(rowRowKonto.iIndex, sHS) Then
                                If _Type = eViewType.vtLiquiditaet AndAlso New Integer() {8, 10, 11}.Contains(rowRowKonto.iIndex) Then
                                    Value = (If(sHS = "S", -1, 1) * CDec(oRow("Betragnetto")))
                                ElseIf _Type = eViewType.vtLiquiditaet AndAlso New Integer() {3, 12, 13, 14, 15, 16}.Contains(rowRowKonto.iIndex) Then
                                    Value = (If(sHS = "H", -1, 1) * CDec(oRow("Betragnetto")))
                                Else
                                    Value = CDec(oRow("MwStBetrag"))
                                End If
                            End If

                        End If

                        ' The row receives the posting date together with the filter period and
                        ' month, and decides itself which column the value lands in.
                        rowRowKonto.setValuePerDate(datum, _Parent.Filter.dtDatum, _Parent.Filter.iMonat) = Value

                    End If

                Next

            Next

            Dim RowRowKonto1 As IViewRow

            'Calculate
            For Each RowRowKonto1 In Items
                RowRowKonto1.Calculate()
            Next

        End Sub

        ''' <summary>
        ''' Used only for the Liquiditaet view: returns True for row 4 or 7 with a debit (S) posting
        ''' and for row 5 or 6 with a credit (H) posting, so Refresh leaves the value at zero for
        ''' those lines.
        ''' </summary>
        Private Function IsNotValueAddable(iRowIndex As Integer, sSollHaben As String) As Boolean

            If iRowIndex = 4 AndAlso sSollHaben = "S" Then
                Return True
            ElseIf iRowIndex = 5 AndAlso sSollHaben = "H" Then
                Return True
            ElseIf iRowIndex = 6 AndAlso sSollHaben = "H" Then
                Return True
            ElseIf iRowIndex = 7 AndAlso sSollHaben = "S" Then
                Return True
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Maps each view type to its concrete row class; the constructor, RowFactory and Insert
        ''' all rely on this same mapping.
        ''' </summary>
        Private Function getClassTypeFromViewType(eType As eViewType) As Type
            Select Case eType
                Case eViewType.vtKurzfrist
                    Return GetType(clsViewRowKurzfrist)
                Case eViewType.vtVorjahr
                    Return GetType(clsViewRowVorjahr)
                Case eViewType.vtEntwicklung
                    Return GetType(clsViewRowEntwicklung)
                Case eViewType.vtDreiJahr
                    Return GetType(clsViewRowDreiJahr)
                Case eViewType.vtEA
                    Return GetType(clsViewRowEA)
                Case eViewType.vtLiquiditaet
                    Return GetType(clsViewRowLiquid)
                Case Else
                    Throw New NotSupportedException
            End Select
        End Function

        ''' <summary>
        ''' Builds the built-in layout for row class T. The numbers passed to RowFactory run from 1
        ''' upward in list order, and the Zn references in formulas point at them, e.g. '= Z5-Z13'
        ''' subtracts row 13 from row 5.
        ''' </summary>
        Private Sub InitDefaultRows(T As Type, ByRef msg As MessageDelegate)
            Dim result As DialogResult = DialogResult.None
            ' The KontenFunktionen instance is disposed at the end of the Using block, after
            ' RowFactory has copied the account numbers into each row's own array.
            Using ktnFkt As New KontenFunktionen
                ktnFkt.Type = KontenFunktionsTyp.BWA
                ktnFkt.Fill()

                ' With no stored BWA assignment the user is asked: Yes resets to the defaults for
                ' all BWA subtypes and saves them before the groups are read. result stays None
                ' when assignments already exist.
                If ktnFkt.Count = 0 Then
                    msg("Soll die Standardzuordnung verwendet werden?", MessageBoxButtons.YesNo, MessageBoxIcon.Question, result)
                    If result = DialogResult.Yes Then
                        ktnFkt.ResetToDefaults(KontenFunktionsTyp.BWA, KontenFunktionsSubTyp.BWA_Alle)
                        ktnFkt.Save()
                    End If
                End If

                ' Each row class reads the groups of its own subtype; RowFactory picks the group
                ' whose name equals the row name ignoring case, so renaming a row here cuts it off
                ' from its accounts.
                If T.Equals(GetType(clsViewRowEA)) Then

                    Dim groups As List(Of KontenFunktionsGruppe) = ktnFkt(KontenFunktionsTyp.BWA, KontenFunktionsSubTyp.BWA_EA)

                    ' ShortAccountList is a shared switch that selects the condensed layout with
                    ' fewer account rows.
                    If KontenFunktionen.ShortAccountList = True Then
                        Me.Add(RowFactory(T, 1, eRowType.rtHeadline, "Betriebseinnahmen", String.Empty, Nothing))
                        Me.Add(RowFactory(T, 2, eRowType.rtKonto, "Erlöse aus betriebl. Tätigkeit", String.Empty, groups))
                        Me.Add(RowFactory(T, 3, eRowType.rtZwischensumme, "= Summe der Erlöse", String.Empty, Nothing, True))
                        Me.Add(RowFactory(T, 4, eRowType.rtKonto, "Umsatzsteuer", String.Empty, groups))
                        Me.Add(RowFactory(T, 5, eRowType.rtSumme, "Betriebseinnahmen", String.Empty, Nothing, True))
                        Me.Add(RowFactory(T, 6, eRowType.rtHeadline, "Betriebsausgaben", String.Empty, Nothing))
                        Me.Add(RowFactory(T, 7, eRowType.rtKonto, "Verschiedene Kosten", String.Empty, groups))
                        Me.Add(RowFactory(T, 8, eRowType.rtZwischensumme, "= Summe der Kosten", String.Empty, Nothing, True))
                        Me.Add(RowFactory(T, 9, eRowType.rtKonto, "Vorsteuer", String.Empty, groups))
                        Me.Add(RowFactory(T, 10, eRowType.rtKonto, "USt-Zahlungen", String.Empty, groups))
                        Me.Add(RowFactory(T, 11, eRowType.rtKonto, "- Verr. Kalk. Kosten", String.Empty, groups))
                        Me.Add(RowFactory(T, 12, eRowType.rtKonto, "- Zugang Verbindl.", String.Empty, groups))
                        Me.Add(RowFactory(T, 13, eRowType.rtSumme, "Betriebsausgaben", String.Empty, groups))
                        ' Result row: the Betriebseinnahmen total (row 5) minus the
                        ' Betriebsausgaben total (row 13).
                        Me.Add(RowFactory(T, 14, eRowType.rtBerech, "Vorläufiges Ergebnis", "= Z5-Z13", Nothing))
                    Else
                        Me.Add(RowFactory(T, 1, eRowType.rtHeadline, "Betriebseinnahmen", String.Empty, Nothing))
                        Me.Add(RowFactory(T, 2, eRowType.rtKonto, "Erlöse aus betriebl. Tätigkeit", String.Empty, groups))
                        Me.Add(RowFactory(T, 3, eRowType.rtKonto, "Sonstige Erlöse", String.Empty, groups))
                        Me.Add(RowFactory(T, 4, eRowType.rtZwischensumme, "= Summe der Erlöse", String.Empty, Nothing, True))
                        Me.Add(RowFactory(T, 5, eRowType.rtKonto, "Umsatzsteuer", String.Empty, groups))
                        Me.Add(RowFactory(T, 6, eRowType.rtKonto, "USt-Erstattungen", String.Empty, groups))
                        Me.Add(RowFactory(T, 7, eRowType.rtKonto, "Erhaltene Anzahlg.", String.Empty, groups))
                        Me.Add(RowFactory(T, 8, eRowType.rtKonto, "- Zugang Forderungen", String.Empty, groups))
                        Me.Add(RowFactory(T, 9, eRowType.rtSumme, "Betriebseinnahmen", String.Empty, Nothing, True))
                        Me.Add(RowFactory(T, 10, eRowType.rtHeadline, "Betriebsausgaben", String.Empty, Nothing))
                        Me.Add(RowFactory(T, 11, eRowType.rtKonto, "Mat. /Wareneinkauf", String.Empty, groups))
                        Me.Add(RowFactory(T, 12, eRowType.rtKonto, "Fremdleistungen", String.Empty, groups))
                        Me.Add(RowFactory(T, 13, eRowType.rtKonto, "Personalkosten", String.Empty, groups))
                        Me.Add(RowFactory(T, 14, eRowType.rtKonto, "Raumkosten", String.Empty, groups))
                        Me.Add(RowFactory(T, 15, eRowType.rtKonto, "St. /Vers. /Beitr.", String.Empty, groups))
                        Me.Add(RowFactory(T, 16, eRowType.rtKonto, "Fahrzeugkosten", String.Empty, groups))
                        Me.Add(RowFactory(T, 17, eRowType.rtKonto, "Werbe-/Reisekosten", String.Empty, groups))
                        Me.Add(RowFactory(T, 18, eRowType.rtKonto, "Kosten Warenabgabe", String.Empty, groups))
                        Me.Add(RowFactory(T, 19, eRowType.rtKonto, "Instandh. /Werkz.", String.Empty, groups))
                        Me.Add(RowFactory(T, 20, eRowType.rtKonto, "Abschreibungen", String.Empty, groups))
                        Me.Add(RowFactory(T, 21, eRowType.rtKonto, "Verschiedene Kosten", String.Empty, groups))
                        Me.Add(RowFactory(T, 22, eRowType.rtZwischensumme, "= Summe der Kosten", String.Empty, Nothing, True))
                        Me.Add(RowFactory(T, 23, eRowType.rtKonto, "Geleistete Anzahl.", String.Empty, groups))
                        Me.Add(RowFactory(T, 24, eRowType.rtKonto, "Buchw. Anlagenabg.", String.Empty, groups))
                        Me.Add(RowFactory(T, 25, eRowType.rtKonto, "Sonst. Aufwendungen", String.Empty, groups))
                        Me.Add(RowFactory(T, 26, eRowType.rtKonto, "Vorsteuer", String.Empty, groups))
                        Me.Add(RowFactory(T, 27, eRowType.rtKonto, "USt-Zahlungen", String.Empty, groups))
                        Me.Add(RowFactory(T, 28, eRowType.rtKonto, "- Verr. Kalk. Kosten", String.Empty, groups))
                        Me.Add(RowFactory(T, 29, eRowType.rtKonto, "- Zugang Verbindl.", String.Empty, groups))
                        Me.Add(RowFactory(T, 30, eRowType.rtSumme, "Betriebsausgaben", String.Empty, groups))
                        ' Same result as the short layout, with the totals now in rows 9 and 30.
                        Me.Add(RowFactory(T, 31, eRowType.rtBerech, "Vorläufiges Ergebnis", "= Z9-Z30", Nothing))
                    End If

                ElseIf T.Equals(GetType(clsViewRowLiquid)) Then

                    Dim groups As List(Of KontenFunktionsGruppe) = ktnFkt(KontenFunktionsTyp.BWA, KontenFunktionsSubTyp.BWA_Liq)

                    If KontenFunktionen.ShortAccountList = True Then
                        Me.Add(RowFactory(T, 1, eRowType.rtHeadline, "Liquiditätsbeiträge", String.Empty, Nothing))
                        ' The carry-over row gets its values from the previous view's last row
                        ' through LastRowValues, matched by property name.
                        Me.Add(RowFactory(T, 2, eRowType.rtUebertrag, "Vorl. Ergebnis", String.Empty, Nothing))
                        Me.Add(RowFactory(T, 3, eRowType.rtSumme, "= Liquiditätsbeitrag Betrieb", String.Empty, Nothing))
                        Me.Add(RowFactory(T, 4, eRowType.rtKonto, "Privateinlagen", String.Empty, groups))
                        Me.Add(RowFactory(T, 5, eRowType.rtSumme, "= Liquiditätsbeitrag Privat", String.Empty, groups))
                        ' Adds the operating total (row 3) to the private total (row 5).
                        Me.Add(RowFactory(T, 6, eRowType.rtBerech, "Liquiditätsüber/unterdeckung", "= Z3+Z5", Nothing))
                    Else
                        Me.Add(RowFactory(T, 1, eRowType.rtHeadline, "Liquiditätsbeiträge", String.Empty, Nothing))
                        Me.Add(RowFactory(T, 2, eRowType.rtUebertrag, "Vorl. Ergebnis", String.Empty, Nothing))
                        Me.Add(RowFactory(T, 3, eRowType.rtKonto, "+ Abschreibungen (nicht kalkulat.)", String.Empty, groups))
                        Me.Add(RowFactory(T, 4, eRowType.rtKonto, "+ Aufnahme Darlehen", String.Empty, groups))
                        Me.Add(RowFactory(T, 5, eRowType.rtKonto, "- Tilgung Darlehen", String.Empty, groups))
                        Me.Add(RowFactory(T, 6, eRowType.rtKonto, "- Anlagenzugänge", String.Empty, groups))
                        Me.Add(RowFactory(T, 7, eRowType.rtKonto, "+ Anlagenabgänge", String.Empty, groups))
                        Me.Add(RowFactory(T, 8, eRowType.rtKonto, "+/- Sonstige Posten", String.Empty, groups))
                        Me.Add(RowFactory(T, 9, eRowType.rtSumme, "= Liquiditätsbeitrag Betrieb", String.Empty, Nothing))
                        Me.Add(RowFactory(T, 10, eRowType.rtKonto, "Privateinlagen", String.Empty, groups))
                        Me.Add(RowFactory(T, 11, eRowType.rtKonto, "+ Grundstücksertrag", String.Empty, groups))
                        Me.Add(RowFactory(T, 12, eRowType.rtKonto, "- Grundstücksaufwand", String.Empty, groups))
                        Me.Add(RowFactory(T, 13, eRowType.rtKonto, "- Privatentnahmen", String.Empty, groups))
                        Me.Add(RowFactory(T, 14, eRowType.rtKonto, "- Privatsteuern", String.Empty, groups))
                        Me.Add(RowFactory(T, 15, eRowType.rtKonto, "- Sonderausg./Spenden", String.Empty, groups))
                        Me.Add(RowFactory(T, 16, eRowType.rtKonto, "- Außergew. Belastung", String.Empty, groups))
                        Me.Add(RowFactory(T, 17, eRowType.rtSumme, "= Liquiditätsbeitrag Privat", String.Empty, groups))
                        Me.Add(RowFactory(T, 18, eRowType.rtBerech, "Liquiditätsüber/unterdeckung", "= Z9+Z17", Nothing))
                    End If
                Else

                    Dim groups As List(Of KontenFunktionsGruppe) = ktnFkt(KontenFunktionsTyp.BWA, KontenFunktionsSubTyp.BWA_Std)

                    If KontenFunktionen.ShortAccountList = True Then
                        Me.Add(RowFactory(T, 1, eRowType.rtKonto, "Umsatzerlöse", String.Empty, groups))
                        Me.Add(RowFactory(T, 2, eRowType.rtSumme, "Gesamtleistung", String.Empty, Nothing, True))
                        Me.Add(RowFactory(T, 3, eRowType.rtKonto, "Betr. Steuern", String.Empty, groups))
                        Me.Add(RowFactory(T, 4, eRowType.rtKonto, "Sonstige Kosten", String.Empty, groups))
                        Me.Add(RowFactory(T, 5, eRowType.rtSumme, "Gesamtkosten", String.Empty, Nothing, True))
                        Me.Add(RowFactory(T, 6, eRowType.rtBerech, "Vorläufiges Ergebnis", "= Z2-Z5", Nothing))
                    Else
                        Me.Add(RowFactory(T, 1, eRowType.rtKonto, "Umsatzerlöse", String.Empty, groups))
                        Me.Add(RowFactory(T, 2, eRowType.rtKonto, "Veränderungen", String.Empty, groups))
                        Me.Add(RowFactory(T, 3, eRowType.rtSumme, "Gesamtleistung", String.Empty, Nothing, True))
                        ' A single-reference formula just copies row 3.
                        Me.Add(RowFactory(T, 4, eRowType.rtBerech, "Rohertrag", "= Z3", Nothing))
                        Me.Add(RowFactory(T, 5, eRowType.rtKonto, "Sonst. Betriebliche Erlöse", String.Empty, groups))
                        Me.Add(RowFactory(T, 6, eRowType.rtBerech, "Betr. Rohertrag", "= Z4+Z5", Nothing))
                        Me.Add(RowFactory(T, 7, eRowType.rtKonto, "Personalkosten", String.Empty, groups, True))
                        Me.Add(RowFactory(T, 8, eRowType.rtKonto, "Raumkosten", String.Empty, groups))
                        Me.Add(RowFactory(T, 9, eRowType.rtKonto, "Betr. Steuern", String.Empty, groups))
                        Me.Add(RowFactory(T, 10, eRowType.rtKonto, "Versicherungen/Beiträge", String.Empty, groups))
                        Me.Add(RowFactory(T, 11, eRowType.rtKonto, "Besondere Kosten", String.Empty, groups))
                        Me.Add(RowFactory(T, 12, eRowType.rtKonto, "Kfz-Kosten", String.Empty, groups))
                        Me.Add(RowFactory(T, 13, eRowType.rtKonto, "Werbe- /Reisekosten", String.Empty, groups))
                        Me.Add(RowFactory(T, 14, eRowType.rtKonto, "Rep./Instandhaltung", String.Empty, groups))
                        Me.Add(RowFactory(T, 15, eRowType.rtKonto, "Abschreibungen", String.Empty, groups))
                        Me.Add(RowFactory(T, 16, eRowType.rtKonto, "Bürokosten", String.Empty, groups))
                        Me.Add(RowFactory(T, 17, eRowType.rtKonto, "Sonstige Kosten", String.Empty, groups))
                        Me.Add(RowFactory(T, 18, eRowType.rtSumme, "Gesamtkosten", String.Empty, Nothing, True))
                        Me.Add(RowFactory(T, 19, eRowType.rtBerech, "Betr.Ergebnis", "= Z6-Z18", Nothing))
                        Me.Add(RowFactory(T, 20, eRowType.rtKonto, "Zinsaufwand", String.Empty, groups))
                        Me.Add(RowFactory(T, 21, eRowType.rtKonto, "Übrige Steuern", String.Empty, groups))
                        Me.Add(RowFactory(T, 22, eRowType.rtKonto, "Sonst. Neutraler Aufwand", String.Empty, groups))
                        Me.Add(RowFactory(T, 23, eRowType.rtSumme, "Neutr. Aufwand gesamt", String.Empty, Nothing))
                        Me.Add(RowFactory(T, 24, eRowType.rtKonto, "Zinserträge", String.Empty, groups))
                        Me.Add(RowFactory(T, 25, eRowType.rtKonto, "Sonst. Neutraler Ertrag", String.Empty, groups))
                        Me.Add(RowFactory(T, 26, eRowType.rtKonto, "Kalkulatorische Kosten", String.Empty, groups))
                        Me.Add(RowFactory(T, 27, eRowType.rtSumme, "Neutr. Ertrag gesamt", String.Empty, Nothing))
                        ' Evaluated strictly left to right: (Z19 - Z23) + Z27.
                        Me.Add(RowFactory(T, 28, eRowType.rtBerech, "Vorläufiges Ergebnis", "= Z19-Z23+Z27", Nothing))
                    End If

                End If

                ' When the user declined the defaults, every account row keeps its name but its
                ' account array is emptied, so no journal line reaches it by account number in
                ' Refresh.
                If result = DialogResult.No Then
                    For Each row In Items
                        If row.eType = eRowType.rtKonto Then
                            ReDim Preserve row.iAccounts(-1)
                        End If
                    Next
                End If
            End Using

        End Sub

        ''' <summary>
        ''' Reads a tab-separated schema file: a row line carries index, name, type text, numeric
        ''' row type, SB, percent flag and formula in columns 0 to 6, and for an account row the
        ''' following lines with an empty first column each add the account number in column 2.
        ''' Lines are split on CR and on LF with empty entries dropped, so blank lines vanish.
        ''' </summary>
        Private Sub LoadSchemaRows(T As Type, sFileName As String)

            Using tr As TextReader = New StreamReader(sFileName, Encoding.Default)

                Try
                    Dim entries() As String = tr.ReadToEnd.Split(vbCrLf.ToArray, StringSplitOptions.RemoveEmptyEntries)
                    For i As Integer = 0 To entries.Length - 1
                        Dim entry() As String = entries(i).Split(CChar(vbTab))

                        ' Lines with six or fewer fields are skipped, which also skips account
                        ' lines that do not follow an account row.
                        If entry.Length > 5 Then
                            Dim row As IViewRow = AddNewCore(RowFactory(T, CInt(entry(0)), CInt(entry(3)), entry(1), entry(6), Nothing))
                            row.sSB = entry(4)
                            ' Accepts 'wahr' or 'true' in any letter case as the percent flag.
                            row.bPercent = (entry(5).ToLower.Equals("wahr") Or entry(5).ToLower.Equals("true"))

                            If row.eType = eRowType.rtKonto Then
                                ' Consumes the following account lines and advances i so the outer
                                ' loop does not read them again; the first line with a non-empty
                                ' first column ends the list and is handled by the outer loop as
                                ' the next row.
                                While i < entries.Length - 1
                                    entry = entries(i + 1).Split(CChar(vbTab))

                                    If entry.Length = 0 OrElse entry(0).Length > 0 Then
                                        Exit While
                                    Else
                                        row.AddAccount(CInt(entry(2)))
                                    End If

                                    i += 1
                                End While
                            End If

                            row = Nothing
                        End If
                    Next

                    ' Raised only when the whole file was parsed; any exception is swallowed,
                    ' leaving the rows read so far and raising no Loaded event.
                    RaiseEvent Loaded(sFileName)
                Catch ex As Exception
                Finally
                    tr.Close()
                End Try
            End Using

        End Sub

        ''' <summary>
        ''' Writes every row as a tab-separated line in the layout LoadSchemaRows reads, plus three
        ''' extra columns yAE, yVS and lRef, with each account number of an account row on its own
        ''' line after two tabs. Returns the length of the file name on success, or 0 for an empty
        ''' name or a failed write.
        ''' </summary>
        Public Function SaveSchemaRows(sFileName As String) As Integer
            Dim str As String = String.Empty

            If sFileName.Length > 0 Then

                str = Nothing

                For Each row As IViewRow In Items
                    With row
                        ' Column 2 holds a readable type name that LoadSchemaRows ignores; it
                        ' reads the numeric type in column 3.
                        str += CStr(.iIndex) & vbTab & .sName.Trim & vbTab & TypeName(.eType) & vbTab & CStr(.eType) & vbTab & .sSB & vbTab & CStr(.bPercent) & vbTab & .sFormula & vbTab & CStr(.yAE) & vbTab & CStr(.yVS) & vbTab & CStr(.lRef)
                        If .eType = eRowType.rtKonto Then
                            For Each iAccount As Integer In row.iAccounts
                                str += vbCrLf & vbTab & vbTab & CStr(iAccount)
                            Next
                        End If
                    End With
                    str += vbCrLf
                Next

                ' An existing file whose name contains '.bwa' is renamed to the same name with
                ' '.bak', replacing any older backup, e.g. 'plan.bwa' becomes 'plan.bak'. Other
                ' existing files stay in place, so the CreateNew below fails and the call returns
                ' 0.
                If File.Exists(sFileName) And sFileName.Contains(".bwa") Then
                    Dim sPreviousFile As String = sFileName.Replace(".bwa", ".bak")
                    If File.Exists(sPreviousFile) Then File.Delete(sPreviousFile)
                    File.Move(sFileName, sPreviousFile)
                End If

                Try
                    ' CreateNew requires that no file of this name exists, which the backup rename
                    ' above ensures for .bwa files.
                    Using tw As TextWriter = New StreamWriter(New FileStream(sFileName, FileMode.CreateNew, FileAccess.Write, FileShare.None), Encoding.Default)

                        tw.Write(str)
                        tw.Flush()
                        tw.Close()

                    End Using

                    RaiseEvent Saved(sFileName)

                Catch ex As Exception
                    ' Any write error clears the name so the function returns 0; a .bak file made
                    ' above stays.
                    sFileName = String.Empty
                End Try

            End If

            Return sFileName.Length

        End Function

        ''' <summary>
        ''' Text for column 2 of the schema file; row types without a case here, such as subtotal,
        ''' headline and carry-over rows, get an empty string.
        ''' </summary>
        Private Function TypeName(eValue As eRowType) As String

            Select Case eValue
                Case eRowType.rtText
                    Return "Textzeile"
                Case eRowType.rtKonto
                    Return "Kontenzeile"
                Case eRowType.rtSumme
                    Return "Summenzeile"
                Case eRowType.rtBerech
                    Return "Berechnungszeile"
                Case eRowType.rtNewPage
                    Return "Seitenumbruch"
                Case Else
                    Return String.Empty
            End Select

        End Function

        ''' <summary>
        ''' Adds the row through Add, so ListChanged fires, and returns it so the caller can keep
        ''' setting its fields.
        ''' </summary>
        Protected Function AddNewCore(item As IViewRow) As IViewRow
            Add(item)
            Return item
        End Function

        ''' <summary>
        ''' new row (input)
        ''' </summary>
        ''' <param name="index"></param>
        ''' <remarks></remarks>
        Public Shadows Sub Insert(index As Integer)
            ' Inserts an unnamed text row at list position index, with that position as its
            ' iIndex; the '<unbenannt>' name makes the ListChanged handler renumber all rows and
            ' shift formula references.
            MyBase.Insert(index, RowFactory(getClassTypeFromViewType(_Type), index, eRowType.rtText, "<unbenannt>", String.Empty, Nothing))
        End Sub

        ''' <summary>
        ''' Creates a row of class T with the account numbers of the group whose name matches sName
        ''' ignoring case; without a group list, or without a matching or non-empty group, the row
        ''' gets an empty account array. Only the Kurzfrist and EA row classes receive bPercent.
        ''' </summary>
        Private Function RowFactory(T As Type, iIndex As Integer, eRowType As eRowType, sName As String, sFormula As String, ByRef KtoFkt As List(Of KontenFunktionsGruppe), Optional bPercent As Boolean = False) As IViewRow

            Dim temp(-1) As Integer
            'Standard-Konten holen, falls vorhanden:
            If Not KtoFkt Is Nothing Then
                Dim ktoFktGrp As KontenFunktionsGruppe = KtoFkt.Where(Function(x As KontenFunktionsGruppe) x.Name.ToLower = sName.ToLower).FirstOrDefault
                If Not ktoFktGrp Is Nothing Then
                    If ktoFktGrp.Konten.Count > 0 Then
                        ReDim Preserve temp(ktoFktGrp.Konten.Count - 1)
                        For i As Integer = 0 To ktoFktGrp.Konten.Count - 1
                            temp(i) = CInt(ktoFktGrp.Konten.Item(i).iNummer)
                        Next
                    End If
                End If
            End If

            Dim viewRow As IViewRow

            If T Is GetType(clsViewRowKurzfrist) Then
                viewRow = New clsViewRowKurzfrist(Me, iIndex, eRowType, sName, sFormula, bPercent, temp)
            ElseIf T Is GetType(clsViewRowVorjahr) Then
                viewRow = New clsViewRowVorjahr(Me, iIndex, eRowType, sName, sFormula, temp)
            ElseIf T Is GetType(clsViewRowEntwicklung) Then
                viewRow = New clsViewRowEntwicklung(Me, iIndex, eRowType, sName, sFormula, temp)
            ElseIf T Is GetType(clsViewRowDreiJahr) Then
                viewRow = New clsViewRowDreiJahr(Me, iIndex, eRowType, sName, sFormula, temp)
            ElseIf T Is GetType(clsViewRowEA) Then
                viewRow = New clsViewRowEA(Me, iIndex, eRowType, sName, sFormula, bPercent, temp)
            ElseIf T Is GetType(clsViewRowLiquid) Then
                viewRow = New clsViewRowLiquid(Me, iIndex, eRowType, sName, sFormula, temp)
            Else
                ' Unknown row classes throw NotSupportedException.
                Throw New NotSupportedException
            End If

            Return viewRow
        End Function


        ''' <summary>
        ''' Fills sum, subtotal, formula and carry-over rows and leaves other row types untouched.
        ''' It handles each public read/write Decimal column of the row in turn, computing and
        ''' storing that column's value separately.
        ''' </summary>
        Friend Sub CalculateSum(ByRef row As IViewRow)
            Dim compound As Boolean = False
            Select Case row.eType
                Case eRowType.rtZwischensumme, eRowType.rtBerech, eRowType.rtSumme, eRowType.rtUebertrag
                    'Summen berechnen
                    'Standard

                    Dim myValue As Decimal = Decimal.Zero

                    For Each PropInfo As Reflection.PropertyInfo In row.GetType.GetProperties(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public)

                        Select Case True
                            Case PropInfo.PropertyType Is GetType(Decimal) OrElse PropInfo.PropertyType Is GetType(Decimal?)

                                If PropInfo.CanRead AndAlso PropInfo.CanWrite Then

                                    'sum up value
                                    myValue = Decimal.Zero

                                    Select Case row.eType
                                        Case eRowType.rtZwischensumme, eRowType.rtSumme
                                            ' Totals add the rows numbered iFirstSumIndex up to
                                            ' the row before this one, reading list position i-1
                                            ' for row number i and skipping subtotal rows; a row
                                            ' whose name starts with '-' is subtracted. Example:
                                            ' first index 2 on row 5, with row 2 = 100, row 3 a
                                            ' subtotal and row 4 = 30, gives 130; with row 4 named
                                            ' '- x' it gives 70.
                                            For i As Integer = row.iFirstSumIndex To row.iIndex - 1
                                                If i > 0 AndAlso MyBase.Item(i - 1).eType <> eRowType.rtZwischensumme Then
                                                    myValue += CDec(PropInfo.GetValue(MyBase.Item(i - 1), Nothing)) * betragPlusMinus(MyBase.Item(i - 1).sName)
                                                End If
                                            Next
                                        Case eRowType.rtBerech
                                            Try
                                                Dim iIndex As Integer = 0

                                                ' For formula rows, the text after '=' is split at +
                                                ' - * / into operands, and the operators are taken
                                                ' in order from the whole formula. An operand 'Zn'
                                                ' in any case reads row n's value for this column;
                                                ' any other operand is parsed as a number.
                                                Dim custFormulaValueDelimiters() As Char = New Char() {"+", "-", "*", "/"}
                                                Dim rowRef() As String = row.sFormula.TrimStart("="c).TrimStart.Split(custFormulaValueDelimiters)
                                                Dim operatorList() As Char = row.sFormula.ToCharArray.Where(Function(x) custFormulaValueDelimiters.Contains(x)).ToArray
                                                Dim operatorIndex As Integer = -1
                                                Dim accValue As Decimal = Decimal.Zero

                                                For Each formulaValueItem As String In rowRef
                                                    formulaValueItem = formulaValueItem.ToLower
                                                    If formulaValueItem.StartsWith("z") AndAlso Integer.TryParse(formulaValueItem.Trim(New Char() {"z"c}), iIndex) Then
                                                        accValue = CDec(PropInfo.GetValue(MyBase.Item(iIndex - 1), Nothing))
                                                    Else
                                                        accValue = CDec(formulaValueItem)
                                                    End If

                                                    ' A formula that names its own row marks an error:
                                                    ' the column becomes zero and evaluation stops.
                                                    If iIndex = row.iIndex Then
                                                        compound = True
                                                        myValue = Decimal.Zero
                                                        Exit For
                                                    Else
                                                        ' The first operand starts the value and each later
                                                        ' one is applied with the next operator, strictly
                                                        ' left to right without precedence: '= Z1+Z2*Z3'
                                                        ' yields (Z1+Z2)*Z3. Division by a zero operand is
                                                        ' skipped and leaves the value unchanged.
                                                        If operatorIndex = -1 Then
                                                            myValue = accValue
                                                        Else
                                                            Select Case operatorList(operatorIndex)
                                                                Case "+"c
                                                                    myValue += accValue
                                                                Case "-"c
                                                                    myValue -= accValue
                                                                Case "*"c
                                                                    myValue *= accValue
                                                                Case "/"c
                                                                    If accValue <> 0 Then myValue /= accValue
                                                            End Select
                                                        End If
                                                    End If

                                                    operatorIndex += 1
                                                Next

                                            Catch ex As Exception
                                                ' An unparsable operand or a reference outside the
                                                ' list also ends in the error state with a zero
                                                ' value.
                                                compound = True
                                                myValue = Decimal.Zero
                                            End Try
                                        ' Carry-over rows take the first pair in LastRowValues
                                        ' whose key equals this column's property name; with no
                                        ' match or no list the column stays zero.
                                        Case eRowType.rtUebertrag
                                            If Not _LastRowValues Is Nothing Then
                                                For Each lastValue As Object In _LastRowValues
                                                    If DirectCast(lastValue, KeyValuePair(Of String, Decimal)).Key.Equals(PropInfo.Name) Then
                                                        myValue = DirectCast(lastValue, KeyValuePair(Of String, Decimal)).Value
                                                        Exit For
                                                    End If
                                                Next
                                            End If
                                    End Select

                                    ' compound is not reset between columns, so once one column
                                    ' fails every later column of this row is flagged too. The
                                    ' <FEHLER> marker is appended only once and removed again when
                                    ' a later calculation of the column succeeds.
                                    If compound Then
                                        PropInfo.SetValue(row, myValue, Nothing)
                                        If Not row.sName.Contains("<FEHLER>") Then row.sName += "<FEHLER>"
                                    Else
                                        If row.sName.Contains("<FEHLER>") Then
                                            row.sName = row.sName.Replace("<FEHLER>", "")
                                        End If
                                        PropInfo.SetValue(row, myValue, Nothing)
                                    End If

                                    ' Only for the last row of the list, and only when it is one
                                    ' of the kinds handled here, each column's final value is
                                    ' appended as a name/value pair for the next view's carry-over
                                    ' row. Pairs accumulate across repeated calculations, and
                                    ' lookups take the first match.
                                    If Items.Count > 0 AndAlso row Is Items(Items.Count - 1) Then
                                        'set LastRowValue:
                                        If _LastRowValues Is Nothing Then
                                            _LastRowValues = New ArrayList
                                        End If
                                        _LastRowValues.Add(New KeyValuePair(Of String, Decimal)(PropInfo.Name, myValue))
                                    End If

                                End If

                        End Select

                    Next

            End Select
        End Sub

        ''' <summary>
        ''' Returns -1 for names starting with '-', so totals subtract such rows, and 1 otherwise,
        ''' including when the name cannot be read.
        ''' </summary>
        Private Function betragPlusMinus(sName As String) As Decimal
            Try
                If sName.StartsWith("-") Then
                    Return -1
                End If
            Catch ex As Exception
                Return 1
            End Try

            Return 1
        End Function

        ''' <summary>
        ''' Returns the last character of sValue when it is one of + - * /, otherwise an empty
        ''' string; e.g. 'Z5+' gives '+'.
        ''' </summary>
        Private Function ExtractOperator(sValue As String) As String
            If sValue.Length > 0 Then
                Select Case sValue.Substring(sValue.Length - 1, 1)
                    Case "+", "-", "*", "/"
                        Return sValue.Substring(sValue.Length - 1, 1)
                End Select
            End If
            Return String.Empty
        End Function

        ''' <summary>
        ''' For a nested list, binding gets the properties of the accessor's type; at the top level
        ''' it gets the cached browsable properties of this view's row class.
        ''' </summary>
        Public Function GetItemProperties(listAccessors() As PropertyDescriptor) As PropertyDescriptorCollection Implements ITypedList.GetItemProperties
            If Not listAccessors Is Nothing AndAlso listAccessors.Length > 0 Then
                Return ListBindingHelper.GetListItemProperties(listAccessors(0).PropertyType)
            Else
                Return properties
            End If
        End Function

        ''' <summary>
        ''' Returns the same name for every view type.
        ''' </summary>
        Public Function GetListName(listAccessors() As PropertyDescriptor) As String Implements ITypedList.GetListName
            Return GetType(clsViewRowKurzfrist).Name
        End Function

        ''' <summary>
        ''' Keeps row numbers and formula references in step with the list. On deletion, newIndex
        ''' becomes the deleted row's 1-based number, references to it are removed and higher
        ''' references shift down. On adding, only rows named '&lt;unbenannt&gt;', as Insert creates
        ''' them, trigger renumbering; newIndex is then the 0-based position, so references above it
        ''' shift up.
        ''' </summary>
        Private Sub clsView_ListChanged(sender As Object, e As ListChangedEventArgs) Handles Me.ListChanged
            If e.ListChangedType = ListChangedType.ItemDeleted Then
                newIndex = e.NewIndex + 1
                delEntries(sender)
                adjustIndexes(sender, "del")
            ElseIf e.ListChangedType = ListChangedType.ItemAdded AndAlso CType(sender, BindingList(Of IViewRow))(e.NewIndex).sName = "<unbenannt>" Then
                newIndex = e.NewIndex
                adjustIndexes(sender, "add")
            End If
        End Sub

        ''' <summary>
        ''' Shifts each formula reference above newIndex by one (down for 'del', up for 'add') and
        ''' then numbers all rows 1, 2, 3 in list order. Example after inserting at position 3: 'Z4'
        ''' and higher become 'Z5' and higher, matching the rows that moved down one place.
        ''' </summary>
        Private Sub adjustIndexes(ByRef sender As Object, ByVal addordel As String)
            Dim i As Integer = 1
            For Each viewRow As IViewRow In CType(sender, clsView)
                Dim rowSymbolList As New List(Of String)
                Dim operatorList As New List(Of String)

                ' Formulas of two characters or fewer are not parsed, but the row is still
                ' renumbered.
                If viewRow.sFormula.Length > 2 Then
                    splitFormula(viewRow.sFormula, rowSymbolList, operatorList)
                End If

                If rowSymbolList.Count > 0 Then
                    For j As Integer = 0 To rowSymbolList.Count - 1
                        If rowSymbolList(j).ToLower.Contains("z") And CInt(rowSymbolList(j).Replace("Z", "").Replace("z", "")) > newIndex Then
                            If addordel = "del" Then rowSymbolList(j) = "Z" & (CInt(rowSymbolList(j).Replace("Z", "").Replace("z", "")) - 1).ToString
                            If addordel = "add" Then rowSymbolList(j) = "Z" & (CInt(rowSymbolList(j).Replace("Z", "").Replace("z", "")) + 1).ToString
                        End If
                    Next
                    viewRow.sFormula = createFormula(rowSymbolList, operatorList)
                End If

                viewRow.iIndex = i
                i = i + 1
            Next
        End Sub

        ''' <summary>
        ''' Removes from each formula the first reference to the deleted row number together with
        ''' one operator: the one after it when it is the first operand, otherwise the one before
        ''' it. Example with row 5 deleted: '= Z4+Z5+Z6' becomes '= Z4+Z6', which adjustIndexes then
        ''' turns into '= Z4+Z5'.
        ''' </summary>
        Private Sub delEntries(ByRef sender As Object)
            For Each viewRow As IViewRow In CType(sender, clsView)
                'für jede Row in formula nach deletetem index sufen
                Dim rowSymbolList As New List(Of String)
                Dim operatorList As New List(Of String)

                If viewRow.sFormula.Length > 2 Then
                    splitFormula(viewRow.sFormula, rowSymbolList, operatorList)
                End If

                Dim indexInList As Integer = 0

                For Each row As String In rowSymbolList
                    If row = "Z" & newIndex.ToString Or row = "z" & newIndex.ToString Then
                        rowSymbolList.Remove(row)
                        If indexInList = 0 And operatorList.Count > 0 Then
                            operatorList.RemoveAt(indexInList)
                        ElseIf operatorList.Count > 0 Then
                            operatorList.RemoveAt(indexInList - 1)
                        End If
                        viewRow.sFormula = createFormula(rowSymbolList, operatorList)
                        ' Leaving right after the removal stops the For Each from continuing over
                        ' the list it just changed.
                        Exit For
                    End If
                    indexInList = indexInList + 1
                Next

            Next

        End Sub

        ''' <summary>
        ''' Joins operands and operators back into a formula that starts with '= ' and has no other
        ''' spaces, placing operator i after operand i; e.g. ['Z2','Z5'] with ['-'] gives '= Z2-Z5'.
        ''' An empty operand list yields just '= '.
        ''' </summary>
        Private Function createFormula(ByVal zeileList As List(Of String), operatorList As List(Of String)) As String
            Dim fixed As String = "= "
            Dim i As Integer = 0
            If zeileList.Count > 0 Then
                For Each row As String In zeileList
                    fixed = fixed + row
                    If operatorList.Count > 0 And operatorList.Count > i Then
                        fixed = fixed + operatorList(i)
                    End If
                    i = i + 1
                Next
            End If
            Return fixed
        End Function

        ''' <summary>
        ''' Drops every '=' and the leading blanks, then collects characters into an operand until
        ''' an operator ends it; the final operand is always added, so there is one more operand
        ''' than operators. Example: '= Z9+Z17' gives operands Z9 and Z17 and operator +.
        ''' </summary>
        Private Sub splitFormula(sFormula As String, ByRef rowSymbolList As List(Of String), ByRef operatorList As List(Of String))
            sFormula = sFormula.Replace("=", "").TrimStart
            Dim dummyZeile As String = ""
            For Each c As Char In sFormula
                If isOperator(c) Then
                    operatorList.Add(c)
                    rowSymbolList.Add(dummyZeile)
                    dummyZeile = ""
                Else
                    dummyZeile = dummyZeile + c
                End If
            Next
            rowSymbolList.Add(dummyZeile)
        End Sub

        ''' <summary>
        ''' The four characters treated as operators, the same set CalculateSum splits formulas on.
        ''' </summary>
        Private ReadOnly Property isOperator(ByVal c As Char) As Boolean
            Get
                Return New Char() {"+"c, "-"c, "*"c, "/"c}.Contains(c)
            End Get
        End Property

#End Region

    End Class

End Namespace
