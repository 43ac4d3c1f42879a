' Loads cost entries from the SQL Server tables tblKosten and tblKostenDetails into the parent
' collection, and writes changed entries back. Fill builds a SELECT narrowed by file-number range,
' date range and invoice number. It then passes each row through a chain of *OK checks that fill
' an item and throw to drop rows that fail the filter; rows that pass become typed items by cost
' type and are added to the parent. Save walks the changed items, has Convert turn each one into
' up to two SQL statements (main table and details table), and runs them on the connection for the
' item's pool. Sorting, list access and new-item creation go to the parent collection, and hourly
' rates are read from a key file once and cached.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Linq
Imports System.Windows.Forms

Imports galvolin.stm.Sachbearbeiter
Imports System.Text.RegularExpressions
Imports System.IO

Imports galvolin.common.interfaces
Imports galvolin.common.ramain
Imports galvolin.common.contracts

Namespace Kosten
    <Serializable()> _
    Class clsSQL
        Implements IKostenDaten

        ''' <summary>
        ''' Set through the interface but not read anywhere in this class.
        ''' </summary>
        Private m_barchiviert As Boolean
        Public WriteOnly Property archiviert() As Boolean Implements IKostenDaten.archiviert
            Set(ByVal value As Boolean)
                m_barchiviert = value
            End Set
        End Property

        Private m_Konvertierung As Boolean
        Public WriteOnly Property konvertierung() As Boolean Implements IKostenDaten.konvertierung
            Set(ByVal value As Boolean)
                m_Konvertierung = value
            End Set
        End Property


        ''' <summary>
        ''' Used only as the name of the DataTable that receives query results; the SQL text names
        ''' the tables directly.
        ''' </summary>
        Private Const TableName As String = "tblKosten"

        Public Event Progress(ByVal Percentage As Integer) Implements IKostenDaten.Progress
        Public Event Status(ByVal [Text] As String) Implements IKostenDaten.Status

        Private m_lstKostenarten As List(Of clsKostenArt)
        ''' <summary>
        ''' Cache of hourly-rate keys and amounts, filled lazily by GetHonorarBetrag on first use
        ''' and kept for the life of this instance.
        ''' </summary>
        Private m_lstZeithonorare As List(Of strucStundensatz)
        Private m_lstAktenDetails As List(Of strucAktenDetails)
        ''' <summary>
        ''' Collection that receives every item built by Fill and AddNewCore; sorting and list
        ''' access are delegated to it.
        ''' </summary>
        Private m_Parent As clsKostenDaten

        ''' <summary>
        ''' Items created here get Me as their owner, while finished items are stored in Parent.
        ''' </summary>
        Public Sub New(ByRef Parent As clsKostenDaten)
            m_Parent = Parent
        End Sub

        Private m_bReadOnly As Boolean
        Private Property bReadOnly() As Boolean Implements IKostenDaten.bReadOnly
            Get
                Return m_bReadOnly
            End Get
            Set(ByVal value As Boolean)
                m_bReadOnly = value
            End Set
        End Property

        ''' <summary>
        ''' Builds the filtered query, turns each returned row into a typed cost item and appends it
        ''' to the parent. Rows that fail any check are skipped without stopping the loop. Always
        ''' returns 0.
        ''' </summary>
        Private Function Fill(ByRef CFilter As clsKostenFilter) As Integer Implements IKostenDaten.Fill
            Dim aktRoutinen As New galvolin.stm.clsAktenroutinen


            ' The LEFT OUTER JOIN keeps entries that have no details row; their detail columns
            ' come back as DBNull.
            Dim SQL = "SELECT dbo.tblKosten.*, dbo.tblKostenDetails.* FROM dbo.tblKosten LEFT OUTER JOIN " & _
            "dbo.tblKostenDetails ON dbo.tblKosten.GUIDKosten = dbo.tblKostenDetails.FK_GUIDKosten"

            ' The numeric file-number range is applied in SQL only when both bounds are positive;
            ' AkteOK filters again per row.
            If CFilter.iAktenValue.von > 0 And CFilter.iAktenValue.bis > 0 Then
                SQL &= " WHERE (dAktenNr BETWEEN " & CFilter.iAktenValue.von & " AND " & CFilter.iAktenValue.bis & ")"
            End If

            Dim DBAdapter As SqlDataAdapter
            Dim dtblKosten As DataTable
            Dim lCircs As Integer

            ' The date clause is added only when both bounds were moved off their min/max
            ' defaults. Style 104 tells CONVERT to read the dd.mm.yyyy text that ToShortDateString
            ' produces under a German culture.
            If CFilter.dtDatum.von > DateTime.MinValue And CFilter.dtDatum.bis < DateTime.MaxValue Then
                SQL &= If(SQL.Contains("WHERE"), " AND", " WHERE") & " (dtDatum BETWEEN CONVERT(DATETIME,'" & _
                CFilter.dtDatum.von.ToShortDateString & _
                "',104) AND CONVERT(DATETIME,'" & CFilter.dtDatum.bis.ToShortDateString & "',104))"
            End If

            If Not String.IsNullOrEmpty(CFilter.Rechnungsnummer) Then
                ' Each clause checks for an existing WHERE, so the first active filter opens it
                ' and the rest append with AND.
                SQL &= If(SQL.Contains("WHERE"), " AND", " WHERE") & " (dRechnungsnummer = @Rechnungsnummer)"
            End If

            DBAdapter = New System.Data.SqlClient.SqlDataAdapter(SQL, connKosten)
            ' The invoice number is passed as a parameter, so it must be added under the same
            ' condition that put @Rechnungsnummer into the text.
            If Not String.IsNullOrEmpty(CFilter.Rechnungsnummer) Then
                DBAdapter.SelectCommand.Parameters.AddWithValue("@Rechnungsnummer", CFilter.Rechnungsnummer)
            End If
            dtblKosten = New DataTable(TableName)
            lCircs = 0

            aktRoutinen.AktenDLL_KeinenDatensatzLock = True

            DBAdapter.Fill(dtblKosten)

            ' Each row has its own Try, so a bad or filtered row affects only itself.
            For Each dtrKosten As DataRow In dtblKosten.Rows
                Try

                    Dim Item As IKostenItem = New clsKostenItem(Me)

                    Item.ID = dtrKosten.Item("GUIDKosten").ToString

                    Item.State = eKostenState.keStateSaved

                    ' AkteOK runs first; a file number that does not match the pattern throws
                    ' "MatchFailed", which the handler below drops silently.
                    AkteOK(dtrKosten.Item("sAktenNr").ToString, Item, CFilter)

                    ' An invoice number of 0 means not billed. Item.RgNr is set only for positive
                    ' numbers, and DatumOK later relies on it, so this step must come before
                    ' DatumOK.
                    If Decimal.Parse(dtrKosten.Item("dRechnungsnummer").ToString) > 0 Then
                        Item.State = Item.State Or eKostenState.keStateBilled

                        Item.RgNr = dtrKosten.Item("dRechnungsnummer").ToString
                    End If

                    DatumOK(DateTime.Parse(dtrKosten.Item("dtDatum").ToString), Item, CFilter)

                    KostenartOK(dtrKosten.Item("sTaetigkeitsschluessel").ToString, Item, CFilter)
                    BemerkungOK(dtrKosten.Item("sBemerkung").ToString, Item, CFilter)
                    SbDzOK(dtrKosten.Item("sSachbearbeiter").ToString & "|" & dtrKosten.Item("sDiktatzeichen").ToString, Item, CFilter)

                    ' An empty amount is written back as "0" so the Decimal.Parse below yields 0
                    ' instead of throwing.
                    If String.IsNullOrEmpty(dtrKosten.Item("cBetrag").ToString) Then dtrKosten.Item("cBetrag") = "0"

                    ' Nothing is passed as the filter; BetragOK does not read it.
                    BetragOK(Decimal.Parse(dtrKosten.Item("cBetrag").ToString), Item, Nothing)


                    AktenDetailsOK(Item, CFilter)



                    ' Replaces the whole state with the stored iState plus the 512 bit. Flags set
                    ' above (saved, billed, billable) are kept only if they are in the stored
                    ' value.
                    Item.State = CType(Integer.Parse(dtrKosten.Item("iState").ToString) Or 512, eKostenState)

                    ' A freshly loaded item must not count as changed, or Save would write it back
                    ' unchanged.
                    If (Item.State And eKostenState.keStateChanged) = eKostenState.keStateChanged Then
                        Item.State = Item.State And Not eKostenState.keStateChanged
                    End If

                    ' StateOK checks the billable filter against the stored state, so it has to
                    ' run after the overwrite above.
                    StateOK(Item, CFilter)

                    Item.State = Item.State And Not eKostenState.keStateInserted

                    ' A stored rate of 0 is replaced by the date-based rate, except for
                    ' Honorarauslagen. The returned value is divided by 100, so a result of 19
                    ' becomes 0.19.
                    Item.MwStSatz = CType(dtrKosten.Item("cMwstSatz"), Single)
                    If Item.MwStSatz = 0 AndAlso Not Item.Type.Equals(eKostenArt.dtHonorarauslagen) Then Item.MwStSatz = MwST_fuer_Datum(Item.Datum) / 100

                    Select Case Item.Type
                        Case eKostenArt.dtZeithonorar

                            Dim objZeithonorar As New Zeithonorar(Me)
                            Item.CopyTo(objZeithonorar)
                            objZeithonorar.HonorarSchluessel = dtrKosten.Item("sHonorarschluessel").ToString
                            ' When the RADat(696) setting contains "R", keys of length 1 or longer
                            ' than 2 are remapped through ZHonorar.map; two-character keys are
                            ' kept. The key itself is the default when the map has no entry.
                            If RAMain.RADat(696).Contains("R") Then
                                If objZeithonorar.HonorarSchluessel.Length = 1 OrElse objZeithonorar.HonorarSchluessel.Length > 2 Then
                                    objZeithonorar.HonorarSchluessel = RAMain.RAGetProfile("Mapping", objZeithonorar.HonorarSchluessel, objZeithonorar.HonorarSchluessel, RAMain.RAGetPoolOrDatFileName("ZHonorar.map", "Standard"))
                                End If
                            End If

                            objZeithonorar.HonorarBetrag = GetHonorarBetrag(objZeithonorar.HonorarSchluessel)
                            objZeithonorar.ZeitEinheit = Single.Parse(dtrKosten.Item("fZeitEinheit").ToString)


                            ' Minutes come from the first usable source: time units if positive,
                            ' else the time-of-day part of dtZeitDauer if positive, else the
                            ' start/end pair.
                            If (objZeithonorar.ZeitEinheit > 0) Then
                                objZeithonorar.Minuten = objZeithonorar.Parse(objZeithonorar.ZeitEinheit.ToString, String.Empty)
                            Else

                                If (DateTime.Parse(dtrKosten.Item("dtZeitDauer").ToString).TimeOfDay.TotalMinutes > 0) Then
                                    objZeithonorar.Minuten = objZeithonorar.Parse(CDate(dtrKosten.Item("dtZeitDauer")).ToString("G"), "")
                                Else
                                    objZeithonorar.Minuten = objZeithonorar.Parse(dtrKosten.Item("dtZeitAnfang").ToString, dtrKosten.Item("dtZeitEnde").ToString)
                                End If

                            End If

                            ' Rounds minutes up to the next multiple of the rounding step.
                            ' Example: step 15 and 37 minutes gives 37 Mod 15 = 7, so 8 is added
                            ' for 45. A step of 0 or an exact multiple leaves the value unchanged.
                            If CFilter.iRundungsMinuten > 0 AndAlso (objZeithonorar.Minuten Mod CFilter.iRundungsMinuten) > 0 Then _
                                objZeithonorar.Minuten += (CFilter.iRundungsMinuten - (objZeithonorar.Minuten Mod CFilter.iRundungsMinuten))

                            m_Parent.Add(objZeithonorar)

                        Case eKostenArt.dtReise

                            Dim objReisekosten As New Reisekosten(Me)

                            If objReisekosten.SubType = eKostenUnterart.dtsPorto Then
                                Item.MwStSatz = CType(dtrKosten.Item("cMwstSatz"), Single)
                            End If


                            Item.CopyTo(objReisekosten)

                            If Not objReisekosten.SubType = eKostenUnterart.dtsPorto Then
                                ' Prefixing "0" lets an empty column parse as 0 without changing a
                                ' real value; "12.5" becomes "012.5".
                                objReisekosten.KMSatz = CDec("0" & dtrKosten.Item("cKmPauschale").ToString)
                            End If
                            objReisekosten.Kilometer = Single.Parse("0" & dtrKosten.Item("fKmStrecke").ToString)
                            ' fAnteil is turned into the share value by AnteilFromSingle; Convert
                            ' writes it back with AnteilToSingle.
                            objReisekosten.Anteil = AnteilFromSingle(dtrKosten.Item("fAnteil").ToString)
                            m_Parent.Add(objReisekosten)

                        Case eKostenArt.dtKopie, eKostenArt.dtEDatei

                            Dim objKopien As New Kopien(Me)
                            Item.CopyTo(objKopien)
                            objKopien.Anzahl = Integer.Parse("0" & dtrKosten.Item("iStueckzahl").ToString)
                            ' With no piece count, the stored amount is kept as a fixed copy
                            ' amount. Otherwise fAnteil holds the number of colour copies.
                            If objKopien.Anzahl = 0 Then
                                objKopien.KopieBetrag = Item.Betrag
                            Else
                                If Not dtrKosten.Item("fAnteil").Equals(DBNull.Value) Then objKopien.AnzahlFarbe = Integer.Parse("0" & dtrKosten.Item("fAnteil").ToString)
                            End If
                            ' sNotariat carries the group name for copies; Convert writes it
                            ' wrapped in <Group> tags.
                            objKopien.GroupName = dtrKosten.Item("sNotariat").ToString
                            m_Parent.Add(objKopien)
                        Case eKostenArt.dtHebegebuehr

                            Dim objHebegebuehr As New Hebegebuehr(Me)
                            Item.CopyTo(objHebegebuehr)
                            objHebegebuehr.Geschaeftswert = Decimal.Parse(dtrKosten.Item("cGeschaeftswert").ToString)
                            objHebegebuehr.Notariat = dtrKosten.Item("sNotariat").ToString
                            m_Parent.Add(objHebegebuehr)

                        Case Else

                            m_Parent.Add(Item)

                    End Select


                    ' Depends on Add appending, so the last element is the object just added in
                    ' the Select above, whatever its subtype.
                    Dim objAdded = DirectCast(m_Parent(m_Parent.Count - 1), clsKostenItem)
                    ' VAT and gross are rounded to cents with banker's rounding. Example: net 100
                    ' at 0.19 gives VAT 19.00 and gross 119.00.
                    objAdded.MwStBetrag = Math.Round(System.Convert.ToSingle(objAdded.Betrag) * objAdded.MwStSatz, 2, MidpointRounding.ToEven)
                    objAdded.BruttoBetrag = Math.Round((objAdded.Betrag + objAdded.MwStBetrag), 2, MidpointRounding.ToEven)

                    ' Unless the RADat(141) setting contains "L", phone costs are treated as gross
                    ' and the net is recomputed after VAT and gross were set. Example: 100 / 1.19
                    ' = 84.03 net, with gross staying 119.00.
                    If Item.Type = eKostenArt.dtTelefon And Not RAMain.RADat(141).Contains("L") Then
                        objAdded.Betrag = System.Convert.ToSingle(objAdded.Betrag) / (1 + objAdded.MwStSatz)
                    End If

                Catch ex As ArgumentOutOfRangeException
                Catch ex As Exception
                    ' ArgumentOutOfRangeException (a row outside the filter) is caught silently by
                    ' the handler above. "MatchFailed" is also silent, and any other error is
                    ' shown to the user while the loop goes on.
                    If Not ex.Message.Equals("MatchFailed") Then MessageBox.Show(ex.Message, "Fill", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

                lCircs += 1

                ' Progress counts skipped rows as well. Example: row 3 of 12 gives 25. The loop
                ' does not run for an empty table, so the count is never 0 here.
                RaiseEvent Progress(lCircs * 100 / dtblKosten.Rows.Count)

            Next

            RaiseEvent Status(String.Concat(dtblKosten.TableName, " wird gelesen ... - OK"))

            ' Sorts the parent with sort type 0 once all rows are in, then resets the progress to
            ' 0.
            Sort(0)

            aktRoutinen = Nothing

            RaiseEvent Progress(0)
            RaiseEvent Status("Daten wurden erfolgreich gelesen.")

            Return 0

        End Function

        ''' <summary>
        ''' Returns two statements: index 0 for tblKosten and index 1 for tblKostenDetails. An empty
        ''' string means no statement is needed. Which statement is built depends on the deleted
        ''' flag first, then on whether the item already has an ID.
        ''' </summary>
        Private Function Convert(ByVal Item As IKostenItem) As String()

            Dim Fields As String = String.Empty
            Dim Values As String = String.Empty
            Dim aParts() As String
            Dim aSQL(1) As String

            Dim deletingItem As IKostenItem = Item
            aSQL(0) = String.Empty
            aSQL(1) = String.Empty

            ' A deleted item produces only a DELETE on the main table.
            If (Item.State And eKostenState.keStateDeleted) = eKostenState.keStateDeleted Then
                aSQL(0) = Join(New String() {"DELETE FROM tblKosten", _
                                             "WHERE tblKosten.GUIDKosten = '" & SqlText(Item.ID) & "'"}, " ")
            Else

                ' An existing ID means the row is already stored, so UPDATE statements are built.
                If Item.ID.Length > 0 Then

                    Dim objItem As IKostenItem = Item

                    ' Fifteen slots are used. Slots 13 and 14 hold the FROM and WHERE parts, which
                    ' the details statement below copies down and reuses.
                    ReDim aParts(14)
                    aParts(0) = "UPDATE tblKosten"
                    aParts(1) = "SET sAktenNr = '" & SqlText(objItem.Akte) & "',"
                    aParts(2) = "  dAktenNr = " & dAkteToDbl(objItem.Akte).ToString & ","
                    aParts(3) = "  dtDatum = '" & objItem.Datum & "',"
                    aParts(4) = "  sTaetigkeitsschluessel = '" & SqlText(objItem.TypeKey) & "',"
                    aParts(5) = "  sSachbearbeiter = '" & SqlText(objItem.SB) & "',"
                    ' The calculation is appended in <Berechnung> tags, which BemerkungOK strips
                    ' on load. Each apostrophe becomes a T-SQL string concatenation with CHAR(39),
                    ' which keeps the quote in the stored text.
                    aParts(6) = "  sBemerkung = '" & String.Concat(objItem.Text, (If(clsKostenArten.IsCalculationType(objItem.Type, objItem.SubType) Or objItem.Berechnung.Length = 0, "", "<Berechnung>" & objItem.Berechnung & "</Berechnung>"))).Replace("'", "' + CHAR(39) + '") & "',"

                    Select Case Item.Type
                        ' Time fees and copies get no cBetrag, so slot 7 stays Nothing and Join
                        ' turns it into an empty part. The only exception is A3 copies with a
                        ' positive fixed copy amount.
                        Case eKostenArt.dtZeithonorar, eKostenArt.dtKopie, eKostenArt.dtEDatei
                            If Item.Type = eKostenArt.dtKopie And Item.SubType = eKostenUnterart.dtsKopienGNotKG_A3 Then
                                Dim theItem As Kopien = DirectCast(Item, Kopien)
                                If theItem.KopieBetrag > 0 Then
                                    aParts(7) = "  cBetrag = " & ToDbValue(Of Decimal)(theItem.KopieBetrag) & ","
                                End If
                            End If
                        Case Else
                            aParts(7) = "  cBetrag = " & ToDbValue(Of Decimal)(objItem.Betrag) & ","
                    End Select

                    aParts(8) = "  cMwstSatz = " & ToDbValue(Of Single)(objItem.MwStSatz) & ","
                    aParts(9) = "  sWaehrung = '" & (If(objItem.Waehrung = eWaehrung.wgEUR, "EUR", "DM")) & "',"
                    ' An empty invoice number is stored as '0', which Fill reads back as not
                    ' billed.
                    aParts(10) = "  dRechnungsnummer = '" & SqlText(If(objItem.RgNr <> "", objItem.RgNr, "0")) & "',"
                    aParts(11) = "  sDiktatzeichen = '" & SqlText(objItem.DZ) & "',"
                    aParts(12) = "  iState = " & CStr(CInt(objItem.State))
                    ' T-SQL UPDATE ... FROM lets the statement name the joined details table while
                    ' updating only tblKosten.
                    aParts(13) = "FROM tblKosten LEFT OUTER JOIN tblKostenDetails ON tblKosten.GUIDKosten = tblKostenDetails.FK_GUIDKosten"
                    aParts(14) = "WHERE tblKosten.GUIDKosten = '" & SqlText(objItem.ID) & "'"

                    aSQL(0) = Join(aParts, " ")

                    ' Slot 0 is reused for the details statement. Slots 1 onward are overwritten
                    ' per type, and ReDim Preserve cuts off the old main-table parts after the
                    ' copied FROM/WHERE.
                    aParts(0) = "UPDATE tblKostenDetails"

                    Select Case objItem.Type
                        Case eKostenArt.dtReise
                            Dim theItem As Reisekosten = CType(Item, Reisekosten)
                            aParts(1) = "SET cKmPauschale = " & ToDbValue(Of Decimal)(theItem.KMSatz) & ","
                            aParts(2) = "  fKmStrecke = " & theItem.Kilometer.ToString & ","
                            aParts(3) = "  fAnteil = " & ToDbValue(Of Single)(AnteilToSingle(theItem.Anteil))
                            aParts(4) = aParts(13)
                            aParts(5) = aParts(14)
                            ReDim Preserve aParts(5)
                        Case eKostenArt.dtHebegebuehr
                            Dim theItem As Hebegebuehr = CType(Item, Hebegebuehr)
                            aParts(1) = "SET cGeschaeftswert = " & ToDbValue(Of Decimal)(theItem.Geschaeftswert) & ","
                            aParts(2) = "  sNotariat = '" & SqlText(theItem.Notariat) & "'"
                            aParts(3) = aParts(13)
                            aParts(4) = aParts(14)
                            ReDim Preserve aParts(4)
                        Case eKostenArt.dtKopie
                            Dim theItem As Kopien = CType(Item, Kopien)
                            aParts(1) = "SET iStueckzahl = " & theItem.Anzahl
                            ' The colour count shares the fAnteil column, as on load. Following
                            ' parts start with a comma because slot 1 ends without one.
                            If theItem.AnzahlFarbe > 0 Then aParts(1) &= ", fAnteil = " & theItem.AnzahlFarbe.ToString
                            If theItem.GroupName.Length > 0 Then
                                aParts(2) = ", sNotariat = '<Group>" & SqlText(theItem.GroupName) & "</Group>'"
                                aParts(3) = aParts(13)
                                aParts(4) = aParts(14)
                                ReDim Preserve aParts(4)
                            Else
                                aParts(2) = aParts(13)
                                aParts(3) = aParts(14)
                                ReDim Preserve aParts(3)
                            End If
                        Case eKostenArt.dtZeithonorar
                            Dim theItem As Zeithonorar = CType(Item, Zeithonorar)
                            ' Keys are cut at the first "=" before saving, and the item itself is
                            ' changed. Example: "A1=150" becomes "A1".
                            If theItem.HonorarSchluessel.Contains("=") Then theItem.HonorarSchluessel = theItem.HonorarSchluessel.Substring(0, theItem.HonorarSchluessel.IndexOf("="))
                            aParts(1) = "SET sHonorarschluessel = '" & SqlText(theItem.HonorarSchluessel) & "',"
                            aParts(2) = "  fZeitEinheit = " & ToDbValue(Of Double)(theItem.ZeitEinheit) & ","
                            aParts(3) = "  dtZeitDauer = '" & theItem.ZeitDauer.ToString("HH:mm") & "',"
                            aParts(4) = "  dtZeitAnfang = '" & theItem.ZeitVon.ToString("HH:mm") & "',"
                            aParts(5) = "  dtZeitEnde = '" & theItem.ZeitBis.ToString("HH:mm") & "'"
                            aParts(6) = aParts(13)
                            aParts(7) = aParts(14)
                            ReDim Preserve aParts(7)
                        ' Types without detail columns clear slot 0, which stops the details
                        ' statement from being built.
                        Case Else
                            aParts(0) = ""
                    End Select

                    If aParts(0).Length > 0 Then
                        aSQL(1) = Join(aParts, " ")
                    End If

                ElseIf String.IsNullOrEmpty(Item.ID) Then
                    ' deletingItem refers to the same object as Item, so the new GUID is also set
                    ' on the caller's item. Both INSERTs below use it.
                    deletingItem.ID = getGUID()

                    Dim objItem As IKostenItem = Item

                    Fields = "GUIDKosten, "
                    Values = "'" & SqlText(objItem.ID) & "', "

                    Fields &= "sAktenNr, dAktenNr, "
                    Values &= "'" & SqlText(objItem.Akte) & "', " & dAkteToDbl(objItem.Akte).ToString & ", "

                    Fields &= "dtDatum, sTaetigkeitsschluessel, sSachbearbeiter, sBemerkung, "
                    Values &= "'" & objItem.Datum & "', '" & SqlText(objItem.TypeKey) & "', '" & SqlText(objItem.SB) & "', "

                    ' The Bemerkung value goes with the sBemerkung name already added to Fields
                    ' above, and uses the same tag and apostrophe handling as the UPDATE.
                    Values &= "'" & String.Concat(objItem.Text, (If(clsKostenArten.IsCalculationType(objItem.Type, objItem.SubType) Or objItem.Berechnung.Length = 0, "", "<Berechnung>" & objItem.Berechnung & "</Berechnung>"))).Replace("'", "' + CHAR(39) + '") & "', "

                    Select Case Item.Type
                        Case eKostenArt.dtZeithonorar, eKostenArt.dtKopie, eKostenArt.dtEDatei
                            If Item.Type = eKostenArt.dtKopie And Item.SubType = eKostenUnterart.dtsKopienGNotKG_A3 Then
                                Dim theItem As Kopien = DirectCast(Item, Kopien)
                                If theItem.KopieBetrag > 0 Then
                                    Fields &= "cBetrag, "
                                    Values &= ToDbValue(theItem.KopieBetrag) & ", "
                                End If
                            End If
                        Case Else
                            Fields &= "cBetrag, "
                            Values &= ToDbValue(objItem.Betrag) & ", "
                    End Select

                    Fields &= "cMwstSatz, sWaehrung, iState, dRechnungsnummer, sDiktatzeichen, "
                    ' New rows get the 512 bit in iState, as Fill does on load.
                    Values &= ToDbValue(Item.MwStSatz) & ", '" & _
                        (If(objItem.Waehrung = eWaehrung.wgEUR, "EUR", "DM")) & "', " & _
                        CStr(CInt(objItem.State) Or 512) & ", '" & SqlText(If(objItem.RgNr <> "", objItem.RgNr, "0")) & "', " & _
                        "'" & SqlText(objItem.DZ) & "', "

                    Fields &= "sSource"
                    ' sSource is "File" when the data source setting is 0, otherwise empty.
                    Values &= "'" & If(CInt(modCommon.g_eDataSource) = 0, "File", "") & "'"

                    aSQL(0) = Join(New String() {"INSERT INTO tblKosten", _
                                                 "(" & Fields & ") VALUES (" & Values & ")"}, " ")

                    Fields = "FK_GUIDKosten, "
                    Values = "'" & SqlText(objItem.ID) & "', "

                    ' The details column list starts with the foreign key. Types not listed add
                    ' nothing after it.
                    Select Case objItem.Type
                        Case eKostenArt.dtReise
                            Dim theItem As Reisekosten = DirectCast(Item, Reisekosten)
                            Fields &= "cKmPauschale, fKmStrecke, fAnteil"
                            Values &= ToDbValue(theItem.KMSatz) & ", " & _
                                ToDbValue(theItem.Kilometer) & ", " & _
                                ToDbValue(AnteilToSingle(theItem.Anteil))
                        Case eKostenArt.dtHebegebuehr
                            Dim theItem As Hebegebuehr = DirectCast(Item, Hebegebuehr)
                            Fields &= "cGeschaeftswert, sNotariat"
                            Values &= ToDbValue(theItem.Geschaeftswert) & ", '" & SqlText(theItem.Notariat) & "'"
                        Case eKostenArt.dtKopie, eKostenArt.dtEDatei
                            Dim theItem As Kopien = DirectCast(Item, Kopien)
                            Fields &= "iStueckzahl"
                            Values &= theItem.Anzahl
                            If theItem.AnzahlFarbe > 0 Then Fields &= ", fAnteil" : Values &= ", " & theItem.AnzahlFarbe.ToString
                            If theItem.GroupName.Length > 0 Then Fields &= ", sNotariat" : Values &= ", '<Group>" & SqlText(theItem.GroupName) & "</Group>'"
                        Case eKostenArt.dtZeithonorar
                            Dim theItem As Zeithonorar = DirectCast(Item, Zeithonorar)

                            Fields &= "sHonorarschluessel, fZeitEinheit, dtZeitDauer, dtZeitAnfang, dtZeitEnde"
                            If theItem.HonorarSchluessel.Contains("=") Then
                                theItem.HonorarSchluessel = theItem.HonorarSchluessel.Substring(0, theItem.HonorarSchluessel.IndexOf("="))
                            End If
                            Values &= "'" & SqlText(theItem.HonorarSchluessel) & "', " & _
                                ToDbValue(theItem.ZeitEinheit) & ", " & _
                                "'" & theItem.ZeitDauer.ToString("HH:mm") & "', " & _
                                "'" & theItem.ZeitVon.ToString("HH:mm") & "', " & _
                                "'" & theItem.ZeitBis.ToString("HH:mm") & "'"
                    End Select

                    ' Values still ends with the comma after the key when no type case added
                    ' columns, so no details INSERT is made then.
                    If Not Values.Trim.EndsWith(",") Then
                        aSQL(1) = Join(New String() {"INSERT INTO tblKostenDetails", _
                            "(" & Fields & ") VALUES (" & Values & ")"}, " ")
                    End If

                End If

            End If

            Return aSQL

        End Function

        ''' <summary>
        ''' Doubles apostrophes so the value can sit inside a T-SQL string literal. Nothing becomes
        ''' an empty string.
        ''' </summary>
        Private Shared Function SqlText(ByVal value As String) As String
            If value Is Nothing Then Return String.Empty
            Return value.Replace("'", "''")
        End Function

        ''' <summary>
        ''' Writes every changed item, grouped by pool through the ordering, and returns the number
        ''' of items handled.
        ''' </summary>
        Private Function Save() As Integer Implements IKostenDaten.Save
            Dim lCircs As Integer = 0
            For Each Item As IKostenItem In From uItem In m_Parent Order By DirectCast(uItem, clsKostenItem).Poolname
                If (Item.State And eKostenState.keStateChanged) = eKostenState.keStateChanged Then
                    ' With the ZHII licence, time-fee items go to SaveToZHII and its return value
                    ' is added to the count instead of 1.
                    If bLizenzZHII AndAlso TypeOf Item Is Zeithonorar Then
                        lCircs += SaveToZHII(DirectCast(Item, Zeithonorar))
                    Else
                        ' The changed flag is cleared and saved set before Convert, so the iState
                        ' written by the statement already holds the new state.
                        Item.State = Item.State And Not eKostenState.keStateChanged
                        Item.State = Item.State Or eKostenState.keStateSaved
                        Dim aSQL As String() = Convert(Item)
                        For i As Integer = 0 To aSQL.Length - 1
                            If Not aSQL(i) = String.Empty Then
                                ' Each statement runs on the connection for the item's own pool,
                                ' so items from different pools reach their own databases.
                                Dim SQLCommand As New SqlCommand(aSQL(i), connKosten(CType(Item, clsKostenItem).Poolname))
                                SQLCommand.ExecuteNonQuery()
                            End If
                        Next
                        lCircs += 1
                    End If


                End If
            Next

            Return lCircs

        End Function

        ''' <summary>
        ''' Switches the current pool path when it differs from sDestPool, and toggles
        ''' RAChangeProperties between clear and none on each switch. Returns True only when a
        ''' switch took place.
        ''' </summary>
        Private Function PoolChanged(ByVal sDestPool As String) As Boolean

            Dim bRet As Boolean = False

            If Not sDestPool.Equals(RAMain.RAPlatz.sPoolPath) Then
                If RAMain.RAChangeProperties = RAChangeProperties.RAChangePropert_Clear Then
                    RAMain.RAPlatz.sPoolPath = sDestPool
                    RAMain.RAChangeProperties = RAChangeProperties.RAChangePropertiesNone
                Else
                    RAMain.RAChangeProperties = RAChangeProperties.RAChangePropert_Clear
                    RAMain.RAPlatz.sPoolPath = sDestPool
                End If

                bRet = True
            End If

            Return bRet

        End Function

        ''' <summary>
        ''' Takes the file number if it starts with digits, a slash and two digits, optionally
        ''' followed by a dash and one digit. The row is kept only if the number equals
        ''' Filter.sAkteNr.von and passes the numeric range or an empty filter; otherwise this
        ''' throws.
        ''' </summary>
        Private Function AkteOK(ByVal sLine As String, ByRef Item As IKostenItem, ByRef Filter As clsKostenFilter) As Boolean
            If Regex.IsMatch(sLine, "^[0-9]+/[0-9]{2}(\-[0-9])?") Then
                Item.Akte = sLine
                Item.State = Item.State Or eKostenState.keStateBillable
            Else
                Throw New Exception("MatchFailed")
            End If
            If Not (Item.Akte = Filter.sAkteNr.von) Then
                Throw New Exception("MatchFailed")
            End If
            If Item.Akte.Length > 0 Then
                If (Filter.sAkteNr.von.Length = 0) Then
                    Return True
                End If
                If Not (Item.AktenValue < Filter.iAktenValue.von Or Item.AktenValue > Filter.iAktenValue.bis) Then
                    Return True
                End If
            End If
            Throw New ArgumentOutOfRangeException("Akte")
        End Function

        ''' <summary>
        ''' Keeps the row only if the date lies within the filter range and matches the billed
        ''' filter. Indeterminate accepts both, Checked needs an invoice number and Unchecked needs
        ''' none.
        ''' </summary>
        Private Function DatumOK(ByVal sLine As DateTime, ByRef Item As IKostenItem, ByRef Filter As clsKostenFilter) As Boolean
            Try
                Item.Datum = sLine
            Catch ex As Exception
                Throw New Exception("Datum fehlerhaft" & System.Environment.NewLine & ex.Message & System.Environment.NewLine & "geprüfter Wert: " & sLine)
            End Try
            If (Item.Datum < Filter.dtDatum.von) Or (Item.Datum > Filter.dtDatum.bis) Then
                Throw New ArgumentOutOfRangeException("Datum")
            Else
                Select Case Filter.eAbgerechnete
                    Case CheckState.Indeterminate
                        Return True
                    Case CheckState.Checked
                        If Not String.IsNullOrEmpty(Item.RgNr) Then Return True
                    Case CheckState.Unchecked
                        If String.IsNullOrEmpty(Item.RgNr) Then Return True
                End Select

            End If

            Throw New ArgumentOutOfRangeException("Datum")
        End Function

        ''' <summary>
        ''' Type and SubType are checked after TypeKey is set. The filter type is a bit mask, and
        ''' dtAlle accepts everything. The row is rejected only when both subtypes are set and share
        ''' no bit, or both differ from default with one of them 0.
        ''' </summary>
        Private Function KostenartOK(ByVal sLine As String, ByRef Item As IKostenItem, ByRef Filter As clsKostenFilter) As Boolean
            Item.TypeKey = sLine

            If (Item.Type > 0) Then
                If Filter.eKostenart = eKostenArt.dtAlle Then Return True
                If (Filter.eKostenart And Item.Type) = Item.Type Then
                    If (Filter.eKostenUnterart = eKostenUnterart.dtsDefault And Item.SubType = eKostenUnterart.dtsDefault) Then
                        Return True
                    ElseIf Filter.eKostenUnterart > 0 And Item.SubType > 0 And (Filter.eKostenUnterart And Item.SubType) = 0 Then
                    Else
                        Return True
                    End If
                End If
            End If

            Throw New ArgumentOutOfRangeException("Kostenart")
        End Function

        ''' <summary>
        ''' Splits off the &lt;Berechnung&gt; part and converts "|" to line breaks. Example:
        ''' "Fahrt|Rück&lt;Berechnung&gt;2*3&lt;/Berechnung&gt;" gives Berechnung "2*3" and a
        ''' two-line text. With no tags, both IndexOf calls return -1 and the split is skipped.
        ''' </summary>
        Private Function BemerkungOK(ByVal sLine As String, ByRef Item As IKostenItem, ByRef Filter As clsKostenFilter) As Boolean

            If sLine.IndexOf("<Berechnung>") < sLine.IndexOf("</Berechnung>") Then
                Item.Berechnung = sLine.Substring(sLine.IndexOf("<Berechnung>") + "<Berechnung>".Length, sLine.IndexOf("</Berechnung>") - (sLine.IndexOf("<Berechnung>") + "<Berechnung>".Length))
                sLine = sLine.Remove(sLine.IndexOf("<Berechnung>"), sLine.IndexOf("</Berechnung>") + "</Berechnung>".Length - sLine.IndexOf("<Berechnung>"))
            End If

            Item.Text = sLine.Replace("|", System.Environment.NewLine)
            Dim text As String = Item.Text

            ' A Nothing list means no filter. Otherwise the text must equal a list entry exactly.
            If Filter.lstBemerkung Is Nothing Then
                Return True
            ElseIf Filter.lstBemerkung.Exists(Function(x) x = text) Then
                Return True
            End If

            Throw New ArgumentOutOfRangeException("Bemerkung")

        End Function

        ''' <summary>
        ''' Fill always passes "SB|DZ". Example: "MM|ab" gives SB "MM" and DZ "ab". The display name
        ''' comes from the first matching clerk in colSachbearbeiter.
        ''' </summary>
        Private Function SbDzOK(ByVal sLine As String, ByRef Item As IKostenItem, ByRef Filter As clsKostenFilter) As Boolean

            Dim aStr() As String
            Const DELIMITERCHAR As Char = "|"c

            If sLine.Contains(DELIMITERCHAR) Then
                aStr = sLine.Split(DELIMITERCHAR)
                Item.SB = aStr(0)
                Item.DZ = aStr(1)
            Else
                Item.SB = sLine
            End If

            For Each objSachbearbeiter As clsSachbearbeiter In colSachbearbeiter
                If objSachbearbeiter.AktenSachbearbeiter = Item.SB Then
                    DirectCast(Item, clsKostenItem).SachbearbeiterName = objSachbearbeiter.Key
                    Exit For
                End If
            Next

            Dim sb As String = Item.SB

            If Filter.lstSB Is Nothing Then
                Return True
            ElseIf Filter.lstSB.Exists(Function(x) x = sb) Then
                Return True
            End If

            Throw New ArgumentOutOfRangeException("SBDZ")

        End Function

        ''' <summary>
        ''' Always succeeds. It sets the amount and fixes the currency to EUR, so amounts are always
        ''' loaded as EUR.
        ''' </summary>
        Private Function BetragOK(ByVal sLine As Decimal, ByRef Item As IKostenItem, ByRef Filter As clsKostenFilter) As Boolean
            Dim aFirstChar As Char = Chr(238)
            Item.Betrag = sLine

            Item.Waehrung = eWaehrung.wgEUR

            Return True

        End Function

        ''' <summary>
        ''' Applies only to time fees. Checked needs the billable bit, Unchecked needs it absent,
        ''' and Indeterminate accepts both.
        ''' </summary>
        Private Function StateOK(ByRef Item As IKostenItem, ByRef Filter As clsKostenFilter) As Boolean
            If Item.Type = eKostenArt.dtZeithonorar Then
                If ((Item.State And eKostenState.keStateBillable) = 0) And (Filter.eAbrechenbare = CheckState.Checked) Then Throw New ArgumentOutOfRangeException("Status")
                If ((Item.State And eKostenState.keStateBillable) = eKostenState.keStateBillable) And (Filter.eAbrechenbare = CheckState.Unchecked) Then Throw New ArgumentOutOfRangeException("Status")
            End If
            Return True

        End Function

        ''' <summary>
        ''' The check is delegated to the parent, and a False result is turned into the exception
        ''' the Fill loop treats as filtered.
        ''' </summary>
        Private Function AktenDetailsOK(ByVal Item As IKostenItem, ByVal Filter As clsKostenFilter) As Boolean

            If m_Parent.AktenDetailsOK(Item, Filter) Then
                Return True
            Else
                Throw New ArgumentOutOfRangeException("AktenDetails")
            End If

        End Function

        ''' <summary>
        ''' Looks the key up in the cached rate list, loading it on the first call.
        ''' </summary>
        Private Function GetHonorarBetrag(ByVal sKey As String) As Double

            If m_lstZeithonorare Is Nothing Then m_lstZeithonorare = ListOfStundensaetze()

            Return m_lstZeithonorare.Find(Function(x) x.sSchluessel = sKey).dBetrag

        End Function

        ''' <summary>
        ''' Reads the key file chosen by the RADat(696) setting. With "R" the file is tab-separated;
        ''' otherwise it uses "=". Example: "A1=150" gives key "A1" and amount "150", the last part.
        ''' Lines with fewer than two parts are skipped. A read failure shows a warning and returns
        ''' an empty list.
        ''' </summary>
        Private Function ListOfStundensaetze() As System.Collections.Generic.List(Of strucStundensatz) Implements IKostenDaten.ListOfStundensaetze

            Dim sHonorar As String() = Nothing
            Dim sRet As New List(Of strucStundensatz)

            Try
                Dim srHonorarschluessel As StreamReader
                If RAMain.RADat(696).Contains("R") Then
                    srHonorarschluessel = New StreamReader(RARuntime.Instance.RAGetPoolOrDatFileName("honorarschluessel.msk", "Mas").ToString)
                Else
                    srHonorarschluessel = New StreamReader(RARuntime.Instance.RAGetPoolOrDatFileName("ZHonorar.txt", "STANDARD").ToString)
                End If


                sHonorar = Split(srHonorarschluessel.ReadToEnd(), vbNewLine, , CompareMethod.Binary)
                srHonorarschluessel.Close()
            Catch ex As Exception
                MessageBox.Show("Honorarschlüssel können nicht gelesen werden.", Process.GetCurrentProcess().MainWindowTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try

            If Not sHonorar Is Nothing Then
                For i As Integer = 0 To sHonorar.Length - 1
                    Dim aHonorar As String()
                    If RAMain.RADat(696).Contains("R") Then
                        aHonorar = Split(sHonorar(i), vbTab, , CompareMethod.Binary)
                    Else
                        aHonorar = Split(sHonorar(i), "=", , CompareMethod.Binary)
                    End If

                    If (aHonorar.Length > 1) Then sRet.Add(New strucStundensatz(aHonorar(0), aHonorar(aHonorar.Length - 1)))

                Next
            End If

            Return sRet

        End Function

        Private Function ListOfKostenarten() As System.Collections.Generic.List(Of clsKostenArt) Implements IKostenDaten.ListOfKostenarten
            Return clsKostenArten.SingletonInstance()
        End Function

        Private Sub Sort(ByVal SortType As Integer) Implements IKostenDaten.Sort
            m_Parent.Sort(SortType)
        End Sub

        Private ReadOnly Property ListItems() As System.Collections.Generic.IList(Of IKostenItem) Implements IKostenDaten.ListItems
            Get
                Return CType(m_Parent, IKostenDaten).ListItems
            End Get
        End Property

        Public ReadOnly Property isLocked() As Boolean Implements IKostenDaten.isLocked
            Get
                ' Always False; this source reports no lock.
                Return False
            End Get
        End Property

        Public Sub Sort(ByVal Name As String, ByVal Direction As System.ComponentModel.ListSortDirection) Implements IKostenDaten.Sort
            m_Parent.Sort(Name, Direction)
        End Sub

        ''' <summary>
        ''' Adds a new empty item to the parent. If Add throws, CancelNew is called with the item's
        ''' index and the item is still returned.
        ''' </summary>
        Protected Function AddNewCore() As Object Implements IKostenDaten.AddNewCore
            Dim Item As New clsKostenItem(Me)
            Try
                m_Parent.Add(Item)
            Catch ex As Exception
                m_Parent.CancelNew(m_Parent.IndexOf(Item))
            End Try
            Return Item
        End Function

        ''' <summary>
        ''' Returns the file numbers of entries whose activity key equals searchproperty, in
        ''' dAktenNr order, each converted to T and kept once on first occurrence. A Nothing key is
        ''' searched as an empty string.
        ''' </summary>
        Public Function FastReader(Of T)(ByVal searchproperty As String, ByVal returnproperty As String) As T() Implements IKostenDaten.FastReader
            Dim res As T() = New T() {}

            Dim SQL = "SELECT dbo.tblKosten.sAktenNr FROM dbo.tblKosten WHERE sTaetigkeitsschluessel = @searchproperty ORDER BY dAktenNr"

            Dim DBAdapter As New System.Data.SqlClient.SqlDataAdapter(SQL, connKosten)
            DBAdapter.SelectCommand.Parameters.AddWithValue("@searchproperty", If(searchproperty, String.Empty))
            Dim dt As New System.Data.DataTable(TableName)
            DBAdapter.Fill(dt)
            For Each dr As DataRow In dt.Rows
                Dim value = CType(System.Convert.ChangeType(dr("sAktenNr").ToString, GetType(T)), T)
                If Not res.Contains(value) Then
                    Array.Resize(res, res.Length + 1)
                    res(res.Length - 1) = value
                End If
            Next

            Return res

        End Function
    End Class
End Namespace
