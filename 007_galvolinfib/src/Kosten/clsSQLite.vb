' Loads and saves cost entries for legal case files in a local SQLite database, implementing the
' IKostenDaten contract for a clsKostenDaten parent list. Fill runs one joined query over
' tblKosten and tblKostenDetails, passes each row through a chain of *OK filter checks, builds a
' typed cost object and appends it to the parent. Any check can reject a row by throwing, and Fill
' swallows the rejection. Save walks the parent's changed items, has Convert turn each into one or
' two SQL statements and runs them on the shared lazily opened connection. The main-table
' statement always runs before the details statement.
Imports galvolin.common.ramain
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Data.Common


Namespace Kosten
    <Serializable()> _
    Friend Class clsSQLite
        Implements Kosten.IKostenDaten

        Private m_barchiviert, m_Konvertierung As Boolean

        Private Const TableName As String = "tblKosten"

        ''' <summary>
        ''' Adds the SQLite provider row to the "system.data" configuration table so that
        ''' DbProviderFactories.GetFactory("System.Data.SQLite") in ConnectServer can resolve it
        ''' without a config-file entry. A ConstraintException, as raised when the table already
        ''' holds a row with the same key, is ignored.
        ''' </summary>
        Shared Sub New()
            Try
                Dim sName As String = "SQLite Data Provider"
                Dim sInvariant As String = "System.Data.SQLite"
                Dim sDescription As String = ".NET Framework Data Provider for SQLite"
                Dim sType As String = "System.Data.SQLite.SQLiteFactory, System.Data.SQLite"
                Dim dsData As DataSet = TryCast(System.Configuration.ConfigurationManager.GetSection("system.data"), DataSet)
                If dsData IsNot Nothing AndAlso dsData.Tables.Count > 0 Then
                    dsData.Tables(0).Rows.Add(New Object() {sName, sDescription, sInvariant, sType})
                End If
            Catch ex As ConstraintException
            End Try
        End Sub

        Public Event Progress(ByVal Percent As Integer) Implements IKostenDaten.Progress
        Public Event Status(ByVal sMessage As String) Implements Kosten.IKostenDaten.Status
        Public WriteOnly Property archiviert() As Boolean Implements IKostenDaten.archiviert
            Set(ByVal Value As Boolean)
                m_barchiviert = Value
            End Set
        End Property
        Public WriteOnly Property konvertierung() As Boolean Implements IKostenDaten.konvertierung
            Set(ByVal Value As Boolean)
                m_Konvertierung = Value
            End Set
        End Property
        Private m_lstKostenarten As List(Of clsKostenArt)
        ''' <summary>
        ''' Cache of hourly-rate entries, filled on first use by GetHonorarBetrag and then kept for
        ''' the life of this instance.
        ''' </summary>
        Private m_lstZeithonorare As List(Of strucStundensatz)
        Private m_lstAktenDetails As List(Of strucAktenDetails)
        ''' <summary>
        ''' Parent list that Fill appends loaded items to and that Save iterates. AddNewCore, Sort
        ''' and ListItems all delegate to it.
        ''' </summary>
        Private m_Parent As clsKostenDaten

        ''' <summary>
        ''' Creates an item bound to this data source and appends it to the parent. If the add
        ''' throws, the half-added entry is cancelled by its index. The new item is returned either
        ''' way.
        ''' </summary>
        Protected Function AddNewCore() As Object Implements IKostenDaten.AddNewCore
            Dim newItem As clsKostenItem
            newItem = New clsKostenItem(Me)
            Try
                m_Parent.Add(newItem)
            Catch ex As Exception
                m_Parent.CancelNew(m_Parent.IndexOf(newItem))
            End Try
            Return newItem
        End Function

        Public Sub New(ByRef Parent As clsKostenDaten)
            MyBase.New()
            Me.m_Parent = Parent
        End Sub

        Private m_bReadOnly As Boolean

        Private Property bReadOnly() As Boolean Implements IKostenDaten.bReadOnly
            Get
                Return m_bReadOnly
            End Get
            Set(ByVal Value As Boolean)
                m_bReadOnly = Value
            End Set
        End Property


        ''' <summary>
        ''' Shared connection for every Fill and Save call on this instance; it is opened on first
        ''' access through connKosten.
        ''' </summary>
        Private m_connFK As DbConnection = Nothing
        ''' <summary>
        ''' Lazy accessor: the first read opens the database through ConnectServer, and later reads
        ''' reuse the same connection object.
        ''' </summary>
        Private ReadOnly Property connKosten() As DbConnection
            Get
                If m_connFK Is Nothing Then
                    ConnectServer()
                End If
                Return m_connFK
            End Get
        End Property

        ''' <summary>
        ''' Opens SQLiteKosten.db in the MDB folder under the pool path, with pooling off, a
        ''' 300-second default timeout and full synchronous writes. Returns True only when the
        ''' connection reports Open. Exceptions from factory lookup or Open are swallowed, so the
        ''' caller learns of failure only through the result or the connection state.
        ''' </summary>
        Private Function ConnectServer() As Boolean
            Dim bReturn As Boolean = False
            Dim ex As Exception

            If Not m_connFK Is Nothing Then
                bReturn = True
            Else

                Try
                    Dim Table As DataTable = DbProviderFactories.GetFactoryClasses
                    For Each r As DataRow In Table.Rows
                        Dim asdf As DataRow = r
                    Next
                    Dim factory As DbProviderFactory = DbProviderFactories.GetFactory("System.Data.SQLite")

                    m_connFK = factory.CreateConnection()
                    m_connFK.ConnectionString = String.Format( _
                        "Provider=SQLite Data Provider; Data Source={0}; Version=3; Pooling=False; Default Timeout=300; Synchronous=Full;", System.IO.Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "MDB", "SQLiteKosten.db"))

                    m_connFK.Open()

                Catch ex
                End Try

                If Not m_connFK Is Nothing Then
                    ' Pumps the Windows message loop while the connection is still connecting,
                    ' keeping the UI responsive until the state settles.
                    While m_connFK.State = ConnectionState.Connecting
                        Application.DoEvents()
                    End While
                End If

                bReturn = (m_connFK.State = ConnectionState.Open)

            End If


            Return bReturn


        End Function

        ''' <summary>
        ''' Reloads the parent list from the database. The optional WHERE clause narrows rows by
        ''' numeric file number and date. Each row then runs through AkteOK, DatumOK, KostenartOK,
        ''' BemerkungOK, SbDzOK, BetragOK, AktenDetailsOK and StateOK, in that order, before a
        ''' type-specific object is built. Progress is raised per row, and the return value is
        ''' always 0.
        ''' </summary>
        Private Function Fill(ByRef CFilter As clsKostenFilter) As Integer Implements Kosten.IKostenDaten.Fill

            Dim Akten As New galvolin.stm.clsAktenroutinen
            ' The LEFT OUTER JOIN keeps cost rows that have no details row; their detail columns
            ' arrive as DBNull.
            Dim s As String = "SELECT tblKosten.*, tblKostenDetails.* FROM tblKosten LEFT OUTER JOIN tblKostenDetails ON tblKosten.GUIDKosten = tblKostenDetails.FK_GUIDKosten"
            Dim dt As DataTable
            Dim rec As Integer

            ' The numeric file-number range is applied in SQL only when both bounds are positive.
            ' A half-open range is left to the per-row checks.
            If CFilter.iAktenValue.von > 0 And CFilter.iAktenValue.bis > 0 Then
                'where-Klausel
                s &= " WHERE (dAktenNr BETWEEN " & CFilter.iAktenValue.von & " AND " & CFilter.iAktenValue.bis & ")"
            End If
            ' andor-Klausel
            If CFilter.dtDatum.von > Date.MinValue And CFilter.dtDatum.bis < Date.MaxValue Then
                s &= If(s.Contains("WHERE"), " AND", " WHERE") & " (dtDatum BETWEEN '" & CFilter.dtDatum.von.ToString("yyyy-MM-dd") & "' AND '" & CFilter.dtDatum.bis.ToString("yyyy-MM-dd") & "')"
            End If

            Dim cmd As DbCommand
            Dim da As DbDataAdapter = System.Data.Common.DbProviderFactories.GetFactory(connKosten).CreateDataAdapter
            da.SelectCommand = connKosten.CreateCommand
            da.SelectCommand.CommandText = s

            dt = New DataTable
            rec = 0
            Akten.AktenDLL_KeinenDatensatzLock = True

            da.Fill(dt)

            For Each dr As DataRow In dt.Rows
                Try

                    Dim Item As IKostenItem
                    Item = New clsKostenItem(Me)
                    Item.ID = dr("GUIDKosten").ToString
                    Item.State = Kosten.eKostenState.keStateSaved
                    Call AkteOK(dr("sAktenNr").ToString, Item, CFilter)
                    Call DatumOK(DateTime.Parse(dr("dtDatum").ToString), Item, CFilter)
                    Call KostenartOK(dr("sTaetigkeitsschluessel").ToString, Item, CFilter)
                    Call BemerkungOK(dr("sBemerkung").ToString, Item, CFilter)
                    Call SbDzOK(dr("sSachbearbeiter").ToString & "|" & dr("sDiktatzeichen").ToString, Item, CFilter)
                    ' An empty amount is replaced by "0" in the row so that Decimal.Parse below
                    ' succeeds.
                    If String.IsNullOrEmpty(dr("cBetrag").ToString) Then dr("cBetrag") = "0"
                    Call BetragOK(Decimal.Parse(dr("cBetrag").ToString), Item, Nothing)
                    Call AktenDetailsOK(Item, CFilter)
                    ' The stored state is taken over with bit 512 forced on, the same bit Convert
                    ' sets on insert. The Changed flag is then cleared so that a freshly loaded
                    ' item is not written back by Save unless it is edited again.
                    Item.State = CType(Integer.Parse(dr("iState").ToString) Or 512, eKostenState)
                    If (Item.State And eKostenState.keStateChanged) = eKostenState.keStateChanged Then
                        Item.State = Item.State And Not eKostenState.keStateChanged
                    End If
                    Call StateOK(Item, CFilter)
                    ' The Billed flag is recomputed from the invoice number rather than trusted
                    ' from iState. When an invoice number above 0 exists and the filter asks for
                    ' Unchecked, the row is rejected.
                    Item.State = Item.State And Not eKostenState.keStateBilled
                    If Decimal.Parse(dr("dRechnungsnummer").ToString) > 0 Then
                        Item.State = Item.State Or Kosten.eKostenState.keStateBilled
                        Item.RgNr = dr("dRechnungsnummer").ToString
                        Select Case CFilter.eAbgerechnete
                            Case CheckState.Unchecked
                                Throw New System.ArgumentOutOfRangeException("State")
                        End Select
                    End If

                    ' A stored VAT rate of 0 is replaced by the rate for the entry date, except
                    ' for Honorarauslagen. The value from MwST_fuer_Datum is divided by 100 so it
                    ' sits on the same fractional scale that the multiplication further down
                    ' expects.
                    Item.MwStSatz = CSng(dr("cMwstSatz"))
                    If Item.MwStSatz = 0 Then
                        If Not Item.Type.Equals(Kosten.eKostenArt.dtHonorarauslagen) Then
                            Item.MwStSatz = MwST_fuer_Datum(Item.Datum) / 100
                        End If
                    End If

                    ' For subtypes, the generic item's values are copied into a new specialised
                    ' object, and that object is added to the parent instead of the item.
                    Select Case Item.Type
                        Case Kosten.eKostenArt.dtZeithonorar
                            Dim z As Zeithonorar = New Zeithonorar(Me)
                            Item.CopyTo(z)

                            z.HonorarSchluessel = dr("sHonorarschluessel").ToString
                            ' When entry 696 of RADat contains "R", keys of length 1 or longer
                            ' than 2 are mapped through the "Mapping" section of ZHonorar.map. The
                            ' key itself is the fallback.
                            If RAMain.RADat(696).Contains("R") Then
                                If z.HonorarSchluessel.Length = 1 OrElse z.HonorarSchluessel.Length > 2 Then
                                    z.HonorarSchluessel = RAMain.RAGetProfile("Mapping", z.HonorarSchluessel, z.HonorarSchluessel, RAMain.RAGetPoolOrDatFileName("ZHonorar.map", "Standard"))
                                End If
                            End If
                            z.HonorarBetrag = GetHonorarBetrag(z.HonorarSchluessel)
                            z.ZeitEinheit = Single.Parse(dr("fZeitEinheit").ToString)
                            ' Minutes come from the stored time unit when it is positive.
                            ' Otherwise they come from the stored duration when it is later than
                            ' the start time, and failing that from the start and end times.
                            If z.ZeitEinheit > 0 Then
                                z.Minuten = z.Parse(z.ZeitEinheit.ToString, String.Empty)
                            ElseIf DateTime.Parse(dr("dtZeitDauer").ToString) > DateTime.Parse(dr("dtZeitAnfang").ToString) Then
                                z.Minuten = z.Parse(CDate(dr("dtZeitDauer")).ToString("G"), "")
                            Else
                                z.Minuten = z.Parse(dr("dtZeitAnfang").ToString, dr("dtZeitEnde").ToString)
                            End If
                            ' Rounds up to the next multiple of the filter's rounding step. With a
                            ' step of 15 and 37 minutes: 37 Mod 15 = 7, so 15 - 7 = 8 is added,
                            ' giving 45. Exact multiples are left unchanged.
                            If CFilter.iRundungsMinuten > 0 AndAlso z.Minuten Mod CFilter.iRundungsMinuten > 0 Then z.Minuten += CFilter.iRundungsMinuten - z.Minuten Mod CFilter.iRundungsMinuten
                            Me.m_Parent.Add(z)
                        Case Kosten.eKostenArt.dtReise
                            Dim r As Reisekosten = New Reisekosten(Me)
                            If r.SubType = eKostenUnterart.dtsPorto Then
                                Item.MwStSatz = CSng(dr("cMwstSatz"))
                            End If
                            Item.CopyTo(r)
                            If r.SubType <> eKostenUnterart.dtsPorto Then
                                ' The leading "0" makes an empty column parse as 0; for a value
                                ' such as "12,5" the extra zero does not change the number.
                                r.KMSatz = CDec("0" & dr.Item("cKmPauschale").ToString)
                            End If
                            r.Kilometer = Single.Parse("0" & dr.Item("fKmStrecke").ToString)
                            r.Anteil = AnteilFromSingle(dr("fAnteil").ToString)
                            Me.m_Parent.Add(r)
                        Case Kosten.eKostenArt.dtKopie, Kosten.eKostenArt.dtEDatei
                            Dim k As Kopien = New Kopien(Me)
                            Item.CopyTo(k)
                            ' An item with no piece count keeps its plain amount as the copy
                            ' amount. Otherwise the fAnteil column, when not null, is read as the
                            ' colour-copy count.
                            k.Anzahl = Int32.Parse("0" & dr.Item("iStueckzahl").ToString)
                            If k.Anzahl = 0 Then
                                k.KopieBetrag = Item.Betrag
                            Else
                                If Not dr("fAnteil").Equals(DBNull.Value) Then
                                    k.AnzahlFarbe = Int32.Parse("0" & dr.Item("fAnteil").ToString)
                                End If
                            End If
                            k.GroupName = dr("sNotariat").ToString
                            Me.m_Parent.Add(k)
                        Case Kosten.eKostenArt.dtHebegebuehr
                            Dim h As Hebegebuehr = New Hebegebuehr(Me)
                            Item.CopyTo(h)
                            h.Geschaeftswert = Decimal.Parse(dr("cGeschaeftswert").ToString)
                            h.Notariat = dr("sNotariat").ToString
                            Me.m_Parent.Add(h)

                        Case Else
                            Me.m_Parent.Add(Item)

                    End Select

                    ' The object just added is the last entry of the parent, whichever branch
                    ' above added it.
                    Dim tmp As clsKostenItem = CType(Me.m_Parent.Item(Me.m_Parent.Count - 1), clsKostenItem)
                    ' VAT and gross amounts are rounded to cents with banker's rounding. For
                    ' example, 100.00 at 0.19 gives 19.00 VAT and 119.00 gross.
                    tmp.MwStBetrag = Math.Round(System.Convert.ToSingle(tmp.Betrag) * tmp.MwStSatz, 2, MidpointRounding.ToEven)
                    tmp.BruttoBetrag = Math.Round(tmp.Betrag + tmp.MwStBetrag, 2, MidpointRounding.ToEven)
                    ' For telephone items, when entry 141 of RADat lacks "L", the amount is
                    ' divided by 1 plus the rate. For example, 119 at 0.19 becomes 100. This
                    ' happens after the VAT and gross amounts were set from the undivided value.
                    If (Item.Type = eKostenArt.dtTelefon And Not RAMain.RADat(141).Contains("L")) Then
                        tmp.Betrag = System.Convert.ToSingle(tmp.Betrag) / (1 + tmp.MwStSatz)
                    End If
                    tmp = Nothing

                Catch exAOOR As ArgumentOutOfRangeException

                Catch ex As Exception
                    If Not (ex.Message.Equals("MatchFailed")) Then
                        MessageBox.Show(ex.Message, "Fill", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If


                End Try

                rec += 1

                ' Progress is a percentage of rows read; for example, row 3 of 12 reports 25. An
                ' empty result never enters the loop, so no division by zero occurs.
                RaiseEvent Progress(CInt(rec * 100 / dt.Rows.Count))
            Next

            RaiseEvent Status(dt.TableName & " wird gelesen ... - OK")

            Me.Sort(0)

            Akten = Nothing

            RaiseEvent Progress(0)
            RaiseEvent Status("Daten wurden erfolgreich gelesen.")


            Return 0

        End Function

        ''' <summary>
        ''' Doubles single quotes so a value fits inside an SQL string literal; for example, a'b
        ''' becomes a''b. Nothing becomes an empty string.
        ''' </summary>
        Private Shared Function SqlText(ByVal sValue As String) As String
            Return If(sValue, String.Empty).Replace("'", "''")
        End Function

        ''' <summary>
        ''' Turns one item into up to two SQL statements. Index 0 targets tblKosten and index 1
        ''' targets tblKostenDetails; an entry stays empty when nothing is to run. A Deleted flag
        ''' yields a DELETE, a non-empty ID yields UPDATEs, and an empty ID yields INSERTs under a
        ''' fresh GUID.
        ''' </summary>
        Private Function Convert(ByVal Item As Kosten.IKostenItem) As String()

            Dim sCommand() As String
            Dim sColl As String = String.Empty
            Dim sVals As String = String.Empty

            Dim sReturn(1) As String
            Dim K0 As Kosten.IKostenItem = Item
            sReturn(0) = String.Empty
            sReturn(1) = String.Empty

            If (Item.State And Kosten.eKostenState.keStateDeleted) = Kosten.eKostenState.keStateDeleted Then
                '------------------------------------------------------------------------------delete
                ReDim sCommand(1)
                sCommand(0) = "DELETE FROM tblKosten"
                ' Only the tblKosten row is deleted here; no statement for tblKostenDetails is
                ' built.
                sCommand(1) = "WHERE tblKosten.GUIDKosten = '" & SqlText(Item.ID) & "'"

                sReturn(0) = Join(sCommand, " ")

            Else

                '------------------------------------------------------------------------------update
                If Item.ID.Length > 0 Then

                    ' Fifteen slots are joined with spaces. Slot 13 is never set, and slot 7 stays
                    ' unset for time-fee, copy and e-file items other than the A3 notary copy
                    ' case, so those updates leave cBetrag unchanged.
                    ReDim sCommand(14)
                    sCommand(0) = "UPDATE tblKosten"
                    sCommand(1) = "SET sAktenNr = '" & SqlText(K0.Akte) & "',"
                    sCommand(2) = "  dAktenNr = " & dAkteToDbl(K0.Akte).ToString & ","
                    sCommand(3) = "  dtDatum = '" & K0.Datum.ToString("yyyy-MM-dd") & "',"
                    sCommand(4) = "  sTaetigkeitsschluessel = '" & SqlText(K0.TypeKey) & "',"
                    sCommand(5) = "  sSachbearbeiter = '" & SqlText(K0.SB) & "',"
                    ' A calculation text is appended inside <Berechnung> tags unless the type is a
                    ' calculation type or the text is empty. BemerkungOK strips these tags out
                    ' again on load.
                    sCommand(6) = "  sBemerkung = '" & SqlText(String.Concat(K0.Text, If(clsKostenArten.IsCalculationType(K0.Type, K0.SubType) Or K0.Berechnung.Length = 0, "", "<Berechnung>" & K0.Berechnung & "</Berechnung>"))) & "',"
                    Select Case Item.Type
                        Case Kosten.eKostenArt.dtZeithonorar, Kosten.eKostenArt.dtKopie, Kosten.eKostenArt.dtEDatei
                            If Item.Type = eKostenArt.dtKopie And Item.SubType = eKostenUnterart.dtsKopienGNotKG_A3 Then
                                Dim kGnotKG As Kopien = CType(Item, Kopien)
                                If kGnotKG.KopieBetrag > 0 Then
                                    sCommand(7) = "  cBetrag = " & ToDbValue(kGnotKG.KopieBetrag) & ","
                                Else
                                    'aktuelle lt A3 keine kopien für notKG-Abrechnung vorhanden
                                End If
                            Else
                                'Aktuell geändert werden die hier strukturierten Kosten nur in Bemerkung
                                'Wenn die vv, wie beim RV, nur über Bemerkung abgewickelt werden können, müssen sämtliche Werte aus strucKostenart -cCalculation und entsprechendem Selectcase genommen werden
                            End If

                        Case Else
                            sCommand(7) = "  cBetrag = " & ToDbValue(K0.Betrag) & ","
                    End Select
                    sCommand(8) = "  cMwstSatz = " & ToDbValue(K0.MwStSatz) & ","
                    sCommand(9) = "  sWaehrung = '" & If(K0.Waehrung = eWaehrung.wgEUR, "EUR", "DM") & "',"
                    ' The invoice number is written unquoted as a number, with an empty value
                    ' becoming 0. Fill treats any value above 0 as billed.
                    sCommand(10) = "  dRechnungsnummer = " & If(K0.RgNr <> String.Empty, K0.RgNr, "0") & ","
                    sCommand(11) = "  sDiktatzeichen = '" & SqlText(K0.DZ) & "',"
                    sCommand(12) = "  iState = " & CInt(K0.State)
                    sCommand(14) = "WHERE tblKosten.GUIDKosten = '" & SqlText(K0.ID) & "'"

                    sReturn(0) = Join(sCommand, " ")

                    '---------------------------------------------------------------

                    sCommand(0) = "UPDATE tblKostenDetails"
                    sCommand(14) = "WHERE tblKostenDetails.FK_GUIDKosten = '" & SqlText(Item.ID) & "'"

                    Select Case K0.Type
                        Case Kosten.eKostenArt.dtReise
                            Dim K1 As Reisekosten = CType(Item, Reisekosten)
                            sCommand(1) = "SET cKmPauschale = " & ToDbValue(K1.KMSatz) & ","
                            sCommand(2) = "  fKmStrecke = " & K1.Kilometer.ToString & ","
                            sCommand(3) = "  fAnteil = " & ToDbValue(AnteilToSingle(K1.Anteil))
                            ' Slot 13 was never assigned, so this copies an empty entry ahead of
                            ' the WHERE clause.
                            sCommand(4) = sCommand(13)
                            sCommand(5) = sCommand(14)
                            ReDim Preserve sCommand(5)

                        Case Kosten.eKostenArt.dtHebegebuehr
                            Dim K2 As Hebegebuehr = CType(Item, Hebegebuehr)
                            sCommand(1) = "SET cGeschaeftswert = " & ToDbValue(K2.Geschaeftswert) & ","
                            sCommand(2) = "  sNotariat = '" & SqlText(K2.Notariat) & "'"
                            sCommand(3) = sCommand(13)
                            sCommand(4) = sCommand(14)
                            ReDim Preserve sCommand(4)

                        Case Kosten.eKostenArt.dtKopie
                            Dim K3 As Kopien = CType(Item, Kopien)
                            sCommand(1) = "SET iStueckzahl = " & K3.Anzahl
                            If K3.AnzahlFarbe > 0 Then
                                sCommand(1) = sCommand(1) & ", fAnteil = " & K3.AnzahlFarbe.ToString
                            End If
                            If K3.GroupName.Length > 0 Then
                                ' Slot 1 has no trailing comma, so this fragment starts with its
                                ' own comma. The group name is wrapped in <Group> tags in
                                ' sNotariat.
                                sCommand(2) = ", sNotariat = '<Group>" & SqlText(K3.GroupName) & "</Group>'"
                                sCommand(3) = sCommand(13)
                                sCommand(4) = sCommand(14)
                                ReDim Preserve sCommand(4)
                            Else
                                sCommand(2) = sCommand(13)
                                sCommand(3) = sCommand(14)
                                ReDim Preserve sCommand(3)
                            End If

                        Case Kosten.eKostenArt.dtZeithonorar
                            Dim K4 As Kosten.Zeithonorar = CType(Item, Kosten.Zeithonorar)
                            ' Anything from the first "=" onward is cut off the key, on the item
                            ' itself, before saving. For example, "AB=120" is stored as "AB".
                            If K4.HonorarSchluessel.Contains("=") Then
                                K4.HonorarSchluessel = K4.HonorarSchluessel.Substring(0, K4.HonorarSchluessel.IndexOf("="))
                            End If
                            sCommand(1) = "SET sHonorarschluessel = '" & SqlText(K4.HonorarSchluessel) & "',"
                            sCommand(2) = "  fZeitEinheit = " & ToDbValue(K4.ZeitEinheit) & ","
                            sCommand(3) = "  dtZeitDauer = '" & K4.ZeitDauer.ToString("HH:mm") & "',"
                            sCommand(4) = "  dtZeitAnfang = '" & K4.ZeitVon.ToString("HH:mm") & "',"
                            sCommand(5) = "  dtZeitEnde = '" & K4.ZeitBis.ToString("HH:mm") & "'"
                            sCommand(6) = sCommand(13)
                            sCommand(7) = sCommand(14)
                            ReDim Preserve sCommand(7)

                        ' Types without detail columns, E-Datei included, blank slot 0 so that no
                        ' details UPDATE is produced.
                        Case Else
                            sCommand(0) = ""
                    End Select
                    If sCommand(0).Length > 0 Then sReturn(1) = Join(sCommand, " ")

                    '------------------------------------------------------------------------------insert
                ElseIf Item.ID.Length = 0 Then

                    ' The new GUID is assigned to the item itself, so a later save of the same
                    ' item takes the UPDATE path.
                    K0.ID = getGUID()

                    sColl = "GUIDKosten, "
                    sVals = "'" & SqlText(K0.ID) & "', "

                    sColl = sColl & "sAktenNr, dAktenNr, "
                    sVals = sVals & "'" & SqlText(K0.Akte) & "', " & dAkteToDbl(K0.Akte).ToString & ", "

                    sColl = sColl & "dtDatum, sTaetigkeitsschluessel, sSachbearbeiter, sBemerkung, "
                    sVals = sVals & "'" & K0.Datum.ToString("yyyy-MM-dd") & "', '" & SqlText(K0.TypeKey) & "', '" & SqlText(K0.SB) & "', "
                    sVals = sVals & "'" & SqlText(String.Concat(K0.Text, If(clsKostenArten.IsCalculationType(K0.Type, K0.SubType) Or K0.Berechnung.Length = 0, "", "<Berechnung>" & K0.Berechnung & "</Berechnung>"))) & "', "

                    Select Case Item.Type
                        Case Kosten.eKostenArt.dtZeithonorar, Kosten.eKostenArt.dtKopie, Kosten.eKostenArt.dtEDatei
                            If Item.Type = eKostenArt.dtKopie And Item.SubType = eKostenUnterart.dtsKopienGNotKG_A3 Then
                                Dim kGnotKG As Kopien = CType(Item, Kopien)
                                If kGnotKG.KopieBetrag > 0 Then
                                    sColl = sColl & "cBetrag, "
                                    sVals = sVals & ToDbValue(kGnotKG.KopieBetrag) & ", "
                                Else
                                    'aktuelle lt A3 keine kopien für notKG-Abrechnung vorhanden
                                End If
                            Else
                                'Aktuell geändert werden die hier strukturierten Kosten nur in Bemerkung
                                'Wenn die vv, wie beim RV, nur über Bemerkung abgewickelt werden können, müssen sämtliche Werte aus strucKostenart -cCalculation und entsprechendem Selectcase genommen werden
                            End If

                        Case Else
                            sColl = sColl & "cBetrag, "
                            sVals = sVals & ToDbValue(K0.Betrag) & ", "
                    End Select

                    sColl = sColl & "cMwstSatz, sWaehrung, iState, dRechnungsnummer, sDiktatzeichen, "
                    ' The inserted iState always carries bit 512 in addition to the item's flags.
                    sVals = sVals & ToDbValue(Item.MwStSatz) & ", '" & If(K0.Waehrung = eWaehrung.wgEUR, "EUR", "DM") & "', " & (CInt(K0.State) Or 512) & ", " & If(K0.RgNr <> String.Empty, K0.RgNr, "0") & ", '" & SqlText(K0.DZ) & "', "

                    sColl = sColl & "sSource"
                    ' sSource is "File" only when the global data source is the file system;
                    ' otherwise it is an empty string.
                    sVals = sVals & "'" & If(g_eDataSource = eDataSource.dsFileSystem, "File", "") & "'"

                    ReDim sCommand(1)
                    sCommand(0) = "INSERT INTO tblKosten"
                    sCommand(1) = "(" & sColl & ") VALUES (" & sVals & ")"
                    sReturn(0) = Join(sCommand, " ")

                    sColl = "FK_GUIDKosten, "
                    sVals = "'" & SqlText(K0.ID) & "', "

                    Select Case K0.Type
                        Case Kosten.eKostenArt.dtReise
                            Dim k1 As Reisekosten = CType(Item, Reisekosten)
                            sColl = sColl & "cKmPauschale, fKmStrecke, fAnteil"
                            sVals = sVals & ToDbValue(k1.KMSatz) & ", " & ToDbValue(k1.Kilometer) & ", " & ToDbValue(AnteilToSingle(k1.Anteil))
                        Case Kosten.eKostenArt.dtHebegebuehr
                            Dim k2 As Hebegebuehr = CType(Item, Hebegebuehr)
                            sColl = sColl & "cGeschaeftswert, sNotariat"
                            sVals = sVals & ToDbValue(k2.Geschaeftswert) & ", '" & SqlText(k2.Notariat) & "'"
                        Case Kosten.eKostenArt.dtKopie, Kosten.eKostenArt.dtEDatei
                            Dim k3 As Kopien = CType(Item, Kopien)
                            sColl = sColl & "iStueckzahl"
                            sVals = sVals & k3.Anzahl
                            If k3.AnzahlFarbe > 0 Then
                                sColl = sColl & ", fAnteil"
                                sVals = sVals & ", " & k3.AnzahlFarbe.ToString
                            End If
                            If k3.GroupName.Length > 0 Then
                                sColl = sColl & ", sNotariat"
                                sVals = sVals & ", '<Group>" & SqlText(k3.GroupName) & "</Group>'"
                            End If


                        Case Kosten.eKostenArt.dtZeithonorar
                            Dim k4 As Kosten.Zeithonorar = CType(Item, Kosten.Zeithonorar)
                            sColl = sColl & "sHonorarschluessel, fZeitEinheit, dtZeitDauer, dtZeitAnfang, dtZeitEnde"
                            If k4.HonorarSchluessel.Contains("=") Then
                                k4.HonorarSchluessel = k4.HonorarSchluessel.Substring(0, k4.HonorarSchluessel.IndexOf("="))
                            End If
                            sVals = sVals & "'" & SqlText(k4.HonorarSchluessel) & "', " & ToDbValue(k4.ZeitEinheit) & ", '" & k4.ZeitDauer.ToString("HH:mm") & "', '" & k4.ZeitVon.ToString("HH:mm") & "', '" & k4.ZeitBis.ToString("HH:mm") & "'"

                    End Select
                    ' When no type-specific columns were added, sVals still ends with the comma
                    ' after the GUID. For example, "'guid', " trims to end with ",", so no details
                    ' INSERT is produced.
                    If Not sVals.Trim.EndsWith(",") Then
                        ReDim sCommand(1)
                        sCommand(0) = "INSERT INTO tblKostenDetails"
                        sCommand(1) = "(" & sColl & ") VALUES (" & sVals & ")"
                        sReturn(1) = Join(sCommand, " ")
                    End If

                End If
            End If

            K0 = Nothing
            Return sReturn

        End Function

        ''' <summary>
        ''' Writes every item flagged Changed, in pool-name order, and returns how many were
        ''' written. The flags are switched to Saved before Convert, so the stored iState already
        ''' reflects the saved state. Time-fee items go to SaveToZHII when bLizenzZHII is set, and
        ''' its result is added to the count. Statements run one by one on the shared connection.
        ''' </summary>
        Private Function Save() As Integer Implements Kosten.IKostenDaten.Save

            Dim ar() As String
            Dim rec As Integer = 0

            For Each kostenItem As IKostenItem In From li As IKostenItem In m_Parent Order By DirectCast(li, clsKostenItem).Poolname

                If (kostenItem.State And Kosten.eKostenState.keStateChanged) = Kosten.eKostenState.keStateChanged Then
                    If bLizenzZHII AndAlso TypeOf (kostenItem) Is Zeithonorar Then
                        rec += SaveToZHII(DirectCast(kostenItem, Zeithonorar))

                    Else

                        kostenItem.State = kostenItem.State And Not (eKostenState.keStateChanged)
                        kostenItem.State = kostenItem.State Or eKostenState.keStateSaved
                        ar = Convert(kostenItem)
                        ' The tblKosten statement runs before the details statement, so on insert
                        ' the parent row exists before the row that references its GUID.
                        For i As Integer = 0 To ar.Length - 1
                            If Not ar(i) = String.Empty Then
                                Dim cmd As DbCommand = connKosten.CreateCommand
                                cmd.CommandText = ar(i)
                                cmd.CommandType = CommandType.Text
                                cmd.ExecuteNonQuery()
                            End If
                        Next
                        rec += 1
                    End If
                End If
            Next kostenItem

            Return rec

        End Function

        ''' <summary>
        ''' Returns True when the target pool differs from the current one. Each change toggles
        ''' RAChangeProperties: a Pending state becomes Finished, and any other state becomes
        ''' Pending, with the pool path updated in both cases.
        ''' </summary>
        Private Function PoolChanged(ByVal sDestPool As String) As Boolean
            Dim bPoolChanged As Boolean = False

            If Not sDestPool.Equals(RAMain.RAPlatz.sPoolPath) Then

                If RAMain.RAChangeProperties = galvolin.common.contracts.RAChangeProperties.Pending Then
                    RAMain.RAPlatz.sPoolPath = sDestPool
                    RAMain.RAChangeProperties = galvolin.common.contracts.RAChangeProperties.Finished
                Else
                    RAMain.RAChangeProperties = galvolin.common.contracts.RAChangeProperties.Pending
                    RAMain.RAPlatz.sPoolPath = sDestPool
                End If

                bPoolChanged = True
            End If

            Return bPoolChanged
        End Function


        ''' <summary>
        ''' Accepts a file number such as "123/24" or "123/24-1" at the start of the value and marks
        ''' the item billable. A non-matching value, or one not exactly equal to Filter.sAkteNr.von,
        ''' raises "MatchFailed", which Fill drops without a message. Past that, the item passes
        ''' when the filter text is empty or its numeric value lies within the iAktenValue bounds.
        ''' </summary>
        Private Function AkteOK(ByVal sLine As String, ByRef Item As IKostenItem, ByRef Filter As clsKostenFilter) As Boolean

            If Regex.IsMatch(sLine, "^[0-9]+/[0-9]{2}(\-[0-9])?") Then
                Item.Akte = sLine
                Item.State = Item.State Or eKostenState.keStateBillable
            Else
                Throw New Exception("MatchFailed")
            End If

            If Not Item.Akte = Filter.sAkteNr.von Then
                Throw New Exception("MatchFailed")
            End If

            If Not Item.Akte.Length > 0 Then
            ElseIf Filter.sAkteNr.von.Length = 0 Then
                Return True
            ElseIf Item.AktenValue < Filter.iAktenValue.von Or Item.AktenValue > Filter.iAktenValue.bis Then
            Else
                Return True
            End If

            Throw New ArgumentOutOfRangeException("Akte")

        End Function


        ''' <summary>
        ''' Keeps the item when its date lies inside the filter bounds and the invoice filter fits.
        ''' Checked needs an invoice number, Unchecked needs none, and Indeterminate accepts all.
        ''' Any other outcome throws ArgumentOutOfRangeException, which Fill treats as a silent
        ''' rejection.
        ''' </summary>
        Private Function DatumOK(ByVal sLine As Date, ByRef Item As IKostenItem, ByRef Filter As clsKostenFilter) As Boolean

            Try
                Item.Datum = sLine
            Catch ex As Exception
                Throw New Exception("Datum fehlerhaft" & Environment.NewLine & ex.Message & Environment.NewLine & "geprüfter Wert: " & sLine)
            End Try

            If Not (Item.Datum < Filter.dtDatum.von Or Item.Datum > Filter.dtDatum.bis) Then

                Select Case Filter.eAbgerechnete
                    Case CheckState.Checked
                        If Not (String.IsNullOrEmpty(Item.RgNr)) Then Return True
                    Case CheckState.Indeterminate
                        Return True
                    Case CheckState.Unchecked
                        If String.IsNullOrEmpty(Item.RgNr) Then Return True
                End Select

            End If

            Throw New ArgumentOutOfRangeException("Datum")

        End Function

        ''' <summary>
        ''' Setting TypeKey derives Type and SubType. A non-positive type is rejected. With dtAlle
        ''' any positive type passes; otherwise the item's type bits must all be in the filter.
        ''' Subtypes reject only when both filter and item subtypes are positive and share no bit.
        ''' </summary>
        Private Function KostenartOK(ByVal sLine As String, ByRef Item As IKostenItem, ByRef Filter As clsKostenFilter) As Boolean

            Item.TypeKey = sLine

            If Item.Type > 0 Then
                If Filter.eKostenart = Kosten.eKostenArt.dtAlle Then
                    Return True
                Else
                    If (Filter.eKostenart And Item.Type) = Item.Type Then
                        If Filter.eKostenUnterart = eKostenUnterart.dtsDefault And Item.SubType = eKostenUnterart.dtsDefault Then
                            Return True
                        ElseIf Not (Filter.eKostenUnterart > 0 And Item.SubType > 0 And (Filter.eKostenUnterart And Item.SubType) = 0) Then
                            Return True
                        End If
                    End If
                End If
            End If

            Throw New ArgumentOutOfRangeException("Kostenart")

        End Function

        Private Function BemerkungOK(ByVal sLine As String, ByRef Item As IKostenItem, ByRef Filter As clsKostenFilter) As Boolean

            ' When both tags are present in order, the text between them becomes Berechnung and
            ' the tagged part is removed. For example, "Fahrt<Berechnung>2*5</Berechnung>" gives
            ' "2*5" and "Fahrt". Without tags both indexes are -1, so nothing is extracted.
            If sLine.IndexOf("<Berechnung>") < sLine.IndexOf("</Berechnung>") Then
                Item.Berechnung = sLine.Substring(sLine.IndexOf("<Berechnung>") + "<Berechnung>".Length, (sLine.IndexOf("</Berechnung>") - (sLine.IndexOf("<Berechnung>") + "<Berechnung>".Length)))
                sLine = sLine.Remove(sLine.IndexOf("<Berechnung>"), sLine.IndexOf("</Berechnung>") + "</Berechnung>".Length - sLine.IndexOf("<Berechnung>"))
            End If
            ' Pipe characters stored in the remark become line breaks in the item's text.
            Item.Text = sLine.Replace("|", Environment.NewLine)
            Dim sText As String = Item.Text

            ' A filter list of Nothing accepts every remark; otherwise the text must equal an
            ' entry exactly.
            If Filter.lstBemerkung Is Nothing Then
                Return True
            ElseIf Filter.lstBemerkung.Exists(Function(x) x = sText) Then
                Return True
            End If

            Throw New ArgumentOutOfRangeException("Bemerkung")

        End Function

        ''' <summary>
        ''' prüft, ob ein Sachbearbeiter im Ursprungs-File vorkam
        ''' </summary>
        Private Function SbDzOK(ByVal sLine As String, ByRef Item As IKostenItem, ByRef Filter As clsKostenFilter) As Boolean
            ' Fill always passes "SB|DZ", so both parts are set. The matching Sachbearbeiter key,
            ' if any, is stored as the display name.
            Dim cSep As Char = "|"c
            If sLine.Contains(cSep) Then
                Dim ar() As String = sLine.Split(cSep)
                Item.SB = ar(0)
                Item.DZ = ar(1)
            Else
                Item.SB = sLine
            End If
            For Each sb As galvolin.stm.Sachbearbeiter.clsSachbearbeiter In modCommon.colSachbearbeiter
                If sb.AktenSachbearbeiter = Item.SB Then
                    DirectCast(Item, clsKostenItem).SachbearbeiterName = sb.Key
                    Exit For
                End If
            Next
            Dim sSB As String = Item.SB

            If Filter.lstSB Is Nothing Then
                Return True
            ElseIf Not Filter.lstSB.Exists(Function(x) x = sSB) Then
                'do nothing
            Else
                Return True
            End If

            Throw New ArgumentOutOfRangeException("SBDZ")
        End Function

        ''' <summary>
        ''' Every loaded amount is taken as-is and marked as Euro; this check never rejects a row.
        ''' </summary>
        Private Function BetragOK(ByVal sLine As Decimal, ByRef Item As IKostenItem, ByRef Filter As clsKostenFilter) As Boolean
            Dim cSep As Char = Chr(238)
            Item.Betrag = sLine
            Item.Waehrung = eWaehrung.wgEUR
            Return True
        End Function

        ''' <summary>
        ''' Only time-fee items are checked. Together the two branches reject every such item when
        ''' eAbrechenbare is Unchecked, whatever its billable flag. All other settings and types
        ''' pass.
        ''' </summary>
        Private Function StateOK(ByRef Item As IKostenItem, ByRef Filter As clsKostenFilter) As Boolean

            Select Case Item.Type
                Case Kosten.eKostenArt.dtZeithonorar
                    If (Item.State And Kosten.eKostenState.keStateBillable) = 0 And Filter.eAbrechenbare = CheckState.Unchecked Then
                        Throw New ArgumentOutOfRangeException("Status")
                    ElseIf (Item.State And Kosten.eKostenState.keStateBillable) = Kosten.eKostenState.keStateBillable And Filter.eAbrechenbare = CheckState.Unchecked Then
                        Throw New ArgumentOutOfRangeException("Status")
                    End If
            End Select
            Return True
        End Function

        ''' <summary>
        ''' Delegates to the parent's check and turns a False result into a silent rejection in
        ''' Fill.
        ''' </summary>
        Private Function AktenDetailsOK(ByVal Item As IKostenItem, ByVal Filter As clsKostenFilter) As Boolean

            If Me.m_Parent.AktenDetailsOK(Item, Filter) Then
                Return True
            End If

            Throw New ArgumentOutOfRangeException("AktenDetails")

        End Function

        ''' <summary>
        ''' Looks up the hourly rate for a key, loading the rate list once on first use.
        ''' </summary>
        Private Function GetHonorarBetrag(ByVal sKey As String) As Double

            If Me.m_lstZeithonorare Is Nothing Then
                m_lstZeithonorare = ListOfStundensaetze()
            End If

            Return Me.m_lstZeithonorare.Find(Function(x) x.sSchluessel = sKey).dBetrag

        End Function

        ''' <summary>
        ''' Reads the rate file chosen by entry 696 of RADat: honorarschluessel.msk with
        ''' tab-separated fields when it contains "R", else ZHonorar.txt with "=" separators. Lines
        ''' are split on CRLF. Each line with at least two parts yields its first part as key and
        ''' its last part as value. A read error shows a message box and returns an empty list.
        ''' </summary>
        Private Function ListOfStundensaetze() As System.Collections.Generic.List(Of strucStundensatz) Implements Kosten.IKostenDaten.ListOfStundensaetze
            Dim s() As String = Nothing
            Dim i As Integer

            Dim lstReturn As New List(Of strucStundensatz)

            Try
                Dim sr As StreamReader
                If RAMain.RADat(696).Contains("R") Then
                    sr = New StreamReader(RARuntime.Instance.RAGetPoolOrDatFileName("honorarschluessel.msk", "Mas").ToString)
                Else
                    sr = New StreamReader(RARuntime.Instance.RAGetPoolOrDatFileName("ZHonorar.txt", "STANDARD").ToString)
                End If
                s = Split(sr.ReadToEnd, Chr(13) & Chr(10))
                sr.Close()
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            End Try

            If Not s Is Nothing Then

                For i = 0 To s.Length - 1
                    Dim h() As String
                    If RAMain.RADat(696).Contains("R") Then
                        h = Split(s(i), vbTab)
                    Else
                        h = Split(s(i), "=")
                    End If
                    If h.Length > 1 Then lstReturn.Add(New strucStundensatz(h(0), h(h.Length - 1)))
                Next

            End If

            Return lstReturn

        End Function

        ''' <summary>
        ''' Returns the shared singleton list of cost types, not a copy built per call.
        ''' </summary>
        Private Function ListOfKostenarten() As System.Collections.Generic.List(Of clsKostenArt) Implements Kosten.IKostenDaten.ListOfKostenarten

            Return clsKostenArten.SingletonInstance()

        End Function

        Private Sub Sort(ByVal SortType As Integer) Implements Kosten.IKostenDaten.Sort

            Me.m_Parent.Sort(SortType)

        End Sub

        Private ReadOnly Property ListItems() As System.Collections.Generic.IList(Of Kosten.IKostenItem) Implements Kosten.IKostenDaten.ListItems
            Get
                Return DirectCast(Me.m_Parent, Kosten.IKostenDaten).ListItems
            End Get
        End Property

        Public Sub Sort(ByVal Name As String, ByVal Direction As System.ComponentModel.ListSortDirection) Implements Kosten.IKostenDaten.Sort
            Me.m_Parent.Sort(Name, Direction)
        End Sub
        ''' <summary>
        ''' This source always reports itself as unlocked.
        ''' </summary>
        Public ReadOnly Property isLocked As Boolean Implements Kosten.IKostenDaten.isLocked
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Always returns an empty array, whatever the arguments.
        ''' </summary>
        Public Function FastReader(Of T)(searchproperty As String, returnproperty As String) As T() Implements Kosten.IKostenDaten.FastReader
            Return New T() {}
        End Function

    End Class

End Namespace
