' Holds the data for two kinds of entries attached to a DMS document, plus a small dictionary of
' folder items keyed by folder ID. DMSDocumentNotizFields stores plain text and RTF kept in sync,
' a change flag, and a list of field names that Equals compares; DMSDocumentVefuegungFields adds
' an entry type, a recipient and a done flag. DMSDocumentNotiz and DMSDocumentVerfuegung add a
' data source, which they either create and own or are given. They save or delete inside a
' transaction over a write connection and tell the data source's change listener after the commit.
' Every parameterless base construction runs Reset, which dispatches to the overrides, and a
' successful save clears Changed.
Imports System
Imports System.Xml.Serialization
Imports System.Collections.Generic
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.common.ramain


Namespace Data
    Friend Class EATreeNodeItem
        Public FolderID As Int32
        Public ParentFolderID As String
        Public FolderName As String
    End Class

    ''' <summary>
    ''' Folder items keyed by their FolderID; the Add overload takes the key from the item, so
    ''' adding a second item with the same FolderID throws ArgumentException from Dictionary.Add.
    ''' </summary>
    Friend Class EATreeNodeItemCollection
        Inherits Dictionary(Of Int32, EATreeNodeItem)

        Public Overloads Sub Add(ByVal Item As EATreeNodeItem)
            MyBase.Add(Item.FolderID, Item)
        End Sub
    End Class

    ''' <summary>
    ''' Adds an entry type, a recipient user and a done flag to the note fields; Equals also
    ''' compares Type, Erledigt and ToUserID.
    ''' </summary>
    <Serializable()> _
    Public Class DMSDocumentVefuegungFields
        Inherits DMSDocumentNotizFields

        Private _ToUserID As Short
