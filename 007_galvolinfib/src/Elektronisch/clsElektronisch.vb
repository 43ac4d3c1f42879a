' Reads and writes incoming invoices (tblFibuVerbindlichkeiten) and outgoing invoices
' (tblFibuAusgangsrechnungen), along with their attached document names and electronic-signature
' markers. The backend is either per-pool .mdb files or a SQL Server catalog. The constructor
' picks the backend, creates a missing .mdb file and extends the incoming schema through appendDB,
' then builds one connection and one command through InitAdapter. Every read and write goes
' through Fill_Data, Insert_Data and Update_Data on that shared command. Writes made of several
' statements are wrapped in BeginTransaktion and then CommitTransaktion or RollbackTransaktion,
' which share oTrans and m_bBeginTrans so the helpers leave the connection open until the
' transaction ends.
Option Explicit On
Imports galvolin.common
Imports galvolin.common.global
Imports galvolin.common.ramain
Imports galvolin.common.contracts
Imports galvolin.common.contracts.Attributes.vb
Imports galvolin.common.utils
Imports galvolin.common.vb
Imports System.Data.Common
Imports System.Data.OleDb
Imports galvolin.stm

Namespace Elektronisch
    ''' <summary>
    ''' Each instance owns exactly one connection and one command, and every query method reuses
    ''' them. Only the constructor with parameters builds them; the parameterless constructor leaves
    ''' them unset.
    ''' </summary>
    Public Class clselektronisch

        'Datenbank
        'Datenbankobjekte
        Private oTrans As DbTransaction
        ''' <summary>
        ''' Created by InitAdapter. It is opened lazily by each data helper and closed by them only
        ''' when no transaction is active.
        ''' </summary>
        Private oConn As DbConnection
        ''' <summary>
        ''' Shared by all queries. CommandText and Transaction are overwritten on each call, so
        ''' calls must not interleave.
        ''' </summary>
        Private oCmd As DbCommand
        Private oDA As DbDataAdapter
        Private oParameter As DbParameter

        Private cFilter As clsFilter

        ''' <summary>
        ''' While True, Insert_Data and Update_Data keep the connection open after executing, so all
        ''' statements of a transaction run on the same open connection. CommitTransaktion and
        ''' RollbackTransaktion reset it.
        ''' </summary>
        Private m_bBeginTrans As Boolean

        ''' <summary>
        ''' Holds the reader most recently returned by Fill_Data. The connection stays open while it
        ''' is unread, and the caller is responsible for closing it.
        ''' </summary>
        Public oDRDaten As DbDataReader

        ''' <summary>
        ''' Chooses the backend. If the .mdb_300 conversion stage has not been reached, or
        ''' bSQLAbschaltet is set, it uses an .mdb file under \steuer\ausrech or \steuer\einrech.
        ''' Otherwise it uses the SQL Server catalog given by SQLCatalog. The alternative path is
        ''' stored first because appendDB and SQLCatalog read it.
        ''' </summary>
        Public Sub New(ByVal bAusgangsrechnung As Boolean, Optional sAlternativerPfad As String = "", Optional bSQLAbschaltet As Boolean = False)
            MyBase.New()

            '*** 640 Elektronische Rechnungen
            m_sAlternativerPfad = sAlternativerPfad
            ' With Or, setting bSQLAbschaltet forces the .mdb branch even after conversion to SQL
            ' Server.
            If Not RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.mdb_300) Or bSQLAbschaltet Then
                '*** Datenbankanbindung aufbauen
                Dim sDatenbank As String = RARuntime.Instance.RAPlatz.sPoolPath & "\steuer\"
                ' An alternative path replaces the pool path only for locating the file. Creation
                ' in DatenbankAnlegenAr and DatenbankAnlegenER still uses the pool path.
                If sAlternativerPfad.Length > 0 Then
                    sDatenbank = sAlternativerPfad & "\steuer\"
                End If
                If bAusgangsrechnung Then
                    sDatenbank &= "ausrech\ausrech.mdb"
                    ' A result of 0 is treated as a missing file, and the database is created
                    ' first. If creation returns False, the constructor leaves without building
                    ' any connection.
                    If RARuntime.Instance.RAFileExist(sDatenbank) = 0 Then
                        If DatenbankAnlegenAr() = False Then
                            Exit Sub
                        End If
                    End If
                Else
                    sDatenbank &= "einrech\einrech.mdb"
                    If RARuntime.Instance.RAFileExist(sDatenbank) = 0 Then
                        If DatenbankAnlegenER() = False Then
                            Exit Sub
                        End If
                    End If
                    ' Runs on every construction for incoming invoices, so the yStorniert and
                    ' ySigGeprueft columns are added to older files the first time they are
                    ' opened.
                    appendDB()
                End If

                ' The connection string can only be set after InitAdapter has created oConn, which
                ' is why this order is needed.
                InitAdapter("System.Data.OleDb")
                oConn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & sDatenbank & ";Jet OLEDB:Database Password=<DB-PASSWORT>;"
            Else

                ' Uses the SqlClient provider, with the connection string built from the place
                ' settings and SQLCatalog.
                InitAdapter("System.Data.SqlClient")
                oConn.ConnectionString = Get_Connectionstring_SQL()
            End If

        End Sub

        ''' <summary>
        ''' Empty means the pool path is used. appendDB fills it with the pool path when it is
        ''' empty, and SQLCatalog reads it when choosing the catalog name.
        ''' </summary>
        Private m_sAlternativerPfad As String = ""

        ''' <summary>
        ''' Builds a filtered list of incoming invoices for display, including subtotal and
        ''' grand-total rows. Conversion mode (KonvertierungToSQL) returns plain records for copying
        ''' to SQL Server: most filters, the document join, subtotals and the total row are skipped.
        ''' On any error it shows a message and returns Nothing.
        ''' </summary>
        Public Function anzeigen_eingangsrechnungen(ByVal m_filter As Fibu.clsFilter, Optional ByVal KonvertierungToSQL As Boolean = False) As List(Of Eingangsrechnungsdaten)

            Dim sWhere As String = String.Empty
            Dim sOrder As String = String.Empty
            Dim sJoin As String = String.Empty
            Dim lrechnummer As Integer
            Dim cRechnungsbetraggesamt As Decimal
            Dim cOffenerbetraggesamt As Decimal
            Dim cOffenerSummeBetrag As Decimal
            Dim iAdreßNummer As Integer
            Dim cRechnungsbetragSumme As Decimal
            Dim cerRechnung As Eingangsrechnungsdaten

            Dim cAdressenClass As New AdressenClass
            Dim cAdresse As Adresse

            Dim lVon As Integer = m_filter.Rechnung.sRgNummer.von
            Dim lBis As Integer = m_filter.Rechnung.sRgNummer.bis

            ' A number range of 0 means "not set". The defaults 1 and 2000000000 cover every
            ' positive invoice number and stay within Integer range.
            If lVon = 0 Then lVon = 1
            If lBis = 0 Then lBis = 2000000000

            Try
                Dim Eingangsrechnungen As New List(Of Eingangsrechnungsdaten)

                With m_filter
                    sWhere = " WHERE (tblFibuVerbindlichkeiten.lrechnungsnummer between " & lVon.ToString & " AND " & lBis.ToString & ")"

                    ' Conversion mode keeps only the number range and the electronic-only options,
                    ' so every row is carried over.
                    If Not KonvertierungToSQL Then

                        If Not .Spezial Is Nothing Then

                            If .Spezial.sEingangsrechnungsNummer.Length > 0 Then
                                sWhere &= " AND seingangsrechnung='" & MaskiereSQLText(.Spezial.sEingangsrechnungsNummer) & "'"
                            End If

                        End If

                        ' Both options off gives only settled invoices (open amount 0). Open on
                        ' and settled off gives only open ones. Both on adds no condition.
                        If Not .Optionen.bOffeneEingangsrechnungen Then
                            sWhere &= " AND cOffenerBetrag = 0"
                        ElseIf Not .Optionen.bErledigteEingangsrechnungen Then
                            sWhere &= " AND cOffenerBetrag <> 0"
                        End If

                        If .iAdressNr.von > 0 Then sWhere &= " AND ladreßnummer=" & .iAdressNr.von
                        ' A year above 2000 is the marker for "date entered", since an unset Date
                        ' has year 1. Equal from and to dates give an exact match, different dates
                        ' give a range, and only one side set gives >= or <=. A year of exactly
                        ' 2000 matches none of these branches.
                        If .Rechnung.dtRgDatum.von.Year > 2000 And .Rechnung.dtRgDatum.bis.Year > 2000 And _
                            .Rechnung.dtRgDatum.von = .Rechnung.dtRgDatum.bis Then
                            sWhere &= " AND dtrechnungsdatum =" & formatiereDatumFuerSQL(.Rechnung.dtRgDatum.von)
                        End If
                        If .Rechnung.dtRgDatum.von.Year > 2000 And .Rechnung.dtRgDatum.bis.Year > 2000 And _
                        Not .Rechnung.dtRgDatum.von = .Rechnung.dtRgDatum.bis Then
                            sWhere &= " AND (dtrechnungsdatum between " & formatiereDatumFuerSQL(.Rechnung.dtRgDatum.von) & " and " & formatiereDatumFuerSQL(.Rechnung.dtRgDatum.bis) & ")"
                        End If
                        If .Rechnung.dtRgDatum.von.Year > 2000 And .Rechnung.dtRgDatum.bis.Year < 2000 Then
                            sWhere &= " AND dtrechnungsdatum >=" & formatiereDatumFuerSQL(.Rechnung.dtRgDatum.von)
                        End If
                        If .Rechnung.dtRgDatum.von.Year < 2000 And .Rechnung.dtRgDatum.bis.Year > 2000 Then
                            sWhere &= " AND dtrechnungsdatum <=" & formatiereDatumFuerSQL(.Rechnung.dtRgDatum.bis)
                        End If
                        ' The due date filter is exact only; there is no range for it.
                        If .Rechnung.dtRgFaelligkeit.Year > 2000 Then
                            sWhere &= " AND dtfällig=" & formatiereDatumFuerSQL(.Rechnung.dtRgFaelligkeit)
                        End If
                        If .Rechnung.dRgBetrag.von <> 0 Then
                            ' Str always writes a period as the decimal sign. For example, 12.5
                            ' becomes " 12.5", which the SQL parser accepts regardless of the
                            ' user's locale.
                            sWhere &= " AND crechnungsbetrag=" & Str(.Rechnung.dRgBetrag.von)
                        End If

                    End If
                    ' If both this flag and bNurElektronischeEingangsrechnungen are set, the two
                    ' conditions exclude each other and no row matches.
                    If .Optionen.bNurNichtElektronischeEingangsrechnungen Then
                        sWhere &= " and  not tblFibuVerbindlichkeiten.lrechnungsnummer in (select lrechnungsnummer from tblFibuVerbindlichkeitenElektronisch)"
                    End If

                    If .Optionen.bNurElektronischeEingangsrechnungen Then
                        sWhere &= " and  tblFibuVerbindlichkeiten.lrechnungsnummer in (select lrechnungsnummer from tblFibuVerbindlichkeitenElektronisch)"
                    End If

                    If Not KonvertierungToSQL Then
                        ' The left join returns one row per attached document, so an invoice with
                        ' three documents yields three rows. An invoice without documents yields
                        ' one row with an empty document name.
                        sJoin = " left outer join tblFibuVerbindlichkeitenDokumente on tblFibuVerbindlichkeiten.lrechnungsnummer=tblFibuVerbindlichkeitenDokumente.lrechnungsnummer "

                    End If
                    ' A caller-supplied sort field is appended unchanged and wins over sorting by
                    ' address.
                    If Not .Spezial Is Nothing AndAlso .Spezial.sSortfeld.Length > 0 Then
                        sOrder = " order by " & .Spezial.sSortfeld
                    ElseIf .Optionen.bSortiertAdresse Then
                        sOrder = " order by ladreßnummer,tblFibuVerbindlichkeiten.lrechnungsnummer"
                    Else
                        sOrder = " order by tblFibuVerbindlichkeiten.lrechnungsnummer"
                    End If

                End With

                ' The alias lrechnummer is needed because the joined document table also has a
                ' lrechnungsnummer column. The alias gives the invoice number from the main table
                ' unambiguously.
                Using reader As DbDataReader = Fill_Data("select tblFibuVerbindlichkeiten.lrechnungsnummer as lrechnummer,* from tblFibuVerbindlichkeiten" & sJoin & sWhere & sOrder)
                    If reader.HasRows Then
                        While reader.Read

                            '*** Adressenwechsel auswerten
                            If Not KonvertierungToSQL Then
                                ' Compares against the previous row's address. When sorted by
                                ' address, an address change first emits a subtotal row for the
                                ' previous address, then resets the running sums.
                                If Not iAdreßNummer = CInt(reader("lAdreßnummer")) Then
                                    If iAdreßNummer > 0 And m_filter.Optionen.bSortiertAdresse Then
                                        '*** Zwischensumme anzeigen
                                        cerRechnung = New Eingangsrechnungsdaten()
                                        cerRechnung.cRechnungsbetrag = cRechnungsbetragSumme
                                        cerRechnung.cOffenerBetrag = cOffenerSummeBetrag
                                        ' Summary rows carry -1 as invoice number so callers can
                                        ' tell them apart from real invoices.
                                        cerRechnung.lRechnungsnummer = -1
                                        cOffenerSummeBetrag = 0
                                        cRechnungsbetragSumme = 0


                                        Eingangsrechnungen.Add(cerRechnung)
                                    End If
                                    iAdreßNummer = CInt(reader("lAdreßnummer"))
                                End If

                            End If
                            cerRechnung = New Eingangsrechnungsdaten
                            With cerRechnung
                                ' Only the first row of an invoice fills its fields and counts
                                ' toward the sums. Further rows for the same number, from extra
                                ' documents, stay almost empty, so amounts are not counted twice.
                                If Not lrechnummer = CInt(reader("lrechnummer")) Then
                                    lrechnummer = CInt(reader("lrechnummer"))

                                    If Not KonvertierungToSQL Then
                                        ' When no supplier name and place are stored, the name is
                                        ' taken from the address record. Otherwise the stored name
                                        ' has doubled ampersands reduced to one and the place
                                        ' appended.
                                        If (reader("sNameLieferant").ToString & reader("sOrtLieferant").ToString).Length = 0 Then
                                            cAdresse = New Adresse
                                            cAdressenClass.GetAdresse(reader("lAdreßnummer").ToString, cAdresse, "", "", True, False)
                                            .sNameLieferant = cAdresse.Vor_Nachname & " " & cAdresse.Ort & " "
                                        Else
                                            .sNameLieferant = reader("sNameLieferant").ToString.Replace("&&", "&") & " " & reader("sOrtLieferant").ToString
                                        End If
                                    Else
                                        ' In conversion mode, name and place are kept in separate
                                        ' fields exactly as stored, so they can be written back
                                        ' unchanged.
                                        .sNameLieferant = reader("sNameLieferant").ToString
                                        .sOrtLieferant = reader("sOrtLieferant").ToString
                                    End If


                                    .lAdressnummer = CInt(reader("lAdreßnummer"))
                                    .sAdressnummer = .lAdressnummer.ToString
                                    .dtFällig = CDate(reader("dtfällig"))
                                    .sFällig = toStringDatum(.dtFällig)
                                    .sEingangsrechnung = reader("sEingangsrechnung").ToString
                                    .cRechnungsbetrag = reader("cRechnungsbetrag")
                                    .cOffenerBetrag = reader("coffenerbetrag")
                                    .sRechnungsbetrag = toStringN2(.cRechnungsbetrag)
                                    .sOffenerBetrag = toStringN2(.cOffenerBetrag)
                                    ' Two pairs of sums run in parallel. The ...gesamt pair covers
                                    ' the whole list for the final total. The ...Summe pair is
                                    ' reset at each address change for the subtotals.
                                    cOffenerbetraggesamt += .cOffenerBetrag
                                    cRechnungsbetraggesamt += .cRechnungsbetrag
                                    cOffenerSummeBetrag += .cOffenerBetrag
                                    cRechnungsbetragSumme += .cRechnungsbetrag
                                    .lRechnungsnummer = CInt(reader("lrechnummer"))
                                    .sRechnungsnummer = .lRechnungsnummer.ToString
                                    .dtRechnungsdatum = CDate(reader("dtRechnungsdatum"))
                                    .sRechnungsdatum = toStringDatum(.dtRechnungsdatum)
                                Else
                                    ' Marks a continuation row of an already listed invoice. It
                                    ' carries only the document name set below.
                                    .lRechnungsnummer = 0
                                End If
                                If Not KonvertierungToSQL Then
                                    ' Only the file name is shown, because the stored value may
                                    ' contain a path.
                                    .sDokumente = RARuntime.Instance.RAStripPath(reader("sdokument").ToString)
                                End If
                                Eingangsrechnungen.Add(cerRechnung)
                            End With
                        End While

                        ' The loop only emits a subtotal when the next address begins, so the last
                        ' address's subtotal is added here. Unlike the in-loop subtotal, it fills
                        ' only the string amount fields.
                        If iAdreßNummer > 0 And m_filter.Optionen.bSortiertAdresse Then
                            '*** Zwischensumme anzeigen
                            cerRechnung = New Eingangsrechnungsdaten
                            cerRechnung.sRechnungsbetrag = toStringN2(cRechnungsbetragSumme)
                            cerRechnung.sOffenerBetrag = toStringN2(cOffenerSummeBetrag)
                            cerRechnung.lRechnungsnummer = -1
                            Eingangsrechnungen.Add(cerRechnung)
                        End If

                        '*** Zeile Gesamtsumme eintragen
                        If Not KonvertierungToSQL Then
                            cerRechnung = New Eingangsrechnungsdaten
                            cerRechnung.sEingangsrechnung = "Gesamtsumme"
                            cerRechnung.sRechnungsbetrag = toStringN2(cRechnungsbetraggesamt)
                            cerRechnung.sOffenerBetrag = toStringN2(cOffenerbetraggesamt)
                            cerRechnung.cOffenerBetrag = cOffenerbetraggesamt
                            cerRechnung.lRechnungsnummer = -1
                            Eingangsrechnungen.Add(cerRechnung)

                        End If

                    End If
                End Using

                ' With no matching rows the list is empty, with no total row.
                Return Eingangsrechnungen

            Catch ex As Exception
                MsgBox(ex.Message, vbInformation, "Fehler beim Lesen der Eingangsrechnungen")
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Sets the open amount of one incoming invoice inside its own transaction. It returns
        ''' False and rolls back when no row was changed, for example for an unknown number.
        ''' </summary>
        Public Function aendereEingangsrechnungOffenerBetrag(ByVal lRechnungsnummer As Integer, ByVal cNeuerOffenerBetrag As Decimal) As Boolean
            BeginTransaktion()
            ' Decimal.ToString uses the current culture, so a German 12,50 becomes 12.50 for the
            ' SQL text.
            Dim Updatesql As String = "update tblFibuverbindlichkeiten set cOffenerBetrag=" & cNeuerOffenerBetrag.ToString.Replace(",", ".") & " where lrechnungsnummer=" & lRechnungsnummer
            ' A return of 0 also comes from Update_Data when the command has no connection.
            If (Update_Data(Updatesql)) = 0 Then
                RollbackTransaktion()
                Return False
            Else
                CommitTransaktion()
                aendereEingangsrechnungOffenerBetrag = True
            End If
        End Function


        ''' <summary>
        ''' Stores a new incoming invoice with its optional electronic-signature row and documents,
        ''' in one transaction. Outside conversion mode it assigns the next free number for the
        ''' given year. In conversion mode the number already in clserDaten is kept.
        ''' </summary>
        Public Function erzeuge_neue_eingangsrechnung(ByVal clserDaten As Eingangsrechnungsdaten, ByVal jahr As Integer, Optional ByVal KonvertierungToSQL As Boolean = False) As Boolean
            '*** eingangsrechnung eintragen f. d. aktuell ausgewähltes jahr
            If Not KonvertierungToSQL Then
                ' Builds a three-character prefix starting with "2". Incoming invoice numbers are
                ' this prefix followed by five digits.
                Dim strJahr As String = "2" & jahr.ToString.RASubString(2, 2)
                ' Compares the leftmost three characters of the number as text and takes the
                ' highest number with that prefix. TOP 1 with descending order returns at most one
                ' row.
                Dim reader As DbDataReader = Fill_Data("select TOP 1 * from tblFibuverbindlichkeiten WHERE left(tblFibuverbindlichkeiten.lrechnungsnummer,3)= '" & strJahr & "' ORDER BY tblFibuverbindlichkeiten.lrechnungsnummer DESC")
                If reader.HasRows Then
                    While reader.Read()
                        clserDaten.lRechnungsnummer = reader("lRechnungsnummer")
                    End While

                    ' Five digits give at most 99999 invoices per prefix. With prefix 224, the
                    ' last number 22499999 blocks saving, and 22400017 becomes 22400018.
                    If clserDaten.lRechnungsnummer = CInt(strJahr & "99999") Then
                        MsgBox("Letzte Rechnungsnummer 99999 erreicht!" & vbCr & "Buchung kann nicht gespeichert werden", MsgBoxStyle.Critical, "Finanzbuchhaltung")
                        Return False
                    Else
                        clserDaten.lRechnungsnummer += 1
                    End If
                Else

                    ' First invoice for the prefix, for example 22400001 for prefix 224.
                    clserDaten.lRechnungsnummer = CInt(strJahr & "00001")
                End If

                ' The numbering reader must be closed before the transaction starts, because it
                ' still occupies the shared connection.
                reader.Close()
            End If
            BeginTransaktion()
            Insert_New_ERechnung(clserDaten)
            ' Only signature-checked invoices get a row in the electronic table. This is the table
            ' that the electronic-only list filters look at.
            If clserDaten.bSignaturgeprueft Then
                Dim strSQLElektronisch As String = "insert into tblFibuVerbindlichkeitenElektronisch (lrechnungsnummer,bSignaturgeprueft,dtSignaturgeprueftam,sPruefart) values ("
                strSQLElektronisch &= clserDaten.lRechnungsnummer.ToString & "," & clserDaten.bSignaturgeprueft & ",'" & clserDaten.dtSignaturgeprueftam & "','" & MaskiereSQLText(clserDaten.sPruefart) & "')"
                Insert_Data(strSQLElektronisch)
            End If

            If Not clserDaten.listDokumente Is Nothing AndAlso clserDaten.listDokumente.Count > 0 Then
                ' Document rows are written only after all files were zipped into
                ' \steuer\einrech\<number>.zip. If zipping fails, the invoice is committed without
                ' document rows.
                If umkopierenAR(clserDaten.listDokumente, clserDaten.lRechnungsnummer, "ein") Then
                    '*** Backup des Pfades eintragen
                    For z = 0 To clserDaten.listDokumente.Count - 1
                        Dim sDocument As String = clserDaten.listDokumente.Item(z)

                        sDocument = RARuntime.Instance.RAStripPath(sDocument)
                        Dim Dokusql As String = "insert into tblFibuVerbindlichkeitenDokumente (lrechnungsnummer,sdokument,yartdokument) values ("
                        ' ListArtDokument is read with the same index as listDokumente, so both
                        ' lists must have the same length and order.
                        Dokusql &= clserDaten.lRechnungsnummer.ToString & ",'" & MaskiereSQLText(sDocument) & "'," & clserDaten.ListArtDokument.Item(z) & ")"
                        Insert_Data(Dokusql)
                    Next
                End If
            End If
            CommitTransaktion()
            ' Returns True whenever the commit step was reached; the row counts from the inserts
            ' are not evaluated.
            erzeuge_neue_eingangsrechnung = True

        End Function

        ''' <summary>
        ''' Creates the incoming-invoice .mdb under the pool path with the invoice table, the
        ''' electronic-signature table and the document table, each indexed on lRechnungsnummer.
        ''' Each table is set up with fields only when TabelleErstellen reports success. The
        ''' function returns True on every path.
        ''' </summary>
        Public Function DatenbankAnlegenER() As Boolean

            Dim pClsMDB As New clsFunktionenMDB
            ' The folder is created first so the new file can be written into it.
            RARuntime.Instance.RACreatePath(RARuntime.Instance.RAPlatz.sPoolPath & "\steuer\Einrech")
            With pClsMDB
                If .NeueDatenbank(RARuntime.Instance.RAPlatz.sPoolPath & "\steuer\Einrech\Einrech.mdb", "<DB-PASSWORT>") Then
                    If .TabelleErstellen("tblFibuVerbindlichkeiten") = True Then
                        .FieldErstellen("tblFibuVerbindlichkeiten", "lRechnungsnummer", clsFunktionenMDB.eDatentypen.adInt, 0, False)
                        .FieldErstellen("tblFibuVerbindlichkeiten", "sEingangsrechnung", clsFunktionenMDB.eDatentypen.adText, 32, False)
                        .FieldErstellen("tblFibuVerbindlichkeiten", "lAdressnummer", clsFunktionenMDB.eDatentypen.adInt, 0, False)
                        .FieldErstellen("tblFibuVerbindlichkeiten", "dtRechnungsdatum", clsFunktionenMDB.eDatentypen.adDate, 0, False)
                        .FieldErstellen("tblFibuVerbindlichkeiten", "dtFällig", clsFunktionenMDB.eDatentypen.adDate, 0, False)
                        .FieldErstellen("tblFibuVerbindlichkeiten", "cRechnungsbetrag", clsFunktionenMDB.eDatentypen.adCurrency, 0, False)
                        .FieldErstellen("tblFibuVerbindlichkeiten", "cOffenerBetrag", clsFunktionenMDB.eDatentypen.adCurrency, 0, False)
                        .FieldErstellen("tblFibuVerbindlichkeiten", "iKontonummer", clsFunktionenMDB.eDatentypen.adInt, 0, False)
                        .FieldErstellen("tblFibuVerbindlichkeiten", "sOrtlieferant", clsFunktionenMDB.eDatentypen.adText, 32, False)
                        .FieldErstellen("tblFibuVerbindlichkeiten", "sNamelieferant", clsFunktionenMDB.eDatentypen.adText, 32, False)
                        .FieldErstellen("tblFibuVerbindlichkeiten", "dtbezahltam", clsFunktionenMDB.eDatentypen.adDate, 0, False)
                        .FieldErstellen("tblFibuVerbindlichkeiten", "sBIC", clsFunktionenMDB.eDatentypen.adText, 11, False)
                        .FieldErstellen("tblFibuVerbindlichkeiten", "sIBAN", clsFunktionenMDB.eDatentypen.adText, 34, False)
                        .FieldErstellen("tblFibuVerbindlichkeiten", "sBeleg", clsFunktionenMDB.eDatentypen.adText, 10, False)
                        .FieldErstellen("tblFibuVerbindlichkeiten", "lID_Hauptbuchung", clsFunktionenMDB.eDatentypen.adInt, 0, False)
                        .FieldErstellen("tblFibuVerbindlichkeiten", "sDiktatzeichen", clsFunktionenMDB.eDatentypen.adText, 5, False)
                        .FieldErstellen("tblFibuVerbindlichkeiten", "dterfasst", clsFunktionenMDB.eDatentypen.adDate, 0, False)
                        .FieldErstellen("tblFibuVerbindlichkeiten", "yStorniert", clsFunktionenMDB.eDatentypen.adByte, 0, False)
                        .FieldErstellen("tblFibuVerbindlichkeiten", "ySigGeprueft", clsFunktionenMDB.eDatentypen.adByte, 0, False)
                        .IndexErstellen("tblFibuVerbindlichkeiten", "lRechnungsnummer", True, False)
                    End If
                End If
                ' The electronic and document tables are created outside the NeueDatenbank check,
                ' using whatever database pClsMDB has open.
                If .TabelleErstellen("tblFibuVerbindlichkeitenElektronisch") Then
                    .FieldErstellen("tblFibuVerbindlichkeitenElektronisch", "lRechnungsnummer", clsFunktionenMDB.eDatentypen.adInt, 0, False)
                    .FieldErstellen("tblFibuVerbindlichkeitenElektronisch", "bSignaturgeprueft", clsFunktionenMDB.eDatentypen.adBoolean, 0, False)
                    .FieldErstellen("tblFibuVerbindlichkeitenElektronisch", "dtSignaturgeprueftam", clsFunktionenMDB.eDatentypen.adDate, 0, False)
                    .FieldErstellen("tblFibuVerbindlichkeitenElektronisch", "sPruefart", clsFunktionenMDB.eDatentypen.adText, 255, False)
                    .IndexErstellen("tblFibuVerbindlichkeitenElektronisch", "lRechnungsnummer", True, False)
                End If
                If .TabelleErstellen("tblFibuVerbindlichkeitenDokumente") Then
                    .FieldErstellen("tblFibuVerbindlichkeitenDokumente", "ID", clsFunktionenMDB.eDatentypen.adID, 0, False)
                    .FieldErstellen("tblFibuVerbindlichkeitenDokumente", "lRechnungsnummer", clsFunktionenMDB.eDatentypen.adInt, 0, False)
                    .FieldErstellen("tblFibuVerbindlichkeitenDokumente", "sDokument", clsFunktionenMDB.eDatentypen.adText, 255, False)
                    .FieldErstellen("tblFibuVerbindlichkeitenDokumente", "yArtDokument", clsFunktionenMDB.eDatentypen.adByte, 0, False)
                    .IndexErstellen("tblFibuVerbindlichkeitenDokumente", "lRechnungsnummer", True, False)
                End If
                ' Ends the work on the database file before the helper object is released.
                .beenden()
            End With

            pClsMDB = Nothing
            Return True
        End Function
        ''' <summary>
        ''' Reads every stored document reference of incoming invoices, unfiltered. It returns an
        ''' empty list when the table has no rows.
        ''' </summary>
        Public Function LeseEingangsrechnungenDokumente() As List(Of EingangsrechnungenDokumente)
            Dim listCERDokumente As New List(Of EingangsrechnungenDokumente)
            Using reader As DbDataReader = Fill_Data("select * from tblFibuVerbindlichkeitenDokumente")
                If reader.HasRows Then
                    While reader.Read()
                        Dim CerDoku As New EingangsrechnungenDokumente(CInt(reader("lrechnungsnummer")), reader("sDokument").ToString, CInt(reader("yArtDokument")))
                        listCERDokumente.Add(CerDoku)
                    End While
                End If

            End Using

            Return listCERDokumente
        End Function
        ''' <summary>
        ''' Reads every electronic-signature row of incoming invoices. A null check date would make
        ''' CDate fail, because no null handling is done.
        ''' </summary>
        Public Function LeseEingangsrechnungenElektronisch() As List(Of EingangsrechnungenElektronisch)
            Dim listCERElek As New List(Of EingangsrechnungenElektronisch)
            Using reader As DbDataReader = Fill_Data("select * from tblFibuVerbindlichkeitenElektronisch")
                If reader.HasRows Then
                    While reader.Read()
                        Dim CerElek As New EingangsrechnungenElektronisch(CInt(reader("lrechnungsnummer")), CBool(reader("bSignaturgeprueft")), CDate(reader("dtSignaturgeprueftam")), reader("sPruefart").ToString)
                        listCERElek.Add(CerElek)

                    End While
                End If
            End Using
            Return listCERElek

        End Function
        ''' <summary>
        ''' Adds one document row for an incoming invoice outside any transaction. It returns True
        ''' when at least one row was inserted.
        ''' </summary>
        Public Function SchreibeEingangsrechnungenDokumente(ByVal cERDoku As EingangsrechnungenDokumente) As Boolean
            Dim Dokusql As String = "insert into tblFibuVerbindlichkeitenDokumente (lrechnungsnummer,sdokument,yartdokument) values ("
            Dokusql &= cERDoku.lRechnungsnummer.ToString & ",'" & MaskiereSQLText(cERDoku.sDokument) & "'," & cERDoku.iArtDokument.ToString & ")"
            SchreibeEingangsrechnungenDokumente = Insert_Data(Dokusql) > 0
        End Function
        ''' <summary>
        ''' Adds one electronic-signature row for an incoming invoice. The Boolean is written as -1
        ''' or 0, the numeric form of True and False used in .mdb files.
        ''' </summary>
        Public Function SchreibeEingangsrechnungenElektronisch(ByVal cERElekt As EingangsrechnungenElektronisch) As Boolean
            Dim elektronischesql As String = "insert into tblFibuVerbindlichkeitenElektronisch (lrechnungsnummer,bSignaturgeprueft,dtSignaturgeprueftam,sPruefart) values ("
            elektronischesql &= cERElekt.lRechnungsnummer.ToString & "," & If(cERElekt.bSignaturgeprueft = True, -1, 0) & ",'" & cERElekt.dtSignaturgeprueftam & "','" & MaskiereSQLText(cERElekt.sPruefart) & "')"
            SchreibeEingangsrechnungenElektronisch = Insert_Data(elektronischesql) > 0
        End Function
        ''' <summary>
        ''' Lists outgoing invoices for display, one entry per joined document row. It has no
        ''' subtotals or totals. On error it shows a message and returns Nothing.
        ''' </summary>
        Public Function anzeigen_ausgangsrechnungen(ByVal m_filter As Fibu.clsFilter, Optional ByVal bKonvertierungToSql As Boolean = False) As List(Of Eingangsrechnungsdaten)

            Try
                Dim sSQL1 As String = String.Empty
                Dim sSQL2 As String = String.Empty

                Dim iAdreßnummer As Integer
                Dim lrechnummer As Integer

                With m_filter

                    ' Val accepts text and yields 0 for empty or non-numeric input, which triggers
                    ' the defaults below.
                    Dim lVon As Integer = Val(.Rechnung.sRgNummer.von)
                    Dim lBis As Integer = Val(.Rechnung.sRgNummer.bis)


                    ' Outgoing numbers have the form JJJJnnnnn: a four-digit year followed by five
                    ' digits. Without a chosen year the lower bound 200000001 is the smallest such
                    ' number.
                    If lVon = 0 Then
                        '*** SYNTAX::    JJJJnnnnn durch ändern:  JJJJJ00001
                        If .iJahrgang.von > 2000 Then
                            lVon = CInt(.iJahrgang.ToString & "00001")
                        Else
                            lVon = 200000001
                        End If
                    End If

                    If lBis = 0 Then
                        If .iJahrgang.von > 2000 Then
                            lBis = CInt(.iJahrgang.ToString & "99999")
                        Else
                            ' Without a chosen year the range ends with the current year, for
                            ' example 202499999 when the current year is 2024.
                            lBis = CInt(Year(Now()).ToString & "99999")
                        End If
                    End If


                    sSQL1 = " WHERE (tblFibuausgangsrechnungen.lrechnungsnummer between " & lVon.ToString & " AND " & lBis.ToString & ")"


                    '*** Preis=.. endet in Fibu.ini mit MWST!!!

                    If Not .sAktenNr.von Is Nothing Then
                        ' File numbers and address numbers filter only when filled. The invoice
                        ' date filter is exact only.
                        If .sAktenNr.von.Length > 0 Then sSQL1 &= " AND saktennummer='" & MaskiereSQLText(.sAktenNr.von) & "'"
                    End If
                    If .iAdressNr.von > 0 Then sSQL1 &= " AND ladreßnummer=" & .iAdressNr.von
                    If .Rechnung.dtRgDatum.von.Year > 2000 Then sSQL1 &= " AND dtrechnungsdatum=" & formatiereDatumFuerSQL(.Rechnung.dtRgDatum.von)
                    If Not .Rechnung.dRgBetrag.von = 0 Then sSQL1 &= " AND crechnungsbetrag=" & .Rechnung.dRgBetrag.von.ToString

                    ' When a sort field is given, no ORDER BY is appended here.
                    If .Spezial Is Nothing OrElse .Spezial.sSortfeld.Length <= 0 Then
                        sSQL2 = " order by tblFibuausgangsrechnungen.lrechnungsnummer"
                    End If

                End With

                Dim Ausgangsrechnungen As New List(Of Eingangsrechnungsdaten)
                ' Joined with the document table, so an invoice appears once per attached
                ' document, as in the incoming list.
                Using oReader As DbDataReader = Fill_Data("select tblFibuausgangsrechnungen.lrechnungsnummer as lrechnummer,* from tblFibuAusgangsrechnungen left outer join tblFibuAusgangsrechnungenDokumente on tblFibuAusgangsrechnungen.lrechnungsnummer=tblFibuAusgangsrechnungenDokumente.lrechnungsnummer" & sSQL1 & sSQL2)
                    Dim cAdressenClass As New AdressenClass
                    Dim cAdresse As Adresse
                    Dim cerRechnung As Eingangsrechnungsdaten
                    If oReader.HasRows Then
                        While oReader.Read
                            cerRechnung = New Eingangsrechnungsdaten
                            With cerRechnung
                                ' Only the first row of an invoice number fills the invoice
                                ' fields. Later rows for the same number carry just the document
                                ' name.
                                If Not lrechnummer = CInt(oReader("lrechnungsnummer")) Then
                                    lrechnummer = CInt(oReader("lrechnungsnummer"))
                                    ' The address lookup and the address number are skipped in
                                    ' conversion mode, so sAdressnummer then holds "0".
                                    If Not bKonvertierungToSql Then
                                        cAdresse = New Adresse
                                        cAdressenClass.GetAdresse(oReader("lAdreßnummer").ToString, cAdresse, "", "", True, False)
                                        .sNameLieferant = cAdresse.Vor_Nachname & " " & cAdresse.Ort
                                        .lAdressnummer = CInt(oReader("lAdreßnummer"))
                                    End If
                                    .sAdressnummer = .lAdressnummer.ToString
                                    .sAktennummer = oReader("sAktennummer").ToString
                                    .cRechnungsbetrag = oReader("cRechnungsbetrag")
                                    .sRechnungsbetrag = toStringN2(.cRechnungsbetrag)
                                    .lRechnungsnummer = CInt(oReader("lrechnungsnummer"))
                                    .sRechnungsnummer = .lRechnungsnummer.ToString
                                    .dtRechnungsdatum = CDate(oReader("dtRechnungsdatum"))
                                    .sRechnungsdatum = toStringDatum(.dtRechnungsdatum)
                                End If
                                .sDokumente = RARuntime.Instance.RAStripPath(oReader("sdokument").ToString)
                                Ausgangsrechnungen.Add(cerRechnung)
                            End With
                        End While

                    End If
                End Using
                Return Ausgangsrechnungen

            Catch ex As Exception
                MsgBox(ex.Message, vbInformation, "Fehler beim Lesen der Ausgangsrechnungen")
                Return Nothing
            End Try

        End Function
        ''' <summary>
        ''' Adds one document row for an outgoing invoice. It reuses the incoming document type for
        ''' the data and returns True when a row was inserted.
        ''' </summary>
        Public Function SchreibeAusgangsrechnungenDokumente(ByVal cERDoku As EingangsrechnungenDokumente) As Boolean
            Dim Dokusql As String = "insert into tblFibuAusgangsrechnungenDokumente (lrechnungsnummer,sdokument,yartdokument) values ("
            Dokusql &= cERDoku.lRechnungsnummer.ToString & ",'" & MaskiereSQLText(cERDoku.sDokument) & "'," & cERDoku.iArtDokument.ToString & ")"
            SchreibeAusgangsrechnungenDokumente = Insert_Data(Dokusql) > 0
        End Function
        ''' <summary>
        ''' Reads all document rows of outgoing invoices unfiltered. It returns an empty list when
        ''' there are none.
        ''' </summary>
        Public Function LeseAusgangsrechnungenDokumente() As List(Of EingangsrechnungenDokumente)
            Dim listCERDokumente As New List(Of EingangsrechnungenDokumente)
            Using reader As DbDataReader = Fill_Data("select * from tblFibuAusgangsrechnungenDokumente")
                If reader.HasRows Then
                    While reader.Read()
                        Dim CerDoku As New EingangsrechnungenDokumente(CInt(reader("lrechnungsnummer")), reader("sDokument").ToString, CInt(reader("yArtDokument")))
                        listCERDokumente.Add(CerDoku)
                    End While
                End If
            End Using
            Return listCERDokumente
        End Function
        ''' <summary>
        ''' Creates the outgoing-invoice .mdb under the pool path with the invoice table and the
        ''' document table, each indexed on lRechnungsnummer. It returns True on every path.
        ''' </summary>
        Public Function DatenbankAnlegenAr() As Boolean

            Dim pClsMDB As New clsFunktionenMDB
            RARuntime.Instance.RACreatePath(RARuntime.Instance.RAPlatz.sPoolPath & "\steuer\ausrech")
            With pClsMDB
                If .NeueDatenbank(RARuntime.Instance.RAPlatz.sPoolPath & "\steuer\ausrech\ausrech.mdb", "<DB-PASSWORT>") Then
                    If .TabelleErstellen("tblFibuAusgangsrechnungen") = True Then
                        .FieldErstellen("tblFibuAusgangsrechnungen", "lRechnungsnummer", clsFunktionenMDB.eDatentypen.adInt, 0, False)
                        .FieldErstellen("tblFibuAusgangsrechnungen", "sAktennummer", clsFunktionenMDB.eDatentypen.adText, 16, False)
                        .FieldErstellen("tblFibuAusgangsrechnungen", "lAdressnummer", clsFunktionenMDB.eDatentypen.adInt, 0, False)
                        .FieldErstellen("tblFibuAusgangsrechnungen", "dtRechnungsdatum", clsFunktionenMDB.eDatentypen.adDate, 0, False)
                        .FieldErstellen("tblFibuAusgangsrechnungen", "cRechnungsbetrag", clsFunktionenMDB.eDatentypen.adCurrency, 0, False)
                        .FieldErstellen("tblFibuAusgangsrechnungen", "lID_Hauptbuchung", clsFunktionenMDB.eDatentypen.adInt, 0, False)
                        .FieldErstellen("tblFibuAusgangsrechnungen", "sDiktatzeichen", clsFunktionenMDB.eDatentypen.adText, 5, False)
                        .IndexErstellen("tblFibuAusgangsrechnungen", "lRechnungsnummer", True, False)
                    End If
                    If .TabelleErstellen("tblFibuAusgangsrechnungenDokumente") = True Then
                        .FieldErstellen("tblFibuAusgangsrechnungenDokumente", "ID", clsFunktionenMDB.eDatentypen.adID, 0, False)
                        .FieldErstellen("tblFibuAusgangsrechnungenDokumente", "lRechnungsnummer", clsFunktionenMDB.eDatentypen.adInt, 0, False)
                        .FieldErstellen("tblFibuAusgangsrechnungenDokumente", "sDokument", clsFunktionenMDB.eDatentypen.adText, 255, False)
                        .FieldErstellen("tblFibuAusgangsrechnungenDokumente", "yArtDokument", clsFunktionenMDB.eDatentypen.adByte, 0, False)
                        .IndexErstellen("tblFibuAusgangsrechnungenDokumente", "lRechnungsnummer", True, False)
                    End If
                    .beenden()
                End If
            End With

            pClsMDB = Nothing
            Return True
        End Function


        ''' <summary>
        ''' Inserts one outgoing invoice with lID_Hauptbuchung set to 0 and returns the affected row
        ''' count. It opens no transaction itself, so it runs inside one only if the caller began
        ''' it.
        ''' </summary>
        Public Function Insert_New_ARechnung(ByVal clsERDAten As Eingangsrechnungsdaten) As Integer
            Dim sSQL As String = ""
            Dim lResult As Integer = 0

            With clsERDAten

                sSQL = "Insert Into tblFibuAusgangsrechnungen "
                sSQL &= "(lRechnungsnummer,sAktennummer,lAdressnummer,dtRechnungsdatum,cRechnungsbetrag"
                sSQL &= ",sDiktatzeichen,lID_Hauptbuchung) "
                ' The file number is quoted with MaskiereSQLText, so an apostrophe such as in
                ' O'Neil becomes O''Neil. The date goes in as the text produced by toStringDatum.
                sSQL &= "Values(" & .lRechnungsnummer & ",'" & MaskiereSQLText(.sAktennummer) & "'," & .lAdressnummer & " ,'" & toStringDatum(.dtRechnungsdatum) & "'"
                sSQL &= "," & .cRechnungsbetrag.ToString.Replace(",", ".")
                sSQL &= ",'" & MaskiereSQLText(.sDiktatzeichen) & "',0)"

            End With

            lResult = Insert_Data(sSQL)

            Return lResult
        End Function


        ''' <summary>
        ''' Runs the update and the rollback or commit exactly like
        ''' aendereEingangsrechnungOffenerBetrag, including returning False when no row was changed.
        ''' </summary>
        Public Function aendereAusgangsrechnungOffenerBetrag(ByVal lRechnungsnummer As Integer, ByVal cNeuerOffenerBetrag As Decimal) As Boolean
            BeginTransaktion()
            Dim Updatesql As String = "update tblFibuverbindlichkeiten set cOffenerBetrag=" & cNeuerOffenerBetrag.ToString.Replace(",", ".") & " where lrechnungsnummer=" & lRechnungsnummer
            If (Update_Data(Updatesql)) = 0 Then
                RollbackTransaktion()
                Return False
            Else
                CommitTransaktion()
                aendereAusgangsrechnungOffenerBetrag = True
            End If
        End Function

        ''' <summary>
        ''' Zips all given files into &lt;invoice number&gt;.zip next to the first file, then moves
        ''' the archive into \steuer\&lt;welcheDB&gt;rech\ under the pool path. welcheDB "ein"
        ''' targets einrech. The list must hold at least one file, because Item(0) is read
        ''' unconditionally.
        ''' </summary>
        Public Function umkopierenAR(ByVal lsDateien As List(Of String), ByVal lRechnungsnummer As Long, ByVal welcheDB As String) As Boolean
            Dim pRaZip As New razip.RAZip
            Dim strPool As String = RARuntime.Instance.RAPlatz.sPoolPath

            '*** Ausgangsrechnungen im Unterverzeichnis ausrech
            strPool &= "\steuer\" & welcheDB & "rech\"

            ' A result of 0 from RADirExist means the folder is missing. A non-zero result from
            ' RACreatePath is treated as failure.
            If RARuntime.Instance.RADirExist(strPool) = 0 Then

                If RARuntime.Instance.RACreatePath(strPool) <> 0 Then
                    MsgBox("Kann Verzeichnis " & strPool & " nicht anlegen.", vbInformation)
                    Return False
                End If
            End If

            ' strPool now holds the full target file path, not the folder.
            strPool &= lRechnungsnummer & ".zip"

            Dim sZipname As String = RARuntime.Instance.RAStripFilename(lsDateien.Item(0).ToString) & "\" & lRechnungsnummer & ".zip"

            If pRaZip.Zip(lsDateien, sZipname) Then
                Try
                    ' File.Move fails when the target already exists, for example when documents
                    ' for the same invoice number were archived before. That case is reported and
                    ' returns False.
                    IO.File.Move(sZipname, strPool)
                Catch ex As Exception
                    MsgBox(ex.Message, , "Verschieben von " & sZipname & " nach " & strPool)
                    Return False
                End Try
                pRaZip = Nothing

                Return True
            Else
                MsgBox("Erstellen Zip-Datei nicht erfolgt")
                Return False
            End If
        End Function

        ''' <summary>
        ''' Returns a reader with the highest and lowest invoice number of a table, optionally
        ''' limited to one year. The table name is "tblFibu" plus welcheDB. The caller must close
        ''' the reader, because it keeps the shared connection open.
        ''' </summary>
        Public Function fuelleBuchungsjahre(ByVal jahr As Integer, ByVal welcheDB As String) As DbDataReader
            '*** Anzahl Belege zurückliefern
            Dim strJahr As String = String.Empty

            If jahr > 0 Then
                If LCase(welcheDB) = "ausgangsrechnungen" Then
                    ' Outgoing numbers begin with the four-digit year, so 2024 gives
                    ' left(lrechnungsnummer,4)=2024.
                    strJahr = " where left(lrechnungsnummer,4)=" & jahr.ToString
                Else
                    ' Other tables use the three-character prefix, so 2024 gives
                    ' left(lrechnungsnummer,3)=224, matching the numbering in
                    ' erzeuge_neue_eingangsrechnung.
                    strJahr = " where left(lrechnungsnummer,3)=2" & Right(jahr.ToString, 2)
                End If

            Else
                '*** kein gewähltes Jahr, alle Buchungsjahre zurückliefern

            End If

            Dim reader As DbDataReader = Fill_Data("select max(lrechnungsnummer) as maxrech, min(lrechnungsnummer) as minrech from tblFibu" & welcheDB & strJahr)

            Return reader
        End Function

        ''' <summary>
        ''' Writes a date as an SQL literal for the active backend. For 5 March 2024, after
        ''' conversion it is CONVERT(DATETIME, '2024-03-05 00:00:00', 102); otherwise it is the .mdb
        ''' form #3/5/2024#, month first.
        ''' </summary>
        Private Function formatiereDatumFuerSQL(ByVal dtDate As Date) As String
            Dim sFilter As String

            If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.mdb_300) Then

                sFilter = "CONVERT(DATETIME, '" & _
                dtDate.Year.ToString & "-" & _
                dtDate.Month.ToString("00") & "-" & _
                dtDate.Day.ToString("00") & " 00:00:00', 102)"

            Else
                sFilter = "#" & _
                    dtDate.Month.ToString & "/" & _
                    dtDate.Day.ToString & "/" & _
                    dtDate.Year.ToString & "#"
            End If

            Return sFilter

        End Function

        ''' <summary>
        ''' Doubles single quotes so the text can sit inside a quoted SQL literal. Nothing is
        ''' returned as Nothing, which concatenates as an empty string.
        ''' </summary>
        Private Function MaskiereSQLText(ByVal sText As String) As String
            If sText Is Nothing Then
                Return sText
            End If
            Return sText.Replace("'", "''")
        End Function

        ''' <summary>
        ''' Inserts one incoming invoice and returns the affected row count. dtErfasst gets the
        ''' current time as culture-formatted text, and dtBezahltam gets the text '00:00:00'.
        ''' </summary>
        Private Function Insert_New_ERechnung(ByVal clsERDAten As Eingangsrechnungsdaten) As Integer

            Dim sSQL As String = ""
            Dim lResult As Integer = 0

            With clsERDAten

                sSQL = "Insert Into tblFibuverbindlichkeiten "
                sSQL &= "(lRechnungsnummer,sEingangsrechnung,lAdressnummer,dtRechnungsdatum,dtFällig,cRechnungsbetrag,cOffenerBetrag,iKontonummer,sOrtLieferant"
                sSQL &= ",sNameLieferant,sDiktatzeichen,dtErfasst,dtBezahltam,lID_Hauptbuchung) "
                sSQL &= "Values(" & .lRechnungsnummer & ",'" & MaskiereSQLText(.sEingangsrechnung) & "'," & .lAdressnummer & " ,'" & toStringDatum(.dtRechnungsdatum) & "'"
                ' Amounts have the decimal comma replaced by a period, so 1234,56 becomes 1234.56.
                ' This works because Decimal.ToString writes no thousands separator.
                sSQL &= ",'" & toStringDatum(.dtFällig) & "'," & .cRechnungsbetrag.ToString.Replace(",", ".")
                sSQL &= "," & .cOffenerBetrag.ToString.Replace(",", ".") & "," & .lKontonummer & " ,'" & MaskiereSQLText(.sOrtLieferant) & "'"
                sSQL &= ",'" & MaskiereSQLText(.sNameLieferant) & "','" & MaskiereSQLText(.sDiktatzeichen) & "','" & Now.ToString & "','00:00:00',0)"

            End With

            lResult = Insert_Data(sSQL)

            Return lResult
        End Function

        ''' <summary>
        ''' Runs an INSERT on the shared command and returns the affected row count. It returns 0
        ''' when the command has no connection.
        ''' </summary>
        Friend Function Insert_Data(ByVal sSQL As String) As Integer

            If oCmd.Connection Is Nothing Then
                Return 0
            End If

            With oCmd
                .CommandText = sSQL
                ' Attaches the current transaction, which is Nothing outside BeginTransaktion.
                .Transaction = oTrans

                If oConn.State = ConnectionState.Closed Then
                    oConn.Open()
                End If
                Dim ret As Integer = .ExecuteNonQuery

                ' Outside a transaction the connection is closed again after each statement.
                ' Inside one it stays open until commit or rollback.
                If Not m_bBeginTrans Then
                    oConn.Close()
                End If

                Return ret
            End With
        End Function

        ''' <summary>
        ''' Same flow as Insert_Data, for UPDATE statements. Callers treat a result of 0 as failure.
        ''' </summary>
        Friend Function Update_Data(ByVal sSQL As String) As Integer
            Dim lResult As Integer = 0

            If oCmd.Connection Is Nothing Then
                Return lResult
            End If

            With oCmd
                .CommandText = sSQL
                .Transaction = oTrans

                If oConn.State = ConnectionState.Closed Then
                    oConn.Open()
                End If

                lResult = .ExecuteNonQuery

                If Not m_bBeginTrans Then
                    oConn.Close()
                End If
                Return lResult
            End With
        End Function 'Update_Data

        ''' <summary>
        ''' Opens the connection if needed and returns a reader for the query. The connection is
        ''' left open because the reader needs it. Errors are shown in a message box, and the
        ''' function then returns whatever oDRDaten holds.
        ''' </summary>
        Friend Function Fill_Data(ByVal sSQL As String) As DbDataReader
            If oCmd.Connection Is Nothing Then
                Return Nothing
            End If

            Try
                With oCmd
                    .CommandText() = sSQL

                    If oConn.State = ConnectionState.Closed Then
                        oConn.Open()
                    End If

                    oDRDaten = .ExecuteReader

                End With
            Catch ex As Exception
                Dim sFehler As String = ex.Message
                MsgBox(sFehler)
            End Try

            Return oDRDaten
        End Function
        ''' <summary>
        ''' Opens the connection if it is not open and starts a transaction on it. It sets the flag
        ''' so Insert_Data and Update_Data no longer close the connection.
        ''' </summary>
        Friend Sub BeginTransaktion()
            If oConn.State <> ConnectionState.Open Then
                oConn.Open()
            End If
            oTrans = oConn.BeginTransaction()
            m_bBeginTrans = True
        End Sub

        ''' <summary>
        ''' Commits. If the commit throws, it attempts a rollback and shows only a rollback error.
        ''' In every case it clears the flag and closes the connection.
        ''' </summary>
        Friend Sub CommitTransaktion()
            Try
                oTrans.Commit()
            Catch ex As Exception
                Try
                    oTrans.Rollback()
                Catch ex2 As Exception
                    MsgBox(ex2.ToString)
                End Try
            End Try
            m_bBeginTrans = False
            oConn.Close()
        End Sub

        ''' <summary>
        ''' Rolls back the current transaction and shows any error. In every case it clears the flag
        ''' and closes the connection.
        ''' </summary>
        Friend Sub RollbackTransaktion()
            Try
                oTrans.Rollback()
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
            m_bBeginTrans = False
            oConn.Close()
        End Sub

        ''' <summary>
        ''' Creates connection, command, adapter and parameter from the provider factory and binds
        ''' the command to the connection. A Nothing provider name leaves everything unset.
        ''' </summary>
        Private Sub InitAdapter(ByVal sProvider As String)

            If sProvider IsNot Nothing Then

                ' GetFactory throws when the provider invariant name is not registered.
                Dim Factory As DbProviderFactory = DbProviderFactories.GetFactory(sProvider)

                oConn = Factory.CreateConnection
                oCmd = Factory.CreateCommand
                oCmd.Connection = oConn
                oDA = Factory.CreateDataAdapter
                ' Passthrough and AddWithKey let a fill take over source column names and
                ' primary-key information into tables without preset mappings.
                oDA.MissingMappingAction = MissingMappingAction.Passthrough
                oDA.MissingSchemaAction = MissingSchemaAction.AddWithKey
                oParameter = Factory.CreateParameter

            End If

        End Sub

        ''' <summary>
        ''' Adds the yStorniert and ySigGeprueft columns to the incoming-invoice .mdb and presets
        ''' them. The presets run only when both FieldErstellen calls return True. It returns True
        ''' on every path.
        ''' </summary>
        Public Function appendDB() As Boolean
            Dim datei As New clsFunktionenMDB

            ' Fills the stored alternative path with the pool path, which SQLCatalog later reads.
            If m_sAlternativerPfad.Length = 0 Then
                m_sAlternativerPfad = RARuntime.Instance.RAPlatz.sPoolPath
            End If

            If datei.AendereDatenbank(m_sAlternativerPfad & "\steuer\Einrech\Einrech.mdb", "<DB-PASSWORT>") Then
                ' AndAlso skips the second column when the first reports failure, and then no
                ' presets are run.
                If datei.FieldErstellen("tblFibuVerbindlichkeiten", "yStorniert", clsFunktionenMDB.eDatentypen.adByte, 0, True) AndAlso _
                    datei.FieldErstellen("tblFibuVerbindlichkeiten", "ySigGeprueft", clsFunktionenMDB.eDatentypen.adByte, 0, True) Then
                    '*** Vorbelegen
                    datei.Command_ausführen("UPDATE tblFibuVerbindlichkeiten SET yStorniert = 0, ySigGeprueft = 0", False)
                    ' Runs after the reset to 0, so only invoices with a checked signature in the
                    ' electronic table end up with ySigGeprueft = 1.
                    datei.Command_ausführen("UPDATE tblFibuVerbindlichkeiten SET ySigGeprueft = 1 WHERE lRechnungsnummer IN (SELECT lRechnungsnummer FROM tblFibuVerbindlichkeitenElektronisch WHERE bSignaturGeprueft = TRUE)", False)
                End If
                datei.beenden()
            End If
            datei = Nothing
            appendDB = True
        End Function

        ''' <summary>
        ''' Returns the SQL Server catalog name. It is "selvolio" when the relevant path equals the
        ''' data path; otherwise it is "selvolio_" plus the last folder name of the alternative
        ''' path, or of the pool path when no alternative path is set. For example, a pool path
        ''' ending in \pool2 gives selvolio_pool2.
        ''' </summary>
        Private ReadOnly Property SQLCatalog As String

            Get
                'achtung festlegung der catalogbedingung für die connection
                'die catalogbedingung ist abhängig von möglichen atlernativen pfaden!!!!!

                If m_sAlternativerPfad.Length > 0 Then

                    ' The path comparison ignores case, so paths differing only in case select the
                    ' plain catalog.
                    If RARuntime.Instance.RAPlatz.sDatPath.ToLower = m_sAlternativerPfad.ToLower Then
                        '*** Konvertieren
                        Return "selvolio"
                    Else
                        Return "selvolio_" & m_sAlternativerPfad.RASubString(m_sAlternativerPfad.LastIndexOf("\") + 1).Trim
                    End If

                ElseIf Not RARuntime.Instance.RAPlatz.sPoolPath.ToLower = RARuntime.Instance.RAPlatz.sDatPath.ToLower Then
                    '*** Konvertieren
                    Return "selvolio_" & RARuntime.Instance.RAPlatz.sPoolPath.Substring(RARuntime.Instance.RAPlatz.sPoolPath.LastIndexOf("\") + 1).Trim
                Else
                    '*** Konvertieren
                    Return "selvolio"
                End If
            End Get

        End Property


        ''' <summary>
        ''' Builds the SqlClient connection string. Windows authentication uses integrated security.
        ''' Otherwise the user name and password from the place settings are inserted, both against
        ''' the server and catalog from SQLCatalog.
        ''' </summary>
        Friend Function Get_Connectionstring_SQL() As String

            If RARuntime.Instance.RAPlatz.SQLAuthentifizierungsMode = RASQLAuthentifizierung.windows_sicherheit Then
                Return "Data Source=" & RARuntime.Instance.RAPlatz.sSQLServerName & ";Persist Security Info=False;User ID=;Password=;Integrated Security=SSPI;Initial Catalog=" & SQLCatalog
            Else
                Return "Persist Security Info=False;User ID=" & RARuntime.Instance.RAPlatz.sSQLServerBenutzer & _
                                             ";Password=" & RARuntime.Instance.RAPlatz.sSQLServerPWD & _
                                             ";Initial Catalog=" & SQLCatalog & _
                                             ";Data Source=" & RARuntime.Instance.RAPlatz.sSQLServerName
            End If

        End Function

        ''' <summary>
        ''' Builds no connection or command, so the data methods need an instance made with the
        ''' other constructor.
        ''' </summary>
        Public Sub New()
            '640 elektronische rechnungen anfang 
        End Sub

    End Class
End Namespace
