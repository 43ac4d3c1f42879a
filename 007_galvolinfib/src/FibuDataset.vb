' Rest of the typed DataSet FibuDataset (journal, partner shares, accounts) that FibuDataset.Designer.vb
' does not hold: the DataSet with its tables, KontoTab, the row classes and the members the callers use.

Partial Public Class FibuDataset
    Inherits Global.System.Data.DataSet
    Private tableJournalTab As JournalTabDataTable
    Private tableSozienTab As SozienTabDataTable
    Private tableKontoTab As KontoTabDataTable
    Public Sub New()
        Me.DataSetName = "FibuDataset"
        Me.Tables.Add(New JournalTabDataTable())
        Me.Tables.Add(New SozienTabDataTable())
        Me.Tables.Add(New KontoTabDataTable())
        Me.InitVars()
    End Sub
    Friend Sub InitVars()
        Me.tableJournalTab = CType(Me.Tables("JournalTab"), JournalTabDataTable)
        Me.tableSozienTab = CType(Me.Tables("SozienTab"), SozienTabDataTable)
        Me.tableKontoTab = CType(Me.Tables("KontoTab"), KontoTabDataTable)
    End Sub
    Public Overrides Function Clone() As Global.System.Data.DataSet
        Dim cln As FibuDataset = CType(MyBase.Clone(), FibuDataset)
        cln.InitVars()
        Return cln
    End Function
    Public ReadOnly Property JournalTab() As JournalTabDataTable
        Get
            Return Me.tableJournalTab
        End Get
    End Property
    Public ReadOnly Property SozienTab() As SozienTabDataTable
        Get
            Return Me.tableSozienTab
        End Get
    End Property
    Public ReadOnly Property KontoTab() As KontoTabDataTable
        Get
            Return Me.tableKontoTab
        End Get
    End Property

    Public Delegate Sub JournalTabRowChangeEventHandler(ByVal sender As Object, ByVal e As JournalTabRowChangeEvent)
    Public Class JournalTabRowChangeEvent
        Inherits Global.System.EventArgs
        Public ReadOnly Property Row As JournalTabRow
        Public ReadOnly Property Action As Global.System.Data.DataRowAction
        Public Sub New(ByVal row As JournalTabRow, ByVal action As Global.System.Data.DataRowAction)
            Me.Row = row
            Me.Action = action
        End Sub
    End Class
    Partial Public Class JournalTabDataTable
        Public Event JournalTabRowChanging As JournalTabRowChangeEventHandler
        Public Event JournalTabRowChanged As JournalTabRowChangeEventHandler
        Public Event JournalTabRowDeleting As JournalTabRowChangeEventHandler
        Public Sub New()
            Me.TableName = "JournalTab"
            Me.BeginInit()
            Me.InitClass()
            Me.EndInit()
        End Sub
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal index As Integer) As JournalTabRow
            Get
                Return CType(Me.Rows(index), JournalTabRow)
            End Get
        End Property
    End Class
    Partial Public Class JournalTabRow
        Inherits Global.System.Data.DataRow
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
        End Sub
        Public Property Fiko() As String
            Get
                Return If(Me.IsNull("Fiko"), String.Empty, CStr(Me("Fiko")))
            End Get
            Set(ByVal value As String)
                Me("Fiko") = value
            End Set
        End Property
        Public Property Beleg() As String
            Get
                Return If(Me.IsNull("Beleg"), String.Empty, CStr(Me("Beleg")))
            End Get
            Set(ByVal value As String)
                Me("Beleg") = value
            End Set
        End Property
        Public Property Datum() As Date
            Get
                If Me.IsNull("Datum") Then Throw New Global.System.Data.StrongTypingException("Datum: DBNull", Nothing)
                Return CType(Me("Datum"), Date)
            End Get
            Set(ByVal value As Date)
                Me("Datum") = value
            End Set
        End Property
        Public Property Aktennummer() As String
            Get
                Return If(Me.IsNull("Aktennummer"), String.Empty, CStr(Me("Aktennummer")))
            End Get
            Set(ByVal value As String)
                Me("Aktennummer") = value
            End Set
        End Property
        Public Property Buchtext() As String
            Get
                Return If(Me.IsNull("Buchtext"), String.Empty, CStr(Me("Buchtext")))
            End Get
            Set(ByVal value As String)
                Me("Buchtext") = value
            End Set
        End Property
        Public Property Ausgabebrutto() As Decimal
            Get
                If Me.IsNull("Ausgabebrutto") Then Throw New Global.System.Data.StrongTypingException("Ausgabebrutto: DBNull", Nothing)
                Return CType(Me("Ausgabebrutto"), Decimal)
            End Get
            Set(ByVal value As Decimal)
                Me("Ausgabebrutto") = value
            End Set
        End Property
        Public Property EinnahmeBrutto() As Decimal
            Get
                If Me.IsNull("EinnahmeBrutto") Then Throw New Global.System.Data.StrongTypingException("EinnahmeBrutto: DBNull", Nothing)
                Return CType(Me("EinnahmeBrutto"), Decimal)
            End Get
            Set(ByVal value As Decimal)
                Me("EinnahmeBrutto") = value
            End Set
        End Property
        Public Property Ausgabenetto() As Decimal
            Get
                If Me.IsNull("Ausgabenetto") Then Throw New Global.System.Data.StrongTypingException("Ausgabenetto: DBNull", Nothing)
                Return CType(Me("Ausgabenetto"), Decimal)
            End Get
            Set(ByVal value As Decimal)
                Me("Ausgabenetto") = value
            End Set
        End Property
        Public Property Einnahmenetto() As Decimal
            Get
                If Me.IsNull("Einnahmenetto") Then Throw New Global.System.Data.StrongTypingException("Einnahmenetto: DBNull", Nothing)
                Return CType(Me("Einnahmenetto"), Decimal)
            End Get
            Set(ByVal value As Decimal)
                Me("Einnahmenetto") = value
            End Set
        End Property
        Public Property Sako() As String
            Get
                Return If(Me.IsNull("Sako"), String.Empty, CStr(Me("Sako")))
            End Get
            Set(ByVal value As String)
                Me("Sako") = value
            End Set
        End Property
        Public Property SB() As String
            Get
                Return If(Me.IsNull("SB"), String.Empty, CStr(Me("SB")))
            End Get
            Set(ByVal value As String)
                Me("SB") = value
            End Set
        End Property
        Public Property MwStSatz() As String
            Get
                Return If(Me.IsNull("MwStSatz"), String.Empty, CStr(Me("MwStSatz")))
            End Get
            Set(ByVal value As String)
                Me("MwStSatz") = value
            End Set
        End Property
        Public Property MwStBetrag() As Decimal
            Get
                If Me.IsNull("MwStBetrag") Then Throw New Global.System.Data.StrongTypingException("MwStBetrag: DBNull", Nothing)
                Return CType(Me("MwStBetrag"), Decimal)
            End Get
            Set(ByVal value As Decimal)
                Me("MwStBetrag") = value
            End Set
        End Property
        Public Property Diktatzeichen() As String
            Get
                Return If(Me.IsNull("Diktatzeichen"), String.Empty, CStr(Me("Diktatzeichen")))
            End Get
            Set(ByVal value As String)
                Me("Diktatzeichen") = value
            End Set
        End Property
        Public Property bSoziengebucht() As Boolean
            Get
                If Me.IsNull("bSoziengebucht") Then Throw New Global.System.Data.StrongTypingException("bSoziengebucht: DBNull", Nothing)
                Return CType(Me("bSoziengebucht"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("bSoziengebucht") = value
            End Set
        End Property
        Public Property Auszugbetrag() As String
            Get
                Return If(Me.IsNull("Auszugbetrag"), String.Empty, CStr(Me("Auszugbetrag")))
            End Get
            Set(ByVal value As String)
                Me("Auszugbetrag") = value
            End Set
        End Property
        Public Property sMwStKennzeichen() As String
            Get
                Return If(Me.IsNull("sMwStKennzeichen"), String.Empty, CStr(Me("sMwStKennzeichen")))
            End Get
            Set(ByVal value As String)
                Me("sMwStKennzeichen") = value
            End Set
        End Property
        Public Property HabenSoll() As String
            Get
                Return If(Me.IsNull("HabenSoll"), String.Empty, CStr(Me("HabenSoll")))
            End Get
            Set(ByVal value As String)
                Me("HabenSoll") = value
            End Set
        End Property
        Public Property sKostenstelle() As String
            Get
                Return If(Me.IsNull("sKostenstelle"), String.Empty, CStr(Me("sKostenstelle")))
            End Get
            Set(ByVal value As String)
                Me("sKostenstelle") = value
            End Set
        End Property
        Public Property Betragbrutto() As Decimal
            Get
                If Me.IsNull("Betragbrutto") Then Throw New Global.System.Data.StrongTypingException("Betragbrutto: DBNull", Nothing)
                Return CType(Me("Betragbrutto"), Decimal)
            End Get
            Set(ByVal value As Decimal)
                Me("Betragbrutto") = value
            End Set
        End Property
        Public Property Betragnetto() As Decimal
            Get
                If Me.IsNull("Betragnetto") Then Throw New Global.System.Data.StrongTypingException("Betragnetto: DBNull", Nothing)
                Return CType(Me("Betragnetto"), Decimal)
            End Get
            Set(ByVal value As Decimal)
                Me("Betragnetto") = value
            End Set
        End Property
        Public Property AktKurzBez() As String
            Get
                Return If(Me.IsNull("AktKurzBez"), String.Empty, CStr(Me("AktKurzBez")))
            End Get
            Set(ByVal value As String)
                Me("AktKurzBez") = value
            End Set
        End Property
        Public Property sBetreffMandant() As String
            Get
                Return If(Me.IsNull("sBetreffMandant"), String.Empty, CStr(Me("sBetreffMandant")))
            End Get
            Set(ByVal value As String)
                Me("sBetreffMandant") = value
            End Set
        End Property
        Public Property sBetreffGegner() As String
            Get
                Return If(Me.IsNull("sBetreffGegner"), String.Empty, CStr(Me("sBetreffGegner")))
            End Get
            Set(ByVal value As String)
                Me("sBetreffGegner") = value
            End Set
        End Property
        Public Property sBetreffRSV() As String
            Get
                Return If(Me.IsNull("sBetreffRSV"), String.Empty, CStr(Me("sBetreffRSV")))
            End Get
            Set(ByVal value As String)
                Me("sBetreffRSV") = value
            End Set
        End Property
        Public Property SortAkte() As Double
            Get
                If Me.IsNull("SortAkte") Then Throw New Global.System.Data.StrongTypingException("SortAkte: DBNull", Nothing)
                Return CType(Me("SortAkte"), Double)
            End Get
            Set(ByVal value As Double)
                Me("SortAkte") = value
            End Set
        End Property
        Public Property Auszugnummer() As Integer
            Get
                If Me.IsNull("Auszugnummer") Then Throw New Global.System.Data.StrongTypingException("Auszugnummer: DBNull", Nothing)
                Return CType(Me("Auszugnummer"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("Auszugnummer") = value
            End Set
        End Property
        Public Property Blattnummer() As Integer
            Get
                If Me.IsNull("Blattnummer") Then Throw New Global.System.Data.StrongTypingException("Blattnummer: DBNull", Nothing)
                Return CType(Me("Blattnummer"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("Blattnummer") = value
            End Set
        End Property
        Public Property sortAsc() As String
            Get
                Return If(Me.IsNull("sortAsc"), String.Empty, CStr(Me("sortAsc")))
            End Get
            Set(ByVal value As String)
                Me("sortAsc") = value
            End Set
        End Property
        Public Property sortDesc() As String
            Get
                Return If(Me.IsNull("sortDesc"), String.Empty, CStr(Me("sortDesc")))
            End Get
            Set(ByVal value As String)
                Me("sortDesc") = value
            End Set
        End Property
        Public Property ID() As Integer
            Get
                If Me.IsNull("ID") Then Throw New Global.System.Data.StrongTypingException("ID: DBNull", Nothing)
                Return CType(Me("ID"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("ID") = value
            End Set
        End Property
        Public Property dmwstsatz() As Decimal
            Get
                If Me.IsNull("dmwstsatz") Then Throw New Global.System.Data.StrongTypingException("dmwstsatz: DBNull", Nothing)
                Return CType(Me("dmwstsatz"), Decimal)
            End Get
            Set(ByVal value As Decimal)
                Me("dmwstsatz") = value
            End Set
        End Property
        Public Property Buchungstext_sicher() As String
            Get
                Return If(Me.IsNull("Buchungstext_sicher"), String.Empty, CStr(Me("Buchungstext_sicher")))
            End Get
            Set(ByVal value As String)
                Me("Buchungstext_sicher") = value
            End Set
        End Property
        Public Property sSozien() As String
            Get
                Return If(Me.IsNull("sSozien"), String.Empty, CStr(Me("sSozien")))
            End Get
            Set(ByVal value As String)
                Me("sSozien") = value
            End Set
        End Property
        Public Property sJahrgang() As String
            Get
                Return If(Me.IsNull("sJahrgang"), String.Empty, CStr(Me("sJahrgang")))
            End Get
            Set(ByVal value As String)
                Me("sJahrgang") = value
            End Set
        End Property
        Public Property Poolpath() As String
            Get
                Return If(Me.IsNull("Poolpath"), String.Empty, CStr(Me("Poolpath")))
            End Get
            Set(ByVal value As String)
                Me("Poolpath") = value
            End Set
        End Property
        Public Property Aktenkennzeichen() As String
            Get
                Return If(Me.IsNull("Aktenkennzeichen"), String.Empty, CStr(Me("Aktenkennzeichen")))
            End Get
            Set(ByVal value As String)
                Me("Aktenkennzeichen") = value
            End Set
        End Property
        Public Property ZM() As String
            Get
                Return If(Me.IsNull("ZM"), String.Empty, CStr(Me("ZM")))
            End Get
            Set(ByVal value As String)
                Me("ZM") = value
            End Set
        End Property
        Public Property AktenkontoGuid() As String
            Get
                Return If(Me.IsNull("AktenkontoGuid"), String.Empty, CStr(Me("AktenkontoGuid")))
            End Get
            Set(ByVal value As String)
                Me("AktenkontoGuid") = value
            End Set
        End Property
    End Class
    Partial Public Class SozienTabDataTable
        Private Sub InitClass()
            Me.columnzuIDJourTab = New Global.System.Data.DataColumn("zuIDJourTab", GetType(Integer))
            MyBase.Columns.Add(Me.columnzuIDJourTab)
            Me.columnSB = New Global.System.Data.DataColumn("SB", GetType(String))
            MyBase.Columns.Add(Me.columnSB)
            Me.columncAnteil = New Global.System.Data.DataColumn("cAnteil", GetType(Decimal))
            MyBase.Columns.Add(Me.columncAnteil)
            Me.columncBetrag = New Global.System.Data.DataColumn("cBetrag", GetType(Decimal))
            MyBase.Columns.Add(Me.columncBetrag)
            Me.columniLfdNr = New Global.System.Data.DataColumn("iLfdNr", GetType(Integer))
            MyBase.Columns.Add(Me.columniLfdNr)
            Me.columnsAktennummer = New Global.System.Data.DataColumn("sAktennummer", GetType(String))
            MyBase.Columns.Add(Me.columnsAktennummer)
            Me.columncMwSt = New Global.System.Data.DataColumn("cMwSt", GetType(Decimal))
            MyBase.Columns.Add(Me.columncMwSt)
            Me.columnSortSpalte = New Global.System.Data.DataColumn("SortSpalte", GetType(String))
            MyBase.Columns.Add(Me.columnSortSpalte)
            Me.columnEinnahme = New Global.System.Data.DataColumn("Einnahme", GetType(Boolean))
            MyBase.Columns.Add(Me.columnEinnahme)
            Me.columnDatum = New Global.System.Data.DataColumn("Datum", GetType(Date))
            MyBase.Columns.Add(Me.columnDatum)
            Me.columnbMitBerechnen = New Global.System.Data.DataColumn("bMitBerechnen", GetType(Boolean))
            MyBase.Columns.Add(Me.columnbMitBerechnen)
            Me.columnPoolPath = New Global.System.Data.DataColumn("PoolPath", GetType(String))
            MyBase.Columns.Add(Me.columnPoolPath)
            Me.columniSachkonto = New Global.System.Data.DataColumn("iSachkonto", GetType(Integer))
            MyBase.Columns.Add(Me.columniSachkonto)
        End Sub
        Friend Sub InitVars()
            Me.columnzuIDJourTab = MyBase.Columns("zuIDJourTab")
            Me.columnSB = MyBase.Columns("SB")
            Me.columncAnteil = MyBase.Columns("cAnteil")
            Me.columncBetrag = MyBase.Columns("cBetrag")
            Me.columniLfdNr = MyBase.Columns("iLfdNr")
            Me.columnsAktennummer = MyBase.Columns("sAktennummer")
            Me.columncMwSt = MyBase.Columns("cMwSt")
            Me.columnSortSpalte = MyBase.Columns("SortSpalte")
            Me.columnEinnahme = MyBase.Columns("Einnahme")
            Me.columnDatum = MyBase.Columns("Datum")
            Me.columnbMitBerechnen = MyBase.Columns("bMitBerechnen")
            Me.columnPoolPath = MyBase.Columns("PoolPath")
            Me.columniSachkonto = MyBase.Columns("iSachkonto")
        End Sub
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As SozienTabDataTable = CType(MyBase.Clone(), SozienTabDataTable)
            cln.InitVars()
            Return cln
        End Function
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New SozienTabDataTable()
        End Function
        Public Function NewSozienTabRow() As SozienTabRow
            Return CType(Me.NewRow(), SozienTabRow)
        End Function
        Public Sub AddSozienTabRow(ByVal row As SozienTabRow)
            Me.Rows.Add(row)
        End Sub
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New SozienTabRow(builder)
        End Function
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(SozienTabRow)
        End Function
    End Class
    Partial Public Class SozienTabRow
        Inherits Global.System.Data.DataRow
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
        End Sub
        Public Property zuIDJourTab() As Integer
            Get
                If Me.IsNull("zuIDJourTab") Then Throw New Global.System.Data.StrongTypingException("zuIDJourTab: DBNull", Nothing)
                Return CType(Me("zuIDJourTab"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("zuIDJourTab") = value
            End Set
        End Property
        Public Property SB() As String
            Get
                Return If(Me.IsNull("SB"), String.Empty, CStr(Me("SB")))
            End Get
            Set(ByVal value As String)
                Me("SB") = value
            End Set
        End Property
        Public Property cAnteil() As Decimal
            Get
                If Me.IsNull("cAnteil") Then Throw New Global.System.Data.StrongTypingException("cAnteil: DBNull", Nothing)
                Return CType(Me("cAnteil"), Decimal)
            End Get
            Set(ByVal value As Decimal)
                Me("cAnteil") = value
            End Set
        End Property
        Public Property cBetrag() As Decimal
            Get
                If Me.IsNull("cBetrag") Then Throw New Global.System.Data.StrongTypingException("cBetrag: DBNull", Nothing)
                Return CType(Me("cBetrag"), Decimal)
            End Get
            Set(ByVal value As Decimal)
                Me("cBetrag") = value
            End Set
        End Property
        Public Property iLfdNr() As Integer
            Get
                If Me.IsNull("iLfdNr") Then Throw New Global.System.Data.StrongTypingException("iLfdNr: DBNull", Nothing)
                Return CType(Me("iLfdNr"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("iLfdNr") = value
            End Set
        End Property
        Public Property sAktennummer() As String
            Get
                Return If(Me.IsNull("sAktennummer"), String.Empty, CStr(Me("sAktennummer")))
            End Get
            Set(ByVal value As String)
                Me("sAktennummer") = value
            End Set
        End Property
        Public Property cMwSt() As Decimal
            Get
                If Me.IsNull("cMwSt") Then Throw New Global.System.Data.StrongTypingException("cMwSt: DBNull", Nothing)
                Return CType(Me("cMwSt"), Decimal)
            End Get
            Set(ByVal value As Decimal)
                Me("cMwSt") = value
            End Set
        End Property
        Public Property SortSpalte() As String
            Get
                Return If(Me.IsNull("SortSpalte"), String.Empty, CStr(Me("SortSpalte")))
            End Get
            Set(ByVal value As String)
                Me("SortSpalte") = value
            End Set
        End Property
        Public Property Einnahme() As Boolean
            Get
                If Me.IsNull("Einnahme") Then Throw New Global.System.Data.StrongTypingException("Einnahme: DBNull", Nothing)
                Return CType(Me("Einnahme"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("Einnahme") = value
            End Set
        End Property
        Public Property Datum() As Date
            Get
                If Me.IsNull("Datum") Then Throw New Global.System.Data.StrongTypingException("Datum: DBNull", Nothing)
                Return CType(Me("Datum"), Date)
            End Get
            Set(ByVal value As Date)
                Me("Datum") = value
            End Set
        End Property
        Public Property bMitBerechnen() As Boolean
            Get
                If Me.IsNull("bMitBerechnen") Then Throw New Global.System.Data.StrongTypingException("bMitBerechnen: DBNull", Nothing)
                Return CType(Me("bMitBerechnen"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("bMitBerechnen") = value
            End Set
        End Property
        Public Property PoolPath() As String
            Get
                Return If(Me.IsNull("PoolPath"), String.Empty, CStr(Me("PoolPath")))
            End Get
            Set(ByVal value As String)
                Me("PoolPath") = value
            End Set
        End Property
        Public Property iSachkonto() As Integer
            Get
                If Me.IsNull("iSachkonto") Then Throw New Global.System.Data.StrongTypingException("iSachkonto: DBNull", Nothing)
                Return CType(Me("iSachkonto"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("iSachkonto") = value
            End Set
        End Property
    End Class
    Partial Public Class KontoTabDataTable
        Inherits TypTabelle(Of KontoTabRow)
        Public Sub New()
            MyBase.New("KontoTab", {("sSachkonto", GetType(String)), ("sBezeichnung", GetType(String)), ("sMwSt", GetType(String)), ("iArt", GetType(String)),
                ("dAnfang", GetType(Decimal)), ("dZugang", GetType(Decimal)), ("dAbgang", GetType(Decimal)), ("dSaldo", GetType(Decimal)),
                ("iAddisonKonto", GetType(Integer)), ("iAuszugsnummer", GetType(Integer)), ("bMitBlatt", GetType(Boolean))})
        End Sub
        Public Function NewKontoTabRow() As KontoTabRow
            Return CType(Me.NewRow(), KontoTabRow)
        End Function
        Public Sub AddKontoTabRow(ByVal row As KontoTabRow)
            Me.Rows.Add(row)
        End Sub
    End Class
    Partial Public Class KontoTabRow
        Inherits Global.System.Data.DataRow
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
        End Sub
        Public Property sSachkonto() As String
            Get
                Return If(Me.IsNull("sSachkonto"), String.Empty, CStr(Me("sSachkonto")))
            End Get
            Set(ByVal value As String)
                Me("sSachkonto") = value
            End Set
        End Property
        Public Property sBezeichnung() As String
            Get
                Return If(Me.IsNull("sBezeichnung"), String.Empty, CStr(Me("sBezeichnung")))
            End Get
            Set(ByVal value As String)
                Me("sBezeichnung") = value
            End Set
        End Property
        Public Property sMwSt() As String
            Get
                Return If(Me.IsNull("sMwSt"), String.Empty, CStr(Me("sMwSt")))
            End Get
            Set(ByVal value As String)
                Me("sMwSt") = value
            End Set
        End Property
        Public Property iArt() As String
            Get
                Return If(Me.IsNull("iArt"), String.Empty, CStr(Me("iArt")))
            End Get
            Set(ByVal value As String)
                Me("iArt") = value
            End Set
        End Property
        Public Property dAnfang() As Decimal
            Get
                If Me.IsNull("dAnfang") Then Throw New Global.System.Data.StrongTypingException("dAnfang: DBNull", Nothing)
                Return CType(Me("dAnfang"), Decimal)
            End Get
            Set(ByVal value As Decimal)
                Me("dAnfang") = value
            End Set
        End Property
        Public Property dZugang() As Decimal
            Get
                If Me.IsNull("dZugang") Then Throw New Global.System.Data.StrongTypingException("dZugang: DBNull", Nothing)
                Return CType(Me("dZugang"), Decimal)
            End Get
            Set(ByVal value As Decimal)
                Me("dZugang") = value
            End Set
        End Property
        Public Property dAbgang() As Decimal
            Get
                If Me.IsNull("dAbgang") Then Throw New Global.System.Data.StrongTypingException("dAbgang: DBNull", Nothing)
                Return CType(Me("dAbgang"), Decimal)
            End Get
            Set(ByVal value As Decimal)
                Me("dAbgang") = value
            End Set
        End Property
        Public Property dSaldo() As Decimal
            Get
                If Me.IsNull("dSaldo") Then Throw New Global.System.Data.StrongTypingException("dSaldo: DBNull", Nothing)
                Return CType(Me("dSaldo"), Decimal)
            End Get
            Set(ByVal value As Decimal)
                Me("dSaldo") = value
            End Set
        End Property
        Public Property iAddisonKonto() As Integer
            Get
                If Me.IsNull("iAddisonKonto") Then Throw New Global.System.Data.StrongTypingException("iAddisonKonto: DBNull", Nothing)
                Return CType(Me("iAddisonKonto"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("iAddisonKonto") = value
            End Set
        End Property
        Public Property iAuszugsnummer() As Integer
            Get
                If Me.IsNull("iAuszugsnummer") Then Throw New Global.System.Data.StrongTypingException("iAuszugsnummer: DBNull", Nothing)
                Return CType(Me("iAuszugsnummer"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("iAuszugsnummer") = value
            End Set
        End Property
        Public Property bMitBlatt() As Boolean
            Get
                If Me.IsNull("bMitBlatt") Then Throw New Global.System.Data.StrongTypingException("bMitBlatt: DBNull", Nothing)
                Return CType(Me("bMitBlatt"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("bMitBlatt") = value
            End Set
        End Property
    End Class
    ' The names under which the EÜR pieces read a journal row: the booking date, the finance account, the
    ' account of an income or of an expense, and the record kind (AR income, AUG expense).
    Partial Public Class JournalTabRow
        Public ReadOnly Property Buchungsdatum() As Date
            Get
                Return Me.Datum
            End Get
        End Property
        Public ReadOnly Property cBuchungsdatum() As Date
            Get
                Return Me.Datum
            End Get
        End Property
        Public ReadOnly Property EB() As Date
            Get
                Return Me.Datum
            End Get
        End Property
        Public ReadOnly Property DatumVon() As Date
            Get
                Return Me.Datum
            End Get
        End Property
        Public ReadOnly Property Ausgabemonat() As Date
            Get
                Return Me.Datum
            End Get
        End Property
        Public ReadOnly Property KtoBank() As String
            Get
                Return Me.Fiko
            End Get
        End Property
        Public ReadOnly Property UStKonto() As String
            Get
                Return Me.Sako
            End Get
        End Property
        Public ReadOnly Property EinnahmeKonto() As String
            Get
                Return If(Me.HabenSoll = "H", Me.Sako, String.Empty)
            End Get
        End Property
        Public ReadOnly Property KontonummerEinnahmen() As String
            Get
                Return Me.EinnahmeKonto
            End Get
        End Property
        Public ReadOnly Property AusgabeKonto() As String
            Get
                Return If(Me.HabenSoll = "S", Me.Sako, String.Empty)
            End Get
        End Property
        Public ReadOnly Property Kontonummerausgaben() As String
            Get
                Return Me.AusgabeKonto
            End Get
        End Property
        Public ReadOnly Property SAR() As String
            Get
                Return If(Me.HabenSoll = "H", Finanzbuchhaltung.AR, Finanzbuchhaltung.AUG)
            End Get
        End Property
        ' 1 for a booking of another year than the journal's (sJahrgang), else 0.
        Public ReadOnly Property Altjahr() As Integer
            Get
                Return If(Me.sJahrgang.Length > 0 AndAlso Me.sJahrgang <> Me.Datum.Year.ToString, 1, 0)
            End Get
        End Property
        ' The journal marks no bookings of the turnover book; none is one.
        Public ReadOnly Property IsTIDUmsatzBuch() As Integer
            Get
                Return 0
            End Get
        End Property
    End Class
End Class