#Region "Data Changing"
        ''' <summary>
        ''' Created lazily because the base constructor calls the overridden Reset and Changed
        ''' before any derived constructor code runs; a field filled only in a constructor would
        ''' still be Nothing at that point.
        ''' </summary>
        <XmlIgnoreAttribute()> Private _Erledigt_ As ChangingData(Of Boolean)
        Friend ReadOnly Property _Erledigt() As ChangingData(Of Boolean)
            Get
                If _Erledigt_ Is Nothing Then
                    _Erledigt_ = New ChangingData(Of Boolean)(False)
                End If
                Return _Erledigt_
            End Get
        End Property
#End Region

        Public Enum EnumType
            Postkorb
            [Verfügung]
            Frist
            Wiedervorlage
            Kurzbrief
            Zusatz
            ' The query's marker for every entry kind (Art -499 in tblElo_Verfuegt).
            All = -499
        End Enum
        Private _Type As EnumType

        ''' <summary>
        ''' Supplies the property names that Equals passes to Tools.Equals for this type; no
        ''' enumerable fields are compared.
        ''' </summary>
        Shared Sub New()
            _FieldNamesToCompare = New String() {"RecordID", "DMSDocumentRecordID", "Date", "RTFText", "FromUserID", "Type", "Erledigt", "ToUserID"}
            _EnumarableFieldNamesToCompare = Nothing
        End Sub

        Public Sub New()
        End Sub

        Public Sub New(ByVal data As DMSDocumentVefuegungFields)
            Copy(data)
        End Sub

        ''' <summary>
        ''' Runs the base Reset first so that FromUserID already holds the current user's number;
        ''' ToUserID then defaults to that sender.
        ''' </summary>
        Public Overrides Sub Reset()
            MyBase.Reset()
            Type = EnumType.Postkorb
            _Erledigt.Initialize(False)
            _ToUserID = FromUserID
            ' Setting Type above marks the record changed, so the flag is cleared again here;
            ' through the Changed override this also re-initializes the done flag with its current
            ' value.
            Changed = False
        End Sub

        ''' <summary>
        ''' Runs after Reset when used from a constructor; the base Copy copies the text, IDs and
        ''' extra properties, and the change flag is taken from the source last because the Type
        ''' setter has just set it.
        ''' </summary>
        Public Overridable Sub Copy(ByVal data As DMSDocumentVefuegungFields)
            MyBase.Copy(data)
            Type = data.Type
            _Erledigt.Copy(data._Erledigt)
            _ToUserID = data.ToUserID
            Changed = data.Changed
        End Sub

        ''' <summary>
        ''' Assigning a recipient always marks the record changed, even when the value is unchanged.
        ''' </summary>
        Public Property ToUserID() As Int16
            Get
                Return _ToUserID
            End Get
            Set(ByVal value As Int16)
                _ToUserID = value
                Changed = True
            End Set
        End Property

        Public Property Type() As EnumType
            Get
                Return _Type
            End Get
            Set(ByVal value As EnumType)
                _Type = value
                Changed = True
            End Set
        End Property

        ''' <summary>
        ''' Reads and writes the value held in the lazily created ChangingData; every assignment
        ''' marks the record changed.
        ''' </summary>
        Public Property Erledigt() As Boolean
            Get
                Return _Erledigt.Value
            End Get
            Set(ByVal value As Boolean)
                _Erledigt.Value = value
                Changed = True
            End Set
        End Property

        ''' <summary>
        ''' Reads the completion date from the plain text, between the last " am " and the last "
        ''' +++". For a text ending "... am &lt;date&gt; +++", the substring starts four characters
        ''' after " am " and stops before " +++". The result is False when the entry is not done,
        ''' when either marker is missing or at position 0, or when parsing fails. dtOut is written
        ''' only on success. Any exception is swallowed and gives False, for example when " am "
        ''' comes after " +++" and Substring gets a negative length.
        ''' </summary>
        Public Function tryGetErledigtDatum(ByRef dtOut As DateTime) As Boolean
            tryGetErledigtDatum = False
            Try
                If Erledigt Then
                    Dim dt As DateTime
                    Dim iend As Integer = Me.Text.LastIndexOf(" +++")
                    If (iend > 0) Then
                        Dim istart As Integer = Me.Text.LastIndexOf(" am ")
                        If (istart > 0) Then
                            ' DateTime.TryParse without a culture argument parses with the current
                            ' culture's date format.
                            tryGetErledigtDatum = DateTime.TryParse(Me.Text.Substring(istart + 4, iend - istart - 4), dt)
                            If tryGetErledigtDatum Then
                                dtOut = dt
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
            End Try
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Return Tools.Equals(Of DMSDocumentVefuegungFields)(_FieldNamesToCompare, _EnumarableFieldNamesToCompare, Me, obj, Nothing)
        End Function

        ''' <summary>
        ''' Clearing the flag also makes the done flag's current value its new initial state. The
        ''' base Reset and the Save methods clear Changed, so a saved record starts a fresh
        ''' comparison.
        ''' </summary>
        Public Overrides Property Changed() As Boolean
            Get
                Return MyBase.Changed
            End Get
            Set(ByVal value As Boolean)
                MyBase.Changed = value
                If Not value Then
                    _Erledigt.Initialize(Erledigt)
                End If
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Base field set for a text entry of a DMS document. Text and RTFText always describe the same
    ''' content, most setters raise Changed, and equality is decided by a list of field names.
    ''' </summary>
    <Serializable()> _
    Public Class DMSDocumentNotizFields
        Private _DMSDocumentRecordID As Integer
        Private _RecordID As Integer
        Private _Text As String
        Private _RTFText As String
        Private _Date As DateTime
        Private _FromUserID As Short
        Private _Changed As Boolean
        Private _IsDeleted As Boolean
        ''' <summary>
        ''' Shared lists read by Equals; the static constructors of this class and of
        ''' DMSDocumentVefuegungFields assign them.
        ''' </summary>
        Protected Shared _FieldNamesToCompare As IEnumerable(Of String)
        Protected Shared _EnumarableFieldNamesToCompare As IEnumerable(Of String)

