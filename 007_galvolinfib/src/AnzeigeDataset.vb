' Typed DataSet AnzeigeDataset: the display tables of the journal reports (EÜR parts, ledger sheets,
' cash book, bank statements, turnover per client). Columns as the reports fill them: display text, and
' numbers only in the sort columns.

Partial Public Class AnzeigeDataset
    Inherits Global.System.Data.DataSet
    Private tableEUERechnungTab As EUERechnungTabDataTable
    Private tableSakoKontenblattTab As SakoKontenblattTabDataTable
    Private tableKasseTab As KasseTabDataTable
    Private tableKontoauszugTab As KontoauszugTabDataTable
    Private tableUmsatzTab As UmsatzTabDataTable
    Public Sub New()
        Me.DataSetName = "AnzeigeDataset"
        Me.Tables.Add(New EUERechnungTabDataTable())
        Me.Tables.Add(New SakoKontenblattTabDataTable())
        Me.Tables.Add(New KasseTabDataTable())
        Me.Tables.Add(New KontoauszugTabDataTable())
        Me.Tables.Add(New UmsatzTabDataTable())
        Me.InitVars()
    End Sub
    Friend Sub InitVars()
        Me.tableEUERechnungTab = CType(Me.Tables("EUERechnungTab"), EUERechnungTabDataTable)
        Me.tableSakoKontenblattTab = CType(Me.Tables("SakoKontenblattTab"), SakoKontenblattTabDataTable)
        Me.tableKasseTab = CType(Me.Tables("KasseTab"), KasseTabDataTable)
        Me.tableKontoauszugTab = CType(Me.Tables("KontoauszugTab"), KontoauszugTabDataTable)
        Me.tableUmsatzTab = CType(Me.Tables("UmsatzTab"), UmsatzTabDataTable)
    End Sub
    Public Overrides Function Clone() As Global.System.Data.DataSet
        Dim cln As AnzeigeDataset = CType(MyBase.Clone(), AnzeigeDataset)
        cln.InitVars()
        Return cln
    End Function
    Public ReadOnly Property EUERechnungTab() As EUERechnungTabDataTable
        Get
            Return Me.tableEUERechnungTab
        End Get
    End Property
    Public ReadOnly Property SakoKontenblattTab() As SakoKontenblattTabDataTable
        Get
            Return Me.tableSakoKontenblattTab
        End Get
    End Property
    Public ReadOnly Property KasseTab() As KasseTabDataTable
        Get
            Return Me.tableKasseTab
        End Get
    End Property
    Public ReadOnly Property KontoauszugTab() As KontoauszugTabDataTable
        Get
            Return Me.tableKontoauszugTab
        End Get
    End Property
    Public ReadOnly Property UmsatzTab() As UmsatzTabDataTable
        Get
            Return Me.tableUmsatzTab
        End Get
    End Property
    Partial Public Class EUERechnungTabDataTable
        Inherits TypTabelle(Of EUERechnungTabRow)
        Public Sub New()
            MyBase.New("EUERechnungTab", {("Spalte0", GetType(String)), ("Spalte1", GetType(String)), ("Spalte2", GetType(String)), ("Spalte3", GetType(String)),
                ("Spalte4", GetType(String)), ("Spalte5", GetType(String))})
        End Sub
        Public Function NewEUERechnungTabRow() As EUERechnungTabRow
            Return CType(Me.NewRow(), EUERechnungTabRow)
        End Function
        Public Sub AddEUERechnungTabRow(ByVal row As EUERechnungTabRow)
            Me.Rows.Add(row)
        End Sub
    End Class
    Partial Public Class EUERechnungTabRow
        Inherits Global.System.Data.DataRow
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
        End Sub
        Public Property Spalte0() As String
            Get
                Return If(Me.IsNull("Spalte0"), String.Empty, CStr(Me("Spalte0")))
            End Get
            Set(ByVal value As String)
                Me("Spalte0") = value
            End Set
        End Property
        Public Property Spalte1() As String
            Get
                Return If(Me.IsNull("Spalte1"), String.Empty, CStr(Me("Spalte1")))
            End Get
            Set(ByVal value As String)
                Me("Spalte1") = value
            End Set
        End Property
        Public Property Spalte2() As String
            Get
                Return If(Me.IsNull("Spalte2"), String.Empty, CStr(Me("Spalte2")))
            End Get
            Set(ByVal value As String)
                Me("Spalte2") = value
            End Set
        End Property
        Public Property Spalte3() As String
            Get
                Return If(Me.IsNull("Spalte3"), String.Empty, CStr(Me("Spalte3")))
            End Get
            Set(ByVal value As String)
                Me("Spalte3") = value
            End Set
        End Property
        Public Property Spalte4() As String
            Get
                Return If(Me.IsNull("Spalte4"), String.Empty, CStr(Me("Spalte4")))
            End Get
            Set(ByVal value As String)
                Me("Spalte4") = value
            End Set
        End Property
        Public Property Spalte5() As String
            Get
                Return If(Me.IsNull("Spalte5"), String.Empty, CStr(Me("Spalte5")))
            End Get
            Set(ByVal value As String)
                Me("Spalte5") = value
            End Set
        End Property
    End Class
    Partial Public Class SakoKontenblattTabDataTable
        Inherits TypTabelle(Of SakoKontenblattTabRow)
        Public Sub New()
            MyBase.New("SakoKontenblattTab", {("sortasc", GetType(String)), ("sortkonto", GetType(String)), ("Fiko", GetType(String)), ("Beleg", GetType(String)),
                ("Datum", GetType(String)), ("Buchungstext", GetType(String)), ("Sako", GetType(String)), ("SB", GetType(String)),
                ("Akz", GetType(String)), ("DZ", GetType(String)), ("Ausgaben", GetType(String)), ("Einnahmen", GetType(String)),
                ("MwStSatz", GetType(String)), ("MwStBetrag", GetType(String))})
        End Sub
        Public Function NewSakoKontenblattTabRow() As SakoKontenblattTabRow
            Return CType(Me.NewRow(), SakoKontenblattTabRow)
        End Function
        Public Sub AddSakoKontenblattTabRow(ByVal row As SakoKontenblattTabRow)
            Me.Rows.Add(row)
        End Sub
    End Class
    Partial Public Class SakoKontenblattTabRow
        Inherits Global.System.Data.DataRow
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
        End Sub
        Public Property sortasc() As String
            Get
                Return If(Me.IsNull("sortasc"), String.Empty, CStr(Me("sortasc")))
            End Get
            Set(ByVal value As String)
                Me("sortasc") = value
            End Set
        End Property
        Public Property sortkonto() As String
            Get
                Return If(Me.IsNull("sortkonto"), String.Empty, CStr(Me("sortkonto")))
            End Get
            Set(ByVal value As String)
                Me("sortkonto") = value
            End Set
        End Property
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
        Public Property Datum() As String
            Get
                Return If(Me.IsNull("Datum"), String.Empty, CStr(Me("Datum")))
            End Get
            Set(ByVal value As String)
                Me("Datum") = value
            End Set
        End Property
        Public Property Buchungstext() As String
            Get
                Return If(Me.IsNull("Buchungstext"), String.Empty, CStr(Me("Buchungstext")))
            End Get
            Set(ByVal value As String)
                Me("Buchungstext") = value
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
        Public Property Akz() As String
            Get
                Return If(Me.IsNull("Akz"), String.Empty, CStr(Me("Akz")))
            End Get
            Set(ByVal value As String)
                Me("Akz") = value
            End Set
        End Property
        Public Property DZ() As String
            Get
                Return If(Me.IsNull("DZ"), String.Empty, CStr(Me("DZ")))
            End Get
            Set(ByVal value As String)
                Me("DZ") = value
            End Set
        End Property
        Public Property Ausgaben() As String
            Get
                Return If(Me.IsNull("Ausgaben"), String.Empty, CStr(Me("Ausgaben")))
            End Get
            Set(ByVal value As String)
                Me("Ausgaben") = value
            End Set
        End Property
        Public Property Einnahmen() As String
            Get
                Return If(Me.IsNull("Einnahmen"), String.Empty, CStr(Me("Einnahmen")))
            End Get
            Set(ByVal value As String)
                Me("Einnahmen") = value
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
        Public Property MwStBetrag() As String
            Get
                Return If(Me.IsNull("MwStBetrag"), String.Empty, CStr(Me("MwStBetrag")))
            End Get
            Set(ByVal value As String)
                Me("MwStBetrag") = value
            End Set
        End Property
    End Class
    Partial Public Class KasseTabDataTable
        Inherits TypTabelle(Of KasseTabRow)
        Public Sub New()
            MyBase.New("KasseTab", {("sortasc", GetType(String)), ("Datum", GetType(String)), ("Beleg", GetType(String)), ("Aktennummer", GetType(String)),
                ("Buchungstext", GetType(String)), ("SaKo", GetType(String)), ("DZ", GetType(String)), ("MwSt", GetType(String)),
                ("MwSt_Betrag", GetType(String)), ("Einnahme", GetType(String)), ("Ausgabe", GetType(String)), ("Saldo", GetType(String))})
        End Sub
        Public Function NewKasseTabRow() As KasseTabRow
            Return CType(Me.NewRow(), KasseTabRow)
        End Function
        Public Sub AddKasseTabRow(ByVal row As KasseTabRow)
            Me.Rows.Add(row)
        End Sub
    End Class
    Partial Public Class KasseTabRow
        Inherits Global.System.Data.DataRow
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
        End Sub
        Public Property sortasc() As String
            Get
                Return If(Me.IsNull("sortasc"), String.Empty, CStr(Me("sortasc")))
            End Get
            Set(ByVal value As String)
                Me("sortasc") = value
            End Set
        End Property
        Public Property Datum() As String
            Get
                Return If(Me.IsNull("Datum"), String.Empty, CStr(Me("Datum")))
            End Get
            Set(ByVal value As String)
                Me("Datum") = value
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
        Public Property Aktennummer() As String
            Get
                Return If(Me.IsNull("Aktennummer"), String.Empty, CStr(Me("Aktennummer")))
            End Get
            Set(ByVal value As String)
                Me("Aktennummer") = value
            End Set
        End Property
        Public Property Buchungstext() As String
            Get
                Return If(Me.IsNull("Buchungstext"), String.Empty, CStr(Me("Buchungstext")))
            End Get
            Set(ByVal value As String)
                Me("Buchungstext") = value
            End Set
        End Property
        Public Property SaKo() As String
            Get
                Return If(Me.IsNull("SaKo"), String.Empty, CStr(Me("SaKo")))
            End Get
            Set(ByVal value As String)
                Me("SaKo") = value
            End Set
        End Property
        Public Property DZ() As String
            Get
                Return If(Me.IsNull("DZ"), String.Empty, CStr(Me("DZ")))
            End Get
            Set(ByVal value As String)
                Me("DZ") = value
            End Set
        End Property
        Public Property MwSt() As String
            Get
                Return If(Me.IsNull("MwSt"), String.Empty, CStr(Me("MwSt")))
            End Get
            Set(ByVal value As String)
                Me("MwSt") = value
            End Set
        End Property
        Public Property MwSt_Betrag() As String
            Get
                Return If(Me.IsNull("MwSt_Betrag"), String.Empty, CStr(Me("MwSt_Betrag")))
            End Get
            Set(ByVal value As String)
                Me("MwSt_Betrag") = value
            End Set
        End Property
        Public Property Einnahme() As String
            Get
                Return If(Me.IsNull("Einnahme"), String.Empty, CStr(Me("Einnahme")))
            End Get
            Set(ByVal value As String)
                Me("Einnahme") = value
            End Set
        End Property
        Public Property Ausgabe() As String
            Get
                Return If(Me.IsNull("Ausgabe"), String.Empty, CStr(Me("Ausgabe")))
            End Get
            Set(ByVal value As String)
                Me("Ausgabe") = value
            End Set
        End Property
        Public Property Saldo() As String
            Get
                Return If(Me.IsNull("Saldo"), String.Empty, CStr(Me("Saldo")))
            End Get
            Set(ByVal value As String)
                Me("Saldo") = value
            End Set
        End Property
    End Class
    Partial Public Class KontoauszugTabDataTable
        Inherits TypTabelle(Of KontoauszugTabRow)
        Public Sub New()
            MyBase.New("KontoauszugTab", {("sortasc", GetType(String)), ("Konto", GetType(String)), ("Auszug", GetType(String)), ("Blatt", GetType(String)),
                ("Datum", GetType(String)), ("Buchungstext", GetType(String)), ("Einnahmen", GetType(String)), ("Ausgaben", GetType(String))})
        End Sub
        Public Function NewKontoauszugTabRow() As KontoauszugTabRow
            Return CType(Me.NewRow(), KontoauszugTabRow)
        End Function
        Public Sub AddKontoauszugTabRow(ByVal row As KontoauszugTabRow)
            Me.Rows.Add(row)
        End Sub
    End Class
    Partial Public Class KontoauszugTabRow
        Inherits Global.System.Data.DataRow
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
        End Sub
        Public Property sortasc() As String
            Get
                Return If(Me.IsNull("sortasc"), String.Empty, CStr(Me("sortasc")))
            End Get
            Set(ByVal value As String)
                Me("sortasc") = value
            End Set
        End Property
        Public Property Konto() As String
            Get
                Return If(Me.IsNull("Konto"), String.Empty, CStr(Me("Konto")))
            End Get
            Set(ByVal value As String)
                Me("Konto") = value
            End Set
        End Property
        Public Property Auszug() As String
            Get
                Return If(Me.IsNull("Auszug"), String.Empty, CStr(Me("Auszug")))
            End Get
            Set(ByVal value As String)
                Me("Auszug") = value
            End Set
        End Property
        Public Property Blatt() As String
            Get
                Return If(Me.IsNull("Blatt"), String.Empty, CStr(Me("Blatt")))
            End Get
            Set(ByVal value As String)
                Me("Blatt") = value
            End Set
        End Property
        Public Property Datum() As String
            Get
                Return If(Me.IsNull("Datum"), String.Empty, CStr(Me("Datum")))
            End Get
            Set(ByVal value As String)
                Me("Datum") = value
            End Set
        End Property
        Public Property Buchungstext() As String
            Get
                Return If(Me.IsNull("Buchungstext"), String.Empty, CStr(Me("Buchungstext")))
            End Get
            Set(ByVal value As String)
                Me("Buchungstext") = value
            End Set
        End Property
        Public Property Einnahmen() As String
            Get
                Return If(Me.IsNull("Einnahmen"), String.Empty, CStr(Me("Einnahmen")))
            End Get
            Set(ByVal value As String)
                Me("Einnahmen") = value
            End Set
        End Property
        Public Property Ausgaben() As String
            Get
                Return If(Me.IsNull("Ausgaben"), String.Empty, CStr(Me("Ausgaben")))
            End Get
            Set(ByVal value As String)
                Me("Ausgaben") = value
            End Set
        End Property
    End Class
    Partial Public Class UmsatzTabDataTable
        Inherits TypTabelle(Of UmsatzTabRow)
        Public Sub New()
            MyBase.New("UmsatzTab", {("sortasc", GetType(String)), ("sortMandant", GetType(String)), ("Mandant", GetType(String)), ("Adressnummer", GetType(Integer)),
                ("Jahrgang", GetType(String)), ("Akten", GetType(String)), ("Aktenkurzbezeichnung", GetType(String)), ("Honorar_Eingang", GetType(String)),
                ("Umsatz_Akte", GetType(String)), ("Fremdgeldbestand", GetType(String)), ("sortHonorar", GetType(Decimal)), ("sortAktenanzahl", GetType(Integer)),
                ("sortUmsatz", GetType(Decimal)), ("sortFremdgeld", GetType(Decimal))})
        End Sub
        Public Function NewUmsatzTabRow() As UmsatzTabRow
            Return CType(Me.NewRow(), UmsatzTabRow)
        End Function
        Public Sub AddUmsatzTabRow(ByVal row As UmsatzTabRow)
            Me.Rows.Add(row)
        End Sub
    End Class
    Partial Public Class UmsatzTabRow
        Inherits Global.System.Data.DataRow
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
        End Sub
        Public Property sortasc() As String
            Get
                Return If(Me.IsNull("sortasc"), String.Empty, CStr(Me("sortasc")))
            End Get
            Set(ByVal value As String)
                Me("sortasc") = value
            End Set
        End Property
        Public Property sortMandant() As String
            Get
                Return If(Me.IsNull("sortMandant"), String.Empty, CStr(Me("sortMandant")))
            End Get
            Set(ByVal value As String)
                Me("sortMandant") = value
            End Set
        End Property
        Public Property Mandant() As String
            Get
                Return If(Me.IsNull("Mandant"), String.Empty, CStr(Me("Mandant")))
            End Get
            Set(ByVal value As String)
                Me("Mandant") = value
            End Set
        End Property
        Public Property Adressnummer() As Integer
            Get
                If Me.IsNull("Adressnummer") Then Throw New Global.System.Data.StrongTypingException("Adressnummer: DBNull", Nothing)
                Return CType(Me("Adressnummer"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("Adressnummer") = value
            End Set
        End Property
        Public Property Jahrgang() As String
            Get
                Return If(Me.IsNull("Jahrgang"), String.Empty, CStr(Me("Jahrgang")))
            End Get
            Set(ByVal value As String)
                Me("Jahrgang") = value
            End Set
        End Property
        Public Property Akten() As String
            Get
                Return If(Me.IsNull("Akten"), String.Empty, CStr(Me("Akten")))
            End Get
            Set(ByVal value As String)
                Me("Akten") = value
            End Set
        End Property
        Public Property Aktenkurzbezeichnung() As String
            Get
                Return If(Me.IsNull("Aktenkurzbezeichnung"), String.Empty, CStr(Me("Aktenkurzbezeichnung")))
            End Get
            Set(ByVal value As String)
                Me("Aktenkurzbezeichnung") = value
            End Set
        End Property
        Public Property Honorar_Eingang() As String
            Get
                Return If(Me.IsNull("Honorar_Eingang"), String.Empty, CStr(Me("Honorar_Eingang")))
            End Get
            Set(ByVal value As String)
                Me("Honorar_Eingang") = value
            End Set
        End Property
        Public Property Umsatz_Akte() As String
            Get
                Return If(Me.IsNull("Umsatz_Akte"), String.Empty, CStr(Me("Umsatz_Akte")))
            End Get
            Set(ByVal value As String)
                Me("Umsatz_Akte") = value
            End Set
        End Property
        Public Property Fremdgeldbestand() As String
            Get
                Return If(Me.IsNull("Fremdgeldbestand"), String.Empty, CStr(Me("Fremdgeldbestand")))
            End Get
            Set(ByVal value As String)
                Me("Fremdgeldbestand") = value
            End Set
        End Property
        Public Property sortHonorar() As Decimal
            Get
                If Me.IsNull("sortHonorar") Then Throw New Global.System.Data.StrongTypingException("sortHonorar: DBNull", Nothing)
                Return CType(Me("sortHonorar"), Decimal)
            End Get
            Set(ByVal value As Decimal)
                Me("sortHonorar") = value
            End Set
        End Property
        Public Property sortAktenanzahl() As Integer
            Get
                If Me.IsNull("sortAktenanzahl") Then Throw New Global.System.Data.StrongTypingException("sortAktenanzahl: DBNull", Nothing)
                Return CType(Me("sortAktenanzahl"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("sortAktenanzahl") = value
            End Set
        End Property
        Public Property sortUmsatz() As Decimal
            Get
                If Me.IsNull("sortUmsatz") Then Throw New Global.System.Data.StrongTypingException("sortUmsatz: DBNull", Nothing)
                Return CType(Me("sortUmsatz"), Decimal)
            End Get
            Set(ByVal value As Decimal)
                Me("sortUmsatz") = value
            End Set
        End Property
        Public Property sortFremdgeld() As Decimal
            Get
                If Me.IsNull("sortFremdgeld") Then Throw New Global.System.Data.StrongTypingException("sortFremdgeld: DBNull", Nothing)
                Return CType(Me("sortFremdgeld"), Decimal)
            End Get
            Set(ByVal value As Decimal)
                Me("sortFremdgeld") = value
            End Set
        End Property
    End Class
End Class
