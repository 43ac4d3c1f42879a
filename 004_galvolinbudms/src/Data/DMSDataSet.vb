' Keeps a list of documents in memory as a DataSet with a single table. The table's columns are
' fixed in code, and a typed row class exposes each column as a property. The set builds its table
' once in its constructor and always hands out that same instance. The table overrides the row
' factory, so NewRow, Find and enumeration all yield DMSDocumentsRow objects that callers can cast
' directly. RecordID is the primary key and auto-increments from 1, which makes Rows.Find work and
' rejects duplicates; the other columns allow DBNull, so callers must use each property's Is…Null
' test before reading it.
Imports System.Xml.Serialization

''' <summary>
''' The data set of the XML data source (aarchiv.xml): one table DMSDocuments with a row per
''' document, keyed by RecordID. Written as the typed data set it is read and saved as.
''' </summary>
<Serializable(), XmlRoot("DMSDataSet")>
Public Class DMSDataSet
    Inherits DataSet

    ''' <summary>
    ''' _table is private and assigned only in the constructor, so DMSDocuments returns the same
    ''' table object for the lifetime of the set, however many rows are added or removed.
    ''' </summary>
    Private ReadOnly _table As DMSDocumentsDataTable

    ''' <summary>
    ''' The set name and namespace are set before the table is added so that XML produced from the
    ''' set carries them. Because _table is private, this constructor is the only place the table
    ''' joins Tables.
    ''' </summary>
    Public Sub New()
        DataSetName = "DMSDataSet"
        [Namespace] = "http://tempuri.org/DMSDataSet.xsd"
        ' The table must exist before Tables.Add and before any caller reads DMSDocuments, which
        ' would otherwise return Nothing.
        _table = New DMSDocumentsDataTable()
        Tables.Add(_table)
    End Sub

    ''' <summary>
    ''' Gives typed access to the one table, so callers get DMSDocumentsDataTable without casting
    ''' Tables(0) or Tables("DMSDocuments").
    ''' </summary>
    Public ReadOnly Property DMSDocuments As DMSDocumentsDataTable
        Get
            Return _table
        End Get
    End Property

    ''' <summary>
    ''' Holds one row per document. It implements IEnumerable(Of DMSDocumentsRow), so For Each and
    ''' LINQ over the table itself yield typed rows; a plain DataTable offers neither.
    ''' </summary>
    Public Class DMSDocumentsDataTable
        Inherits DataTable
        Implements IEnumerable(Of DMSDocumentsRow)

        ''' <summary>
        ''' The order of Columns.Add calls sets the column order. Column indexes and ItemArray
        ''' positions follow it, so inserting a column here shifts every later one.
        ''' </summary>
        Public Sub New()
            MyBase.New("DMSDocuments")
            Dim colRecordID = Columns.Add("RecordID", GetType(Integer))
            ' With seed 1 and the default step of 1, rows receive RecordID 1, 2, 3 in the order
            ' they are created, unless a value is set explicitly.
            colRecordID.AutoIncrement = True
            colRecordID.AutoIncrementSeed = 1
            ' Making RecordID the key marks the column unique and not nullable, and lets Rows.Find
            ' look rows up by it. FindByRecordID depends on this line, and AddDMSDocumentsRow
            ' rejects duplicate IDs because of it.
            PrimaryKey = New DataColumn() {colRecordID}
            Columns.Add("Datenpool", GetType(String))
            Columns.Add("Akte", GetType(String))
            ' Benutzer, BenPostfach, Quelle and DiktatzeichenDocumentOwner are Short, and their
            ' properties take and return Short. A caller holding an Integer must convert it, and
            ' CShort throws OverflowException above 32767.
            Columns.Add("Benutzer", GetType(Short))
            ' Dokumentdatum, Geaendert, EinfuegeDatum and Eingangsdatum are Date columns with no
            ' default. A new row holds DBNull in each until it is set.
            Columns.Add("Dokumentdatum", GetType(Date))
            Columns.Add("Geaendert", GetType(Date))
            Columns.Add("BenPostfach", GetType(Short))
            Columns.Add("ParentDocRecordID", GetType(Integer))
            Columns.Add("EinfuegeDatum", GetType(Date))
            Columns.Add("WebAkteAbgeholtGesendetVonBenutzer", GetType(Integer))
            Columns.Add("OrdnerID", GetType(String))
            Columns.Add("Rubrik", GetType(String))
            Columns.Add("AbsenderEmpfaenger", GetType(String))
            Columns.Add("Schlagwort", GetType(String))
            Columns.Add("Bemerkung", GetType(String))
            Columns.Add("Sachbearbeiter", GetType(String))
            Columns.Add("Diktatzeichen", GetType(String))
            Columns.Add("DiktatzeichenDocumentOwner", GetType(Short))
            Columns.Add("DateinameOrg", GetType(String))
            Columns.Add("Dateiname", GetType(String))
            Columns.Add("DateinameDruck", GetType(String))
            Columns.Add("Quelle", GetType(Short))
            Columns.Add("Ausgelagert", GetType(Integer))
            Columns.Add("WebAkte", GetType(Integer))
            ' The Boolean columns have no default value, so they start as DBNull rather than
            ' False. Reading one through its property before it is set fails.
            Columns.Add("GesendetAls_EMail", GetType(Boolean))
            Columns.Add("GesendetAls_Fax", GetType(Boolean))
            Columns.Add("GesendetAn_GBK", GetType(Boolean))
            Columns.Add("GesendetAls_Sofortnachricht", GetType(Boolean))
            Columns.Add("Signiert", GetType(Boolean))
            Columns.Add("DDNr", GetType(Integer))
            Columns.Add("Order", GetType(Integer))
            Columns.Add("RA_EPostAbsAkte", GetType(String))
            Columns.Add("RA_EPostAbsName", GetType(String))
            Columns.Add("RA_EPostAbsSB", GetType(String))
            Columns.Add("RA_EPostEmpfName", GetType(String))
            Columns.Add("RA_EPostEmpfSB", GetType(String))
            Columns.Add("Eingangsstempel", GetType(Boolean))
            Columns.Add("Eingangsdatum", GetType(Date))
            Columns.Add("EingangAusgangModus", GetType(Integer))
            Columns.Add("EmpfaengerArt", GetType(Integer))
            Columns.Add("SourceModule", GetType(Integer))
            Columns.Add("Encryption", GetType(Integer))
            ' ChildLinks stores a whole Integer array in one cell rather than a scalar, and its
            ' typed property casts the stored object back to Integer().
            Columns.Add("ChildLinks", GetType(Integer()))
            ' ParentLink and ParentDocRecordID are plain Integer columns. No DataRelation or
            ' foreign key is declared, so the table does not check that they name an existing
            ' RecordID.
            Columns.Add("ParentLink", GetType(Integer))
            ' Deleted is an ordinary Boolean column, separate from DataRow.RowState. Setting it to
            ' True leaves the row in Rows, in enumeration and in FindByRecordID results.
            Columns.Add("Deleted", GetType(Boolean))
            Columns.Add("DokumentBearbeitungsStatus", GetType(Integer))
            Columns.Add("DKSVonAn", GetType(String))
            Columns.Add("EPKTag", GetType(String))
            ' The row members read this column by this exact string, so renaming it here must be
            ' mirrored in IsCotainerOfSignedDocs and its two null helpers.
            Columns.Add("IsCotainerOfSignedDocs", GetType(Boolean))
            ' The fields object of a row stays in memory and is not written to the XML file.
            Columns.Add("DMSDocumentFields", GetType(Object)).ColumnMapping = MappingType.Hidden
        End Sub

        ''' <summary>
        ''' Every row the table creates goes through this factory. Returning DMSDocumentsRow is what
        ''' lets NewDMSDocumentsRow and FindByRecordID use DirectCast, which would throw
        ''' InvalidCastException on a plain DataRow.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return New DMSDocumentsRow(builder)
        End Function

        ''' <summary>
        ''' Reports the row type to DataTable, which uses it when it allocates arrays of rows. This
        ''' keeps those arrays consistent with the rows NewRowFromBuilder produces.
        ''' </summary>
        Protected Overrides Function GetRowType() As Type
            Return GetType(DMSDocumentsRow)
        End Function

        ''' <summary>
        ''' Returns a detached row that already has its auto-increment RecordID but is not yet in
        ''' Rows, so FindByRecordID and enumeration miss it until AddDMSDocumentsRow is called. A
        ''' row that is created and never added still uses up its ID. Example: if two rows are
        ''' created and only the second is added, the added row has RecordID 2 and 1 stays unused.
        ''' </summary>
        Public Function NewDMSDocumentsRow() As DMSDocumentsRow
            Return DirectCast(NewRow(), DMSDocumentsRow)
        End Function

        ''' <summary>
        ''' Rows.Add enforces the primary key. A row whose RecordID already exists in the table
        ''' raises ConstraintException, and a row that already belongs to a table raises
        ''' ArgumentException.
        ''' </summary>
        Public Sub AddDMSDocumentsRow(row As DMSDocumentsRow)
            Rows.Add(row)
        End Sub

        ''' <summary>
        ''' Rows.Find searches on the RecordID key set in the constructor and returns Nothing when
        ''' no row matches; DirectCast passes Nothing through. Example: with rows 1 and 2 in the
        ''' table, FindByRecordID(3) returns Nothing, so callers must test the result before using
        ''' it.
        ''' </summary>
        Public Function FindByRecordID(RecordID As Integer) As DMSDocumentsRow
            Return DirectCast(Rows.Find(RecordID), DMSDocumentsRow)
        End Function

        ''' <summary>
        ''' Rows is enumerated lazily, so adding or removing rows inside a For Each over the table
        ''' throws InvalidOperationException; copy the rows to a list first if the loop changes the
        ''' table. Rows removed with DataRow.Delete but not yet accepted are still returned, and
        ''' reading their fields throws DeletedRowInaccessibleException.
        ''' </summary>
        Public Shadows Function GetEnumerator() As IEnumerator(Of DMSDocumentsRow) Implements IEnumerable(Of DMSDocumentsRow).GetEnumerator
            Return Rows.Cast(Of DMSDocumentsRow).GetEnumerator()
        End Function

        ''' <summary>
        ''' This non-generic enumerator is required by IEnumerable(Of T). It forwards to the typed
        ''' enumerator, so both paths return the same rows in the same order.
        ''' </summary>
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

    End Class

    ''' <summary>
    ''' Wraps one document row. Every property reads or writes the column of the same name through
    ''' the DataRow indexer. Each property except RecordID and DMSDocumentFields has an Is…Null test
    ''' and a Set…Null reset, because the getters cast the stored value directly and DBNull cannot
    ''' be cast to Integer, Short, Date or Boolean.
    ''' </summary>
    Public Class DMSDocumentsRow
        Inherits DataRow

        ''' <summary>
        ''' The constructor is Friend, so rows come only from the table's NewRowFromBuilder, which
        ''' ties each row to this table's columns.
        ''' </summary>
        Friend Sub New(builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        ''' <summary>
        ''' This slot is untyped. An unset cell returns DBNull.Value, not Nothing, so test with
        ''' IsDBNull or TypeOf before casting the result to a concrete fields type.
        ''' </summary>
        Public Property DMSDocumentFields As Object
            Get
                Return Me("DMSDocumentFields")
            End Get
            Set(value As Object)
                Me("DMSDocumentFields") = value
            End Set
        End Property


        ''' <summary>
        ''' RecordID has no null helpers because the primary key forbids DBNull. Assigning a value
        ''' that another row in the table already holds throws ConstraintException.
        ''' </summary>
        Public Property [RecordID] As Integer
            Get
                Return CType(Me("RecordID"), Integer)
            End Get
            Set(value As Integer)
                Me("RecordID") = value
            End Set
        End Property

        ''' <summary>
        ''' String columns also start as DBNull on a new row, so a row never given a Datenpool
        ''' answers True to IsDatenpoolNull.
        ''' </summary>
        Public Property [Datenpool] As String
            Get
                Return CType(Me("Datenpool"), String)
            End Get
            Set(value As String)
                Me("Datenpool") = value
            End Set
        End Property

        ''' <summary>
        ''' IsNull checks the row's current value of the column; test it before reading Datenpool.
        ''' </summary>
        Public Function IsDatenpoolNull() As Boolean
            Return IsNull("Datenpool")
        End Function

        ''' <summary>
        ''' Convert.DBNull is DBNull.Value. On a row that is already in the table, this assignment
        ''' changes RowState to Modified just as a normal assignment does.
        ''' </summary>
        Public Sub SetDatenpoolNull()
            Me("Datenpool") = Convert.DBNull
        End Sub

        Public Property [Akte] As String
            Get
                Return CType(Me("Akte"), String)
            End Get
            Set(value As String)
                Me("Akte") = value
            End Set
        End Property

        Public Function IsAkteNull() As Boolean
            Return IsNull("Akte")
        End Function

        Public Sub SetAkteNull()
            Me("Akte") = Convert.DBNull
        End Sub

        ''' <summary>
        ''' The setter accepts only Short, so a value of 40000 cannot reach the column; it fails in
        ''' the caller's conversion instead.
        ''' </summary>
        Public Property [Benutzer] As Short
            Get
                Return CType(Me("Benutzer"), Short)
            End Get
            Set(value As Short)
                Me("Benutzer") = value
            End Set
        End Property

        Public Function IsBenutzerNull() As Boolean
            Return IsNull("Benutzer")
        End Function

        Public Sub SetBenutzerNull()
            Me("Benutzer") = Convert.DBNull
        End Sub

        ''' <summary>
        ''' When Dokumentdatum is DBNull, the getter's CType to Date throws, so call
        ''' IsDokumentdatumNull first.
        ''' </summary>
        Public Property [Dokumentdatum] As Date
            Get
                Return CType(Me("Dokumentdatum"), Date)
            End Get
            Set(value As Date)
                Me("Dokumentdatum") = value
            End Set
        End Property

        Public Function IsDokumentdatumNull() As Boolean
            Return IsNull("Dokumentdatum")
        End Function

        Public Sub SetDokumentdatumNull()
            Me("Dokumentdatum") = Convert.DBNull
        End Sub

        ''' <summary>
        ''' Geaendert is written only through this setter. Nothing in the row updates it
        ''' automatically when other columns change.
        ''' </summary>
        Public Property [Geaendert] As Date
            Get
                Return CType(Me("Geaendert"), Date)
            End Get
            Set(value As Date)
                Me("Geaendert") = value
            End Set
        End Property

        Public Function IsGeaendertNull() As Boolean
            Return IsNull("Geaendert")
        End Function

        Public Sub SetGeaendertNull()
            Me("Geaendert") = Convert.DBNull
        End Sub

        Public Property [BenPostfach] As Short
            Get
                Return CType(Me("BenPostfach"), Short)
            End Get
            Set(value As Short)
                Me("BenPostfach") = value
            End Set
        End Property

        Public Function IsBenPostfachNull() As Boolean
            Return IsNull("BenPostfach")
        End Function

        Public Sub SetBenPostfachNull()
            Me("BenPostfach") = Convert.DBNull
        End Sub

        ''' <summary>
        ''' This value is not checked against existing RecordIDs, so a parent that was removed
        ''' leaves a number that FindByRecordID resolves to Nothing.
        ''' </summary>
        Public Property [ParentDocRecordID] As Integer
            Get
                Return CType(Me("ParentDocRecordID"), Integer)
            End Get
            Set(value As Integer)
                Me("ParentDocRecordID") = value
            End Set
        End Property

        Public Function IsParentDocRecordIDNull() As Boolean
            Return IsNull("ParentDocRecordID")
        End Function

        Public Sub SetParentDocRecordIDNull()
            Me("ParentDocRecordID") = Convert.DBNull
        End Sub

        ''' <summary>
        ''' EinfuegeDatum gets no value on row creation. It stays DBNull until a caller assigns it.
        ''' </summary>
        Public Property [EinfuegeDatum] As Date
            Get
                Return CType(Me("EinfuegeDatum"), Date)
            End Get
            Set(value As Date)
                Me("EinfuegeDatum") = value
            End Set
        End Property

        Public Function IsEinfuegeDatumNull() As Boolean
            Return IsNull("EinfuegeDatum")
        End Function

        Public Sub SetEinfuegeDatumNull()
            Me("EinfuegeDatum") = Convert.DBNull
        End Sub

        Public Property [WebAkteAbgeholtGesendetVonBenutzer] As Integer
            Get
                Return CType(Me("WebAkteAbgeholtGesendetVonBenutzer"), Integer)
            End Get
            Set(value As Integer)
                Me("WebAkteAbgeholtGesendetVonBenutzer") = value
            End Set
        End Property

        Public Function IsWebAkteAbgeholtGesendetVonBenutzerNull() As Boolean
            Return IsNull("WebAkteAbgeholtGesendetVonBenutzer")
        End Function

        Public Sub SetWebAkteAbgeholtGesendetVonBenutzerNull()
            Me("WebAkteAbgeholtGesendetVonBenutzer") = Convert.DBNull
        End Sub

        ''' <summary>
        ''' OrdnerID is a String even though RecordID and the other IDs are Integer, so comparisons
        ''' with it are text comparisons.
        ''' </summary>
        Public Property [OrdnerID] As String
            Get
                Return CType(Me("OrdnerID"), String)
            End Get
            Set(value As String)
                Me("OrdnerID") = value
            End Set
        End Property

        Public Function IsOrdnerIDNull() As Boolean
            Return IsNull("OrdnerID")
        End Function

        Public Sub SetOrdnerIDNull()
            Me("OrdnerID") = Convert.DBNull
        End Sub

        Public Property [Rubrik] As String
            Get
                Return CType(Me("Rubrik"), String)
            End Get
            Set(value As String)
                Me("Rubrik") = value
            End Set
        End Property

        Public Function IsRubrikNull() As Boolean
            Return IsNull("Rubrik")
        End Function

        Public Sub SetRubrikNull()
            Me("Rubrik") = Convert.DBNull
        End Sub

        Public Property [AbsenderEmpfaenger] As String
            Get
                Return CType(Me("AbsenderEmpfaenger"), String)
            End Get
            Set(value As String)
                Me("AbsenderEmpfaenger") = value
            End Set
        End Property

        Public Function IsAbsenderEmpfaengerNull() As Boolean
            Return IsNull("AbsenderEmpfaenger")
        End Function

        Public Sub SetAbsenderEmpfaengerNull()
            Me("AbsenderEmpfaenger") = Convert.DBNull
        End Sub

        Public Property [Schlagwort] As String
            Get
                Return CType(Me("Schlagwort"), String)
            End Get
            Set(value As String)
                Me("Schlagwort") = value
            End Set
        End Property

        Public Function IsSchlagwortNull() As Boolean
            Return IsNull("Schlagwort")
        End Function

        Public Sub SetSchlagwortNull()
            Me("Schlagwort") = Convert.DBNull
        End Sub

        Public Property [Bemerkung] As String
            Get
                Return CType(Me("Bemerkung"), String)
            End Get
            Set(value As String)
                Me("Bemerkung") = value
            End Set
        End Property

        Public Function IsBemerkungNull() As Boolean
            Return IsNull("Bemerkung")
        End Function

        Public Sub SetBemerkungNull()
            Me("Bemerkung") = Convert.DBNull
        End Sub

        Public Property [Sachbearbeiter] As String
            Get
                Return CType(Me("Sachbearbeiter"), String)
            End Get
            Set(value As String)
                Me("Sachbearbeiter") = value
            End Set
        End Property

        Public Function IsSachbearbeiterNull() As Boolean
            Return IsNull("Sachbearbeiter")
        End Function

        Public Sub SetSachbearbeiterNull()
            Me("Sachbearbeiter") = Convert.DBNull
        End Sub

        Public Property [Diktatzeichen] As String
            Get
                Return CType(Me("Diktatzeichen"), String)
            End Get
            Set(value As String)
                Me("Diktatzeichen") = value
            End Set
        End Property

        Public Function IsDiktatzeichenNull() As Boolean
            Return IsNull("Diktatzeichen")
        End Function

        Public Sub SetDiktatzeichenNull()
            Me("Diktatzeichen") = Convert.DBNull
        End Sub

        Public Property [DiktatzeichenDocumentOwner] As Short
            Get
                Return CType(Me("DiktatzeichenDocumentOwner"), Short)
            End Get
            Set(value As Short)
                Me("DiktatzeichenDocumentOwner") = value
            End Set
        End Property

        Public Function IsDiktatzeichenDocumentOwnerNull() As Boolean
            Return IsNull("DiktatzeichenDocumentOwner")
        End Function

        Public Sub SetDiktatzeichenDocumentOwnerNull()
            Me("DiktatzeichenDocumentOwner") = Convert.DBNull
        End Sub

        Public Property [DateinameOrg] As String
            Get
                Return CType(Me("DateinameOrg"), String)
            End Get
            Set(value As String)
                Me("DateinameOrg") = value
            End Set
        End Property

        Public Function IsDateinameOrgNull() As Boolean
            Return IsNull("DateinameOrg")
        End Function

        Public Sub SetDateinameOrgNull()
            Me("DateinameOrg") = Convert.DBNull
        End Sub

        Public Property [Dateiname] As String
            Get
                Return CType(Me("Dateiname"), String)
            End Get
            Set(value As String)
                Me("Dateiname") = value
            End Set
        End Property

        Public Function IsDateinameNull() As Boolean
            Return IsNull("Dateiname")
        End Function

        Public Sub SetDateinameNull()
            Me("Dateiname") = Convert.DBNull
        End Sub

        Public Property [DateinameDruck] As String
            Get
                Return CType(Me("DateinameDruck"), String)
            End Get
            Set(value As String)
                Me("DateinameDruck") = value
            End Set
        End Property

        Public Function IsDateinameDruckNull() As Boolean
            Return IsNull("DateinameDruck")
        End Function

        Public Sub SetDateinameDruckNull()
            Me("DateinameDruck") = Convert.DBNull
        End Sub

        ''' <summary>
        ''' Quelle is a Short column like Benutzer. Reading it while it is DBNull throws, so check
        ''' IsQuelleNull first.
        ''' </summary>
        Public Property [Quelle] As Short
            Get
                Return CType(Me("Quelle"), Short)
            End Get
            Set(value As Short)
                Me("Quelle") = value
            End Set
        End Property

        Public Function IsQuelleNull() As Boolean
            Return IsNull("Quelle")
        End Function

        Public Sub SetQuelleNull()
            Me("Quelle") = Convert.DBNull
        End Sub

        ''' <summary>
        ''' Ausgelagert is stored as an Integer, not a Boolean, so any integer fits here and the
        ''' getter returns it unchanged.
        ''' </summary>
        Public Property [Ausgelagert] As Integer
            Get
                Return CType(Me("Ausgelagert"), Integer)
            End Get
            Set(value As Integer)
                Me("Ausgelagert") = value
            End Set
        End Property

        Public Function IsAusgelagertNull() As Boolean
            Return IsNull("Ausgelagert")
        End Function

        Public Sub SetAusgelagertNull()
            Me("Ausgelagert") = Convert.DBNull
        End Sub

        Public Property [WebAkte] As Integer
            Get
                Return CType(Me("WebAkte"), Integer)
            End Get
            Set(value As Integer)
                Me("WebAkte") = value
            End Set
        End Property

        Public Function IsWebAkteNull() As Boolean
            Return IsNull("WebAkte")
        End Function

        Public Sub SetWebAkteNull()
            Me("WebAkte") = Convert.DBNull
        End Sub

        ''' <summary>
        ''' A new row holds DBNull here, not False, so this getter throws until GesendetAls_EMail is
        ''' set. The same holds for the other Gesendet flags.
        ''' </summary>
        Public Property [GesendetAls_EMail] As Boolean
            Get
                Return CType(Me("GesendetAls_EMail"), Boolean)
            End Get
            Set(value As Boolean)
                Me("GesendetAls_EMail") = value
            End Set
        End Property

        Public Function IsGesendetAls_EMailNull() As Boolean
            Return IsNull("GesendetAls_EMail")
        End Function

        Public Sub SetGesendetAls_EMailNull()
            Me("GesendetAls_EMail") = Convert.DBNull
        End Sub

        Public Property [GesendetAls_Fax] As Boolean
            Get
                Return CType(Me("GesendetAls_Fax"), Boolean)
            End Get
            Set(value As Boolean)
                Me("GesendetAls_Fax") = value
            End Set
        End Property

        Public Function IsGesendetAls_FaxNull() As Boolean
            Return IsNull("GesendetAls_Fax")
        End Function

        Public Sub SetGesendetAls_FaxNull()
            Me("GesendetAls_Fax") = Convert.DBNull
        End Sub

        Public Property [GesendetAn_GBK] As Boolean
            Get
                Return CType(Me("GesendetAn_GBK"), Boolean)
            End Get
            Set(value As Boolean)
                Me("GesendetAn_GBK") = value
            End Set
        End Property

        Public Function IsGesendetAn_GBKNull() As Boolean
            Return IsNull("GesendetAn_GBK")
        End Function

        Public Sub SetGesendetAn_GBKNull()
            Me("GesendetAn_GBK") = Convert.DBNull
        End Sub

        Public Property [GesendetAls_Sofortnachricht] As Boolean
            Get
                Return CType(Me("GesendetAls_Sofortnachricht"), Boolean)
            End Get
            Set(value As Boolean)
                Me("GesendetAls_Sofortnachricht") = value
            End Set
        End Property

        Public Function IsGesendetAls_SofortnachrichtNull() As Boolean
            Return IsNull("GesendetAls_Sofortnachricht")
        End Function

        Public Sub SetGesendetAls_SofortnachrichtNull()
            Me("GesendetAls_Sofortnachricht") = Convert.DBNull
        End Sub

        ''' <summary>
        ''' Like the other Boolean columns, Signiert has no default, so read IsSigniertNull before
        ''' Signiert on rows that may never have been marked.
        ''' </summary>
        Public Property [Signiert] As Boolean
            Get
                Return CType(Me("Signiert"), Boolean)
            End Get
            Set(value As Boolean)
                Me("Signiert") = value
            End Set
        End Property

        Public Function IsSigniertNull() As Boolean
            Return IsNull("Signiert")
        End Function

        Public Sub SetSigniertNull()
            Me("Signiert") = Convert.DBNull
        End Sub

        Public Property [DDNr] As Integer
            Get
                Return CType(Me("DDNr"), Integer)
            End Get
            Set(value As Integer)
                Me("DDNr") = value
            End Set
        End Property

        Public Function IsDDNrNull() As Boolean
            Return IsNull("DDNr")
        End Function

        Public Sub SetDDNrNull()
            Me("DDNr") = Convert.DBNull
        End Sub

        ''' <summary>
        ''' The column is named Order; the brackets only let the property carry that name.
        ''' </summary>
        Public Property [Order] As Integer
            Get
                Return CType(Me("Order"), Integer)
            End Get
            Set(value As Integer)
                Me("Order") = value
            End Set
        End Property

        Public Function IsOrderNull() As Boolean
            Return IsNull("Order")
        End Function

        Public Sub SetOrderNull()
            Me("Order") = Convert.DBNull
        End Sub

        Public Property [RA_EPostAbsAkte] As String
            Get
                Return CType(Me("RA_EPostAbsAkte"), String)
            End Get
            Set(value As String)
                Me("RA_EPostAbsAkte") = value
            End Set
        End Property

        Public Function IsRA_EPostAbsAkteNull() As Boolean
            Return IsNull("RA_EPostAbsAkte")
        End Function

        Public Sub SetRA_EPostAbsAkteNull()
            Me("RA_EPostAbsAkte") = Convert.DBNull
        End Sub

        Public Property [RA_EPostAbsName] As String
            Get
                Return CType(Me("RA_EPostAbsName"), String)
            End Get
            Set(value As String)
                Me("RA_EPostAbsName") = value
            End Set
        End Property

        Public Function IsRA_EPostAbsNameNull() As Boolean
            Return IsNull("RA_EPostAbsName")
        End Function

        Public Sub SetRA_EPostAbsNameNull()
            Me("RA_EPostAbsName") = Convert.DBNull
        End Sub

        Public Property [RA_EPostAbsSB] As String
            Get
                Return CType(Me("RA_EPostAbsSB"), String)
            End Get
            Set(value As String)
                Me("RA_EPostAbsSB") = value
            End Set
        End Property

        Public Function IsRA_EPostAbsSBNull() As Boolean
            Return IsNull("RA_EPostAbsSB")
        End Function

        Public Sub SetRA_EPostAbsSBNull()
            Me("RA_EPostAbsSB") = Convert.DBNull
        End Sub

        Public Property [RA_EPostEmpfName] As String
            Get
                Return CType(Me("RA_EPostEmpfName"), String)
            End Get
            Set(value As String)
                Me("RA_EPostEmpfName") = value
            End Set
        End Property

        Public Function IsRA_EPostEmpfNameNull() As Boolean
            Return IsNull("RA_EPostEmpfName")
        End Function

        Public Sub SetRA_EPostEmpfNameNull()
            Me("RA_EPostEmpfName") = Convert.DBNull
        End Sub

        Public Property [RA_EPostEmpfSB] As String
            Get
                Return CType(Me("RA_EPostEmpfSB"), String)
            End Get
            Set(value As String)
                Me("RA_EPostEmpfSB") = value
            End Set
        End Property

        Public Function IsRA_EPostEmpfSBNull() As Boolean
            Return IsNull("RA_EPostEmpfSB")
        End Function

        Public Sub SetRA_EPostEmpfSBNull()
            Me("RA_EPostEmpfSB") = Convert.DBNull
        End Sub

        Public Property [Eingangsstempel] As Boolean
            Get
                Return CType(Me("Eingangsstempel"), Boolean)
            End Get
            Set(value As Boolean)
                Me("Eingangsstempel") = value
            End Set
        End Property

        Public Function IsEingangsstempelNull() As Boolean
            Return IsNull("Eingangsstempel")
        End Function

        Public Sub SetEingangsstempelNull()
            Me("Eingangsstempel") = Convert.DBNull
        End Sub

        Public Property [Eingangsdatum] As Date
            Get
                Return CType(Me("Eingangsdatum"), Date)
            End Get
            Set(value As Date)
                Me("Eingangsdatum") = value
            End Set
        End Property

        Public Function IsEingangsdatumNull() As Boolean
            Return IsNull("Eingangsdatum")
        End Function

        Public Sub SetEingangsdatumNull()
            Me("Eingangsdatum") = Convert.DBNull
        End Sub

        ''' <summary>
        ''' EingangAusgangModus is an Integer whose allowed values are not limited by the table, so
        ''' any Integer is accepted.
        ''' </summary>
        Public Property [EingangAusgangModus] As Integer
            Get
                Return CType(Me("EingangAusgangModus"), Integer)
            End Get
            Set(value As Integer)
                Me("EingangAusgangModus") = value
            End Set
        End Property

        Public Function IsEingangAusgangModusNull() As Boolean
            Return IsNull("EingangAusgangModus")
        End Function

        Public Sub SetEingangAusgangModusNull()
            Me("EingangAusgangModus") = Convert.DBNull
        End Sub

        Public Property [EmpfaengerArt] As Integer
            Get
                Return CType(Me("EmpfaengerArt"), Integer)
            End Get
            Set(value As Integer)
                Me("EmpfaengerArt") = value
            End Set
        End Property

        Public Function IsEmpfaengerArtNull() As Boolean
            Return IsNull("EmpfaengerArt")
        End Function

        Public Sub SetEmpfaengerArtNull()
            Me("EmpfaengerArt") = Convert.DBNull
        End Sub

        Public Property [SourceModule] As Integer
            Get
                Return CType(Me("SourceModule"), Integer)
            End Get
            Set(value As Integer)
                Me("SourceModule") = value
            End Set
        End Property

        Public Function IsSourceModuleNull() As Boolean
            Return IsNull("SourceModule")
        End Function

        Public Sub SetSourceModuleNull()
            Me("SourceModule") = Convert.DBNull
        End Sub

        ''' <summary>
        ''' Encryption holds an Integer without a range check, so the table stores whatever the
        ''' caller passes.
        ''' </summary>
        Public Property [Encryption] As Integer
            Get
                Return CType(Me("Encryption"), Integer)
            End Get
            Set(value As Integer)
                Me("Encryption") = value
            End Set
        End Property

        Public Function IsEncryptionNull() As Boolean
            Return IsNull("Encryption")
        End Function

        Public Sub SetEncryptionNull()
            Me("Encryption") = Convert.DBNull
        End Sub

        ''' <summary>
        ''' The getter casts the cell back to Integer() and throws when the cell is DBNull, so check
        ''' IsChildLinksNull first. The setter stores the array the caller passes.
        ''' </summary>
        Public Property [ChildLinks] As Integer()
            Get
                Return CType(Me("ChildLinks"), Integer())
            End Get
            Set(value As Integer())
                Me("ChildLinks") = value
            End Set
        End Property

        ''' <summary>
        ''' A row that never had ChildLinks assigned answers True here, which is the case for every
        ''' freshly created row.
        ''' </summary>
        Public Function IsChildLinksNull() As Boolean
            Return IsNull("ChildLinks")
        End Function

        Public Sub SetChildLinksNull()
            Me("ChildLinks") = Convert.DBNull
        End Sub

        ''' <summary>
        ''' ParentLink is independent of ChildLinks; the table does not keep the two in step, so
        ''' updating one leaves the other unchanged.
        ''' </summary>
        Public Property [ParentLink] As Integer
            Get
                Return CType(Me("ParentLink"), Integer)
            End Get
            Set(value As Integer)
                Me("ParentLink") = value
            End Set
        End Property

        Public Function IsParentLinkNull() As Boolean
            Return IsNull("ParentLink")
        End Function

        Public Sub SetParentLinkNull()
            Me("ParentLink") = Convert.DBNull
        End Sub

        ''' <summary>
        ''' Setting Deleted to True marks the document only in this column: the row keeps RowState
        ''' Modified or Added and stays in the table.
        ''' </summary>
        Public Property [Deleted] As Boolean
            Get
                Return CType(Me("Deleted"), Boolean)
            End Get
            Set(value As Boolean)
                Me("Deleted") = value
            End Set
        End Property

        ''' <summary>
        ''' A row whose Deleted was never set answers True here, and reading Deleted on such a row
        ''' throws.
        ''' </summary>
        Public Function IsDeletedNull() As Boolean
            Return IsNull("Deleted")
        End Function

        Public Sub SetDeletedNull()
            Me("Deleted") = Convert.DBNull
        End Sub

        ''' <summary>
        ''' DokumentBearbeitungsStatus is a plain Integer column with no default, so read
        ''' IsDokumentBearbeitungsStatusNull before it.
        ''' </summary>
        Public Property [DokumentBearbeitungsStatus] As Integer
            Get
                Return CType(Me("DokumentBearbeitungsStatus"), Integer)
            End Get
            Set(value As Integer)
                Me("DokumentBearbeitungsStatus") = value
            End Set
        End Property

        Public Function IsDokumentBearbeitungsStatusNull() As Boolean
            Return IsNull("DokumentBearbeitungsStatus")
        End Function

        Public Sub SetDokumentBearbeitungsStatusNull()
            Me("DokumentBearbeitungsStatus") = Convert.DBNull
        End Sub

        Public Property [DKSVonAn] As String
            Get
                Return CType(Me("DKSVonAn"), String)
            End Get
            Set(value As String)
                Me("DKSVonAn") = value
            End Set
        End Property

        Public Function IsDKSVonAnNull() As Boolean
            Return IsNull("DKSVonAn")
        End Function

        Public Sub SetDKSVonAnNull()
            Me("DKSVonAn") = Convert.DBNull
        End Sub

        ''' <summary>
        ''' EPKTag is a String column with no default; on a new row IsEPKTagNull answers True until
        ''' it is set.
        ''' </summary>
        Public Property [EPKTag] As String
            Get
                Return CType(Me("EPKTag"), String)
            End Get
            Set(value As String)
                Me("EPKTag") = value
            End Set
        End Property

        Public Function IsEPKTagNull() As Boolean
            Return IsNull("EPKTag")
        End Function

        Public Sub SetEPKTagNull()
            Me("EPKTag") = Convert.DBNull
        End Sub

        ''' <summary>
        ''' This Boolean uses the column string IsCotainerOfSignedDocs, and its helpers below add
        ''' the usual Is and Set prefixes to that name.
        ''' </summary>
        Public Property [IsCotainerOfSignedDocs] As Boolean
            Get
                Return CType(Me("IsCotainerOfSignedDocs"), Boolean)
            End Get
            Set(value As Boolean)
                Me("IsCotainerOfSignedDocs") = value
            End Set
        End Property

        ''' <summary>
        ''' Returns True for every new row, because this column has no default and starts as DBNull.
        ''' </summary>
        Public Function IsIsCotainerOfSignedDocsNull() As Boolean
            Return IsNull("IsCotainerOfSignedDocs")
        End Function

        ''' <summary>
        ''' After this reset the IsCotainerOfSignedDocs getter throws again until a Boolean is
        ''' assigned.
        ''' </summary>
        Public Sub SetIsCotainerOfSignedDocsNull()
            Me("IsCotainerOfSignedDocs") = Convert.DBNull
        End Sub

    End Class

End Class