#Region "Data Changing"
        ''' <summary>
        ''' Set whenever Text or RTFText is assigned and cleared together with Changed.
        ''' </summary>
        Private _TextChanged As Boolean
        <XmlIgnoreAttribute()> _
        Friend Property TextChanged() As Boolean
            Get
                Return _TextChanged
            End Get
            Set(ByVal value As Boolean)
                _TextChanged = value
            End Set
        End Property
#End Region

        Shared Sub New()
            _FieldNamesToCompare = New String() {"RecordID", "DMSDocumentRecordID", "Date", "RTFText", "FromUserID"}
            _EnumarableFieldNamesToCompare = Nothing
        End Sub

        ''' <summary>
        ''' Every parameterless construction starts from defaults, including the current user as
        ''' sender; in derived types this call reaches their Reset override.
        ''' </summary>
        Public Sub New()
            Reset()
        End Sub

        ''' <summary>
        ''' Copies through the overridable Copy; derived types that only overload Copy with another
        ''' parameter type still get this base Copy here.
        ''' </summary>
        Public Sub New(ByVal data As DMSDocumentNotizFields)
            Copy(data)
        End Sub

        Public Overridable Sub Copy(ByVal data As DMSDocumentNotizFields)
            _RecordID = data.RecordID
            _DMSDocumentRecordID = data.DMSDocumentRecordID
            _Date = data.Date
            _Text = data.Text
            _RTFText = data.RTFText
            _FromUserID = data.FromUserID
            ' The extra properties are copied into a new dictionary, so the copy does not share
            ' the source's dictionary; when the source has none, the target keeps its own.
            If Not data.DataSourceDependentProperties Is Nothing Then
                DataSourceDependentProperties = New SerializableDictionary(Of String, String)
                For Each kvp As KeyValuePair(Of String, String) In data.DataSourceDependentProperties
                    DataSourceDependentProperties.Add(kvp.Key, kvp.Value)
                Next
            End If
            ' Copied after the setters-free field copy so that both flags exactly match the
            ' source.
            Changed = data.Changed
            TextChanged = data.TextChanged
        End Sub
        ''' <summary>
        ''' Set stammdaten to default values. Default values avoid wrong data when new record created.
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Public Overridable Sub Reset()
            _RecordID = 0
            _DMSDocumentRecordID = 0
            _Date = Nothing
            _Text = String.Empty
            _RTFText = String.Empty
            ' Uses the runtime's current user as sender; CShort throws OverflowException if that
            ' number is outside the Short range.
            _FromUserID = CShort(RARuntime.Instance.RABenutzer.lNummer)
            Changed = False
            TextChanged = False
        End Sub

        ''' <summary>
        ''' Unlike the other setters this does not mark the record changed, so assigning the ID
        ''' after an insert leaves the record clean.
        ''' </summary>
        Public Overridable Property RecordID() As Integer
            Get
                Return _RecordID
            End Get
            Set(ByVal value As Integer)
                _RecordID = value
            End Set
        End Property

        Public Overridable Property DMSDocumentRecordID() As Integer
            Get
                Return _DMSDocumentRecordID
            End Get
            Set(ByVal value As Integer)
                _DMSDocumentRecordID = value
                _Changed = True
            End Set
        End Property

        Public Overridable Property Text() As String
            Get
                Return _Text
            End Get
            Set(ByVal value As String)
                ' A value that starts with an RTF header (compared case-insensitively) is routed
                ' to RTFText, so Text then holds the plain-text conversion and not the raw RTF.
                If (value.RANoNothing).ToLower.StartsWith("{\rtf1\") Then
                    Me.RTFText = value
                    Return
                End If
                _Text = value.RANoNothing
                ' The RTF form is regenerated from the plain text on every assignment, which keeps
                ' both representations in step.
                _RTFText = TextConversion.TextToRTF(_Text)
                _Changed = True
                TextChanged = True
            End Set
        End Property

        ''' <summary>
        ''' The plain text is derived from the RTF, so after this setter Text is always the
        ''' conversion result.
        ''' </summary>
        Public Overridable Property RTFText() As String
            Get
                Return _RTFText
            End Get
            Set(ByVal value As String)
                _RTFText = value.RANoNothing
                _Text = TextConversion.RTFtoText(_RTFText)
                _Changed = True
                TextChanged = True
            End Set
        End Property

        ''' <summary>
        ''' Nothing for a DateTime is DateTime.MinValue; the Save methods treat that value as "no
        ''' date yet" and stamp the current time.
        ''' </summary>
        Public Overridable Property [Date]() As DateTime
            Get
                Return _Date
            End Get
            Set(ByVal value As DateTime)
                _Date = value
                _Changed = True
            End Set
        End Property

        Public Overridable Property FromUserID() As Int16
            Get
                Return _FromUserID
            End Get
            Set(ByVal value As Int16)
                _FromUserID = value
                _Changed = True
            End Set
        End Property

        ''' <summary>
        ''' Excluded from XML serialization, so a deserialized object starts with the default value
        ''' (False).
        ''' </summary>
        <XmlIgnoreAttribute()> _
        Public Overridable Property Changed() As Boolean
            Get
                Return _Changed
            End Get
            Set(ByVal value As Boolean)
                _Changed = value
                If Not value Then
                    TextChanged = False
                End If
            End Set
        End Property

        ''' <summary>
        ''' Only a real change of the value marks the record changed.
        ''' </summary>
        Public Property IsDeleted() As Boolean
            Get
                Return _IsDeleted
            End Get
            Set(ByVal value As Boolean)
                If (_IsDeleted <> value) Then
                    _IsDeleted = value
                    _Changed = True
                End If
            End Set
        End Property

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Return Tools.Equals(Of DMSDocumentNotizFields)(_FieldNamesToCompare, _EnumarableFieldNamesToCompare, Me, obj, Nothing)
        End Function

        ''' <summary>
        ''' Based on RecordID only, so all records not yet saved (RecordID 0) share one hash code.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return RecordID
        End Function

        ''' <summary>
        ''' Hidden from the editor's member list; Copy duplicates its entries into a new dictionary.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Public Property DataSourceDependentProperties() As SerializableDictionary(Of String, String)
    End Class

    ''' <summary>
    ''' Persistent note: adds a data source and transactional save and delete to the note fields.
    ''' </summary>
    Public Class DMSDocumentNotiz : Inherits DMSDocumentNotizFields : Implements IDisposable

        Private disposedValue As Boolean = False        ' To detect redundant calls
        Private m_DataSource As DMSDocumentDataSourceBase
        ''' <summary>
        ''' True only when this object created the data source itself; Dispose then disconnects its
        ''' write connection, while a data source passed in by the caller is left connected.
        ''' </summary>
        Private m_bMyDataSource As Boolean = False

        Public Sub New()
            m_DataSource = DMSDocumentDataSourceBase.CreateNewDefaultDataSource
            m_bMyDataSource = True
        End Sub

        ''' <summary>
        ''' Assigning Text and DMSDocumentRecordID marks the new note changed, so a following Save
        ''' writes it.
        ''' </summary>
        Public Sub New(ByVal DMSDocumentRecordID As Integer, ByVal text As String)
            Me.New()
            Me.Text = text
            Me.DMSDocumentRecordID = DMSDocumentRecordID
        End Sub

        Public Sub New(ByVal data As DMSDocumentNotizFields)
            MyBase.New(data)
            m_DataSource = DMSDocumentDataSourceBase.CreateNewDefaultDataSource
            m_bMyDataSource = True
        End Sub

        Public Sub New(ByVal DataSource As DMSDocumentDataSourceBase, ByVal data As DMSDocumentNotizFields)
            MyBase.New(data)
            m_DataSource = DataSource
        End Sub

        Public Sub New(ByVal DataSource As DMSDocumentDataSourceBase)
            m_DataSource = DataSource
        End Sub

        ' IDisposable
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            ' Releases the data source reference and, for an owned source, closes an open write
            ' connection; disposedValue stops this from running twice.
            If Not Me.disposedValue Then
                If disposing Then
                    If Not m_DataSource Is Nothing Then
                        If m_bMyDataSource Then
                            If m_DataSource.WriteConnectionIsConnected Then m_DataSource.WriteConnectionDisconnect()
                        End If
                        m_DataSource = Nothing
                    End If
                End If
            End If
            Me.disposedValue = True
        End Sub

#Region " IDisposable Support "
        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
        Protected Overrides Sub Finalize()
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            MyBase.Finalize()
        End Sub
#End Region

        Friend ReadOnly Property DataSource() As DMSDocumentDataSourceBase
            Get
                DataSource = m_DataSource
            End Get
        End Property

        ''' <summary>
        ''' Does nothing and returns 0 when the note is unchanged or no write connection could be
        ''' opened. Otherwise it saves within a transaction, clears Changed only when the data
        ''' source returns a value above 0, commits, and then notifies the change listener with the
        ''' owning document, loaded by DMSDocumentRecordID. Returns the data source's result.
        ''' </summary>
        Public Overloads Function Save() As Integer
            If (Me.Changed) Then
                Using WriteConnection As New WriteConnection(m_DataSource)
                    If m_DataSource.WriteConnectionIsConnected Then
                        m_DataSource.BeginTransaction()
                        Dim bRollBackDatenfieldWennException = True
                        Dim bTransactionCommitted = False
                        Try
                            ' A missing date is stamped with the current time, and the flag
                            ' records that it must be cleared again if the save fails, so a retry
                            ' stamps a fresh time.
                            If Me.Date = Nothing Then
                                Me.Date = Now
                                bRollBackDatenfieldWennException = False
                            End If
                            Dim l As Integer = m_DataSource.SaveNotiz(Me)
                            If l > 0 Then
                                Me.Changed = False
                            End If
                            ' The listener is called only after the commit, so it sees the saved
                            ' state.
                            m_DataSource.Commit()
                            bTransactionCommitted = True
                            If Not m_DataSource.DataChangedListener Is Nothing Then
                                Using doc As New DMSDocument(m_DataSource)
                                    doc.Load(Me.DMSDocumentRecordID)
                                    m_DataSource.DataChangedListener.NotizChanged(m_DataSource, doc, Me)
                                End Using
                            End If
                            Return l
                        Catch ex As Exception
                            Tools.ErrorMessage(ex, True)
                            ' Rolls back only when the commit has not happened yet, so an
                            ' exception thrown by the change listener after the commit leaves the
                            ' saved data in place; the exception is reported and rethrown.
                            If Not bTransactionCommitted Then m_DataSource.Rollback()
                            If Not bRollBackDatenfieldWennException Then
                                Me.Date = Nothing
                            End If
                            Throw
                        End Try
                    End If
                End Using
            End If
            Return 0
        End Function

        ''' <summary>
        ''' Same flow as Save(), but first attaches the note to the given document and passes that
        ''' document to the listener without loading it again.
        ''' </summary>
        Public Overloads Function Save(ByVal dmsdoc As DMSDocument) As Integer
            If (Me.Changed) Then
                ' Set only when there are changes, so an unchanged note keeps its previous
                ' document ID.
                Me.DMSDocumentRecordID = dmsdoc.RecordID
                Using WriteConnection As New WriteConnection(m_DataSource)
                    If m_DataSource.WriteConnectionIsConnected Then
                        m_DataSource.BeginTransaction()
                        Dim bRollBackDatenfieldWennException = True
                        Dim bTransactionCommitted = False
                        Try
                            If Me.Date = Nothing Then
                                Me.Date = Now
                                bRollBackDatenfieldWennException = False
                            End If
                            Dim l As Integer = m_DataSource.SaveNotiz(Me)
                            If l > 0 Then Me.Changed = False
                            m_DataSource.Commit()
                            bTransactionCommitted = True
                            If Not m_DataSource.DataChangedListener Is Nothing Then m_DataSource.DataChangedListener.NotizChanged(m_DataSource, dmsdoc, Me)
                            Return l
                        Catch ex As Exception
                            Tools.ErrorMessage(ex, True)
                            If Not bTransactionCommitted Then m_DataSource.Rollback()
                            If Not bRollBackDatenfieldWennException Then
                                Me.Date = Nothing
                            End If
                            Throw
                        End Try
                    End If
                End Using
            End If
            Return 0
        End Function

        Public Overrides Property FromUserID() As Short
            Get
                Return MyBase.FromUserID
            End Get
            Set(ByVal value As Short)
                MyBase.FromUserID = value
            End Set
        End Property

        ''' <summary>
        ''' Loads the owning document by DMSDocumentRecordID and deletes through the overload that
        ''' takes the document.
        ''' </summary>
        Public Function Delete() As Boolean
            Using doc As New DMSDocument(m_DataSource)
                doc.Load(Me.DMSDocumentRecordID)
                Return Delete(doc)
            End Using
        End Function

        ''' <summary>
        ''' Returns True after a committed delete and False when no write connection could be
        ''' opened. On failure it reports the error, rolls back and rethrows. No change listener is
        ''' notified.
        ''' </summary>
        Friend Function Delete(ByVal doc As DMSDocument) As Boolean
            Using WriteConnection As New WriteConnection(m_DataSource)
                If m_DataSource.WriteConnectionIsConnected Then
                    m_DataSource.BeginTransaction()
                    Try
                        Dim bRes As Boolean = True
                        m_DataSource.DeleteNotiz(Me, doc)
                        m_DataSource.Commit()
                        Return bRes
                    Catch ex As Exception
                        Tools.ErrorMessage(ex, True)
                        m_DataSource.Rollback()
                        Throw
                    End Try
                End If
            End Using
            Return False
        End Function
    End Class

    ''' <summary>
    ''' Persistent entry of the Vefuegung field set, with its own data source handling and saves
    ''' that can skip the full save path.
    ''' </summary>
    Public Class DMSDocumentVerfuegung : Inherits DMSDocumentVefuegungFields : Implements IDisposable

        Private disposedValue As Boolean = False        ' To detect redundant calls
        Private m_DataSource As DMSDocumentDataSourceBase
        Private m_bMyDataSource As Boolean = False

        ''' <summary>
        ''' Reset runs again here, after the base constructor's Reset, now that the data source
        ''' field is set.
        ''' </summary>
        Public Sub New()
            m_DataSource = DMSDocumentDataSourceBase.CreateNewDefaultDataSource
            m_bMyDataSource = True
            Reset()
        End Sub
        ''' <summary>
        ''' The base constructor has already reset the fields; Copy then overwrites them with the
        ''' given data.
        ''' </summary>
        Public Sub New(ByVal data As DMSDocumentVefuegungFields)
            m_DataSource = DMSDocumentDataSourceBase.CreateNewDefaultDataSource
            m_bMyDataSource = True
            Copy(data)
        End Sub
        Public Sub New(ByVal DataSource As DMSDocumentDataSourceBase)
            m_DataSource = DataSource
            Reset()
        End Sub
        Public Sub New(ByVal DataSource As DMSDocumentDataSourceBase, ByVal data As DMSDocumentVefuegungFields)
            m_DataSource = DataSource
            Copy(data)
        End Sub

        ' IDisposable
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    If Not m_DataSource Is Nothing Then
                        If m_bMyDataSource Then
                            If m_DataSource.WriteConnectionIsConnected Then m_DataSource.WriteConnectionDisconnect()
                        End If
                        m_DataSource = Nothing
                    End If
                End If
            End If
            Me.disposedValue = True
        End Sub

#Region " IDisposable Support "
        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
        Protected Overrides Sub Finalize()
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            MyBase.Finalize()
        End Sub
#End Region

        Friend ReadOnly Property DataSource() As DMSDocumentDataSourceBase
            Get
                DataSource = m_DataSource
            End Get
        End Property

        ''' <summary>
        ''' Loads the owning document by DMSDocumentRecordID and runs the full save, including
        ''' listener notification.
        ''' </summary>
        Public Overloads Function Save() As Integer
            Using doc As New DMSDocument(m_DataSource)
                doc.Load(Me.DMSDocumentRecordID)
                Return Save(doc)
            End Using
        End Function

        Friend Overloads Function Save(ByVal doc As DMSDocument) As Integer
            Return Save(doc, True)
        End Function

        ''' <summary>
        ''' Returns 0 without database access when nothing changed or no write connection could be
        ''' opened. With considerAll the data source's full SaveVerfuegung runs and the listener is
        ''' notified after commit. Without it only SimpleSaveVerfuegung runs; the document's status
        ''' is updated in the same transaction only when the document reports IsDirty, and no
        ''' listener is called.
        ''' </summary>
        Friend Overloads Function Save(ByVal doc As DMSDocument, ByVal considerAll As Boolean) As Integer
            If (Me.Changed) Then
                Using WriteConnection As New WriteConnection(m_DataSource)
                    If m_DataSource.WriteConnectionIsConnected Then
                        m_DataSource.BeginTransaction()
                        Dim bRollBackDatenfieldWennException = True
                        Dim bTransactionCommitted = False
                        Try
                            If Me.Date = Nothing Then
                                Me.Date = Now
                                bRollBackDatenfieldWennException = False
                            End If
                            Dim l As Integer = 0
                            If considerAll Then
                                l = m_DataSource.SaveVerfuegung(Me, doc)
                            Else
                                ' Reads the data source through the DataSource property, which
                                ' returns the same object as m_DataSource.
                                l = DataSource.SimpleSaveVerfuegung(Me, doc)
                                If doc.IsDirty Then
                                    m_DataSource.UpdateDocumentVerfügungStatus(doc)
                                End If
                            End If
                            If l > 0 Then
                                Me.Changed = False
                            End If
                            m_DataSource.Commit()
                            bTransactionCommitted = True
                            If considerAll AndAlso Not m_DataSource.DataChangedListener Is Nothing Then m_DataSource.DataChangedListener.VerfuegungChanged(m_DataSource, doc, Me)
                            Return l
                        Catch ex As Exception
                            Tools.ErrorMessage(ex, True)
                            If Not bTransactionCommitted Then
                                ' The rollback has its own handler, so a failing rollback is only
                                ' reported and the original exception is still rethrown.
                                Try
                                    m_DataSource.Rollback()
                                Catch exRollBack As Exception
                                    Tools.ErrorMessage(exRollBack)
                                End Try
                            End If
                            ' Clears a date that only this call stamped, so a retry stamps a fresh
                            ' time.
                            If Not bRollBackDatenfieldWennException Then
                                Me.Date = Nothing
                            End If
                            Throw
                        End Try
                    End If
                End Using
            End If
            Return 0
        End Function

        Public Function Delete() As Boolean
            Using doc As New DMSDocument(m_DataSource)
                doc.Load(Me.DMSDocumentRecordID)
                Return Delete(doc)
            End Using
        End Function

        ''' <summary>
        ''' Returns True after a committed delete and False without a write connection; exceptions
        ''' are reported, rolled back and rethrown, and no listener is notified.
        ''' </summary>
        Friend Function Delete(ByVal doc As DMSDocument) As Boolean
            Using WriteConnection As New WriteConnection(m_DataSource)
                If m_DataSource.WriteConnectionIsConnected Then
                    m_DataSource.BeginTransaction()
                    Try
                        Dim bRes As Boolean = True
                        m_DataSource.DeleteVerfuegung(Me, doc)
                        m_DataSource.Commit()
                        Return bRes
                    Catch ex As Exception
                        Tools.ErrorMessage(ex, True)
                        m_DataSource.Rollback()
                        Throw
                    End Try
                End If
            End Using
            Return False
        End Function

        ''' <summary>
        ''' Counts the documents that QueryDocumentsEPostkorb puts into a new list for the given
        ''' user, with Nothing passed for its other filter arguments.
        ''' </summary>
        Public Function GetNumberOfEPostkorbDocuments(ByVal userid As Int16) As Integer
            Dim l As New DMSDocumentList
            m_DataSource.QueryDocumentsEPostkorb(userid, Nothing, Nothing, Nothing, Nothing, l)
            Return l.Count
        End Function
    End Class

End Namespace
